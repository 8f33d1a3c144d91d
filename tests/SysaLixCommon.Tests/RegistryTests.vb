Imports System.IO
Imports Microsoft.Win32
Imports SysaLix.Common.Shell

' Mono keeps LocalMachine and ClassesRoot under MONO_REGISTRY_PATH (run-tests.sh points it at a temp
' folder), read once at the first registry use in the process. Mono saves a changed key when a key opened with the
' same name text is closed, or at exit, so each test reads its keys back with the names the code
' used (closing them) before the keys are deleted; a changed key left unsaved in a deleted folder
' fails the process at exit.
Public Class RegistryTests
    Implements IDisposable
    Private ReadOnly name As String = "sysalixtest" & Guid.NewGuid().ToString("N")
    Private ReadOnly reg As New RegistryHelper()

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each root As RegistryKey In {Registry.LocalMachine, Registry.ClassesRoot}
            For Each key As String In {name, name & "_auto_file", "Applications\" & name & ".exe", "." & name}
                root.DeleteSubKeyTree(key, False)
            Next
        Next
    End Sub

    Private Shared Function Read(root As RegistryKey, key As String, Optional valueName As String = "") As Object
        Using k As RegistryKey = root.OpenSubKey(key)
            Return k.GetValue(valueName)
        End Using
    End Function

    <Fact>
    Public Sub WriteReadAndDeleteAValue()
        Dim key As String = name & "\settings", value As Object = Nothing
        Assert.True(reg.WriteValue(reg.HKeyLocalMachine, key, "Port", 8080))
        Assert.True(reg.WriteValue(reg.HKeyLocalMachine, key, "Host", "localhost"))
        Assert.True(reg.ReadValue(reg.HKeyLocalMachine, key, "Port", value))
        Assert.Equal(8080, value)
        Assert.True(reg.DeleteValue(reg.HKeyLocalMachine, key, "Port"))
        Assert.False(reg.DeleteValue(reg.HKeyLocalMachine, key, "Port"))
        Assert.True(reg.ReadValue(reg.HKeyLocalMachine, key, "Port", value))
        Assert.Null(value)
        Assert.False(reg.ReadValue(reg.HKeyLocalMachine, name & "\none", "Port", value))
        Assert.False(reg.DeleteValue(reg.HKeyLocalMachine, name & "\none", "Port"))
        Assert.Equal("localhost", Read(Registry.LocalMachine, key, "Host"))
    End Sub

    <Fact>
    Public Sub CreateListAndDeleteSubKeys()
        Dim subKeys() As String = Nothing
        Assert.True(reg.CreateSubKey(reg.HKeyLocalMachine, name & "\a\b"))
        Assert.True(reg.CreateSubKey(reg.HKeyLocalMachine, name & "\a\b"))
        Assert.True(reg.CreateSubKey(reg.HKeyLocalMachine, name & "\c"))
        Assert.True(reg.GetAllSubKeys(reg.HKeyLocalMachine, name, subKeys))
        Assert.Equal({"a", "c"}, subKeys.OrderBy(Function(s) s))
        Assert.False(reg.GetAllSubKeys(reg.HKeyLocalMachine, name & "\none", subKeys))
        Assert.Equal(2, subKeys.Length)
        Assert.False(reg.DeleteSubKey(reg.HKeyLocalMachine, name & "\a"))
        Assert.True(reg.DeleteSubKey(reg.HKeyLocalMachine, name & "\c"))
        Assert.True(reg.DeleteSubKey(reg.HKeyLocalMachine, name & "\c"))
        Assert.True(reg.GetAllSubKeys(reg.HKeyLocalMachine, name, subKeys))
        Assert.Equal({"a"}, subKeys)
    End Sub

    <Fact>
    Public Sub AssociateFileRegistersTheExtensionAndItsCommands()
        Dim cr As RegistryKey = Registry.ClassesRoot, cls As String = name & "_auto_file\"
        Utils.AssociateFile("." & name, "SysaLix text", name, name & ".exe", "/usr/bin/sx ""%1""", "/usr/share/sx.ico", "Open with sx")
        Assert.Equal(name & "_auto_file", Read(cr, "." & name))
        Assert.Equal("SysaLix text", Read(cr, cls))
        Assert.Equal({"0", "8"}, {Read(cr, cls, "EditFlags").ToString(), Read(cr, cls, "BrowserFlags").ToString()})
        Assert.Equal("/usr/share/sx.ico", Read(cr, cls & "DefaultIcon\"))
        Assert.Equal("open", Read(cr, cls & "shell\"))
        Assert.Equal("Open with sx", Read(cr, cls & "shell\open\"))
        Assert.Equal("/usr/bin/sx ""%1""", Read(cr, cls & "shell\open\command\"))
        Assert.Equal(name, Read(cr, cls & "shell\open\ddeexec\Application\"))
        Assert.Equal("system", Read(cr, cls & "shell\open\ddeexec\Topic\"))
        Assert.Equal("/usr/bin/sx ""%1""", Read(cr, "Applications\" & name & ".exe\shell\open\command\"))
    End Sub
End Class
