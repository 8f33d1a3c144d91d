' Stand-in for Microsoft Word (winword.exe), which Shell.Utils.ShowInWord starts with the paths
' of the files to show. It prints each path and that file's size, one line each, so a run can
' be seen.
Imports System.IO

Module Winword
    Function Main(args As String()) As Integer
        Dim result As Integer = 0
        For Each fileName As String In args
            If File.Exists(fileName) Then
                Console.WriteLine("winword: " & Path.GetFullPath(fileName) & " (" & New FileInfo(fileName).Length & " bytes)")
            Else
                Console.WriteLine("winword: cannot find " & fileName)
                result = 1
            End If
        Next
        Return result
    End Function
End Module
