' Stand-in for WinZip's command-line add-on Wzzip.exe, which Shell.Utils.CompressFiles runs as
' "Wzzip.exe <options> "<zip file>" <list file> "<files>"". It does the part CompressFiles uses:
'   Wzzip [-a] zipfile [@listfile] [files...]
' adds the files named in the list file (one path a line) and the files given (a name may hold
' the wildcards * and ?) to the zip file, creating it or adding to it; entries are stored under
' their file names without folders, as Wzzip does without -p/-P. Exit code 0 on success.
Imports System.IO
Imports System.IO.Compression

Module Wzzip
    Function Main(args As String()) As Integer
        Dim zipPath As String = Nothing
        Dim files As New List(Of String)
        Try
            For Each arg As String In args
                If arg = "" Then Continue For
                If arg.StartsWith("-") Then
                    If arg <> "-a" Then Throw New ArgumentException("option " & arg & " is not supported by this stand-in")
                ElseIf zipPath Is Nothing Then
                    zipPath = Path.GetFullPath(arg)
                ElseIf arg.StartsWith("@") Then
                    For Each line As String In File.ReadAllLines(arg.Substring(1))
                        If line.Trim() <> "" Then AddNames(files, line.Trim())
                    Next
                Else
                    AddNames(files, arg)
                End If
            Next
            If zipPath Is Nothing OrElse files.Count = 0 Then Throw New ArgumentException("usage: Wzzip [-a] zipfile [@listfile] [files...]")
            Using archive As ZipArchive = ZipFile.Open(zipPath, If(File.Exists(zipPath), ZipArchiveMode.Update, ZipArchiveMode.Create))
                For Each name As String In files
                    Dim entryName As String = Path.GetFileName(name)
                    Dim old As ZipArchiveEntry = If(archive.Mode = ZipArchiveMode.Update, archive.GetEntry(entryName), Nothing)
                    If old IsNot Nothing Then old.Delete()
                    archive.CreateEntryFromFile(name, entryName)
                    Console.WriteLine("  adding: " & entryName)
                Next
            End Using
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("Wzzip: " & ex.Message)
            Return 1
        End Try
    End Function

    ' A name with * or ? stands for the matching files of its folder; any other name must exist.
    Sub AddNames(files As List(Of String), name As String)
        Dim pattern As String = Path.GetFileName(name)
        If pattern.IndexOfAny({"*"c, "?"c}) < 0 Then
            If Not File.Exists(name) Then Throw New FileNotFoundException("file not found: " & name)
            files.Add(name)
            Return
        End If
        Dim folder As String = Path.GetDirectoryName(name)
        files.AddRange(Directory.GetFiles(If(folder = "", ".", folder), pattern))
    End Sub
End Module
