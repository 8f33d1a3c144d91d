''' <summary>
''' Ошибки модуля
''' </summary>
''' <remarks></remarks>
Public Class Errors

#Region "Business logic errors"
    ' Ошибки начинаются с #
    Public GetWmiInfo_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
    ''' <summary>
    ''' This is a Public instance field, read through an Errors object.
    ''' </summary>
    Public PNPDeviceIDFromWin32_DiskDrive_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
    Public New_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
    ''' <summary>
    ''' Unlike the instance fields above, this is Friend Shared: it is read as Errors.GetOs_1, and
    ''' only within this assembly.
    ''' </summary>
    Friend Shared GetOs_1 As String = "ваше_описание_ошибки"
    Friend Shared Win32_AccountSID_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"

#End Region

End Class
