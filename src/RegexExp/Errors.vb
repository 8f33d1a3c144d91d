' Error description text for the RegexExp namespace, held as one public instance field.
Namespace RegexExp
Public Class Errors

#Region "Business logic errors"
#Region "GetOneMatchByNumber"
    Public GetOneMatchByNumber_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"

#End Region
#End Region
End Class
End Namespace
