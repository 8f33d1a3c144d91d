' Error description texts for IO file routines, one region per routine. Most are public instance
' fields, while WriteFile_2 and OpenFileWithParameters_1 are Friend Shared.
Namespace IO
Public Class Errors


#Region "Business logic errors"
#Region "CopyFile"
    ''' <summary>
    ''' The _1 suffix numbers the texts for each routine, as WriteFile_1 and WriteFile_2 show.
    ''' </summary>
    Public CopyFile_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
#End Region

#Region "GetStatusFile"

    Public GetStatusFile_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
#End Region

#Region "ReplaceInFile"
    Public ReplaceInFile_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
#End Region

#Region "WriteFile"
    Public WriteFile_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
    ''' <summary>
    ''' This shared text is read without an Errors instance and only inside this assembly, unlike
    ''' WriteFile_1 just above.
    ''' </summary>
    Friend Shared WriteFile_2 As String = "ваше_описание_ошибки"

#End Region
#Region "StringBuilderToFile"
    Public StringBuilderToFile_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"

#End Region
#Region "GetFileSize"
    Public GetFileSize_1 As String = "ваше_описание_ошибки, детали ошибки, см. в окне Системные ошибки"
#End Region

#Region "OpenFileWithParameters"
    Friend Shared OpenFileWithParameters_1 As String = "ваше_описание_ошибки"

#End Region

#End Region
End Class
End Namespace
