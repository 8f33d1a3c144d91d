' Root-level interface texts: button labels, a form caption and tooltip texts, where each
' TT-prefixed entry is paired by name with its label. Inside a namespace that declares its own
' Strings class, the unqualified name Strings binds to that class instead.
Imports System

''' <summary>
''' Содержит строковые константы
''' </summary>
''' <remarks></remarks>
Public Class Strings

#Region "Тексты"

#Region "Лэйблы"


    ''' <summary>
    ''' Public Const values are copied into referencing assemblies at compile time, so changing one
    ''' means rebuilding those assemblies.
    ''' </summary>
    Public Const AppConfigForm As String = "Edit config file"
    ''' <summary>
    ''' When used as a WinForms caption, the ampersand marks the next letter as the keyboard access
    ''' key, so the displayed text is Exit.
    ''' </summary>
    Public Const btnClose As String = "&Exit"
    Public Const btnCopy As String = "Copy to Clipboard"  ' string text
    Public Const btnLoad As String = "..."
    Public Const btnStackTrace As String = "Errors Stack"
    Public Const cmdUndo As String = "&Undo All"
    Public Const cmdUpdate As String = "&Update Item"

    ''' <summary>
    ''' This is the same text as TTlvSettings below, so change both together to keep the wording in
    ''' step.
    ''' </summary>
    Public Const lvSettings As String = "Put the current selected key/value pair's values into the appropriate text boxes и найти комментарий для данного параметра"

#End Region


#Region "Хинты в формах, а также при isclick  ListView "
    ' tooltips -> ttKeyPairsList_Click
    Public Const TTbtnClose As String = "Close form"
    Public Const TTbtnCopy As String = "Copy errors list to clipboard"
    Public Const TTbtnLoad As String = "Load selected XML config file"
    Public Const TTcmdUndo As String = "Restore old config file"
    Public Const TTcmdUpdate As String = "Update an existing item."
    Public Const TTlvSettings As String = "Put the current selected key/value pair's values into the appropriate text boxes и найти комментарий для данного параметра"


    Public Const btnSave As String = "&Save"
    Public Const TTbtnSave As String = "Save parameters to config file."

    Public Const btnClipboard As String = "Clipboard"
    Public Const TTbtnClipboard As String = "Список из AssemblyInfoListView поместиить в clipboard"

#End Region


#End Region


#Region "Блок шаблонов текстов"
    ' Tooltipsки
#End Region


#Region "Блок тектов для справки"
    ' tooltips -> ttKeyPairsList_Click ResourceStrings
    ' - Run время всплывающие подсказки
    Public PNPDeviceIDFromWin32 As String = "Вернуть PNP диска"
    ''' <summary>
    ''' These are Shared fields, not Const, so they are read at run time and can be reassigned.
    ''' </summary>
    Public Shared TTbtnStackTrace As String = "Show error details"
    Public Shared lblHowtTo As String = "Что делать"
    Public Shared TTlblHowtTo As String = "Show tooltip - what to do."
#End Region

#Region "Блок строк без разметки" 'Например название файла ClassFriendNameS
    ''' <summary>
    ''' Friend Shared means it is visible only inside this assembly.
    ''' </summary>
    Friend Shared TTGetOs As String = "Получить версию операционной системы"

    Friend Shared Win32_AccountSID As String = "" ' Получить Account SID аккаунта
#End Region


End Class
