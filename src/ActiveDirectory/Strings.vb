' Shared message texts for the ActiveDirectory namespace: error prefixes for building messages,
' plus titles of functions.
Namespace ActiveDirectory
Public Class Strings

    ''' <summary>
    ''' Friend Shared means it is read without an instance, and only within this assembly.
    ''' </summary>
    Friend Shared ErrorIn As String = "Ошибка в "
    Friend Shared Errors As String = "Ошибка! "
    Friend Shared ErrorDetails As String = "данные в момент ошибки"

    ' Название функций
    Friend Shared TTGetContactFields As String = "Получить все значимые поля клиента из AD"

    Friend Shared TTGetAllClients As String = "Получить в ех клиентов из Ad"

End Class
End Namespace
