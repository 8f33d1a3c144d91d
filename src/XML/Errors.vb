' Russian text fragments for error messages, held as Shared fields visible within the assembly.
Namespace XML
    Public Class Errors
        Friend Shared ErrorMessage As String = "Ошибка! "
        Friend Shared DataErrors As String = "Ошибка в данных! "
    End Class

    Public Class Strings
        ''' <summary>
        ''' The trailing space lets a location be appended directly.
        ''' </summary>
        Friend Shared ErrorIn As String = "Ошибка в "
        Friend Shared Errors As String = "Ошибка! "
        Friend Shared ErrorDetails As String = "данные в момент ошибки"
    End Class
End Namespace
