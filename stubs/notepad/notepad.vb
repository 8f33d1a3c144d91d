' Stand-in for Windows Notepad (notepad.exe), which Shell.Utils.ShowInNotepad starts with the
' path of a file to show. It prints that path and the file's size, one line, so a run can be seen.
Imports System.IO

Module Notepad
    Function Main(args As String()) As Integer
        Dim fileName As String = String.Join(" ", args)
        If Not File.Exists(fileName) Then
            Console.WriteLine("notepad: cannot find " & fileName)
            Return 1
        End If
        Console.WriteLine("notepad: " & Path.GetFullPath(fileName) & " (" & New FileInfo(fileName).Length & " bytes)")
        Return 0
    End Function
End Module
