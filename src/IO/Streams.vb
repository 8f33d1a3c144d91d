' Reads text files into StringBuilder objects and writes them back, each operation in two
' overloads: one takes a Coding.Encode and Coding.CodePage pair that
' Coding.Converter.GetEncodingIs resolves to an Encoding, the other takes a System.Text.Encoding
' directly. ReplaceInFile chains the two: it reads a file with FileToStrBuilder, replaces text in
' memory and rewrites the file with StringBuilderToFile under the same encoding. The pair-based
' overloads store the resolved encoding on the shared ecd converter, as SOURCE_ENCODING on read
' and TARGET_ENCODING on write. Failures are rethrown as a new Exception whose message lists the
' arguments and the cause's Logger.FixIt.ErrorDetails.
Option Explicit On
Option Strict On

Imports System.Text

Namespace IO
	Public Class Streams
		''' <summary>
		''' Shared by every call on this instance; the pair-based overloads overwrite its
		''' SOURCE_ENCODING and TARGET_ENCODING on each call, so those values reflect the most
		''' recent read or write.
		''' </summary>
		Private ecd As Coding.Converter


		Public Sub New()
			ecd = New Coding.Converter
		End Sub


		''' <summary>
		''' Read from file as StringBuilder
		''' </summary>
		''' <param name="fileName"></param>
		''' <returns>
		''' StringBuilder
		''' </returns>
		Public Function FileToStrBuilder(ByVal fileName As String, ByVal encoding As Coding.Encode, ByVal codePage As Coding.CodePage) As StringBuilder
			' A missing file yields Nothing rather than an error, so callers must test the result
			' before using it.
			If System.IO.File.Exists(fileName) = False Then Return Nothing
			Dim objStringBuilder As StringBuilder
			Dim objStreamReader As System.IO.StreamReader

			Try
				ecd.SOURCE_ENCODING = Coding.Converter.GetEncodingIs(encoding, codePage)

				' False turns off byte order mark detection, so the chosen encoding is used even
				' when the file begins with a mark for a different encoding.
				objStreamReader = New System.IO.StreamReader(fileName, ecd.SOURCE_ENCODING, False)
				' ReadToEnd loads the whole file; an empty file gives an empty builder, not
				' Nothing.
				objStringBuilder = New StringBuilder(objStreamReader.ReadToEnd)
				objStreamReader.Close()
				Return objStringBuilder
			Catch exc As Exception
				' The cause is described in the message text rather than passed as InnerException,
				' so its original type is lost to callers.
				Throw New Exception("Error in Stream.FileToStrBuilder" & vbCrLf & _
				 "details: " & vbCrLf & _
				 "fileName = " & fileName.ToString & vbCrLf & _
				 "encoding = " & encoding.ToString & vbCrLf & _
				 "codePage = " & codePage.ToString & vbCrLf & vbCrLf & _
				 Logger.FixIt.ErrorDetails(exc))
			Finally
				objStringBuilder = Nothing
				objStreamReader = Nothing
			End Try
			Return Nothing
		End Function

		''' <summary>
		''' Read from file as StringBuilder
		''' </summary>
		''' <param name="fileName"></param>
		''' <returns>
		''' StringBuilder
		''' </returns>
		Public Function FileToStrBuilder(ByVal fileName As String, ByVal encoding As System.Text.Encoding) As StringBuilder
			If System.IO.File.Exists(fileName) = False Then Return Nothing
			Dim objStringBuilder As StringBuilder
			Dim objStreamReader As System.IO.StreamReader

			Try
				' This constructor detects byte order marks, so a UTF-8 or UTF-16 mark at the
				' start of the file overrides the given encoding; ecd is not touched.
				objStreamReader = New System.IO.StreamReader(fileName, encoding)
				objStringBuilder = New StringBuilder(objStreamReader.ReadToEnd)
				objStreamReader.Close()

				Return objStringBuilder
			Catch exc As Exception
				Throw New Exception("Error in Stream.FileToStrBuilder" & vbCrLf & _
				 "details: " & vbCrLf & _
				 "fileName = " & fileName.ToString & vbCrLf & _
				 "encoding = " & encoding.ToString & vbCrLf & _
				 Logger.FixIt.ErrorDetails(exc))
			Finally
				objStringBuilder = Nothing
				objStreamReader = Nothing
			End Try
			Return Nothing
		End Function

		''' <summary>
		''' Поиск в файле строки + поиск и замена подстроки
		''' </summary>
		''' <param name="fileName">имя файла</param>
		''' <param name="search">строка, которую ищем</param>
		''' <param name="replace">строка, на которую заменяем</param>
		Public Sub ReplaceInFile(ByVal fileName As String, ByVal search As String, ByVal replace As String, ByVal encoding As Coding.Encode, ByVal codePage As Coding.CodePage)
			' Null arguments, a missing file or an empty search string make the call a silent
			' no-op; an empty search must be excluded because StringBuilder.Replace rejects an
			' empty search value.
			If fileName Is Nothing Then Exit Sub
			If search Is Nothing Then Exit Sub
			If replace Is Nothing Then Exit Sub
			If System.IO.File.Exists(fileName) = False Then Exit Sub
			If search = "" Then Exit Sub

			Try
				' задаем кодировку, чтобы её не потерять при перезаписи
				' Reading and writing use the same encoding and code page, so the rewritten file
				' keeps its encoding. The whole file is held in memory.
				Dim strMAIN As StringBuilder = FileToStrBuilder(fileName, encoding, codePage)
				' Replace changes every ordinal, case-sensitive match in one pass and returns the
				' same builder: with search "ab" and replace "x", "abcab" becomes "xcx". The file
				' is then overwritten in place.
				StringBuilderToFile(strMAIN.Replace(search, replace), fileName, encoding, codePage)
				strMAIN = Nothing
			Catch exc As Exception
				Throw New Exception("Error in Streams.ReplaceInFile " & vbCrLf & _
				 "details :" & vbCrLf & _
				 "fileName = " & fileName.ToString & vbCrLf & _
				 "search = " & search.ToString & vbCrLf & _
				 "replace = " & replace.ToString & vbCrLf & _
				 Logger.FixIt.ErrorDetails(exc))
			End Try
		End Sub

		''' <summary>
		''' Поиск в файле строки + поиск и замена подстроки
		''' </summary>
		''' <param name="fileName">имя файла</param>
		''' <param name="search">строка, которую ищем</param>
		''' <param name="replace">строка, на которую заменяем</param>
		Public Sub ReplaceInFile(ByVal fileName As String, ByVal search As String, ByVal replace As String, ByVal encoding As System.Text.Encoding)
			' Same guards as the other overload; here a byte order mark may steer the read, while
			' the write always uses the given encoding.
			If fileName Is Nothing Then Exit Sub
			If search Is Nothing Then Exit Sub
			If replace Is Nothing Then Exit Sub
			If System.IO.File.Exists(fileName) = False Then Exit Sub
			If search = "" Then Exit Sub

			Try
				' задаем кодировку, чтобы её не потерять при перезаписи
				Dim strMAIN As StringBuilder = FileToStrBuilder(fileName, encoding)
				StringBuilderToFile(strMAIN.Replace(search, replace), fileName, encoding)
				strMAIN = Nothing
			Catch exc As Exception
				Throw New Exception("Error in Streams.ReplaceInFile " & vbCrLf & _
				 "details :" & vbCrLf & _
				 "fileName = " & fileName.ToString & vbCrLf & _
				 "search = " & search.ToString & vbCrLf & _
				 "replace = " & replace.ToString & vbCrLf & _
				 Logger.FixIt.ErrorDetails(exc))
			End Try
		End Sub


		''' <summary>
		''' запись в файл из StringBuilder
		''' </summary>
		''' <param name="strBuilder">Tекст: StringBuilder</param>
		''' <param name="fileName">Куда: string</param> 
		Public Sub StringBuilderToFile(ByVal strBuilder As StringBuilder, ByVal fileName As String, ByVal encoding As Coding.Encode, ByVal codePage As Coding.CodePage)
			' Unlike ReplaceInFile, bad arguments throw instead of returning quietly; an empty
			' builder is allowed and truncates the file.
			If strBuilder Is Nothing OrElse fileName Is Nothing OrElse fileName = "" Then Throw New Exception("Error in Streams.StringBuilderToFile" & vbCrLf & _
			 "details :" & vbCrLf & _
			 "strBuilder = " & If(strBuilder Is Nothing, "", strBuilder.ToString) & vbCrLf & _
			 "fileName  = " & If(fileName, "") & vbCrLf & _
			 "encoding  = " & encoding.ToString & vbCrLf & _
			 "codePage  = " & codePage.ToString)

			Dim TmpString As StringBuilder
			Dim writer As System.IO.StreamWriter = Nothing

			Try
				ecd.TARGET_ENCODING = Coding.Converter.GetEncodingIs(encoding, codePage)
				TmpString = New StringBuilder(ecd.ConvertTextEncoding(strBuilder.ToString))

				' Append is False, so an existing file is truncated and replaced and a missing one
				' is created; its folder must already exist.
				writer = New System.IO.StreamWriter(fileName, False, ecd.TARGET_ENCODING)
				writer.Write(strBuilder)
				' Exit Sub still runs the Finally block, which flushes and closes the writer.
				Exit Sub
			Catch exc As Exception
				' The message embeds the full text being written, so it can be as large as the
				' file.
				Throw New Exception("Error in Streams.StringBuilderToFile" & vbCrLf & _
				 "details :" & vbCrLf & _
				 "strBuilder = " & strBuilder.ToString & vbCrLf & _
				 "fileName  = " & fileName.ToString & vbCrLf & _
				 "encoding  = " & encoding.ToString & vbCrLf & _
				 "codePage  = " & codePage.ToString & vbCrLf & _
				 Logger.FixIt.ErrorDetails(exc))
			Finally
				' The writer is closed only if its constructor succeeded; closing it releases the
				' file handle.
				If writer IsNot Nothing Then
					writer.Flush()
					writer.Close()
				End If
				writer = Nothing
				TmpString = Nothing
			End Try
		End Sub

		''' <summary>
		''' запись в файл из StringBuilder
		''' </summary>
		''' <param name="strBuilder">Tекст: StringBuilder</param>
		''' <param name="fileName">Куда: string</param> 
		Public Sub StringBuilderToFile(ByVal strBuilder As StringBuilder, ByVal fileName As String, ByVal encoding As System.Text.Encoding)
			If strBuilder Is Nothing OrElse fileName Is Nothing OrElse fileName = "" Then Throw New Exception("Error in Streams.StringBuilderToFile" & vbCrLf & _
			 "details :" & vbCrLf & _
			 "strBuilder = " & If(strBuilder Is Nothing, "", strBuilder.ToString) & vbCrLf & _
			 "fileName  = " & If(fileName, "") & vbCrLf & _
			 "encoding  = " & encoding.ToString)

			Dim TmpString As StringBuilder
			Dim writer As System.IO.StreamWriter = Nothing

			Try
				TmpString = New StringBuilder(ecd.ConvertTextEncoding(strBuilder.ToString))

				' Uses the caller's encoding exactly as given, and leaves ecd's encoding
				' properties unchanged.
				writer = New System.IO.StreamWriter(fileName, False, encoding)
				writer.Write(strBuilder)
				Exit Sub
			Catch exc As Exception
				Throw New Exception("Error in Streams.StringBuilderToFile" & vbCrLf & _
				 "details :" & vbCrLf & _
				 "strBuilder = " & strBuilder.ToString & vbCrLf & _
				 "fileName  = " & fileName.ToString & vbCrLf & _
				 "encoding  = " & encoding.ToString & vbCrLf & vbCrLf & _
				 Logger.FixIt.ErrorDetails(exc))
			Finally
				If writer IsNot Nothing Then
					writer.Flush()
					writer.Close()
				End If
				writer = Nothing
				TmpString = Nothing
			End Try
		End Sub

	End Class

End Namespace
