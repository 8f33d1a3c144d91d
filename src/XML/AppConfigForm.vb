Option Explicit On 
Option Strict On
Imports System.IO
Imports System.Xml
Imports SysaLix.Common.IO
Imports SysaLix.Common.RegexExp
Imports SysaLix.Common.Logger
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.ComponentModel

Namespace XML
	''' <summary>
	''' Формы разной ширины для edit'а XO.Settings (по сути app.config)
	''' </summary>
    Partial Public Class AppConfigForm

        Private appConfigFile As String

        Private mAppSet As NameValueCollection

        Private AppConfigSettings As AppSettings

        Private AppConfigItem As AppSetting

        Private expression As String

        ''' <summary>
        ''' Set this before the form loads. An empty path, or a path to a missing file, is replaced
        ''' with the AppDomain configuration file at load time.
        ''' </summary>
        Public Overridable Property ConfigFileName() As String
            Get
                Return appConfigFile
            End Get
            Set(ByVal Value As String)
                appConfigFile = Value
            End Set
        End Property
        ''' <summary>
        ''' Расположение формы и размер
        ''' </summary>
        Public Enum FormOptions
            Save
            Load
        End Enum

        <STAThread()> _
        Public Shared Sub Main()
            Application.EnableVisualStyles()
            Application.Run(New AppConfigForm)
        End Sub

        Public Sub New()
            MyBase.New()

            'Этот вызов является обязательным для конструктора форм Windows.
            InitializeComponent()

        End Sub

#Region " Рабочий код формы "

        ''' <summary>
        ''' Выход
        ''' </summary>
        <System.Diagnostics.DebuggerStepThrough()> Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
            Me.Close()
        End Sub

        ''' <summary>
        ''' Help
        ''' </summary>
        Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
			MsgBox("В основной форме приложения, нажмите F1", MsgBoxStyle.Information, "Информация")
        End Sub

        Private Sub AppConfigForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                XpStyle()
                prepareHelp()
                ''прописываеЭМ путь к конфиг файлу, и проверяем есть ли он вообще
                ''если не задан, то ставим свой, в той же папки что и файл выполнения, с которого запустили
                If Me.appConfigFile Is Nothing OrElse Me.appConfigFile = "" OrElse Not System.IO.File.Exists(Me.appConfigFile) Then
                    ''переопределяем переменную appConfigFile - на дефолтное расположение config файла, 
                    ''задаваемое при настройки приложения
                    Me.appConfigFile = System.AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
                End If
                ''---------------------------------- удаляем старый backup   ---------| 
                If File.Exists(Me.appConfigFile + ".old") Then FilesAndDir.FileDelete(Me.appConfigFile + ".old", "")
                ''---------------------------------- Делаем копию config файла  ---------|
                FilesAndDir.CopyFile(Me.appConfigFile, Me.appConfigFile + ".old", False)
                ''---------------------------------- clear form message -------------------------|
                Me.lblMessage.Text = ""
                ''---------------------------------- чтение из xml файла ------------------------|
                Me.LoadCfg()
                ''---------------------------------- восстановить форму -------------------------|
                Me.FormParameters(FormOptions.Load)
                ''---------------------------------- Отобразить в форме -------------------------|
                Me.ListCustomSettings()
            Catch ex As Exception
                Me.ShowError(FixIt.ErrorDetails(ex), Constants.MessageType.Errors, True)
            Finally
            End Try
        End Sub

        Private Sub AppConfigForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
            ' Position and size are written before the settings are unloaded; the next Load reads them.
            Me.FormParameters(FormOptions.Save)
            ''Dispose form and objects
            UnloadConfigSettings(True)
        End Sub

        Private Sub cmdUnload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Me.UnloadConfigSettings(False)
        End Sub
        ''' <summary>
        ''' Запоминаем расположение и размер формы (записываем в xml)
        ''' </summary>
        ''' <param name="parameter"> </param>
        ''' <remarks></remarks>
        Public Sub FormParameters(ByVal parameter As FormOptions)
            Dim config As AppSettings
            Dim screenHeight, screenWidth As Integer
            Dim mess As String

            ' Window geometry keys are stored in the same appSettings section that the editor
            ' lists. Keys such as AppConfigFormTop therefore show up in the list next to the
            ' application settings.
            config = New AppSettings(Me.appConfigFile, True, "", "appSettings")
            Select Case parameter
                Case FormOptions.Save        ''---------------------------- Запоминаем расположение и размер формы (записываем в xml) -------------------|
                    config.Add(Me.Name + "Top", Me.Top.ToString, "", "")
                    config.Add(Me.Name + "Left", Me.Left.ToString, "", "")
                    config.Add(Me.Name + "Width", Me.Width.ToString, "", "")
                    config.Add(Me.Name + "Height", Me.Height.ToString, "", "")
                    config.Add(Me.Name + "TopMost", Me.TopMost.ToString, "", "")
                Case FormOptions.Load       ''------------------------------ восстанавливаем расположение и размер формы (из config файла) ----------------| 
                    ' Mono centres a CenterScreen form after Load, which would undo the position set here.
                    Me.StartPosition = FormStartPosition.Manual
                    Try
                        Try
                            ' A missing or unreadable TopMost value falls back to False without a
                            ' message. Any failure in the steps below stops the rest of the
                            ' restore and shows one message box.
                            Me.TopMost = CType(config.GetValue(Me.Name + "TopMost"), Boolean)
                        Catch ex As Exception
                            Me.TopMost = False
                        End Try
                        Me.Top = CType(config.GetValue(Me.Name + "Top"), Integer)
                        ' Negative positions are clamped to 0 so the window does not open off the
                        ' left or top edge.
                        If Me.Top < 0 Then Me.Top = 0
                        Me.Left = CType(config.GetValue(Me.Name + "Left"), Integer)
                        If Me.Left < 0 Then Me.Left = 0
                        screenWidth = Screen.PrimaryScreen.Bounds.Width
                        Me.Width = CType(config.GetValue(Me.Name + "Width"), Integer)
                        ' A width below 0 or wider than the primary screen is replaced by half the
                        ' screen width; on a 1920-pixel screen that is 960. The Resize handler
                        ' then still raises anything below 488.
                        If Me.Width < 0 Or Me.Width > screenWidth Then Me.Width = CInt(screenWidth / 2)
                        screenHeight = Screen.PrimaryScreen.Bounds.Height
                        Me.Height = CType(config.GetValue(Me.Name + "Height"), Integer)
                        If Me.Height < 0 Or Me.Height > screenHeight Then Me.Height = CInt(screenHeight / 2)
                    Catch ex As Exception
                        mess = "Неправильные данные для восстановления формы в конфигурационном файле - " & vbCrLf & _
                                Me.appConfigFile & vbCrLf & _
                                "Точные данные об ошибке находятся ниже" & vbCrLf & vbCrLf & _
                                FixIt.ErrorDetails(ex)
                        MsgBox(mess, MsgBoxStyle.Critical, "ОШИБКА")
                    Finally
                    End Try
            End Select
            ' The settings object opened here is separate from AppConfigSettings, and it is
            ' disposed on every path through this method.
            config.Dispose()
            config = Nothing
        End Sub

        Private Sub AppConfigForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
            ' These are the minimum sizes. Setting Width or Height from the stored values also
            ' runs this handler, so stored sizes below 488 by 328 are raised to these values.
            If Me.Width < 488 Then Me.Width = 488
            If Me.Height < 328 Then Me.Height = 328
        End Sub

        Private Sub XpStyle()
            Me.cmdAddNew.FlatStyle = FlatStyle.System
            Me.cmdUndo.FlatStyle = FlatStyle.System
            Me.cmdUpdate.FlatStyle = FlatStyle.System
            Me.lblMessage.FlatStyle = FlatStyle.System
        End Sub

        ''' <summary>
        ''' Unload the config file.  But first, Dispose of the config object 
        ''' so that we ensure that the updates are pushed into the file.  If
        ''' FormClosing is false, its just dispossing and not closing the form.
        ''' </summary>
        ''' <param name="FormClosing">False notifies this sub/method to clear 
        ''' out the events on the form so that we don't keep the values in RAM
        ''' </param>
        ''' <remarks> </remarks>
        Private Sub UnloadConfigSettings(ByVal FormClosing As Boolean)
            ' The settings object is disposed before it is dropped. When FormClosing is False the
            ' list and text boxes are cleared too, so no values stay on screen; when the form is
            ' closing the controls are left alone.
            Try
                If Not AppConfigSettings Is Nothing Then
                    AppConfigSettings.Dispose()
                    AppConfigSettings = Nothing
                    If FormClosing = False Then
                        Me.lvSettings.Items.Clear()
                        Me.txtSettingKey.Text = String.Empty
                        Me.txtSettingValue.Text = String.Empty
                    End If
                End If
            Catch ex As Exception
                Throw New Exception("Ошибка в AppConfigForm.UnloadConfigSettings ()" + vbCrLf + _
                                     "данные в момент ошибки" + vbCrLf + _
                                     "FormClosing(Description missing) = " + FormClosing.ToString + vbCrLf + vbCrLf + vbCrLf + _
                                     FixIt.ErrorDetails(ex))
            End Try
        End Sub

        ''' <summary>
        ''' Заполняем ListView значениями из config файла
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ListCustomSettings()
            If Not AppConfigSettings Is Nothing Then
                Try
                    ''----------------------- очищаем перед вставкой ------------------------|
                    Me.lvSettings.Items.Clear()
                    ' AppConfigItem is also used by the add and update handlers, so after this
                    ' loop it holds the last setting listed.
                    For Each AppConfigItem In AppConfigSettings
                        With Me.lvSettings.Items.Add(AppConfigItem.Key)
                            .SubItems.Add(AppConfigItem.Value)
                        End With
                    Next
                Catch ex As Exception
                    Throw New Exception("Ошибка в AppConfigForm.ListCustomSettings (Показать в списке все item из app.config)" & vbCrLf & _
                                       "данные в момент ошибки" & vbCrLf & _
                                       FixIt.ErrorDetails(ex))
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Чтение из xml.config файла, и создание в Form ListView TextBox
        ''' </summary>
        ''' <remarks> </remarks>
        Private Sub LoadCfg()
            Try
                InitializeAppConfig()
                If Me.lvSettings.Items.Count > 0 Then Me.lvSettings.Items.Clear()
            Catch ex As Exception
                Throw New Exception(ex.Message & " " & ex.Source)
            End Try
        End Sub

        ''' <summary>
        ''' At the clisk of an item in the ListView box, put stuff in the text boxes and labels
        ''' just to show what was clicked
        ''' </summary>
        Private Sub lvSettings_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvSettings.SelectedIndexChanged
            Dim myMatches As ArrayList
            Dim FindReplace As RegexExp.FindReplace
            Dim startPos As Integer

            Me.lblMessage.Text = ""
            ' MultiSelect is off, so this is the only case that fills the boxes. When the
            ' selection is cleared the count is 0, and the boxes keep their previous text.
            If Me.lvSettings.SelectedItems.Count = 1 Then
                Me.txtSettingKey.Text = (Me.lvSettings.SelectedItems(0).SubItems.Item(0).Text)
                Me.txtSettingValue.Text = (Me.lvSettings.SelectedItems(0).SubItems.Item(1).Text)
                ''расширение поиска комментария
                Me.DefineCommentsExpression()
                FindReplace = New FindReplace(Me.appConfigFile)
                ' Only the first matching comment is shown, even if the file holds several for
                ' this key.
                myMatches = FindReplace.GetMatchArrayList(Me.expression, False, RegexExp.FindReplace.regexExpOptions.CMWC, False)
                If myMatches.Count > 0 Then
                    Me.txtSettingComment.Text = myMatches.Item(0).ToString
                    ''remove the key value from the string
                    startPos = Me.txtSettingComment.Text.IndexOf(Me.txtSettingKey.Text) + Me.txtSettingKey.Text.Length
                    ' The stored comment has the form <!-- "key" text -->, so IndexOf plus the key
                    ' length lands on the closing quote, and +2 skips that quote and the single
                    ' space after it. For <!-- "Port" main port -->, IndexOf gives 6, startPos is
                    ' 10, and Substring(12) leaves "main port -->".
                    Me.txtSettingComment.Text = Me.txtSettingComment.Text.Substring(startPos + 2)   ''+ 2 to skip '"' char
                    ''remove the ending
                    Me.txtSettingComment.Text = Me.txtSettingComment.Text.Replace("-->", "").Trim
                Else
                    Me.txtSettingComment.Text = ""
                End If
            End If
        End Sub

        Private Sub cmdAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddNew.Click
            Try
                ' Both key and value must be non-empty. Focus is moved to the empty box and
                ' nothing is written.
                If Me.txtSettingKey.Text = String.Empty Then
                    MessageBox.Show("You must enter a value for the key.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.txtSettingKey.Select()
                    Exit Sub
                End If
                If Me.txtSettingValue.Text = String.Empty Then
                    MessageBox.Show("You must enter a value for the value field.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.txtSettingValue.Select()
                    Exit Sub
                End If
                Me.AppConfigItem = New AppSetting(Me.txtSettingKey.Text, Me.txtSettingValue.Text, "", "")
                ' The setting is added first and its comment is written after it. The comment is
                ' placed above the add element, so that element must already be in the file.
                Me.AppConfigSettings.Add(AppConfigItem)
                ''расширение поиска комментария
                Me.DefineCommentsExpression()
                ''Обновляем comment item'a
                Me.UpdateItemComments(Me.txtSettingKey.Text, Me.txtSettingComment.Text)
                ' UpdateItemComments rewrote the file outside AppConfigSettings, so the settings
                ' object is recreated to read the file as it now stands before the list is
                ' refilled.
                InitializeAppConfig()
                ListCustomSettings()
                Me.lblMessage.Text = "New setting added."
            Catch ex As Exception
                Throw New Exception("Ошибка в Добавить новый Item в App.Config + комментарий" & vbCrLf & _
                                     "данные в момент ошибки" & vbCrLf & _
                                     " " + vbCrLf + vbCrLf + _
                                     FixIt.ErrorDetails(ex))
            End Try
        End Sub

        Private Sub cmdUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUndo.Click
            ' If there is no .old file the file is left as it is, but the settings are still
            ' reloaded and the restore message is still shown.
            If File.Exists(Me.appConfigFile + ".old") Then FilesAndDir.CopyFile(Me.appConfigFile + ".old", Me.appConfigFile, False)
            ' The settings object is recreated after the copy so the list shows the restored file
            ' and not the values held in memory.
            InitializeAppConfig()
            ListCustomSettings()
            Me.lblMessage.Text = "Исходный конфигурационный файл - восстановлен"
        End Sub

        Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
            Cursor.Current = Cursors.WaitCursor
            Try
                If Me.txtSettingKey.Text = String.Empty Then
                    ShowError("You must enter a value for the key.", Constants.MessageType.Errors, True)
                    Me.txtSettingKey.Select()
                    Exit Sub
                End If
                If Me.txtSettingValue.Text = String.Empty Then
                    ShowError("You must enter a value for the value field.", Constants.MessageType.Errors, True)
                    Me.txtSettingValue.Select()
                    Exit Sub
                End If
                Me.AppConfigItem = New AppSetting(Me.txtSettingKey.Text, Me.txtSettingValue.Text, "", "")
                ''Обновляем item
                Me.AppConfigSettings.Update(AppConfigItem)
                ''расширение поиска комментария
                Me.DefineCommentsExpression()
                ''Обновляем comment item'a
                Me.UpdateItemComments(Me.txtSettingKey.Text, Me.txtSettingComment.Text)
                ' LoadCfg recreates the settings object after the comment write and clears the
                ' list. ListCustomSettings on the next line fills it again.
                Me.LoadCfg()
                ListCustomSettings()
                Me.lblMessage.Text = "Existing setting updated!"
            Catch ex As Exception
                Throw New Exception("Ошибка в Update an existing item." & vbCrLf & _
                                     "данные в момент ошибки" & vbCrLf & _
                                     " " + vbCrLf + vbCrLf + _
                                     FixIt.ErrorDetails(ex))
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' A new AppSettings is created on every call, and the old one is disposed first. Any code
        ''' holding the previous instance must not use it after this.
        ''' </summary>
        Private Sub InitializeAppConfig()
            If Me.AppConfigSettings Is Nothing Then
                Me.AppConfigSettings = New AppSettings(Me.appConfigFile, True, "", "appSettings")
                Me.AppConfigSettings.AutoSave = True
            Else
                Me.AppConfigSettings.Dispose()
                Me.AppConfigSettings = Nothing
                Me.AppConfigSettings = New AppSettings(Me.appConfigFile, True, "", "appSettings")
                Me.AppConfigSettings.AutoSave = True
            End If
        End Sub

        ''' <summary>
        ''' Обновляем коменты item'a из app.config node: configuration\appSettings
        ''' задаем как комментарий <!--  -->
        ''' </summary>
        ''' <param name="key">Существующий key</param>
        ''' <param name="comments">Новое значение key, если нужно</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function UpdateItemComments(ByVal key As String, ByVal comments As String) As Boolean
            Dim expr, Result As String
            Dim myMatches As ArrayList
            Dim FindReplace As RegexExp.FindReplace
            Dim bError As Boolean

            FindReplace = New FindReplace(Me.appConfigFile)
            bError = False
            ''------------------- Находим комментарий с нужными нам словами --------------------------------|
            ' $ is doubled in replacements, so a $ in the key, comment or value stays as typed.
            Result = FindReplace.Replace(Me.expression, ("<!-- """ + key + """ " + comments + " -->").Replace("$", "$$"), bError, RegexExp.FindReplace.regexExpOptions.CMWC)
            If Result.Length > 0 And bError = False Then
                ''--------------------------------------- Перезаписываем config  --------------------------------|
                FilesAndDir.WriteFile(Me.appConfigFile, Result, "")
                FindReplace = Nothing
                Return True
            End If
            ''---------------------------- Заменяет пробелы словом "\s" в key для поиска в строке --------------------------|
            ' The key's other characters are escaped, so they match only themselves.
            Dim keyPattern As String = System.Text.RegularExpressions.Regex.Escape(key).Replace("\ ", "\s")
            ''--------------------------------------------------------------------------------------------------------------|
            ''            !!!!!!!!!РЕГУЛЯРНЫЕ ВЫРАЖЕНИЯ КАРТОЧКА №(К) 1!!!!!!!!                       |
            ''--------------------------------------------------------------------------------------------------------------|
            ''Строим выражение expr для поиска:
            ''Блок "\s" - пробельный символ ([ \t\n\x0B\f\r]) 
            ''    "+" - означает: найти  один или больше (например "А+" эквивалентно А{1,})
            ''     "\w" (латинские буквы a-z, A-Z;цифры, знак подчеркивания)
            ''      "*" - означает: найти совпадений 0 или больше (эквивалентно {0,})
            ''        ?  - означает: за тем что перед "?", может не быть, а может быть сколько угодно 
            ''            (в программировании - означает не "жадный" поиск)
            ''-------------------------------------------------------------------------------------------|
            ''блок 4	  |блок 3	    |блок 2	|блок 1
            ''\s+	    |<add\skey="("|\w*	  |?(.+?)"\s
            ''найти хоть |шаблонное	|текст	|найти в строке
            ''один пробел|выражение	|ключ	|совпадающих символов
            ''в строке	  |для поиска	|       |от 0 и больше после
            ''перед "<"	| ("<add", пробел,|       |ключа, при условии
            ''совпадения |key=" --- это	|       |что перед ключом
            ''найденные в|шаблонное	|       |может,  а может и
            ''строке	    |выражение	|       |не быть пробелов или
            ''форматируе |  для  поиска |       |символов
            ''тся на одну	|совпадающих	|       |
            ''строку.	    |в строке     |       |
            ''-------------------------------------------------------------------------------------------|  

            expr = "\s+<add\skey=""" + keyPattern + """(.+?)>"
            ''--------------------------------------- Обновляем config item --------------------------------|
            myMatches = FindReplace.GetMatchArrayList(expr, bError, RegexExp.FindReplace.regexExpOptions.CMWC, False)
            ' The file is rewritten only when exactly one add element matches. With zero or
            ' several matches the function returns False and the comment is not written.
            If myMatches.Count = 1 Then
                ' The match includes the leading whitespace and the whole add element. Putting
                ' CRLF, four spaces and the comment in front of that match places the comment on
                ' its own line just above the add element, and leaves the element unchanged.
                Result = FindReplace.Replace(expr, (vbCrLf + "    <!-- """ + key + """ " + comments + " -->" + myMatches.Item(0).ToString).Replace("$", "$$"), bError, RegexExp.FindReplace.regexExpOptions.CMWC)
                ''--------------------------------------- Сохраняем --------------------------------|
                FilesAndDir.WriteFile(Me.appConfigFile, Result, "")
                FindReplace = Nothing
                Return True
            Else
                FindReplace = Nothing
                Return False
            End If
        End Function

        ''' <summary>
        ''' Задаем выражение для поиска коментария и обновления его "key"
        ''' </summary>
        Private Sub DefineCommentsExpression()
            ''-------------------------------------------------------------------------------------------|
            ''блок 1	 |блок 2     |блок 1
            ''<!--\s+"	 |(.+?)"\s+"|(.+?)-->
            ''Это	     |найти в строке совпадающих|Это Патерн
            ''описание	 |символов от 0 и больше    |для описание
            ''комментарий|после "\s+("(.+?)"\s+"    |коментария до конца
            ''     a     |и перед "\s+""            |в файле,
            ''           |при условии что перед "\s|"-->",
            ''           |+""" может не быть, а может быть сколько угодно пробелов в строке
            ''-------------------------------------------------------------------------------------------|  
            ''В данном Методе DefineCommentsExpression() мы задаем блок 2 (обновляем расширение ключа "key")
            Me.expression = "<!--\s+""" + System.Text.RegularExpressions.Regex.Escape(Me.txtSettingKey.Text).Replace("\ ", "\s") + """\s+(.+?)-->"
        End Sub

        ''' <summary>
        ''' Помещаем меседж в строку статуса
        ''' </summary>
        ''' <param name="message"> </param>
        ''' <param name="msgType"> </param>
        ''' <param name="showMsg"> </param>
        ''' <remarks></remarks>
        Private Sub ShowError(ByVal message As String, Optional ByVal msgType As Constants.MessageType = Constants.MessageType.Errors, _
                                Optional ByVal showMsg As Boolean = True)
            Dim fix As FixIt
            Try
                ' The cursor is reset first so the wait cursor set by the update button does not
                ' stay on while the message is shown.
                Cursor.Current = Cursors.Default
                fix = New FixIt
                fix.ShowWriteError(message, appConfigFile, msgType, showMsg, False, True)
                fix = Nothing
            Catch ex As Exception
                ' If reporting the error fails, the details of that failure are shown in a plain
                ' message box.
                MsgBox(FixIt.ErrorDetails(ex))
            Finally
                message = Nothing
            End Try
        End Sub

        Private Sub prepareHelp()
            ' Any failure leaves the designer placeholder texts in place.
            Try
                Me.Text = Common.Strings.AppConfigForm
                cmdUndo.Text = Common.Strings.cmdUndo
                ToolTip.SetToolTip(cmdUndo, Common.Strings.TTcmdUndo)
                cmdUpdate.Text = Common.Strings.cmdUpdate
                ToolTip.SetToolTip(cmdUpdate, Common.Strings.TTcmdUpdate)
                ToolTip.SetToolTip(lvSettings, Common.Strings.TTlvSettings)
            Catch ex As Exception
            End Try
        End Sub

        Private Sub listViewClick(ByVal row As Integer)
            Me.GotoRowItemListView(Me.lvSettings, row)
        End Sub
        ''' <summary>
        ''' Переход в нужному item'у ListView
        ''' </summary>
        ''' <param name="lvwView">ListView</param>
        ''' <param name="Row">Номер строки item в ListView</param>
        ''' <remarks></remarks>
        Public Sub GotoRowItemListView(ByRef lvwView As ListView, ByVal Row As Integer)
            Dim li As ListViewItem

            Try
                ' Row is counted from 1. A value of 0 or less selects the first item, so Row 3
                ' selects index 2.
                Row = Row - 1
                If Row < 0 Then Row = 0
                With lvwView
                    .BeginUpdate()
                    ''Снимаем выделение со всех item'ов (Deselect Any Selected Items)
                    For Each li In .SelectedItems
                        li.Selected = False
                        li.Focused = False
                    Next
                    ''Проверяем количество записей в ListView
                    If Row >= .Items.Count Then
                        .EndUpdate()
                        Exit Sub
                    End If
                    ''Переходим к нужному item'у
                    .Focus()
                    .Items(Row).Selected = True
                    .EnsureVisible(Row)
                    .EndUpdate()
                End With
            Catch ex As Exception
                Throw New Exception("Ошибка в AppConfigForm.GotoRowItemListView (Переход к Item в ListView)" + vbCrLf + _
                                     "данные в момент ошибки" + vbCrLf + _
                                     "lvwView( ListView ) = " + lvwView.ToString + vbCrLf + _
                                     "Row( Строка ListView ) = " + Row.ToString + vbCrLf + vbCrLf + vbCrLf + _
                                     FixIt.ErrorDetails(ex))
            End Try
        End Sub

#End Region

    End Class

End Namespace
