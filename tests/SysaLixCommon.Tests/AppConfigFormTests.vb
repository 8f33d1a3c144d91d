Imports System.IO
Imports SysaLix.Common.XML

Public Class AppConfigFormTests
    ''' <summary>
    ''' Each test gets its own folder under the temp path, named by a new GUID, so config files and
    ''' their ".old" copies from different tests never share a folder.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)

    Private Function NewConfig() As String
        Directory.CreateDirectory(dir)
        Dim file As String = Path.Combine(dir, "Shop.exe.config")
        ' The file uses LF line endings and has one comment line of the form <!-- "key" text -->
        ' above the Port entry; that entry is followed directly by </appSettings> with no white
        ' space, so an Add must insert its own line break before the closing tag.
        System.IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & "<configuration>" & vbLf & _
            "  <appSettings>" & vbLf & "    <!-- ""Port"" main port -->" & vbLf & "    <add key=""Port"" value=""8080"" /></appSettings>" & vbLf & "</configuration>")
        Return file
    End Function

    Private Shared Function Shown(ByVal file As String) As AppConfigForm
        Dim form As New AppConfigForm With {.ConfigFileName = file}
        form.Show()
        ' DoEvents lets the queued window messages be handled before the test reads or clicks any
        ' control.
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub EditorListsSelectsAddsUpdatesAndUndoes()
        Dim file As String = NewConfig()
        Dim form As AppConfigForm = Shown(file)
        Try
            Dim list As ListView = CType(form.Controls("lvSettings"), ListView)
            Dim key As Control = form.Controls("txtSettingKey"), value As Control = form.Controls("txtSettingValue")
            Dim comment As Control = form.Controls("txtSettingComment"), add As Button = CType(form.Controls("cmdAddNew"), Button)
            Assert.Equal({"&Undo All", "&Update Item"}, {form.Controls("cmdUndo").Text, form.Controls("cmdUpdate").Text})
            Assert.Equal({"Port"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray)
            list.Items(0).Selected = True
            ' Selecting a row fills key, value and comment; the comment box gets only the text
            ' after the quoted key, read from the comment line above the entry.
            Assert.Equal({"Port", "8080", "main port"}, {key.Text, value.Text, comment.Text})

            key.Text = "Host" : value.Text = "localhost" : comment.Text = "server name"
            add.PerformClick()
            ' Adding writes the comment line and the entry to the file at once; \s* allows for the
            ' line break and indent that AppSettings.Add puts before each new entry.
            Assert.Matches("<!-- ""Host"" server name -->\s*<add key=""Host"" value=""localhost"" />", System.IO.File.ReadAllText(file))
            Assert.Equal(2, list.Items.Count)

            key.Text = "Password(db)" : value.Text = "pa$$word" : comment.Text = "db password"
            add.PerformClick()
            ' The key holds parentheses and the value holds dollar signs, which the pattern
            ' escapes, so the comment search is checked with such characters in the key.
            Assert.Matches("<!-- ""Password\(db\)"" db password -->\s*<add key=""Password\(db\)"" value=""pa\$\$word"" />", System.IO.File.ReadAllText(file))
            ' The box is emptied first, so the selection below can only refill it by reading the
            ' comment back from the file.
            comment.Text = ""
            list.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Password(db)").Selected = True
            Assert.Equal("db password", comment.Text)

            key.Text = "Port" : value.Text = "9090" : comment.Text = "main port"
            CType(form.Controls("cmdUpdate"), Button).PerformClick()
            Assert.Contains("<add key=""Port"" value=""9090"" />", System.IO.File.ReadAllText(file))
            ' Password(db) was the last row selected; its comment stays.
            Assert.Contains("<!-- ""Password(db)"" db password -->", System.IO.File.ReadAllText(file))

            CType(form.Controls("cmdUndo"), Button).PerformClick()
            ' After Undo the file equals its ".old" copy and has the original Port value again,
            ' and the list is back to its one row.
            Assert.Equal(System.IO.File.ReadAllText(file & ".old"), System.IO.File.ReadAllText(file))
            Assert.Contains("value=""8080""", System.IO.File.ReadAllText(file))
            Assert.Equal(1, list.Items.Count)
        Finally
            form.Close()
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ClosingStoresTheWindowThatTheNextLoadRestores()
        Dim file As String = NewConfig()
        Dim form As AppConfigForm = Shown(file)
        Try
            ' Closing stores these bounds as AppConfigFormLeft, AppConfigFormTop,
            ' AppConfigFormWidth and AppConfigFormHeight in the appSettings of the same file.
            form.SetBounds(40, 50, 600, 400)
            form.Close()
            Using config As New AppSettings(file, "appSettings")
                Assert.Equal({"40", "50", "600", "400"}, {"Left", "Top", "Width", "Height"}.Select(Function(n) config.GetValue("AppConfigForm" & n)).ToArray)
            End Using
            ' A new form on the same file opens at the stored bounds.
            form = Shown(file)
            Assert.Equal(New Rectangle(40, 50, 600, 400), form.Bounds)
        Finally
            form.Close()
            Directory.Delete(dir, True)
        End Try
    End Sub
End Class
