' Converts text between character encodings. It does this either through an instance that keeps a
' source and a target Encoding, or through shared helpers that work on code pages and whole files.
' The instance path always ends in ConvertEncoding: the constructors and the three- and
' five-argument ConvertTextEncoding overloads store encodings in SOURCE_ENCODING and
' TARGET_ENCODING, and the one-argument overload reads them back. Because those overloads
' overwrite the stored pair, a later one-argument call on the same instance reuses whatever
' encodings the last overload set. Encode and CodePage selectors become Encoding objects through
' GET_Encoding for instances and GetEncodingIs for shared callers.
Imports System
Imports System.Text
Imports SysaLix.Common.Logger

Namespace Coding

    Public Class Converter

        Private em_source_encoding As Encoding
        Private em_target_encoding As Encoding

        ''' <summary>
        ''' Both encodings start as Encoding.Default, so ConvertTextEncoding(text) on a fresh
        ''' instance encodes and decodes with the same system default.
        ''' </summary>
        Sub New()
            SOURCE_ENCODING = Encoding.Default
            TARGET_ENCODING = Encoding.Default
        End Sub

        ''' <summary>
        ''' The encodings are stored as given; Nothing is accepted here and only fails later, when
        ''' ConvertEncoding calls GetBytes on it.
        ''' </summary>
        Sub New(ByVal SourceEncoding As Encoding, ByVal TargetEncoding As Encoding)
            SOURCE_ENCODING = SourceEncoding
            TARGET_ENCODING = TargetEncoding
        End Sub

        Public Property SOURCE_ENCODING() As Encoding
            Get
                Return em_source_encoding
            End Get
            Set(ByVal value As Encoding)
                em_source_encoding = value
            End Set
        End Property

        Public Property TARGET_ENCODING() As Encoding
            Get
                Return em_target_encoding
            End Get
            Set(ByVal value As Encoding)
                em_target_encoding = value
            End Set
        End Property

        ''' <summary>
        ''' Encodes str with FromEncoding, re-encodes those bytes to ToEncoding, then decodes them
        ''' with ToEncoding. The returned string therefore holds the same text, except that
        ''' characters either encoding cannot represent come back as that encoding's replacement.
        ''' Example: "é" from UTF8 to Encoding.ASCII gives bytes C3 A9, Convert turns them into the
        ''' single byte 3F, and the result is "?".
        ''' </summary>
        Public Function ConvertEncoding(ByVal str As String, ByVal FromEncoding As System.Text.Encoding, ByVal ToEncoding As System.Text.Encoding) As String
            Try


                'Преобразуется в тип Byte
                Dim FromEncodingBPoint() As Byte = FromEncoding.GetBytes(str)

                'Используется System.Text.Encoding.Convert 
                Dim ToEncodingBPoint() As Byte = System.Text.Encoding.Convert(FromEncoding, ToEncoding, FromEncodingBPoint)

                'Преобразования закодированных массивов Byte обратно в тип Char
                Dim ToEncodingChar(ToEncoding.GetCharCount(ToEncodingBPoint, 0, ToEncodingBPoint.Length) - 1) As Char
                ' The array was sized from GetCharCount on the same bytes, so GetChars fills it
                ' exactly. For an empty input the upper bound is -1, which Visual Basic treats as
                ' a zero-length array, so the result is an empty string.
                ToEncoding.GetChars(ToEncodingBPoint, 0, ToEncodingBPoint.Length, ToEncodingChar, 0)

                'Форматирование результата декодирования
                Return New String(ToEncodingChar)
            Catch ex As Exception
                ' Only the message survives: the rethrown exception is a plain Exception without
                ' the original type or stack trace, so callers cannot catch, for example, an
                ' ArgumentNullException raised by a Nothing str.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Uses whatever pair the constructor or the last overload stored on this instance.
        ''' </summary>
        Public Function ConvertTextEncoding(ByVal TextToConvert As String) As String
            Return ConvertEncoding(TextToConvert, SOURCE_ENCODING, TARGET_ENCODING)
        End Function

        ''' <summary>
        ''' Overwrites the instance's stored encodings before converting, so they stay in effect for
        ''' later one-argument calls.
        ''' </summary>
        Public Function ConvertTextEncoding(ByVal TextToConvert As String, ByVal SourceEncoding As Encoding, ByVal TargetEncoding As Encoding) As String
            SOURCE_ENCODING = SourceEncoding
            TARGET_ENCODING = TargetEncoding
            Return ConvertTextEncoding(TextToConvert)
        End Function

        ''' <summary>
        ''' Works like the Encoding overload, but builds each side with GET_Encoding from an Encode
        ''' selector and a CodePage; the code page only matters when the selector is ANSI.
        ''' </summary>
        Public Function ConvertTextEncoding(ByVal TextToConvert As String, ByVal SourceEncoding As Encode, ByVal SourceCodePage As CodePage, ByVal TargetEncoding As Encode, ByVal TargetCodePage As CodePage) As String
            SOURCE_ENCODING = GET_Encoding(SourceEncoding, SourceCodePage)
            TARGET_ENCODING = GET_Encoding(TargetEncoding, TargetCodePage)
            Return ConvertTextEncoding(TextToConvert)
        End Function

        ''' <summary>
        ''' Maps an Encode selector to a framework Encoding and passes the code page to
        ''' Encoding.GetEncoding only for ANSI. A code page GetEncoding rejects surfaces as a
        ''' rethrown Exception carrying the original message.
        ''' </summary>
        Private Function GET_Encoding(ByVal iEncoding As Encode, ByVal iCodepage As CodePage) As Encoding
            Dim MyEncoding As Encoding = Nothing
            Try
                ' There is no Case Else, so a selector that matches none of these arms leaves
                ' MyEncoding as Nothing, and Nothing is returned.
                Select Case iEncoding
                    Case Encode.DEFAULT
                        MyEncoding = Encoding.Default
                    Case Encode.ANSI
                        MyEncoding = Encoding.GetEncoding(iCodepage)
                    Case Encode.BIGENDIANUNICODE
                        MyEncoding = Encoding.BigEndianUnicode
                    Case Encode.UNICODE
                        MyEncoding = Encoding.Unicode
                    Case Encode.UTF7
                        MyEncoding = Encoding.UTF7
                    Case Encode.UTF8
                        MyEncoding = Encoding.UTF8
                End Select
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

            Return MyEncoding
        End Function

        ''' <summary>
        ''' Encodes input with Encoding.Default, then treats those bytes as srcCodePage data and
        ''' converts them to tgtCodePage. The input is never encoded in srcCodePage directly, so the
        ''' result depends on the default encoding producing bytes that read correctly in
        ''' srcCodePage. When srcCodePage is the default code page, this amounts to a plain
        ''' re-encoding into tgtCodePage.
        ''' </summary>
        Shared Function TextConverter(ByVal input As String, ByVal srcCodePage As CodePage, ByVal tgtCodePage As CodePage) As String
            Dim bytes() As Byte
            Dim srceEnc As Encoding
            Dim tgtEnc As Encoding

            Try


                '1.Создаю объект на основании текущей кодировки
                srceEnc = Encoding.Default

                '2.Получаю из строки последовательность соответсвующую исходной кодировке
                bytes = srceEnc.GetBytes(input)

                '3.Назначаю исходную кодовую страницу binary
                srceEnc = Encoding.GetEncoding(srcCodePage)

                '4.Назначаю конечную кодовую страницу winsctr
                tgtEnc = Encoding.GetEncoding(tgtCodePage)

                ' Debug.WriteLine is conditional on the DEBUG symbol, so builds without it skip
                ' this trace.
                System.Diagnostics.Debug.WriteLine(input)

                '5.Используем преобразовать последовательность байтов в нов. кодировке 
                bytes = Encoding.Convert(srceEnc, tgtEnc, bytes)

                Return Helper.Strings.BytesToString(bytes, False)
            Catch ex As Exception
                ' The wrapper message repeats the input and both code pages next to the
                ' FixIt.ErrorDetails text, so a failure such as GetEncoding rejecting a page can
                ' be traced back to its arguments.
                Throw New Exception("Ошибка в FormX.Covert (Преобразовать строку с исходной кодировкой в строку с требуемой кодировкой)" & vbCrLf & _
                                    "данные в момент ошибки" & vbCrLf & _
                                    "input( Входная строка ) = " & input & vbCrLf & _
                                    "srcCodePage( Исходнвя кодовая страница ) = " & srcCodePage.ToString() & vbCrLf & _
                                    "tgtCodePage( В какую кодовую страницу надо преобразовать ) = " & tgtCodePage.ToString() & vbCrLf & _
                                    vbCrLf & vbCrLf & _
                                    FixIt.ErrorDetails(ex))
            End Try

        End Function

        ''' <summary>
        ''' Reads sourceFile into a StringBuilder with the source Encode and CodePage, then writes
        ''' that same text to destFile with the destination pair, and returns the text as read. The
        ''' read completes before the write begins.
        ''' </summary>
        Shared Function FileEncodeDecode(ByVal sourceFile As String, ByVal destFile As String, ByVal sourceEncode As Encode, ByVal sourceCodePage As CodePage, ByVal destEncode As Encode, ByVal destCodePage As CodePage) As String

            Dim resultConvert As StringBuilder
            Try

                Dim fileStreams As New SysaLix.Common.IO.Streams
                resultConvert = fileStreams.FileToStrBuilder(sourceFile, sourceEncode, sourceCodePage)
                fileStreams.StringBuilderToFile(resultConvert, destFile, destEncode, destCodePage)
                Return resultConvert.ToString()
            Catch ex As Exception
                ' Any failure in reading or writing is rethrown with every argument listed, so
                ' both paths and all encoding choices appear in the message.
                Throw New Exception("Ошибка в Converter.FileEncodeDecode (Исходный файл конвертируем в выходной с заданными параметрами перекодирования)" & vbCrLf & _
                                    "данные в момент ошибки" & vbCrLf & _
                                    "sourceFile( Полный путь исходного файла ) = " & sourceFile & vbCrLf & _
                                    "destFile( Полный путь конвертированного файла ) = " & destFile & vbCrLf & _
                                    "sourceEncode( Кодировка исходного файла ) = " & sourceEncode.ToString() & vbCrLf & _
                                    "sourceCodePage( Кодовая страница исходного файла ) = " & sourceCodePage.ToString() & vbCrLf & _
                                    "destEncode( Кодировка для конвертированного файла ) = " & destEncode.ToString() & vbCrLf & _
                                    "destCodePage( Кодовая страница для конверитрованного ) = " & destCodePage.ToString() & vbCrLf & _
                                    vbCrLf & vbCrLf & _
                                    FixIt.ErrorDetails(ex))
            End Try
        End Function

        ''' <summary>
        ''' Unlike GET_Encoding, this has a Case Else, so an Encode value outside the listed arms
        ''' yields Encoding.Default instead of Nothing.
        ''' </summary>
        Shared Function GetEncodingIs(ByVal encodings As Encode, ByVal codepage As CodePage) As Encoding
            Select Case encodings
                Case Encode.DEFAULT
                    Return System.Text.Encoding.Default
                Case Encode.ANSI
                    ' The CodePage value is first passed through MyCodePageIs, and Fix of that
                    ' result is what GetEncoding receives as its code page number.
                    Return System.Text.Encoding.GetEncoding(Fix(MyCodePageIs(codepage)))
                Case Encode.BIGENDIANUNICODE
                    Return System.Text.Encoding.BigEndianUnicode
                Case Encode.UNICODE
                    Return System.Text.Encoding.Unicode
                Case Encode.UTF7
                    Return System.Text.Encoding.UTF7
                Case Encode.UTF8
                    Return System.Text.Encoding.UTF8
                Case Else
                    Return System.Text.Encoding.Default

            End Select
        End Function

        ''' <summary>
        ''' Maps a code page given as text to a CodePage member. Each arm lists a small index, a
        ''' numeric code page and the member name, and anything that matches no arm falls back to
        ''' WESTERN_EUROPEAN_WINDOWS.
        ''' </summary>
        Shared Function MyCodePageIs(ByVal codpage As String) As CodePage
            Select Case codpage
                Case 1, 1256, "ARABIC"
                    Return CodePage.ARABIC
                Case 2, 1257, "BALTIC_WINDOWS"
                    Return CodePage.BALTIC_WINDOWS
                Case 3, 852, "CENTRAL_EUROPEAN_DOS"
                    Return CodePage.CENTRAL_EUROPEAN_DOS
                Case 4, 28592, "CENTRAL_EUROPEAN_ISO"
                    Return CodePage.CENTRAL_EUROPEAN_ISO
                Case 5, 1250, "CENTRAL_EUROPEAN_WINDOWS"
                    Return CodePage.CENTRAL_EUROPEAN_WINDOWS
                Case 6, 936, "CHINESE_SIMPLIFIED_GB2312"
                    Return CodePage.CHINESE_SIMPLIFIED_GB2312
                Case 7, 950, "CHINESE_TRADITIONAL_BIG5"
                    Return CodePage.CHINESE_TRADITIONAL_BIG5
                Case 8, 866, "CYRILLIC_DOS"
                    Return CodePage.CYRILLIC_DOS
                Case 9, 20866, "CYRILLIC_KOI8_R"
                    Return CodePage.CYRILLIC_KOI8_R
                Case 10, 1251, "CYRILLIC_WINDOWS"
                    Return CodePage.CYRILLIC_WINDOWS
                Case 11, 1253, "GREEK_WINDOWS"
                    Return CodePage.GREEK_WINDOWS
                Case 12, 1255, "HEBREW"
                    Return CodePage.HEBREW
                Case 13, 932, "JAPANESE_SHIFT_JIS"
                    Return CodePage.JAPANESE_SHIFT_JIS
                Case 14, 949, "KOREAN"
                    Return CodePage.KOREAN
                Case 15, 50225, "KOREAN_ISO"
                    Return CodePage.KOREAN_ISO
                Case 16, 874, "THAI"
                    Return CodePage.THAI
                Case 17, 1254, "TURKISH_WINDOWS"
                    Return CodePage.TURKISH_WINDOWS
                Case 18, 1258, "VIETNAMESE"
                    Return CodePage.VIETNAMESE
                Case 19, 1252, "WESTERN_EUROPEAN_WINDOWS"
                    Return CodePage.WESTERN_EUROPEAN_WINDOWS
                ' Returns the same value as the WESTERN_EUROPEAN_WINDOWS arm, so an unrecognised
                ' input cannot be told apart from a deliberate choice of that page.
                Case Else
                    Return CodePage.WESTERN_EUROPEAN_WINDOWS
            End Select
        End Function
    End Class

End Namespace
