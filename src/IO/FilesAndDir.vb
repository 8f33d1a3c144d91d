' Shared helpers for local file and folder work: reading text with a chosen or guessed encoding,
' writing, appending, copying, moving, deleting and listing files, reshaping path strings, loading
' embedded assembly resources, and reading registry, environment and culture values. The methods
' lean on one another. Writers call CreateDir before writing, FileToArray reads through
' FileToString, and CopyDirRecurse filters with AcceptFile and copies with CopyFile.
' AppendTextToFile1 chains GetStatusFile, the guessing FileToString and WriteFile, and
' MoveFileWithLock uses WriteStreamToFile and FileDelete. Failures surface three ways: a new
' Exception wrapping ErrorDetails text, a False or empty result with text in a ByRef string, or
' the shared ErrorString field, which only DeleteDir sets.
Imports System
Imports System.IO
Imports System.Management
Imports SysaLix.Common.Logger
Imports System.Diagnostics
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Reflection
Imports System.Drawing
Imports Microsoft.Win32

Namespace IO
    ''' <summary>
    ''' Has no instance state; every method is Shared. ErrorString is the only mutable shared value,
    ''' so calls from several threads see each other's DeleteDir failures there.
    ''' </summary>
    Public Class FilesAndDir

#Region "Public Enums"

        ''' <summary>
        ''' Chooses the text encoding for FileToArray. UNICODE maps to Encoding.Unicode, which is
        ''' UTF-16 little-endian, and BIGENDIANUNICODE to its big-endian form. DEFAULT keeps the
        ''' system default code page because FileToArray's Select has no branch for it.
        ''' </summary>
        Public Enum Codes
            ASCII
            BIGENDIANUNICODE
            [DEFAULT]
            UNICODE
            UTF7
            UTF8
            UTF32
        End Enum

        ''' <summary>
        ''' Passed to the three listing methods. FalseRecursion makes them return right after the
        ''' top folder and TrueRecursion makes them descend. Their recursive calls always pass
        ''' TrueRecursion, so the depth has no limit.
        ''' </summary>
        Public Enum IsRecursion
            TrueRecursion = 1
            FalseRecursion = 0
        End Enum


        ''' <summary>
        ''' Only the member's name matters. GetEnvironmentInfo turns APPDATA into the text "APPDATA"
        ''' with GetName and supplies a fallback for that key alone when the variable is missing.
        ''' </summary>
        Public Enum EnvironmentVars
            APPDATA
        End Enum

#End Region

#Region "Declaration"

        ''' <summary>
        ''' Written only by DeleteDir when a delete fails and never cleared, so it holds the most
        ''' recent DeleteDir failure from any caller, even after later successful deletes.
        ''' Parameters named errorString in other methods shadow it, because VB names ignore case.
        ''' </summary>
        Public Shared ErrorString As String

        Private Const DELIMITER_BACKSLASH As String = "\"
        Private Const DELIMITER_FORWARDSLASH As String = "/"

#End Region

#Region "GetEmbeddedResource"
        ''' <summary>
        ''' Loads the assembly at ApplicationExecutable and resolves resourceName against its
        ''' manifest names. The result's type depends on the resolved name's extension: String for
        ''' text types, XmlDocument, Icon, Bitmap, or the raw Stream for anything else. Returns
        ''' Nothing when no resource stream exists, so callers must test for Nothing, cast the
        ''' result, and close it in the Stream case.
        ''' </summary>
        Public Shared Function GetEmbeddedResource(ByVal ApplicationExecutable As String,
                                                   ByVal resourceName As String,
                                                   Optional ByVal encoding As System.Text.Encoding = Nothing) As Object

            ' The encoding is used only by the text branch. The XML branch builds its reader
            ' without it, so there StreamReader's own UTF-8 default and byte-order-mark detection
            ' apply.
            If encoding Is Nothing Then encoding = System.Text.Encoding.Default
            Try

                ' LoadFile takes the path of the assembly file itself and expects it fully
                ' qualified. Any load failure ends in the wrapping exception below, with both
                ' names in the message.
                Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFile(ApplicationExecutable)
                Dim arrayManifest() As String = assembly.GetManifestResourceNames
                Dim item As String = ""
                Dim manifestResoureceNames As String = ""
                For Each item In arrayManifest
                    manifestResoureceNames &= item & vbCrLf
                    ' Short names are resolved by substring. With resourceName "logo.png", the
                    ' manifest name "App.Images.logo.png" contains ".logo.png" at a position above
                    ' 0, so it replaces resourceName and the search stops at the first hit. The
                    ' test is case-sensitive and does not require the hit to be at the end of the
                    ' name.
                    If item.IndexOf("." & resourceName) > 0 Then
                        resourceName = item
                        Exit For
                    End If
                Next
                ' When no manifest name matched, resourceName is still the caller's text and is
                ' tried as an exact manifest name. An unknown name gives a Nothing stream, not an
                ' exception.
                Dim stream As System.IO.Stream = assembly.GetManifestResourceStream(resourceName)

                If stream Is Nothing = False Then

                    ' The extension comes from the resolved manifest name and is lower-cased, so
                    ' ".PNG" and ".png" take the same branch.
                    Dim extension As String = Path.GetExtension(resourceName)
                    Select Case extension.ToLower

                        Case ".txt", ".htm", ".html", ".css", ".js", ".config", ".vb", ".snk", ".hhc", ".hhk"

                            ' Disposing the reader also closes the resource stream, so this branch
                            ' leaves nothing open.
                            Using sr As New System.IO.StreamReader(stream, encoding)
                                Return sr.ReadToEnd
                            End Using

                        Case ".xml"

                            ' The whole XML text is read and then parsed. Malformed XML raises an
                            ' XmlException, which becomes the wrapping exception.
                            Dim x As New System.Xml.XmlDocument
                            Using XmlSR As New System.IO.StreamReader(stream)
                                x.LoadXml(XmlSR.ReadToEnd)
                            End Using
                            Return x

                        Case ".ico"

                            Dim icon As System.Drawing.Icon
                            icon = New System.Drawing.Icon(stream)
                            ' The resource stream is closed as soon as the Icon exists, so this
                            ' branch leaves nothing open.
                            stream.Close()
                            Return icon

                        Case ".bmp", ".gif", ".jpg", ".jpeg", ".exif", ".wmf", ".emf", ".png", ".tif", ".tiff"

                            Dim bitmap As System.Drawing.Bitmap
                            ' This branch leaves the stream open. A Bitmap built from a stream
                            ' needs that stream for as long as the bitmap is used, and disposing
                            ' the bitmap is the caller's job.
                            bitmap = New System.Drawing.Bitmap(stream)
                            Return bitmap

                        Case Else

                            ' Unlisted extensions, including a name without one, get the open
                            ' Stream itself. The caller owns it and must close it.
                            Return stream

                    End Select

                Else
                    Return Nothing
                End If

            Catch ex As Exception
                ' Every failure, from loading through parsing, becomes a plain Exception whose
                ' message holds the resource name, the assembly path and ErrorDetails of the
                ' original. The original exception is not attached as InnerException.
                Throw New Exception("Error in FilesAndDir.GetEmbeddedResource details: " & vbCrLf & _
                                  "resourceName= " & resourceName & " from " & ApplicationExecutable & vbCrLf & _
                                  ErrorDetails(ex))
            End Try
        End Function

#End Region

#Region "CopyFolders"
        ''' <summary>
        ''' Copy of the source folders to destination
        ''' </summary>
        ''' <param name="fileCount">Index of the current item in fileInfo</param>
        ''' <param name="fileInfo">Info about current folder</param>
        ''' <param name="destinationPath">Full name of destination path</param>
        Public Shared Sub CopyFolders(ByVal fileCount As Integer, _
                                               ByVal fileInfo() As System.IO.FileSystemInfo, _
                                               ByVal destinationPath As String)
            ' The array is walked by recursion on the index rather than by a loop. Each call
            ' copies fileInfo(fileCount) and then calls itself with fileCount + 1, and a folder
            ' entry starts a new walk at index 0 over its own contents, so stack depth grows with
            ' the number of entries as well as with folder depth. Callers start at 0; an empty
            ' array makes fileInfo(0) fail and ends in the wrapping exception.
            Try
                ' A DirectoryInfo entry is copied as a folder and any other entry as a file.
                ' destinationPath must already end with a directory separator because names are
                ' appended directly.
                If TypeOf fileInfo(fileCount) Is System.IO.DirectoryInfo Then
                    Dim tmpDirectoryInfo As System.IO.DirectoryInfo = fileInfo(fileCount)

                    ' CreateDirectory does nothing when the folder already exists, so copying onto
                    ' an existing tree merges into it.
                    System.IO.Directory.CreateDirectory(destinationPath & tmpDirectoryInfo.Name)

                    Dim dirSysInfo() As System.IO.FileSystemInfo = tmpDirectoryInfo.GetFileSystemInfos
                    ' An empty source folder is still created in the target but not walked, since
                    ' indexing an empty array at 0 would fail.
                    If dirSysInfo.Length > 0 Then
                        CopyFolders(0, dirSysInfo, destinationPath & tmpDirectoryInfo.Name & System.IO.Path.DirectorySeparatorChar)
                    End If
                Else
                    Dim tmpFile As System.IO.FileInfo
                    tmpFile = fileInfo(fileCount)
                    ' Overwrite is always True, so existing target files are replaced. A read-only
                    ' target makes Copy fail, which stops the whole walk with an exception.
                    System.IO.File.Copy(tmpFile.FullName, destinationPath & tmpFile.Name, True)
                End If

                ' GetUpperBound(0) is the last valid index, so the chain ends after the final
                ' entry. Entries copied before a failure stay copied.
                If fileCount < fileInfo.GetUpperBound(0) Then
                    CopyFolders(fileCount + 1, fileInfo, destinationPath)
                End If
            Catch ex As Exception
                Throw New Exception(ErrorDetails(ex))
            End Try
        End Sub

#End Region

#Region "CopyDirRecurse"
        ''' <summary>
        ''' Recursive version of the copy folders.
        ''' </summary>
        ''' <param name="sourcePath">Path to the source directory</param>
        ''' <param name="destinationPath">Path to destination directory</param>
        Public Shared Sub CopyDirRecurse(ByVal sourcePath As String, _
                                          ByVal destinationPath As String, _
                                          Optional ByVal filter As String = ".*", _
                                          Optional ByVal isOverWrite As Boolean = True)

            ' A missing source folder is skipped silently. Both paths get one trailing directory
            ' separator, so callers may pass either form.
            sourcePath = AppendTerminalBackSlash(sourcePath)

            If Not System.IO.Directory.Exists(sourcePath) Then
                Exit Sub
            End If
            Try
                destinationPath = AppendTerminalBackSlash(destinationPath)
                ' Wraps sourcePath. GetFileSystemInfos returns its files and subfolders one level
                ' deep, and deeper levels are reached by the recursive call below.
                Dim destInfoDirectoryInfo As New System.IO.DirectoryInfo(sourcePath)
                Dim destInfoFileSystemInfo As System.IO.FileSystemInfo
                For Each destInfoFileSystemInfo In destInfoDirectoryInfo.GetFileSystemInfos
                    If TypeOf destInfoFileSystemInfo Is System.IO.FileInfo Then
                        ' The filter is a space-separated list of Like patterns tested against the
                        ' extension, dot included, ignoring case. The default ".*" needs a leading
                        ' dot, so a file with no extension, such as "README", is never copied.
                        ' ".txt .htm*" copies only txt, htm and html files.
                        If AcceptFile(destInfoFileSystemInfo.FullName, filter, True, " ") Then
                            ' CopyFile moves an existing target aside to a .bak name during the
                            ' copy, so existing files in the target are replaced.
                            CopyFile(destInfoFileSystemInfo.FullName, destinationPath & destInfoFileSystemInfo.Name, True)
                        End If
                    Else
                        System.IO.Directory.CreateDirectory(destinationPath & destInfoFileSystemInfo.Name)
                        ' The subfolder is created before recursing, so a folder whose files are
                        ' all filtered out still appears empty in the target. The recursive call
                        ' keeps the same filter.
                        CopyDirRecurse(destInfoFileSystemInfo.FullName, destinationPath & destInfoFileSystemInfo.Name, filter)
                    End If
                Next

            Catch ex As Exception
                ' Each recursion level that sees a failure wraps it again. The partly copied tree
                ' is left in place.
                Throw New Exception("Ошибка в FilesAndDir.CopyDirRecurse (Рекурсивное копирование файлов и папок)" & vbCrLf & _
                                    "данные в момент ошибки" & vbCrLf & _
                                    "sourcePath(Путь источника) = " & sourcePath.ToString & vbCrLf & _
                                    "destinationPath(Путь получателя) = " & destinationPath.ToString & vbCrLf & _
                                    vbCrLf & ErrorDetails(ex))
            End Try
        End Sub

#End Region

#Region "DeleteDir"
        ''' <summary>
        ''' Returns True when the folder is absent afterwards, whether it was deleted now or never
        ''' existed. On failure it returns False and leaves the description in the shared
        ''' ErrorString. With recursiveDeletion False, a folder that still holds anything cannot be
        ''' deleted, which also gives False.
        ''' </summary>
        Public Shared Function DeleteDir(ByVal dirName As String, ByVal recursiveDeletion As Boolean) As Boolean

            If Not System.IO.Directory.Exists(dirName) Then Return True
            Try
                System.IO.Directory.Delete(dirName, recursiveDeletion)
                Return True
            Catch ex As Exception
                ' The message is stored rather than thrown, and it replaces whatever an earlier
                ' failing call left in ErrorString.
                ErrorString = "Errors in FilesAndDir.DeleteDir (Deletes a directory with options to delete subdirectories and files recursively)" & vbCrLf & _
                     "data : " & vbCrLf & _
                     "dirName(SourceDirectory to Create. Must be a fully qualified path. ) = " & dirName.ToString + vbCrLf & _
                     "recursiveDeletion(True to remove all files and subdirectories, otherwise False.) = " & recursiveDeletion.ToString & vbCrLf & _
                     vbCrLf & _
                     ErrorDetails(ex)
                Return False
            End Try
        End Function
#End Region

#Region "CreateDir"

        ''' <summary>
        ''' Returns True when dirName exists as a folder afterwards. Returns False for Nothing, for
        ''' a path of three characters or fewer, or when a file already has that name. Under the
        ''' length rule "C:\" gives False although the drive exists; both WriteFile overloads ignore
        ''' the result, so that is harmless there. errorString is never set here, only echoed in the
        ''' exception text.
        ''' </summary>
        Public Shared Function CreateDir(ByVal dirName As String, Optional ByVal errorString As String = "") As Boolean

            Try
                If dirName Is Nothing OrElse dirName.Length <= 3 Then Return False

                If System.IO.Directory.Exists(dirName) Then Return True
                ' A file with the same path would make CreateDirectory fail. This check turns that
                ' case into False instead of an exception.
                If System.IO.File.Exists(dirName) Then Return False

                System.IO.Directory.CreateDirectory(dirName)
                Return True
            Catch ex As Exception
                Throw New Exception("Ошибка в FilesAndDir.CreateDir (Содаем папку.)" & vbCrLf & _
               "данные в момент ошибки" & vbCrLf & _
               "dirName(Полный путь папки) = " & dirName.ToString & vbCrLf & _
               "errorString(Описание ошибки если она возникнет) = " & errorString.ToString & vbCrLf & _
               vbCrLf & ErrorDetails(ex))
            End Try
        End Function

#End Region

#Region "GetStatutsFile"

        ''' <summary>
        ''' Tests whether fileName can be opened now. accessType False (Read) tries a read open and
        ''' True (Write) an append-mode write open; either way the stream is closed again at once
        ''' without writing. Returns False for Nothing, a missing file or a failed open, with the
        ''' exception message in response. The answer can be stale by the time the caller acts on
        ''' it.
        ''' </summary>
        Public Shared Function GetStatusFile(ByVal fileName As String, _
                           Optional ByVal accessType As Boolean = False, _
                           Optional ByRef response As String = "") As Boolean
            Const Read As Boolean = False
            Const Write As Boolean = True
            Dim Status As Boolean

            If fileName Is Nothing OrElse System.IO.File.Exists(fileName) = False Then Return False
            Dim fs As System.IO.FileStream = Nothing
            ' This FileStream constructor shares the file for reading only, so both tests fail
            ' while another handle has the file open for writing.
            Try
                If accessType = Read Then
                    fs = New System.IO.FileStream(fileName, FileMode.Open, FileAccess.Read)
                    If fs.CanRead Then
                        Status = True
                    End If
                ElseIf accessType = Write Then
                    ' FileMode.Append on an existing file only positions at its end, and nothing
                    ' is written, so the file's contents and size are not changed by the check.
                    fs = New System.IO.FileStream(fileName, FileMode.Append, FileAccess.Write)
                    If fs.CanWrite Then
                        Status = True
                    End If
                End If
                Return Status
            Catch ex As Exception
                response = ex.Message
                Return False
            Finally
                If fs IsNot Nothing Then
                    fs.Flush()
                    fs.Close()
                End If
            End Try
        End Function

#End Region

#Region "DeleteFile"

        ''' <summary>
        ''' Returns True when the file is absent afterwards, including when it never existed.
        ''' errorString is cleared on success and holds ErrorDetails text on failure, so one
        ''' variable can be reused across calls.
        ''' </summary>
        Public Shared Function FileDelete(ByVal fileName As String, _
                                      Optional ByRef errorString As String = "") As Boolean
            Try
                If System.IO.File.Exists(fileName) Then
                    ' Clearing the attributes first lets read-only, hidden or system files be
                    ' deleted, since Delete refuses a read-only file.
                    System.IO.File.SetAttributes(fileName, System.IO.FileAttributes.Normal)
                    System.IO.File.Delete(fileName)
                End If
                errorString = ""
                Return True
            Catch ex As Exception
                errorString = ErrorDetails(ex)
                Return False
            Finally
            End Try
        End Function
#End Region

#Region "KillTmpFiles"

        ''' <summary>
        ''' Deletes every file in folderPath whose name without extension contains killMask, and
        ''' with isRecursive does the same in each subfolder. The test is a case-sensitive substring
        ''' search: killMask "~tmp" deletes "report~tmp1.doc" but not "report.~tmp". An empty
        ''' killMask matches every name, so every file is deleted. A file FileDelete cannot remove
        ''' is skipped silently, while a missing folder throws.
        ''' </summary>
        Public Shared Sub KillTmpFiles(ByVal killMask As String, _
                           ByVal folderPath As String, Optional ByVal isRecursive As Boolean = False)
            Dim fileCount As Integer

            Try
                Dim fileArray() As String = System.IO.Directory.GetFiles(folderPath)

                For fileCount = 0 To fileArray.GetUpperBound(0)

                    If System.IO.Path.GetFileNameWithoutExtension(fileArray(fileCount)).IndexOf(killMask) <> -1 Then
                        FileDelete(fileArray(fileCount))
                    End If
                Next

                If isRecursive Then
                    ' Subfolders are handled after the files of the current folder, depth first. A
                    ' failure deep down is wrapped once per level on its way out.
                    For Each subFolder As String In System.IO.Directory.GetDirectories(folderPath)
                        KillTmpFiles(killMask, subFolder, True)
                    Next
                End If

            Catch ex As Exception
                Throw New Exception("Ошибка в FilesAndDir.KillTmpFiles (Удаляем все файлы в директории в имени которых встречается подстрока killMask)" & vbCrLf & _
                                           "данные в момент ошибки" & vbCrLf & _
                                           "killMask(Маска для поиска в имени файла) = " & killMask.ToString & vbCrLf & _
                                           "folderPath(Путь, где искать файлы) = " & folderPath.ToString & vbCrLf & _
                                           vbCrLf & ErrorDetails(ex))
            Finally
            End Try
        End Sub
#End Region

#Region "File To Array"
        ''' <summary>
        ''' Load file to Array of string-lines
        ''' </summary>
        ''' <param name="fileName">Filename with fullpath to load</param>
        Public Shared Function FileToArray(ByVal fileName As String, _
                                Optional ByVal separator As String = vbCrLf, _
                                Optional ByVal coding As Codes = Codes.DEFAULT) As String()

            ' A missing file returns Nothing, not an empty array, so callers must test for Nothing
            ' before using Length.
            If Not System.IO.File.Exists(fileName) Then Return Nothing
            Dim stEncoding As System.Text.Encoding = System.Text.Encoding.Default
            'Get the type of encoding to be used to load the file
            Select Case coding
                Case Codes.UTF8
                    stEncoding = System.Text.Encoding.UTF8
                Case Codes.UTF7
                    stEncoding = System.Text.Encoding.UTF7
                Case Codes.ASCII
                    stEncoding = System.Text.Encoding.ASCII
                Case Codes.BIGENDIANUNICODE
                    stEncoding = System.Text.Encoding.BigEndianUnicode
                Case Codes.UNICODE
                    stEncoding = System.Text.Encoding.Unicode
                Case Codes.UTF32
                    stEncoding = System.Text.Encoding.UTF32
            End Select
            Try
                ' This is the overload with an explicit encoding, so no guessing and no backup
                ' file are involved. A byte-order mark at the start of the file still overrides
                ' the chosen encoding.
                Dim text As String = FileToString(fileName, stEncoding)
                If separator = vbCrLf Then
                    ' Normalizes line breaks: CRLF, then a lone CR, becomes LF, so CRLF, CR and LF
                    ' text all split into their lines and a blank line stays an empty element. A
                    ' trailing break leaves a trailing empty element.
                    text = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
                    separator = vbLf
                End If
                ' CChar keeps only the first character of separator, so ";," splits on ";" alone.
                ' A separator that never occurs gives a one-element array holding the whole text,
                ' and an empty file gives one empty element.
                Return text.Split(CChar(separator))
            Catch ex As Exception
                Throw New Exception(ErrorDetails(ex))
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Save array of the strings to file with specific separator
        ''' </summary>
        ''' <param name="fileName">Fullpath of the file to save</param>
        ''' <param name="arrList">Array of string-line</param>
        ''' <param name="separator">String-separator by default is vbcrlf</param>
        ''' <returns>The text written to the file</returns>
        Public Shared Function ArrayToFile(ByVal fileName As String, _
                            ByVal arrList() As String, _
                            Optional ByVal separator As String = vbCrLf) As String
            ' A Short index cannot count past 32767, so arrays with more elements than that end in
            ' an overflow and the wrapping exception.
            Dim currentIndex As Short
            Dim text As String = ""
            Try
                For currentIndex = 0 To arrList.GetUpperBound(0)
                    ' Every element, the last included, is followed by separator: ("a", "b") with
                    ' the default gives "a" CRLF "b" CRLF, which is also the returned text. An
                    ' empty array gives "", which WriteFile refuses without writing.
                    text &= arrList(currentIndex) & separator
                Next
                ' The first WriteFile trims the final line break and adds its own, so the default
                ' separator does not leave a doubled break at the end of the file. Its Boolean
                ' result is not checked; the joined text is returned either way.
                WriteFile(fileName, text)
                Return text
            Catch ex As Exception
                Throw New Exception(ErrorDetails(ex))
            Finally
            End Try
        End Function

#End Region

#Region "OpenFileWithParameters"

        ''' <summary>
        ''' Wraps File.Open and turns every failure into Nothing, discarding the exception, so
        ''' callers cannot tell a missing file from a locked one. The returned stream belongs to the
        ''' caller, who must close it.
        ''' </summary>
        Public Shared Function OpenFileWithParameters(ByVal fileName As String, _
                                   ByVal mode As FileMode, _
                                   ByVal access As FileAccess, _
                                   ByVal share As FileShare) As FileStream

            Try
                Return System.IO.File.Open(fileName, mode, access, share)
            Catch
                Return Nothing
            End Try
        End Function

#End Region

#Region "FileToString"

        ''' <summary>
        ''' Reads fileName as text, choosing between UTF-8 and the system default code page, and
        ''' reports the choice in encoding as "UTF8" or "Default". A missing file returns "" without
        ''' touching either ByRef argument. A failure also returns "", with ErrorDetails text in
        ''' errorString, so callers must check errorString to tell an error from an empty file.
        ''' Guessing may create and delete a file named fileName plus ".u.bak" beside the original,
        ''' replacing any file of that name, so the folder must be writable.
        ''' </summary>
        Public Shared Function FileToString(ByVal fileName As String, _
                    Optional ByRef errorString As String = "", _
                    Optional ByRef encoding As String = "") As String
            If System.IO.File.Exists(fileName) = False Then Return ""

            Try
                ' sizeFile is the byte count minus one and sizeFileUtf8 the UTF-8 character count
                ' minus one. They are equal when every byte decodes to one character, as for plain
                ' ASCII, and then the default code page is used. A UTF-8 byte-order mark alone
                ' makes them differ by three, and an empty file gives -1 for both and returns "".
                Dim sizeFile As Integer = System.IO.File.ReadAllBytes(fileName).Length - 1
                Dim sizeFileUtf8 As Integer = System.IO.File.ReadAllText(fileName, System.Text.Encoding.UTF8).Length - 1

                If sizeFile = sizeFileUtf8 Then
                    encoding = "Default"
                    Return System.IO.File.ReadAllText(fileName, System.Text.Encoding.Default)
                Else
                    ' The UTF-8 reading is written back through the encoding overload of
                    ' WriteFile, which puts a three-byte byte-order mark first. The byte and
                    ' character counts of that copy are then compared with the original's.
                    WriteFile(fileName & ".u.bak", System.IO.File.ReadAllText(fileName, System.Text.Encoding.UTF8), System.Text.Encoding.UTF8, False)
                    Dim sizeFileU8Backup As Integer = System.IO.File.ReadAllText(fileName & ".u.bak", System.Text.Encoding.UTF8).Length - 1
                    Dim sizeFileBackup As Integer = System.IO.File.ReadAllBytes(fileName & ".u.bak").Length - 1
                    FileDelete(fileName & ".u.bak")
                    'воть этот случай не сработает: когда писать файл будет System.Text.Encoding.UTF8, 
                    'а читать его System.Text.Encoding.UTF16
                    If sizeFileU8Backup = sizeFileUtf8 OrElse sizeFileU8Backup = sizeFileUtf8 + 3 Then
                        ' Example: a 12-byte UTF-8 file without a mark, holding two 2-byte
                        ' characters, decodes to 10 characters, so sizeFile is 11 and sizeFileUtf8
                        ' is 9. The copy holds the same 12 bytes plus the 3-byte mark, so
                        ' sizeFileBackup is 14, which is sizeFile + 3. sizeFileU8Backup is 9, so
                        ' the file is read as UTF-8.
                        If sizeFile = sizeFileBackup OrElse sizeFileBackup = sizeFile + 3 Then
                            encoding = "UTF8"
                            Return System.IO.File.ReadAllText(fileName, System.Text.Encoding.UTF8)
                        End If
                    End If
                    ' Every case that fails the round-trip tests is read with the default code
                    ' page and labelled "Default".
                    encoding = "Default"
                    Return System.IO.File.ReadAllText(fileName, System.Text.Encoding.Default)
                End If

            Catch ex As Exception
                errorString = ErrorDetails(ex)
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Reads the whole file with the given encoding and no guessing. Returns "" for Nothing or
        ''' a missing file. Any read failure throws a new Exception whose message is the full text
        ''' of the original, stack trace included. A byte-order mark at the start of the file takes
        ''' precedence over encoding, because this StreamReader constructor detects marks.
        ''' </summary>
        Public Shared Function FileToString(ByVal fileName As String, _
                            ByVal encoding As System.Text.Encoding) As String
            If fileName Is Nothing OrElse System.IO.File.Exists(fileName) = False Then Return ""
            Dim fileStream As System.IO.StreamReader = Nothing

            Try
                fileStream = New System.IO.StreamReader(fileName, encoding)
                Return fileStream.ReadToEnd()
            Catch ex As Exception
                FileToString = Nothing
                Throw New Exception(ex.ToString)
            Finally
                If fileStream IsNot Nothing Then
                    ' Closing in Finally releases the file on both the return path and the throw
                    ' path.
                    fileStream.Close()
                    fileStream = Nothing
                End If
            End Try
        End Function

        Public Shared Function CompareFiles(ByVal fileName1 As String, ByVal fileName2 As String, _
                    Optional ByRef encoding As String = "") As Boolean

            ' A missing file on either side gives False rather than an exception, the same answer
            ' as for two different files.
            If System.IO.File.Exists(fileName1) = False OrElse System.IO.File.Exists(fileName2) = False Then Return False
            Try
                ' Both files go through the guessing overload, so decoded text is compared: the
                ' same text stored in UTF-8 and in the default code page compares equal. encoding
                ' ends up holding the guess for the second file. A failed read throws.
                Dim readError As String = ""
                Dim str1 As String = FileToString(fileName1, readError, encoding)
                Dim str2 As String = FileToString(fileName2, readError, encoding)
                If readError <> "" Then Throw New Exception(readError)
                ' The texts are compared with the VB = operator, so whether case counts depends on
                ' the Option Compare setting in force for this file.
                If str1 = str2 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' The rethrow puts the whole original exception text, including any read error
                ' message, into the new message.
                Throw New Exception(ex.ToString)
            End Try
        End Function


        ''' <summary>
        ''' Reads like the encoding overload of FileToString, but Nothing or a missing file returns
        ''' Nothing instead of an empty builder, and read failures arrive wrapped twice.
        ''' </summary>
        Public Shared Function FileToStringBuilder(ByVal fileName As String, _
                                                         ByVal encoding As System.Text.Encoding) As System.Text.StringBuilder
            If fileName Is Nothing OrElse System.IO.File.Exists(fileName) = False Then Return Nothing
            Try
                Return New System.Text.StringBuilder(FileToString(fileName, encoding))
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function

#End Region

#Region "StreamToString"
        ''' <summary>
        ''' Считываю файл целиком и помещаю его в буфер  - для тестовых файлов
        ''' </summary>
        ''' <param name="fileStream">Полное имя файла</param>
        ''' <returns>одна строка</returns>
        Public Shared Function StreamUtfToString(ByVal fileStream As System.IO.StreamReader) As String
            ' Returns the rest of the reader's text whether or not the scan below finds anything.
            ' When a byte equals 208 or 209, a debug line is written and the reader is closed
            ' before returning; otherwise the reader is left open for the caller.
            Dim buff As String 'Буфер файла
            ' The bytes scanned are the UTF-8 form of the text the reader has already decoded, not
            ' the file's raw bytes, so the outcome depends on the text rather than on the reader's
            ' encoding.
            Dim encoding As New System.Text.UTF8Encoding
            Dim utf8Bytes() As Byte
            Dim i As Integer
            Try
                buff = fileStream.ReadToEnd
                utf8Bytes = encoding.GetBytes(buff)
                For i = 0 To utf8Bytes.GetUpperBound(0)
                    If utf8Bytes(i) = 208 Or utf8Bytes(i) = 209 Then
                        System.Diagnostics.Debug.WriteLine("UTF8 файл")
                        fileStream.Close()
                        Return buff
                    End If
                Next
            Catch ex As Exception
                ' fileStream.ToString gives the reader's type name, not a file path, so the
                ' message does not identify the file.
                Throw New Exception("Ошибка в StreamUtfToString (Считываю файл целиком и помещаю его в буфер  - для тестовых файлов)" & vbCrLf & _
                                  "данные в момент ошибки" & vbCrLf & _
                                  "fileStream(Полное имя файла) = " & fileStream.ToString & vbCrLf & _
                                  vbCrLf & vbCrLf & ErrorDetails(ex))

            End Try
            Return buff
        End Function
        ''' <summary>
        ''' Считываю файл целиком и помещаю его в буфер  - для тестовых файлов
        ''' </summary>
        ''' <param name="fileStream">Полное имя файла</param>
        ''' <returns>одна строка</returns>
        Public Shared Function StreamWinToString(ByVal fileStream As System.IO.StreamReader) As String
            ' Returns the text from the reader's current position to the end, decoded with the
            ' reader's own encoding. The reader stays open and is the caller's to close.
            Try
                Return fileStream.ReadToEnd
            Catch ex As Exception
                Throw New Exception("Ошибка в StreamWinToString (Считываю файл целиком и помещаю его в буфер  - для тестовых файлов)" & vbCrLf & _
                                  "данные в момент ошибки" & vbCrLf & _
                                  "fileStream(Полное имя файла) = " & fileStream.ToString & vbCrLf & _
                                  vbCrLf & vbCrLf & ErrorDetails(ex))
            End Try
        End Function

#End Region

#Region "ReplaceSrtingInFile"

        ''' <summary>
        ''' Replaces every occurrence of search with replace in the file and writes the result back
        ''' to the same path, reading and writing through the Streams helper with Encode.DEFAULT and
        ''' code page 0. A Nothing or empty name, or a missing file, does nothing. An empty or
        ''' Nothing search makes the Replace call throw, which ends in the wrapping exception.
        ''' </summary>
        Public Shared Sub ReplaceInFile(ByVal fileName As String, _
                                  ByVal search As String, _
                                  ByVal replace As String)

            If fileName Is Nothing OrElse fileName = "" Then
                Exit Sub
            End If
            If System.IO.File.Exists(fileName) = False Then Exit Sub
            Dim currentStreams As New SysaLix.Common.IO.Streams
            Try
                ' Read and write happen in one expression, so the whole file is held in memory and
                ' rewritten even when search does not occur.
                currentStreams.StringBuilderToFile(currentStreams.FileToStrBuilder(fileName, SysaLix.Common.Coding.Encode.DEFAULT, CType(0, SysaLix.Common.Coding.CodePage)).Replace(search, replace), fileName, SysaLix.Common.Coding.Encode.DEFAULT, CType(0, SysaLix.Common.Coding.CodePage))
                Exit Sub
            Catch ex As Exception
                Throw New Exception("Ошибка в FilesAndDir.ReplaceInFile (Заменть в файле одну строку на другую)" & vbCrLf & _
                                   "данные в момент ошибки" & vbCrLf & _
                                   "fileName( Полный путь файла ) = " & fileName.ToString & vbCrLf & _
                                   "search( Что ищем ) = " & search.ToString & vbCrLf & _
                                   "replace( На что меняем ) = " & replace.ToString & vbCrLf & _
                                   vbCrLf & ErrorDetails(ex))
            Finally
                currentStreams = Nothing
            End Try
        End Sub

        Public Shared Function SearchInFile(ByVal fileName As String, _
                                  ByVal search As String) As Boolean
            Dim currentRegExp As New SysaLix.Common.RegexExp.FindReplace
            Try
                ' Reads with the encoding guess, so a missing file gives empty text; a failed read
                ' throws. The result is False when the first match is empty.
                Dim readError As String = ""
                currentRegExp.TextToParse = FileToString(fileName, readError)
                If readError <> "" Then Throw New Exception(readError)
                ' search goes to GetOneMatchByNumber unchanged, with the First selector and the
                ' CMSWC option. A failure there is wrapped with the file name and search text.
                If currentRegExp.GetOneMatchByNumber(search, SysaLix.Common.RegexExp.FindReplace.numberMatch.First, RegexExp.FindReplace.regexExpOptions.CMSWC) <> "" Then
                    Return True
                End If
            Catch ex As Exception
                Throw New Exception("Ошибка в FilesAndDir.SearchInFile (Поиск в файле строки)" & vbCrLf & _
                                  "данные в момент ошибки" & vbCrLf & _
                                  "fileName( Полное имя файла ) = " & fileName.ToString & vbCrLf & _
                                  "search( Что ищем в файле ) = " & search.ToString & vbCrLf & _
                                  vbCrLf & vbCrLf & ErrorDetails(ex))
            Finally
                currentRegExp = Nothing
            End Try
        End Function
#End Region

#Region "WriteFile"

        ''' <summary>
        ''' Записываем переданное содержимое в файл. 
        ''' 1. Берём следующий свободный номер файла. 
        ''' 2 ...Открываем файл 
        ''' ...Если файл существует , то сбрасываем в нем все аттрибуты. 
        ''' 3 ...Записываем в файл 
        ''' 4... Закрываем файл.
        ''' </summary>    
        ''' <param name="fileName">Имя создаваемого файла.</param> 
        ''' <returns>True in success, flase on error.</returns>
        Public Shared Function WriteFile(ByVal fileName As String, _
                 ByVal contents As String, _
                 Optional ByRef errorBuffer As String = "") As Boolean

            ' Writes contents to fileName through the VB runtime file functions, replacing any
            ' existing file. Nothing or empty contents returns False and leaves the file alone, so
            ' this cannot empty a file.
            If fileName Is Nothing OrElse contents Is Nothing OrElse contents = "" Then Return False

            '1. Берём следующий свободный номер файла. 
            Dim fileNumber As Short = FreeFile()

            '2 ...Открываем файл 
            '...Если файл существует , то сбрасываем в нем все аттрибуты. 

            If System.IO.File.Exists(fileName) Then
                ' Clearing attributes lets Output mode reopen a read-only file for rewriting. This
                ' step, the file-number request and the folder creation run before the Try, so
                ' their failures reach the caller as exceptions, not as False.
                System.IO.File.SetAttributes(fileName, System.IO.FileAttributes.Normal)
            End If
            ' CreateDir's result is ignored. For "C:\x.txt" the folder text "C:\" is short enough
            ' to give False, which does no harm because the root exists. For a bare name such as
            ' "x.txt" the folder text is empty, which also gives False, and the file is written in
            ' the current directory.
            CreateDir(System.IO.Path.GetDirectoryName(fileName))

            Try
                ' PrintLine adds one line break after the text, so trailing breaks are trimmed
                ' first: all trailing LFs, then all trailing CRs. "a" CRLF becomes "a" and is
                ' written as "a" CRLF, so a single final break is not doubled. "a" CRLF CRLF trims
                ' only to "a" CRLF and is written with two breaks.
                FileOpen(fileNumber, fileName, OpenMode.Output)
                '3 ...Записываем в файл 
                PrintLine(fileNumber, contents.TrimEnd(ControlChars.Lf).TrimEnd(ControlChars.Cr))
                FileClose(fileNumber)
                Return True
            Catch ex As Exception
                WriteFile = False
                errorBuffer = ErrorDetails(ex)
                ' On failure the error is returned through errorBuffer and also passed to the
                ' Logger wrapper's ShowError. The Finally then closes the file number whether or
                ' not the open succeeded.
                SysaLix.Common.Logger.Wrapper.ShowError(errorBuffer, Constants.MessageType.Errors, False, False, False)
            Finally
                '4... Закрываем файл.
                FileClose(fileNumber)
            End Try
        End Function
        ''' <summary>
        ''' Writes contents exactly, with no trimming or added break, using the given encoding. With
        ''' isAppend False the file is replaced; with True the text is added at its end. Nothing or
        ''' empty contents returns False without writing. Attribute clearing and folder creation run
        ''' before the Try, so failures there throw, while errors inside the Try return False with
        ''' ErrorDetails text in errorBuffer.
        ''' </summary>
        Public Shared Function WriteFile(ByVal fileName As String, _
                 ByVal contents As String, ByVal encoding As System.Text.Encoding, _
                 Optional ByVal isAppend As Boolean = False, _
                 Optional ByRef errorBuffer As String = "") As Boolean
            If fileName Is Nothing OrElse contents Is Nothing OrElse contents = "" Then Return False
            '1. Берём следующий свободный номер файла. 
            Dim fileNumber As Short = FreeFile()

            '2 ...Открываем файл 
            '...Если файл существует , то сбрасываем в нем все аттрибуты. 

            If System.IO.File.Exists(fileName) Then
                System.IO.File.SetAttributes(fileName, System.IO.FileAttributes.Normal)
            End If
            CreateDir(System.IO.Path.GetDirectoryName(fileName))
            Dim writer As System.IO.StreamWriter
            Try
                ' StreamWriter writes the encoding's byte-order mark only at the start of a
                ' stream. With Encoding.UTF8 a new or replaced file gets the three-byte mark that
                ' FileToString's +3 checks expect, while appending to a non-empty file adds none.
                writer = New System.IO.StreamWriter(fileName, isAppend, encoding)
                writer.Write(contents)
                writer.Close()
                Return True
            Catch ex As Exception
                errorBuffer = ErrorDetails(ex)
                Return False
            Finally
                ' writer is Nothing only when the constructor failed. After the success path,
                ' repeating Close has no further effect.
                If writer IsNot Nothing Then writer.Close()
            End Try
        End Function

#End Region

#Region "WriteEncodedFile"

        ''' <summary>
        ''' Записываем переданное содержимое в файл в заданной кодировке. 
        ''' 1. Открываем файл в кодировке encoding 
        ''' 2 ...Записываем в файл 
        ''' 3... Закрываем файл.
        ''' </summary>    
        ''' <param name="fileName">Имя создаваемого файла.</param> 
        ''' <returns>True in success, flase on error.</returns>
        Public Shared Function WriteEncodedFile(ByVal fileName As String, _
            ByVal contents As String, _
            ByVal encoding As System.Text.Encoding, _
            Optional ByVal isAppend As Boolean = False, _
            Optional ByRef errorBuffer As String = "") As Boolean

            ' Nothing or empty contents returns False without touching the file, so this cannot
            ' empty a file.
            If fileName Is Nothing OrElse contents Is Nothing OrElse contents = "" Then Return False
            Dim fileWrt As System.IO.StreamWriter = Nothing
            Try
                ' isAppend False replaces the file. The folder is not created, so a missing folder
                ' ends in False.
                fileWrt = New StreamWriter(fileName, isAppend, encoding)
                ' The text can sit in the writer's buffer until the Finally flushes and closes it,
                ' so True is chosen before all of it is on disk. An error during that flush leaves
                ' the method as an exception rather than as False.
                fileWrt.Write(contents)
                Return True
            Catch ex As Exception
                Dim currentProcedure As String = MethodBase.GetCurrentMethod.Name
                ' The message repeats the whole contents and the incoming errorBuffer, so its
                ' length grows with the text being written.
                errorBuffer = Strings.ErrorIn & currentProcedure & " " & Strings.TTWriteFile & vbCrLf & _
                                         Strings.ErrorDetails & "fileName = " & fileName.ToString + _
                                                        vbCrLf & "contents = " & contents.ToString + _
                                                        vbCrLf & "encoding = " & encoding.ToString + _
                                                        vbCrLf & "isAppend = " & isAppend.ToString + _
                                                        vbCrLf & "errorBuffer = " & errorBuffer.ToString + _
                                                        vbCrLf + ErrorDetails(ex)
                Return False
            Finally
                If fileWrt IsNot Nothing Then

                    fileWrt.Flush()
                    fileWrt.Close()
                    fileWrt = Nothing
                End If
            End Try
        End Function
#End Region

#Region "ReadFileStream"

        ''' <summary>
        ''' Returns the whole stream from its start as text, line by line, each line followed by
        ''' Environment.NewLine. CR, LF and CRLF breaks all become the platform break, and text
        ''' without a final break gains one. An empty stream returns Nothing, not "". Closing the
        ''' reader in Finally also closes the FileStream passed in, so the caller cannot use it
        ''' afterwards.
        ''' </summary>
        Public Shared Function ReadFileStream(ByVal fileStream As FileStream) As String
            Dim s As String = Nothing
            Dim ps As New StreamReader(fileStream)
            Try
                ' The base stream is rewound before the reader buffers anything, so reading starts
                ' at byte 0 wherever the caller left it. A stream that cannot seek throws here and
                ' ends in the wrapping exception.
                ps.BaseStream.Seek(0, SeekOrigin.Begin)
                While ps.Peek > -1
                    s &= ps.ReadLine & Environment.NewLine
                End While
                Return s
            Catch ex As Exception
                Throw New Exception("Ошибка в ReadFile (Открывает переданный файли возввращает его содержимое  как строку.)" & vbCrLf & _
                                  "данные в момент ошибки" & vbCrLf & _
                                  "File(Полный путь файла) = " & fileStream.ToString & vbCrLf & _
                                  vbCrLf & vbCrLf & ErrorDetails(ex))
            Finally
                ps.Close()
            End Try
        End Function

#End Region

#Region "AppendToFile"
        ''' <summary>
        ''' Adds the specified text to the end of the given file.
        ''' </summary>
        ''' <param name="fileName">The filename to write to.</param>
        ''' <param name="textToAppend">The text to append to the file.</param>
        Public Shared Function AppendToFile(ByVal fileName As String, _
                                  ByVal textToAppend As String) As Boolean
            ' File.AppendText creates a missing file and adds UTF-8 text without converting the
            ' existing contents; the folder must already exist. Any failure becomes a
            ' SystemException carrying only the original message.
            Try
                Using sw As TextWriter = File.AppendText(fileName)
                    With sw
                        .Write(textToAppend)
                        .Flush()
                        .Close()
                    End With
                End Using
                Return True
            Catch ex As Exception
                Throw New SystemException("Error in  AppenToFile" & vbCrLf & _
                            "Please verify that the filename is correct, and that you have read permissions for the desired directory." & vbCrLf & vbCrLf & _
                            "Exception: " & ex.Message)
            End Try
        End Function
        Public Shared Sub AppendTextToFile1(ByVal fileName As String, _
                          ByVal textToAppend As String)

            ' Nothing or empty text returns at once, without waiting or touching the file.
            If textToAppend Is Nothing OrElse textToAppend.Length = 0 Then Exit Sub
            Dim buffer As String
            Try
                Dim counter As Integer = 0
                ' Waits for write access with up to seven 100 ms pauses, about 700 ms, then
                ' continues whether or not access was granted. True asks for the write check. A
                ' missing file never passes the check, so it always waits the full time before
                ' being created.
                Do
                    If FilesAndDir.GetStatusFile(fileName, True) Then Exit Do
                    Threading.Thread.Sleep(100)
                    counter += 1
                    If counter > 6 Then Exit Do
                Loop
                ' The whole file is read with the encoding guess and rewritten through the first
                ' WriteFile. The result is in the default code page and ends with one line break,
                ' whatever the original encoding was. A failed read throws and leaves the file as
                ' it was.
                Dim readError As String = ""
                buffer = FilesAndDir.FileToString(fileName, readError)
                If readError <> "" Then Throw New Exception(readError)
                ' The whole file is read and rewritten on every call, so the cost grows with the
                ' file size, unlike AppendToFile, which only adds bytes. A False from WriteFile is
                ' not turned into an exception, so a failed write is reported only through
                ' WriteFile's logger call.
                FilesAndDir.WriteFile(fileName, buffer & textToAppend)
            Catch ex As Exception
                Throw New Exception("Ошибка в FilesAndDir.AppendTextToFile (добавляем текст к файлу)" & vbCrLf & _
                     "данные в момент ошибки" & vbCrLf & _
                     "fileName(Полный путь файла для добавления информациик нему.) = " & fileName.ToString & vbCrLf & _
                     "textToAppend(String to append to the file)" & vbCrLf & _
                     vbCrLf & vbCrLf & ErrorDetails(ex))
            End Try
        End Sub

#End Region

#Region "MoveFile"
        ''' <summary>
        ''' Move an existing file to another location.
        ''' </summary>
        ''' <param name="sourceFileName">SourceFile to move.</param>
        ''' <param name="destinationFileName">Location to move it to.  Must be a fully qualified path.</param>
        Public Shared Function MoveFile(ByVal sourceFileName As String, _
                             ByVal destinationFileName As String) As Boolean
            ' The destination folder is created and any destination file deleted before the source
            ' is checked. So when sourceFileName is missing, an existing destination file is still
            ' removed and the result is False. A destination given as a bare name has an empty
            ' folder part, which CreateDirectory rejects, ending in the wrapping exception.
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(destinationFileName))
                ' FileDelete's result is ignored. If the old destination could not be removed,
                ' Move fails because the target exists, and that failure is wrapped below.
                FilesAndDir.FileDelete(destinationFileName)
                If System.IO.File.Exists(sourceFileName) Then
                    System.IO.File.Move(sourceFileName, destinationFileName)
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw New Exception("Ошибка в MoveFile (Move an existing file to another location)" & vbCrLf & _
                   "данные в момент ошибки" & vbCrLf & _
                   "sourceFileName(SourceFile to move.) = " & sourceFileName.ToString & vbCrLf & _
                   "destFileName( Location to move it to.  Must be a fully qualified path.) = " & destinationFileName.ToString & vbCrLf & _
                   vbCrLf & vbCrLf & ErrorDetails(ex))
            End Try
        End Function
        ''' <summary>
        '''  Перемещает файл. Если источник out, то 
        '''  1. блокирует его от перезаписи
        '''  2. перемещает в папку назначения
        '''  3. Если не удалось удалить перемещаемый файл, то, также удаляется одноимённый файл в папке назначения
        '''  4. Закрывает поток
        '''  Move an existing file to another location with lock
        ''' </summary>
        ''' <param name="sourceFileName">SourceFile to move.</param>
        ''' <param name="destinationFileName">Location to move it to.  Must be a fully qualified path.</param>
        Public Shared Function MoveFileWithLock(ByVal sourceFileName As String, _
                                    ByVal destinationFileName As String) As Boolean
            Dim chkStream As System.IO.FileStream = Nothing
            Try
                ' The source is held open for read and write during the copy, with this
                ' constructor's read-only sharing, so other handles can read it but not write it
                ' meanwhile. A file already open for writing elsewhere makes this open fail, and
                ' the result is False.
                chkStream = New System.IO.FileStream(sourceFileName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
                ' WriteStreamToFile returns "" on success and error text otherwise. It does not
                ' create the destination folder, so a missing folder makes it throw, which the
                ' bare Catch turns into False. An early return still closes chkStream in Finally.
                If WriteStreamToFile(chkStream, destinationFileName) <> "" Then Return False
                ' The stream is closed before FileDelete because the file cannot be deleted while
                ' this handle is open.
                chkStream.Close()
                ' If the source cannot be deleted, the copy is removed again, so the file stays
                ' only at the source, and the result is False. Any exception returns False.
                If FilesAndDir.FileDelete(sourceFileName) = False Then
                    FilesAndDir.FileDelete(destinationFileName)
                    Return False
                End If
                Return True
            Catch
                Return False
            Finally
                If chkStream IsNot Nothing Then chkStream.Close()
            End Try
        End Function

        ''' <summary>
        ''' Moves each file at the top level of sourceFolder into destinationFolder under the same
        ''' name through MoveFile, replacing files already there; subfolders are not touched.
        ''' MoveFile's False results are ignored. The first MoveFile exception stops the loop,
        ''' leaves earlier files moved and is wrapped again.
        ''' </summary>
        Public Shared Function MoveAllFilesToBackup(ByVal sourceFolder As String, _
                                ByVal destinationFolder As String) As Boolean
            ' A Short index cannot count past 32767, so a folder with more files than that ends in
            ' an overflow exception.
            Dim curIndex As Short
            Dim arrFiles() As String
            Try
                arrFiles = System.IO.Directory.GetFiles(sourceFolder)
                For curIndex = 0 To UBound(arrFiles)
                    ' The existence check skips files removed between listing and moving.
                    If System.IO.File.Exists(arrFiles(curIndex)) Then
                        MoveFile(arrFiles(curIndex), destinationFolder & System.IO.Path.DirectorySeparatorChar & System.IO.Path.GetFileName(arrFiles(curIndex)))
                    End If
                Next
                Return True
            Catch ex As Exception
                Throw New Exception(ErrorDetails(ex))
            Finally
            End Try
        End Function

#End Region

#Region "CopyFile"
        ''' <summary>
        ''' Copies the contents of one file to another.
        ''' </summary>
        ''' <param name="sourceFileName">Name of the file to copy.</param>
        ''' <param name="destinationFileName">Name of the file to copy to.</param>
        ''' <returns>True on success, false on failure.</returns>
        ''' <remarks>Overwrites the target file if it already exists.</remarks>
        Public Shared Function CopyFile(ByRef sourceFileName As String, _
                         ByVal destinationFileName As String, _
                         Optional ByVal overwrite As Boolean = False) As Boolean

            ' Returns False for Nothing names, an empty destination or a missing source. Returns
            ' True without copying when both names are the same string; the same file spelled
            ' differently is not caught. A bare file name as destination has an empty folder part,
            ' which makes the CreateDirectory step throw.
            If sourceFileName Is Nothing OrElse destinationFileName Is Nothing OrElse Not System.IO.File.Exists(sourceFileName) OrElse destinationFileName = "" Then Return False
            If destinationFileName = sourceFileName Then Return True
            Try
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(destinationFileName))

                ' A backup left by an earlier call is removed first, since Move refuses an
                ' existing target name.
                If System.IO.File.Exists(destinationFileName & ".bak") Then
                    System.IO.File.Delete(destinationFileName & ".bak")
                End If
                ' An existing destination is moved aside to destinationFileName plus ".bak" before
                ' copying. Copy therefore never finds an existing target, and overwrite does not
                ' change the outcome. If the copy then fails, the old contents stay under the .bak
                ' name and are not restored.
                If System.IO.File.Exists(destinationFileName) = True Then
                    System.IO.File.Move(destinationFileName, destinationFileName & ".bak")
                End If
                System.IO.File.Copy(sourceFileName, destinationFileName, overwrite)
                ' File.Delete does nothing for a missing file, so this line also runs without
                ' error when no backup was made.
                System.IO.File.Delete(destinationFileName & ".bak")
                Return True
            Catch ex As Exception
                Throw New Exception("Error in FilesAndDir.CopyFile " & vbCrLf & _
                       "details :" + vbCrLf + _
                       "sourceFileName = " & sourceFileName.ToString & vbCrLf & _
                       "destFileName = " & destinationFileName.ToString & vbCrLf & _
                       "overwrite = " & overwrite.ToString & vbCrLf + ErrorDetails(ex))
            End Try

        End Function

#End Region

#Region "GetTemplatePath"

        ''' <summary>
        ''' Reads the TemplatePath value under HKEY_LOCAL_MACHINE\SOFTWARE\subKey, opened read-only.
        ''' A missing subkey makes OpenSubKey return Nothing, and the next call then fails with a
        ''' NullReferenceException that is not caught here. A missing value gives Nothing.
        ''' </summary>
        Public Shared Function GetTemplatePath(ByVal subKey As String) As String
            Dim hklm As Microsoft.Win32.RegistryKey
            hklm = Microsoft.Win32.Registry.LocalMachine
            Dim Soft As Microsoft.Win32.RegistryKey
            Soft = hklm.OpenSubKey("SOFTWARE")

            Dim TemplateDir As Microsoft.Win32.RegistryKey
            TemplateDir = Soft.OpenSubKey(subKey)
            GetTemplatePath = TemplateDir.GetValue("TemplatePath")
            TemplateDir.Close()
            Soft.Close()

        End Function

#End Region

#Region "GetEnvironmentInfo"
        ''' <summary>
        ''' Returns the value of the process environment variable named key, matched with the VB =
        ''' operator, or "" when absent. allEnvironment collects a "name = value" line per variable
        ''' only when the caller passes a non-empty string, whose text stays in front; with the
        ''' default "" nothing is collected.
        ''' </summary>
        Public Shared Function GetEnvironmentInfo(ByVal key As String, _
                           Optional ByRef allEnvironment As String = "") As String
            Dim de As DictionaryEntry
            Dim divars As IDictionary
            Dim tmpAppDataPath As String = ""
            divars = Environment.GetEnvironmentVariables
            Dim tmpPathUser As String = ""
            For Each de In divars
                If de.Key = key Then
                    tmpAppDataPath = de.Value
                End If

                If de.Key = "USERPROFILE" Then
                    tmpPathUser = de.Value
                End If
                If allEnvironment <> "" Then
                    allEnvironment &= de.Key & " = " & de.Value & vbCrLf
                End If
            Next
            If key = EnvironmentVars.GetName(GetType(EnvironmentVars), EnvironmentVars.APPDATA) And tmpAppDataPath = "" Then
                Return tmpPathUser & "\Application Data"
            Else
                Return tmpAppDataPath
            End If
        End Function
#End Region

#Region "GetCurrentCultureInfo"
        ''' <summary>
        ''' Возвращает текущие настройки для чисел
        ''' </summary>
        Public Shared Function GetCurrentCultureInfo(ByVal Info As String) As String
            ' Only "CurrencyDecimalSeparator" is recognised; any other name returns "". The value
            ' follows the current thread's culture, for example "," for a culture that writes
            ' amounts with a decimal comma.
            Dim Culture As System.Globalization.CultureInfo
            Culture = System.Globalization.CultureInfo.CurrentCulture
            Select Case Info
                Case "CurrencyDecimalSeparator"
                    GetCurrentCultureInfo = Culture.NumberFormat.CurrencyDecimalSeparator
                Case Else
                    GetCurrentCultureInfo = ""
            End Select
        End Function

#End Region

#Region "GetFileSize"

        ''' <summary>
        ''' Returns the size in bytes. Nothing or a missing file gives 0, which callers cannot tell
        ''' apart from an empty file.
        ''' </summary>
        Public Shared Function GetFileSize(ByVal fileName As String) As Long
            If fileName Is Nothing OrElse System.IO.File.Exists(fileName) = False Then Return 0

            Try
                Dim aFi As New FileInfo(fileName)
                Return aFi.Length
            Catch ex As Exception
                Throw New Exception("Ошибка в FilesAndDir.GetFileSize (Возвращаем размер файла)" & vbCrLf & _
                       "данные в момент ошибки" & vbCrLf & _
                       "FileName(Полный путь файла) = " & fileName.ToString() & vbCrLf + _
                       ErrorDetails(ex))
            End Try
        End Function

#End Region

#Region "DeleteOldfiles"
        ''' <summary>
        ''' Keeps numberKeep files matching pattern at the top level of path and deletes the rest.
        ''' The names that sort first are deleted, so this removes the oldest files only when names
        ''' sort by age, as timestamped names do. Example: five matches with numberKeep 2 give an
        ''' upper bound of 4, so indexes 0 to 2 are deleted and the last two kept. numberKeep 0
        ''' deletes every match. On failure the ByRef path is overwritten with the error text and
        ''' the result is False.
        ''' </summary>
        Public Shared Function DeleteOldFiles(ByRef path As String, ByVal pattern As String, ByVal numberKeep As Short) As Boolean
            Try
                Dim arrFile() As String
                Dim currentIndex As Short
                arrFile = System.IO.Directory.GetFiles(path, pattern)
                If arrFile.GetUpperBound(0) + 1 > numberKeep Then
                    ' Array.Sort uses the default culture-aware string comparison, which can order
                    ' names differently from a plain ordinal sort.
                    Array.Sort(arrFile)
                    If arrFile.GetUpperBound(0) - numberKeep >= 0 Then
                        For currentIndex = 0 To arrFile.GetUpperBound(0) - numberKeep
                            ' FileDelete failures are ignored, so the result can be True with some
                            ' old files still present.
                            FileDelete(arrFile(currentIndex))
                        Next
                    End If
                End If
                Return True
            Catch ex As Exception
                path = ErrorDetails(ex)
                Return False
            Finally
            End Try
        End Function

#End Region

#Region "GetFilesListRecursion"
        ''' <summary>
        ''' Appends to arrList the full paths of files in dirPath that match pattern and, with
        ''' TrueRecursion, does the same in every subfolder at any depth; subfolders are entered
        ''' whatever their names. A dirPath that is itself a file is added as is. arrList must
        ''' already exist and is never cleared, so repeated calls accumulate. A missing folder
        ''' returns False with ErrorDetails text appended to errorString.
        ''' </summary>
        Public Shared Function GetFilesListRecursion(ByVal dirPath As String, _
                                      ByRef arrList As ArrayList, _
                                      Optional ByVal isRecursion As IsRecursion = IsRecursion.TrueRecursion, _
                                      Optional ByVal pattern As String = "*.*", _
                                      Optional ByRef errorString As String = "") As Boolean

            If System.IO.File.Exists(dirPath) = True Then
                arrList.Add(dirPath)
                Return True
            End If
            Try
                Dim currentIndex As Short
                Dim arrDirs() As String
                Dim arrFiles() As String
                arrFiles = System.IO.Directory.GetFiles(dirPath, pattern)
                For currentIndex = 0 To arrFiles.GetUpperBound(0)
                    arrList.Add(arrFiles(currentIndex))
                Next
                If isRecursion = IsRecursion.FalseRecursion Then Return True
                If Not System.IO.Directory.Exists(dirPath) Then Exit Function
                arrDirs = System.IO.Directory.GetDirectories(dirPath)
                Dim currentDir As String
                For Each currentDir In arrDirs
                    ' Results of the recursive calls are ignored. A subfolder that cannot be read
                    ' adds its text to errorString, but this level still returns True, so callers
                    ' must check errorString as well.
                    GetFilesListRecursion(currentDir, arrList, FilesAndDir.IsRecursion.TrueRecursion, pattern, errorString)
                Next
                Return True
            Catch ex As Exception
                errorString &= ErrorDetails(ex)
                Return False
            Finally

            End Try
        End Function

#End Region

#Region "GetFilesListByFilter"
        ''' <summary>
        ''' Works like GetFilesListRecursion, but filter lists extensions separated by single
        ''' spaces, each turned into the pattern "*" plus the extension: ".txt .log" searches
        ''' "*.txt" and then "*.log". Only paths containing mask, a case-sensitive substring of the
        ''' full path, are added; the default "" admits all. With isFullPathOrName False only file
        ''' names are added, so equal names from different folders cannot be told apart.
        ''' </summary>
        Public Shared Function GetFilesListByFilter(ByVal pathName As String, _
                                      ByRef arrList As ArrayList, _
                                      Optional ByVal isRecursion As IsRecursion = IsRecursion.TrueRecursion, _
                                      Optional ByVal filter As String = ".*", _
                                      Optional ByRef errorString As String = "", _
                                      Optional ByRef mask As String = "", _
                                      Optional ByVal isFullPathOrName As Boolean = True) As Boolean
            If System.IO.File.Exists(pathName) = True Then
                arrList.Add(pathName)
                Return True
            End If
            Try
                Dim currentIndex As Short
                ' Two spaces in a row give an empty entry whose pattern "*" matches every file. A
                ' file matched by two entries is added twice: with ".htm .html", page.html matches
                ' both, because a three-letter extension pattern also matches longer extensions.
                Dim arr() As String = filter.Split(CChar(" "))
                ' ext is a Byte, so a filter with more than 255 entries overflows the counter.
                Dim ext As Byte
                Dim arrDirs() As String
                Dim arrFiles() As String
                For ext = 0 To arr.Length - 1
                    arrFiles = System.IO.Directory.GetFiles(pathName, "*" & arr(ext))
                    For currentIndex = 0 To arrFiles.GetUpperBound(0)
                        If arrFiles(currentIndex).IndexOf(mask) >= 0 Then
                            If isFullPathOrName Then
                                arrList.Add(arrFiles(currentIndex))
                            Else
                                arrList.Add(System.IO.Path.GetFileName(arrFiles(currentIndex)))
                            End If
                        End If
                    Next
                Next
                If isRecursion = IsRecursion.FalseRecursion Then Return True
                If Not System.IO.Directory.Exists(pathName) Then Exit Function
                arrDirs = System.IO.Directory.GetDirectories(pathName)

                Dim currentDir As String
                For Each currentDir In arrDirs
                    FilesAndDir.GetFilesListByFilter(currentDir, arrList, FilesAndDir.IsRecursion.TrueRecursion, filter, errorString, mask, isFullPathOrName)
                Next
                Return True
            Catch ex As Exception
                errorString &= "GetFilesListByFilter: " & ErrorDetails(ex)
                Return False
            Finally

            End Try
        End Function
#End Region

#Region "GetFoldersListRecursion"
        ''' <summary>
        ''' Appends the full paths of subfolders of dirPath whose names match pattern and, with
        ''' TrueRecursion, repeats this in every subfolder, entering non-matching folders too. With
        ''' pattern "bin", both dirPath\bin and dirPath\x\y\bin are found. dirPath itself is never
        ''' added. A missing dirPath returns False with text appended to errorString, and subfolder
        ''' failures only add to errorString.
        ''' </summary>
        Public Shared Function GetFoldersListRecursion(ByVal dirPath As String, _
                                      ByRef arrList As ArrayList, _
                                      Optional ByVal isRecursion As IsRecursion = IsRecursion.TrueRecursion, _
                                      Optional ByVal pattern As String = "*", _
                                      Optional ByRef errorString As String = "") As Boolean

            Try
                Dim currentIndex As Short
                Dim arrDirs() As String
                Dim arrFiles() As String
                arrFiles = System.IO.Directory.GetDirectories(dirPath, pattern)
                For currentIndex = 0 To arrFiles.GetUpperBound(0)
                    arrList.Add(arrFiles(currentIndex))
                Next
                If isRecursion = IsRecursion.FalseRecursion Then Return True
                If Not System.IO.Directory.Exists(dirPath) Then Exit Function
                arrDirs = System.IO.Directory.GetDirectories(dirPath)
                Dim currentDir As String
                For Each currentDir In arrDirs
                    GetFoldersListRecursion(currentDir, arrList, FilesAndDir.IsRecursion.TrueRecursion, pattern, errorString)
                Next
                Return True
            Catch ex As Exception
                errorString &= ErrorDetails(ex)
                Return False
            Finally

            End Try
        End Function

#End Region

#Region "WriteFileStream"
        ''' <summary>
        ''' Из потока создаю файл.
        ''' </summary>
        ''' <param name="myStream">Объект steam</param>
        ''' <param name="fileName">Полный путь файла</param>
        ''' <returns>Пустую строку - все ок, если что то пошло не так, текст ошибки.</returns>
        Public Shared Function WriteStreamToFile(ByVal myStream As Stream, _
                                                 ByVal fileName As String) As String
            ' Copies myStream into fileName, replacing any existing file, and returns "" on
            ' success or error text on failure. The file is deleted and created before the Try, so
            ' failures there, such as a missing folder or a locked file, are thrown rather than
            ' returned. The stream must report Length, so it has to be seekable, and it is left
            ' open for the caller.
            If System.IO.File.Exists(fileName) Then
                System.IO.File.Delete(fileName)
            End If
            Dim writer As System.IO.BinaryWriter = New System.IO.BinaryWriter(System.IO.File.Open(fileName, System.IO.FileMode.CreateNew))
            Dim data As Byte() = New Byte(1023) {} ' считываем файл партиями по 1 Kb 
            Dim count As Integer = 1
            Dim pos As Integer
            Try
                ' For a stream shorter than 1024 bytes, a single Read is expected to return all of
                ' it, and Length bytes are written, which assumes the stream is at position 0.
                If myStream.Length < data.Length Then
                    count = myStream.Read(data, 0, data.Length)
                    writer.Seek(0, SeekOrigin.Begin)
                    writer.Write(data, 0, CInt(myStream.Length))
                    writer.Close()
                    Return ""
                End If
                ' Larger streams are copied in 1024-byte chunks until Read returns 0, and pos
                ' places each chunk at its own offset. A 2500-byte stream is read as 1024, 1024
                ' and 452 bytes and written at offsets 0, 1024 and 2048.
                While count > 0
                    count = myStream.Read(data, 0, data.Length)
                    pos = pos + count
                    If count = 0 Then
                        Exit While
                    End If
                    writer.Seek(pos - count, SeekOrigin.Begin)
                    writer.Write(data, 0, count)
                End While
                writer.Close()
                Return ""
            Catch ex As Exception
                Return "Ошибка в WriteFileStream (Из потока создаю файл.)" & vbCrLf & _
                       "данные в момент ошибки" & vbCrLf & _
                       "myStream(Объект steam) = " & myStream.ToString & vbCrLf & _
                       "fileName(Полный путь файла) = " & fileName.ToString & vbCrLf & _
                       vbCrLf & vbCrLf & ErrorDetails(ex)
            Finally
                writer.Close()
            End Try
        End Function
#End Region

#Region "AcceptFile"

        ''' <summary>
        ''' Tests the extension of fileName, dot included, against filter split on separator. Like
        ''' is applied with both sides upper-cased, so case is ignored and patterns may use *, ? and
        ''' #. Example: ".Txt" matches ".t?t .log". "README" has an empty extension and matches only
        ''' an empty pattern or "*"; two separators in a row create such an empty pattern. filterOn
        ''' False inverts the answer.
        ''' </summary>
        Public Shared Function AcceptFile(ByVal fileName As String, _
                                          ByVal filter As String, _
                                          ByVal filterOn As Boolean, _
                                          Optional ByVal separator As String = " ") As Boolean

            Try
                Dim extension As String = System.IO.Path.GetExtension(fileName)
                Dim ext() As String
                ext = Split(filter, separator)
                AcceptFile = False
                Dim currentIndex As Short
                For currentIndex = 0 To ext.GetUpperBound(0)
                    If UCase(extension) Like UCase(ext(currentIndex)) Then
                        AcceptFile = True
                        Exit For
                    End If
                Next
                If filterOn = True Then
                    Return AcceptFile
                Else
                    Return Not AcceptFile
                End If

            Catch ex As Exception
                Throw New Exception(ErrorDetails(ex))
            Finally

            End Try
        End Function

#End Region

#Region "GetParentDirectoryName"

        ''' <summary>
        ''' Returns the name of the folder that directly holds fileName, with a leading separator:
        ''' "C:\a\b\f.txt" gives "\b". Replace removes every occurrence of the grandparent text, not
        ''' just the prefix. A file directly in a root such as "C:\f.txt" has no grandparent, so
        ''' Replace gets Nothing and fails, ending in the wrapping exception.
        ''' </summary>
        Public Shared Function GetParentDirectoryName(ByVal fileName As String) As String
            Try
                Dim tmp As String
                tmp = System.IO.Path.GetDirectoryName(fileName)
                GetParentDirectoryName = System.IO.Path.GetDirectoryName(tmp)
                GetParentDirectoryName = tmp.Replace(GetParentDirectoryName, "")
            Catch ex As Exception
                Throw New Exception("Ошибка в FilesAndDir.GetParentDirectoryName (Из полного пути файла возвращаю только имя родительской папки)" & vbCrLf & _
                                    "данные в момент ошибки" & vbCrLf & _
                                    "fileName( Полное имя файла ) = " & fileName.ToString & _
                                    vbCrLf & vbCrLf & ErrorDetails(ex))
            End Try
        End Function
#End Region

#Region "RelativePathFromCurrentFile"
        Public Shared Function GetRelativePathFromCurrentFile(ByVal fileName As String, _
                         ByVal fileReference As String, _
                       ByRef rootPath As String) As String
            ' An empty or Nothing rootPath returns "" before anything else. rootPath is ByRef but
            ' never changed here.
            If rootPath Is Nothing OrElse rootPath = "" Then Return ""

            Dim i As Short
            Dim j As Short
            Dim currentDirectory As String = ""
            Try
                ' rootPath is given without a trailing directory separator. Example: root "/site",
                ' file "/site/a/b/page.htm", reference "/site/img/x.png". The folder part after the
                ' root is "/a/b", the loop strips two separators so i is 2, and the result is
                ' "../../img/x.png". A reference that does not contain rootPath is returned
                ' unchanged, backslashes included; the containment test is case-sensitive.
                If fileReference.IndexOf(rootPath) = -1 Then Return fileReference
                If fileName <> "" Then
                    currentDirectory = System.IO.Path.GetDirectoryName(fileName)
                    ' Mid drops as many leading characters as rootPath has, without checking that
                    ' fileName lies under rootPath. An empty fileName leaves currentDirectory "",
                    ' so no "../" is added.
                    currentDirectory = Mid(currentDirectory, Len(rootPath) + 1)
                End If
                For i = 0 To Len(currentDirectory)
                    If InStr(currentDirectory, System.IO.Path.DirectorySeparatorChar) <= 0 Then Exit For
                    currentDirectory = Mid(currentDirectory, InStr(currentDirectory, System.IO.Path.DirectorySeparatorChar) + 1)
                Next
                currentDirectory = ""
                ' For a file directly in the root, the folder part after the root is "", i is 0,
                ' and the result is root-relative text such as "img/x.png".
                For j = 1 To i
                    currentDirectory &= "../"
                Next
                ' rootPath followed by a separator is removed wherever it occurs in the reference,
                ' and every backslash then becomes "/" so the result can be used in links.
                Return (currentDirectory & fileReference.Replace(rootPath & System.IO.Path.DirectorySeparatorChar, "")).Replace("\", "/")
            Catch ex As Exception
                Throw New Exception("Ошибка в FilesAndDir.GetRelativePathFromCurrentFile (Получить относительный путь файла(fileReference) от РУТА длятекущего файла (filename))" & vbCrLf & _
                                                            "данные в момент ошибки" & vbCrLf & _
                                                            "fileName( Файл из которого ссылаются ) = " & fileName.ToString & vbCrLf & _
                                                            "fileReference( Путь к файлу, на что ссылаются ) = " & fileReference.ToString & vbCrLf & _
                                                            "rootPath( Корень проекта, относительно которого строятся относительные пути ) = " & rootPath.ToString & vbCrLf & _
                                                         vbCrLf & ErrorDetails(ex))
            End Try
        End Function

#End Region

#Region "BackToRoot"
        ''' <summary>
        ''' Works on the text only, and nothing is checked on disk. Only the platform's
        ''' DirectorySeparatorChar counts as a separator.
        ''' </summary>
        Public Shared Function BackToRoot(ByVal pathName As String, ByVal up As Integer) As String
            If pathName Is Nothing OrElse pathName = "" Then Return ""
            Dim i As Short
            Dim j As Short
            ' Example: "/a/b/c/" with up 2 gives "/a". Running out of directory separators
            ' returns "", so "/a" with up 2 gives "". An up of 0 or less returns the path without
            ' trailing separators.
            pathName = pathName.TrimEnd(System.IO.Path.DirectorySeparatorChar)
            Try
                For i = 1 To up
                    j = CShort(InStrRev(pathName, System.IO.Path.DirectorySeparatorChar))
                    If j = 0 Then Return ""
                    pathName = Mid(pathName, 1, j - 1)
                Next
                Return pathName
            Catch ex As Exception
                Throw New Exception("Ошибка в FilesAndDir.BackToRoot (получаю путь папки и сколько раз надо по ней подняться, возвращаю новый путь)" & vbCrLf & _
                                            "данные в момент ошибки" & vbCrLf & _
                                            "pathName(Путь паки в которой надо подняться) = " & pathName.ToString & vbCrLf & _
                                            "up(Сколько раз надо подняться) = " & up.ToString & vbCrLf & _
                                            vbCrLf & ErrorDetails(ex))
            End Try
        End Function

#End Region

#Region "AppendTerminalBackSlash"
        ''' <summary>
        ''' CopyDirRecurse applies this to both paths so that names can be joined by plain
        ''' concatenation.
        ''' </summary>
        Public Shared Function AppendTerminalBackSlash(ByVal folderPath As String) As String
            ' Any run of trailing directory separators (backslashes on Windows) becomes one:
            ' "C:\a\\" gives "C:\a\". An empty string gives one separator. Nothing throws.
            Return (folderPath.TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar)
        End Function

#End Region

#Region "SafeFileName"
        ''' <summary>
        ''' Removes the characters &gt; &lt; &amp; / \ : | ? * and the double quote, then every
        ''' comma. The list is split on commas, so a comma cannot be one of its entries and is
        ''' removed by the final Replace instead. Example: "a:b,c?.txt" gives "abc.txt". Characters
        ''' outside this list are kept.
        ''' </summary>
        Public Shared Function GetSafeFileName(ByVal fileName As String) As String
            Dim arrbadCharacter() As String
            Dim badCharacters As String = ">" & ",<" & ",&" & ",/" & ",\" & _
                       ",:" & ",|" & ",?" & ",*" & ","""
            Dim loopCounter As Short

            Try
                arrbadCharacter = Split(badCharacters, ",")

                For loopCounter = 0 To UBound(arrbadCharacter)
                    fileName = Replace(fileName, arrbadCharacter(loopCounter), "")
                Next loopCounter

                Return Replace(fileName, ",", "")
            Catch ex As Exception
                Throw New Exception("Ошибка в FilesAndDir.GetSafeFileName (Все плохие символы для имени файла - удаляются)" & vbCrLf & _
                            "данные в момент ошибки" & vbCrLf & _
                            "fileName( Имя файла ) = " & fileName.ToString & vbCrLf & _
                            vbCrLf & vbCrLf & ErrorDetails(ex))
            End Try
        End Function

        ''' <summary>
        ''' Returns False as soon as fileName contains one of &gt; &lt; &amp; / \ : | ? * or a
        ''' double quote, and True when it contains none, so True means the name passed the check.
        ''' Commas are not tested, unlike in GetSafeFileName. An empty name returns True, and
        ''' Nothing throws.
        ''' </summary>
        Public Shared Function IsBadFileName(ByVal fileName As String) As Boolean
            Dim arrbadCharacter() As String
            Dim badCharacters As String = ">" & ",<" & ",&" & ",/" & ",\" & _
                                          ",:" & ",|" & ",?" & ",*" & ","""
            Dim loopCounter As Short
            Dim currentProcedure As String

            Try
                arrbadCharacter = Split(badCharacters, ",")

                For loopCounter = 0 To UBound(arrbadCharacter)
                    If fileName.IndexOf(arrbadCharacter(loopCounter)) >= 0 Then Return False
                Next loopCounter
                Return True
            Catch ex As Exception
                currentProcedure = MethodBase.GetCurrentMethod.Name
                Throw New Exception("ErrorIn " & currentProcedure & _
                                                      " " & vbCrLf & "Details :" & vbCrLf & "fileName = " & fileName.ToString & vbCrLf & _
                                                      vbCrLf & ErrorDetails(ex))
            End Try
        End Function

#End Region

    End Class
End Namespace
