Imports System.IO
Imports SysaLix.Common.XML

Public Class AppSettingsTests
    <Fact>
    Public Sub AddUpdateGetValueEnumerateAndSaveOnDispose()
        Dim file As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".config")
        Try
            ' With create True and an empty root name, the file and its configuration/appSettings
            ' section are made on the first Add; AutoSave is False, so only Dispose writes them.
            Using config As New AppSettings(file, True, "", "appSettings")
                config.Add("a", "1", "", "")
                config.Add(New AppSetting("b", "2", "", ""))
                ' A second Add of "a" changes the value of the existing entry, and Update of "b"
                ' does the same, so each key stays one entry.
                config.Add("a", "3", "", "")
                config.Update(New AppSetting("b", "4", "", ""))
                Assert.Equal("3", config.GetValue("a"))
                Assert.Null(config.GetValue("none"))
            End Using
            ' Opening again without create shows that Dispose saved the file, and the entries come
            ' back in file order, a before b.
            Using config As New AppSettings(file, "appSettings")
                Assert.Equal({"a=3", "b=4"}, config.Select(Function(s) s.Key & "=" & s.Value).ToArray)
            End Using
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub StringsFillArrayAndComboFromAConfigKey()
        Dim file As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".config")
        System.IO.File.WriteAllText(file, "<configuration><appSettings><add key=""list"" value=""a|b|c""/>" & _
                                          "<add key=""combo"" value=""x|y|z|1""/></appSettings></configuration>")
        Try
            Assert.Equal({"a", "b", "c"}, SysaLix.Common.Helper.Strings.FillArrayByKey(file, "list"))
            ' FillCombo's last part is the index of the selected item.
            Dim combo As New ComboBox
            ' From "x|y|z|1" the combo gets x, y and z, and the last part, 1, selects the item at
            ' index 1, "y".
            Assert.True(SysaLix.Common.Helper.Strings.FillComboByKey(combo, file, "combo"))
            Assert.Equal({"x", "y", "z"}, combo.Items.Cast(Of String).ToArray)
            Assert.Equal("y", combo.SelectedItem)
            ' An empty string gives False and leaves the three items already in the combo.
            Assert.False(SysaLix.Common.Helper.Strings.FillCombo(combo, ""))
            Assert.Equal(3, combo.Items.Count)
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub
End Class
