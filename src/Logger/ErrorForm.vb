Option Strict On
Option Explicit On 

Imports System.Reflection
Imports SysaLix.Common.IO

Namespace Logger

Public Class ErrorForm

    ''' <summary>
    ''' Raw report text, set by the caller before Load; Load removes each numbered block from it, so
    ''' afterwards it holds only the text outside the blocks.
    ''' </summary>
    Public ClipboardMsg As String = String.Empty
    Public Language As String = "en"
    ''' <summary>
    ''' Starts False and is set only when the config file exists and its value converts to Boolean.
    ''' </summary>
    Public Obfuscation As Boolean = False
    ''' <summary>
    ''' Stays 0 until Load computes it; Resize uses it both as the height floor and as a width
    ''' floor.
    ''' </summary>
    Dim meMinHeight As Short
    Dim Strings As StringsEn = New StringsEn
    Dim Errors As ErrorsEn = New ErrorsEn

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

      Dim configFileName As String
      Dim savedAppConfigFile As String
      Dim parts() As String
      Try
         ' FullName has the form "Name, Version=..., Culture=..., PublicKeyToken=...", so after
         ' the split parts(0) is the simple name. For "Tool" the path becomes
         ' APPDATA\Tool\Tool.exe.config.
         configFileName = _
               Reflection.Assembly.GetEntryAssembly.FullName

         parts = configFileName.Split(CChar(","))
         configFileName = _
             System.IO.Path.Combine(FilesAndDir.GetEnvironmentInfo("APPDATA", ""), _
               parts(0), parts(0) & ".exe.config")
      Catch ex As Exception
         configFileName = ""
      End Try

      savedAppConfigFile = Wrapper.appConfigFile

      'is there a config file ?
      If System.IO.File.Exists(configFileName) = False Then
      Else
         savedAppConfigFile = Wrapper.appConfigFile
         ' Wrapper.appConfigFile is shared with other callers, so it is pointed at this file only
         ' long enough to read one value.
         Wrapper.appConfigFile = configFileName

         Try
            Obfuscation = _
              CType(Wrapper.GetValueFromAppConfig("Obfuscation", "appSettings"), Boolean)
         Catch ex As Exception
         End Try
      End If

      ' Language is read during construction, so a value assigned after New does not change the
      ' help file chosen here.
      Select Case Language
         Case "ru-RU", "ru", "Ru", "RU", "rU"
            HelpProvider.HelpNamespace = Application.StartupPath & "\1ch-ru.chm"
         Case Else
            Strings = New StringsEn
            Errors = New ErrorsEn
            HelpProvider.HelpNamespace = Application.StartupPath & "\1ch-en.chm"
      End Select

      ' Restores the shared path in both branches so later Wrapper reads use the original file.
      Wrapper.appConfigFile = savedAppConfigFile

    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, _
                                    ByVal e As System.EventArgs) _
                            Handles btnClose.Click
        Me.Dispose()
        Me.Close()
    End Sub

    Private Sub btnCopy_Click(ByVal sender As Object, _
                              ByVal e As System.EventArgs) _
                      Handles btnCopy.Click
        Try
            ' Passing True keeps the text on the clipboard after the application exits; clipboard
            ' errors are ignored.
            System.Windows.Forms.Clipboard.SetDataObject(Me.txtFirstError.Text & _
                                                      vbNewLine & vbNewLine & _
                                                      Me.txtStackTrace.Text, True)
        Catch ex As Exception
        End Try
    End Sub

   Private Sub ErrorForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
      ' The whole trace, up to the end of its numbered block.
      Const stackPattern As String = "<StackTrace/>Stack.*?(?=</\d+>)"
      Dim s As String
      Dim obfuscatedString As String
      Dim f As New RegexExp.FindReplace(ClipboardMsg)
      Dim n As Integer
      Me.txtStackTrace.Text = "=====================================================================================================================" & Environment.NewLine

      ' Without any "<StackTrace/>" marker, the whole message is shown unparsed as the first
      ' error.
      If ClipboardMsg.IndexOf("<StackTrace/>") >= 0 Then
         ' Finds the lowest-numbered block from 0 to 10. The block is cut out of ClipboardMsg, its
         ' stack part is found by searching only inside the block, and the block's own tags are
         ' removed.
         For n = 0 To 10
            s = f.GetOneMatch("<" & n & ">.*?</" & n & ">", _
                              False, RegexExp.FindReplace.regexExpOptions.CMSWC)
            If s <> "" Then
               Me.ClipboardMsg = ClipboardMsg.Replace(s, "")
               f.TextToParse = ClipboardMsg
               f.TextToParse = s
               obfuscatedString = f.GetOneMatch(stackPattern, _
                                               False, _
                                               RegexExp.FindReplace.regexExpOptions.CMSWC)
               If Obfuscation Then
                  s = s.Replace(obfuscatedString, "")
               End If
               f.TextToParse = Me.ClipboardMsg
               s = s.Replace("<" & n & ">", "").Replace("</" & n & ">", "")
               s = s.Replace("<StackTrace/>Stack = ", "Error source" & Environment.NewLine)
            End If

            If s <> "" Then
               Me.txtFirstError.Text = s
               Exit For
            End If
         Next

         ' Resumes at the next number. If blocks 0 to 10 were all missing, the loop left n at 11,
         ' so scanning continues at 12.
         n = n + 1
         ' Blocks must be numbered consecutively: the first missing number ends the scan. For
         ' blocks 0, 1 and 2, block 0 is the first error, blocks 1 and 2 are appended to the
         ' trace, and 3 stops the scan.
         For n = n To 999
            s = f.GetOneMatch("<" & n & ">.*?</" & n & ">", _
                              False, RegexExp.FindReplace.regexExpOptions.CMSWC)
            If s = "" Then
               ' Whatever text lay outside the blocks is placed above the first error.
               Me.txtFirstError.Text = Me.ClipboardMsg & vbNewLine & Me.txtFirstError.Text

               Exit For
            Else
               Me.ClipboardMsg = ClipboardMsg.Replace(s, "")
               f.TextToParse = ClipboardMsg
               f.TextToParse = s
               obfuscatedString = f.GetOneMatch(stackPattern, _
                                               False, _
                                               RegexExp.FindReplace.regexExpOptions.CMSWC)
               If Obfuscation Then
                  s = s.Replace(obfuscatedString, "")
               End If
               f.TextToParse = Me.ClipboardMsg
               s = s.Replace("<" & n & ">", "").Replace("</" & n & ">", "")
               s = s.Replace("<StackTrace/>Stack = ", "Error source" & Environment.NewLine)
               Me.txtStackTrace.Text = Me.txtStackTrace.Text & s & Environment.NewLine & _
                                         "=====================================================================================================================" & Environment.NewLine
            End If
         Next
      Else
         Me.txtFirstError.Text = ClipboardMsg
      End If

      ' The collapsed height is 40 pixels below the top of the trace box, so the form opens
      ' showing little of the trace until it is expanded.
      Me.meMinHeight = _
             CShort(Me.txtStackTrace.Location.Y + 40)
      Me.Height = Me.meMinHeight

      Me.prepareHelp()

      Me.TopMost = True
      Me.Activate()
      Me.Focus()
      Me.txtFirstError.SelectionStart = Me.txtFirstError.Text.Length
      Me.txtFirstError.Focus()
    End Sub


    Private Sub ErrorForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
        Me.Dispose()
        Me.Close()
    End Sub

    Private Sub ErrorForm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        If Me.Width <= Me.meMinHeight Then
            Me.Width = Me.meMinHeight
        End If

        ' With meMinHeight = 200, a height of 220 is snapped back to 200 and the buttons are
        ' hidden. That assignment raises Resize again, and the check below then sees 200, so the
        ' buttons stay hidden. A height of 240 shows them.
        If Me.Height <= Me.meMinHeight + 32 Then
            Me.Height = Me.meMinHeight
            Me.btnCopy.Visible = False
            Me.btnClose.Visible = False
        End If
        If Me.Height > Me.meMinHeight + 4 Then
            Me.btnCopy.Visible = True
            Me.btnClose.Visible = True

        End If
        If Me.Width < 439 Then Me.Width = 440
    End Sub

    Private Sub btnStackTrace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStackTrace.Click
        ' 464 is well above the collapse threshold, so Resize leaves the height alone and the
        ' buttons stay visible.
        Me.Height = 464
        Me.btnCopy.Visible = True
        Me.btnClose.Visible = True
    End Sub


    Private Sub ErrorForm_KeyUp(ByVal sender As System.Object, _
                                ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            ' KeyPreview is True, so the form sees Escape before the focused control. Close raises
            ' Closed, whose handler disposes the form (disposing it here, inside the key event,
            ' left the caller's window disabled after ShowDialog on Mono).
            Me.Close()
        End If
    End Sub

    Private Sub prepareHelp()
        ' Any exception skips the rest of the setup, leaving later captions and help keywords
        ' unset.
        Try
            ' select any control (in this case the form) as the control from
            ' which the extender provider will provide helpstring for other controls
            Me.HelpProvider.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TableOfContents)
            ToolTip.SetToolTip(btnStackTrace, Strings.TTbtnStackTrace)
            btnStackTrace.Text = Strings.btnStackTrace
            btnStackTrace.FlatStyle = FlatStyle.System
            ToolTip.SetToolTip(btnCopy, Strings.TTbtnCopy)
            btnCopy.Text = Strings.btnCopy
            lblHowtTo.Text = Strings.lblHowtTo
            ToolTip.SetToolTip(lblHowtTo, Strings.TTlblHowtTo)
            ' Help keywords always come from StringsEn.TTError, whatever Strings holds. F1 on each
            ' of these controls opens the keyword index of the file chosen in the constructor.
            Me.HelpProvider.SetHelpKeyword(lblHowtTo, StringsEn.TTError)
            Me.HelpProvider.SetHelpNavigator(lblHowtTo, System.Windows.Forms.HelpNavigator.KeywordIndex)
            lblHowtTo.FlatStyle = FlatStyle.System

            Me.HelpProvider.SetHelpKeyword(btnStackTrace, StringsEn.TTError)
            Me.HelpProvider.SetHelpNavigator(btnStackTrace, System.Windows.Forms.HelpNavigator.KeywordIndex)

            lblInformation.Text = Strings.lblInformation
            ToolTip.SetToolTip(lblInformation, Strings.TTlblInformation)
            Me.HelpProvider.SetHelpKeyword(lblInformation, StringsEn.TTError)
            Me.HelpProvider.SetHelpNavigator(lblInformation, System.Windows.Forms.HelpNavigator.KeywordIndex)
            lblInformation.FlatStyle = FlatStyle.System

            Me.HelpProvider.SetHelpKeyword(Me.txtFirstError, StringsEn.TTError)
            Me.HelpProvider.SetHelpKeyword(Me.txtStackTrace, StringsEn.TTError)
            Me.HelpProvider.SetHelpKeyword(Me.btnClose, StringsEn.TTError)
            Me.HelpProvider.SetHelpKeyword(Me.btnCopy, StringsEn.TTError)


            Me.HelpProvider.SetHelpNavigator(Me.txtFirstError, System.Windows.Forms.HelpNavigator.KeywordIndex)
            Me.HelpProvider.SetHelpNavigator(Me.txtStackTrace, System.Windows.Forms.HelpNavigator.KeywordIndex)
            Me.HelpProvider.SetHelpNavigator(Me.btnClose, System.Windows.Forms.HelpNavigator.KeywordIndex)
            Me.HelpProvider.SetHelpNavigator(Me.btnCopy, System.Windows.Forms.HelpNavigator.KeywordIndex)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same expansion as btnStackTrace_Click.
    ''' </summary>
    Private Sub lblStackTrace_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Me.Height = 464
        Me.btnCopy.Visible = True
        Me.btnClose.Visible = True
    End Sub

End Class

End Namespace
