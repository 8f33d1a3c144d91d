' Error description texts for DevEnv routines. They are public instance fields, so reading them
' needs an Errors instance rather than the class name.
Namespace DevEnv
Public Class Errors


#Region "Business logic errors"

#Region "GetTestResults"
    Public GetTestResults_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
    Public Test_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
    Public IsLicenseValid_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"

#End Region
#End Region
End Class
End Namespace
