Imports System.Runtime.InteropServices
Imports SysaLix.Common.Shell

' The stand-ins notepad.exe and Wzzip.exe must be on PATH (run-tests.sh puts stubs/bin there).
' Processes are started from a copy of /bin/sleep under a name of its own, so that stopping
' processes by name touches no process of anyone else.
Public Class ShellUtilsTests
    Implements IDisposable

    ''' <summary>
    ''' The folder, the process name and the copied sleep binary are unique to each test instance.
    ''' GetProcessesByName(name) therefore matches only processes that these tests start.
    ''' </summary>
    Private ReadOnly dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly name As String = "sx" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly sleeper As String = System.IO.Path.Combine(dir, name)

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder and its own copy
    ''' of sleep.
    ''' </summary>
    Public Sub New()
        System.IO.Directory.CreateDirectory(dir)
        System.IO.File.Copy("/bin/sleep", sleeper)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Leftover sleepers are killed before their executable's folder is deleted.
        For Each p As Process In Process.GetProcessesByName(name)
            If Not p.HasExited Then p.Kill()
        Next
        System.IO.Directory.Delete(dir, True)
    End Sub

    ' True once count processes of that name run: a started one takes the name a moment after
    ' Process.Start returns, and a killed one goes a moment after the kill.
    Private Function Running(ByVal count As Integer) As Boolean
        ' Makes 50 tries 100 ms apart, so it waits about five seconds before giving up.
        For i As Integer = 1 To 50
            If Process.GetProcessesByName(name).Length = count Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    <Fact>
    Public Sub RunAppWaitReturnsTheExitCode()
        ' RunAppWait returns the script's exit code 3. With False as the fourth argument, the
        ' result is 0 rather than that code.
        Assert.Equal(3, Utils.RunAppWait("/bin/sh", "-c ""exit 3""", Constants.WindowStyle.Hidden))
        Assert.Equal(0, Utils.RunAppWait("/bin/sh", "-c ""sleep 1; exit 3""", Constants.WindowStyle.Hidden, False))
        ' Starting a missing program throws. The message names both the method and the path it
        ' tried.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() Utils.RunAppWait(sleeper & "-missing", "", Constants.WindowStyle.Normal))
        Assert.Contains("Utils.RunAppWait", ex.Message)
        Assert.Contains(sleeper & "-missing", ex.Message)
    End Sub

    <Fact>
    Public Sub RunAppWaitTimeOutStopsTheProgramAfterItsTimeLimit()
        ' The sleeper would run for 30 s and the limit is 500 ms. The lower bound allows timer
        ' slack, and the upper bound shows the program was stopped well before 30 s.
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Utils.RunAppWaitTimeOut(sleeper, "30", 500)
        Assert.InRange(watch.ElapsedMilliseconds, 490, 10000)
        Assert.True(Running(0))
    End Sub

    <Fact>
    Public Sub StartAppAndWaitThenKillProcessStopsTheProgram()
        Dim shell As New Utils
        ' Before anything is started there is no process to kill. After a waited run of a shell
        ' that has exited, there is again nothing to kill.
        Assert.False(shell.KillProcess())
        Assert.True(shell.StartAppAndWait(sleeper, "30", Constants.WindowStyle.Normal, False))
        Assert.True(Running(1))
        Assert.True(shell.KillProcess())
        Assert.True(Running(0))
        Assert.True(shell.StartAppAndWait("/bin/sh", "-c ""exit 0""", Constants.WindowStyle.Normal))
        Assert.False(shell.KillProcess())
    End Sub

    <Fact>
    Public Sub KillAllProcessStopsEveryProcessOfTheName()
        Process.Start(sleeper, "30")
        Process.Start(sleeper, "30")
        Assert.True(Running(2))
        Assert.True(Utils.KillAllProcess(name))
        Assert.True(Running(0))
    End Sub

    <Fact>
    Public Sub FindProcessAndKillProcessMatchNameAndWindowTitle()
        ' The title is read from the process itself, so these checks depend only on how
        ' FindProcess compares name and title.
        Dim started As Process = Process.Start(sleeper, "30")
        Assert.True(Running(1))
        Dim title As String = started.MainWindowTitle
        Assert.NotEqual(IntPtr.Zero, Utils.FindProcess(name, title))
        Assert.Equal(IntPtr.Zero, Utils.FindProcess(name, title & " other"))
        Assert.Equal(IntPtr.Zero, Utils.FindProcess(name & "x", title))
        ' With False as the last argument, KillProcess reports a match, but the process keeps
        ' running, as the HasExited check below shows. With True and a wrong title, it returns
        ' False.
        Assert.True(Utils.KillProcess(name, title, 100, False))
        Assert.False(Utils.KillProcess(name, title & " other", 100, True))
        Assert.False(started.HasExited)
        Utils.KillProcess(name, title, 100, True)
        Assert.True(Running(0))
        ' Started through sh, so not this process's child: only FindProcess's handle reaches it, and
        ' that handle must still read the process after a collection.
        Process.Start("/bin/sh", "-c '" & sleeper & " 30 &'").WaitForExit()
        Assert.True(Running(1))
        ' The array holds the handle and the by-ref exit-code slot for the reflected call.
        ' GetExitCodeProcess is not public, so it is reached through the framework's internal
        ' NativeMethods.
        Dim exitCode As Object() = {Utils.FindProcess(name, title), 0}
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Assert.True(CBool(GetType(Process).Assembly.GetType("Microsoft.Win32.NativeMethods").GetMethod("GetExitCodeProcess", {GetType(IntPtr), GetType(Integer).MakeByRefType()}).Invoke(Nothing, exitCode)))
    End Sub

    <Fact>
    Public Sub ExecuteFileStartsTheFile()
        Assert.True(Utils.ExecuteFile("/bin/true", Constants.WindowStyle.Hidden))
        ' ExecuteFile wraps failures in a SystemException whose message starts with a fixed
        ' prefix.
        Dim ex As SystemException = Assert.Throws(Of SystemException)(Function() Utils.ExecuteFile(sleeper & "-missing", Constants.WindowStyle.Normal))
        Assert.StartsWith("Error in ExecuteFile", ex.Message)
    End Sub

    <Fact>
    Public Sub CompressFilesZipsTheListedAndGivenFiles()
        Dim zip As String = System.IO.Path.Combine(dir, "out.zip")
        Dim list As String = System.IO.Path.Combine(dir, "list.txt")
        System.IO.File.WriteAllText(System.IO.Path.Combine(dir, "a.txt"), "a")
        System.IO.File.WriteAllText(System.IO.Path.Combine(dir, "b.txt"), "bb")
        System.IO.File.WriteAllText(list, System.IO.Path.Combine(dir, "a.txt"))
        Assert.Equal("", Utils.CompressFiles("-a", zip, "@" & list, System.IO.Path.Combine(dir, "b.txt")))
        Using archive As System.IO.Compression.ZipArchive = System.IO.Compression.ZipFile.OpenRead(zip)
            Assert.Equal({"a.txt", "b.txt"}, archive.Entries.Select(Function(e) e.FullName).OrderBy(Function(n) n))
            ' b.txt holds "bb", so its entry is 2 bytes long.
            Assert.Equal(2, archive.GetEntry("b.txt").Length)
        End Using
    End Sub

    ''' <summary>
    ''' These libc calls redirect the whole process's descriptor 1, which a started child inherits
    ''' as its standard output.
    ''' </summary>
    <DllImport("libc")>
    Private Shared Function dup(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")>
    Private Shared Function dup2(ByVal fd As Integer, ByVal toFd As Integer) As Integer
    End Function
    <DllImport("libc")>
    Private Shared Function close(ByVal fd As Integer) As Integer
    End Function

    <Fact>
    Public Sub ShowInNotepadStartsTheStandInWithTheFile()
        ' The stand-in writes to the standard output it inherits, so that is a file meanwhile.
        Dim note As String = System.IO.Path.Combine(dir, "note.txt")
        Dim output As String = System.IO.Path.Combine(dir, "output.txt")
        System.IO.File.WriteAllText(note, "hello")
        ' Keeps a copy of the real stdout so it can be restored in Finally, even if ShowInNotepad
        ' throws. The spare descriptor is then closed.
        Dim saved As Integer = dup(1)
        Using out As New System.IO.FileStream(output, System.IO.FileMode.Create)
            dup2(out.SafeFileHandle.DangerousGetHandle().ToInt32(), 1)
            Try
                Utils.ShowInNotepad(note)
            Finally
                dup2(saved, 1)
                close(saved)
            End Try
        End Using
        For i As Integer = 1 To 100
            If System.IO.File.ReadAllText(output).Contains(vbLf) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("notepad: " & note & " (5 bytes)" & vbLf, System.IO.File.ReadAllText(output))
    End Sub
End Class
