Namespace Encryption
''' <summary>
''' Ошибки модуля
''' </summary>
''' <remarks></remarks>
Public Class Errors

#Region "Business logic errors"
    ' Ошибки начинаются с #
    Friend Shared ErrorMessage As String = "Ошибка! "
    ''' <summary>
    ''' General prefix for data errors, kept apart from the per-method texts below.
    ''' </summary>
    Friend Shared DataErrors As String = "Ошибка в данных! "


    ''' <summary>
    ''' Each text is named after its method, and the suffix counts that method's messages.
    ''' </summary>
    Friend Shared Encrypt_1 As String = "ваше_описание_ошибки" ' Отправка на сервер
    Friend Shared CreateKeyPair_1 As String = "ваше_описание_ошибки" ' Отправка на сервер
#End Region

End Class
End Namespace
