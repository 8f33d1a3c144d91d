' English message texts for IO code: error prefixes plus a title per routine, unlike the Russian
' texts in other namespaces.
Namespace IO
Public Class Strings


    Friend Shared ErrorIn As String = "Error in "
    Friend Shared Errors As String = "Error! "
    Friend Shared ErrorDetails As String = "data at the moment of an error"


    ' tooltips -> ttKeyPairsList_Click
    Friend Shared TTWriteFile As String = "Write a line in a file. If the file exist, all contents is replaced with line, else file is created"


    Friend Shared TTOpenFileWithParameters As String = "Open a File by specifying specific parameters"

End Class
End Namespace
