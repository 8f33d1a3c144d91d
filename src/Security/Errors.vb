' Error texts for Security routines. The prefixes are Public Shared, and the per-routine texts are
' Friend Shared.
Namespace Security
Public Class Errors

#Region "Business logic errors"
    Public Shared ErrorMessage As String = "Ошибка! "
    Public Shared DataErrors As String = "Ошибка в данных! "

    Friend Shared CreateHash_1 As String = "ваше_описание_ошибки"
    Friend Shared CreateHash_2 As String = "ваше_описание_ошибки"

    Friend Shared GetHashSha512_1 As String = "ваше_описание_ошибки"
#End Region

End Class
End Namespace
