' Texts for Shell command-line routines: an error description held per instance, and a shared
' status message.
Namespace Shell
''' <summary>
''' Ошибки модуля
''' </summary>
''' <remarks></remarks>
Public Class Errors

#Region "Business logic errors"
    ' Ошибки начинаются с #
#Region "UC CmdLine"
#Region "KillProcess"
    Public KillProcess_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
#End Region
#End Region
#End Region


#Region "Сообщения об ошибкках"
#Region "UC CmdLine"
#Region "StartAppAndWait"
    ''' <summary>
    ''' This is Public Shared, so it is readable from any assembly without an Errors instance.
    ''' </summary>
    Public Shared StartAppAndWait_1 As String = "Блокировано"

#End Region
#End Region
#End Region


End Class
End Namespace
