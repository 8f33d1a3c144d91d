' Error description texts for the helper routines in the Api namespace.
Namespace Api
Public Class Errors

#Region "Business logic errors"
#Region "Helper"
    ''' <summary>
    ''' This is a Public instance field, so callers need an Errors object, unlike the two Friend
    ''' Shared texts below.
    ''' </summary>
    Public GetDosPath_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
    Friend Shared StrPtr_1 As String = "ваше_описание_ошибки"
    Friend Shared CopySecurity_1 As String = "ваше_описание_ошибки"

#End Region
#End Region
End Class
End Namespace
