Imports SysaLix.Common.FileSystemWatcher

Public Class WatcherTests
    Inherits TempFolderTest

    ''' <summary>
    ''' Returns the path inside this test's folder and also writes the file when text is given.
    ''' </summary>
    Private Function P(ByVal name As String, Optional ByVal text As String = Nothing) As String
        Dim f As String = System.IO.Path.Combine(dir, name)
        If text IsNot Nothing Then System.IO.File.WriteAllText(f, text)
        Return f
    End Function

    ' L12
    <Fact>
    Public Sub StartWatcherRaisesFolderFileChangedForACreatedFile()
        Dim w As New Watcher
        ' The handler runs on the watcher's thread, and the blocking collection hands each message
        ' to the test thread.
        Dim got As New System.Collections.Concurrent.BlockingCollection(Of String)
        AddHandler w.FolderFileChanged, Sub(m) got.Add(m)
        Assert.True(w.StartWatcher(dir, False, False, False, False, True, False, True, False, True))
        Dim msg As String = ""
        Try
            P("new.txt", "x")
            ' Skips other events, waiting up to ten seconds for each, until the Created message
            ' for new.txt arrives. If it never comes, msg holds the last message and the assert
            ' below fails.
            Do While got.TryTake(msg, 10000) AndAlso Not msg.StartsWith("Created: |" & P("new.txt") & "|")
            Loop
        Finally
            w.StopWatcher()
        End Try
        Assert.StartsWith("Created: |" & P("new.txt") & "|", msg)
        ' A folder that does not exist makes StartWatcher return False.
        Assert.False(New Watcher().StartWatcher(P("none"), False, False, False, False, True, False, True, False, True))
    End Sub

    ' L9
    <Fact>
    Public Sub MoveSafeFileMovesANonEmptyFileAndDropsAnEmptyOne()
        Dim w As New Watcher
        Assert.True(w.MoveSafeFile(P("a.txt", "abc"), P("b.txt")))
        Assert.Equal("abc", System.IO.File.ReadAllText(P("b.txt")))
        Assert.False(System.IO.File.Exists(P("a.txt")))
        ' An empty source is deleted instead of moved and gives False, and so does a missing
        ' source.
        Assert.False(w.MoveSafeFile(P("e.txt", ""), P("f.txt")))
        Assert.False(System.IO.File.Exists(P("e.txt")))
        Assert.False(System.IO.File.Exists(P("f.txt")))
        Assert.False(w.MoveSafeFile(P("none.txt"), P("g.txt")))
    End Sub

    <Fact>
    Public Sub MoveSafeFileRepeatMovesAFileAndFailsOnAMissingOne()
        ' The Shared repeating form moves a non-empty file. A missing or empty source gives False,
        ' and no destination is created for the missing one.
        Assert.True(Watcher.MoveSafeFileRepeat(P("a.txt", "abc"), P("b.txt")))
        Assert.Equal("abc", System.IO.File.ReadAllText(P("b.txt")))
        Assert.False(System.IO.File.Exists(P("a.txt")))
        Assert.False(Watcher.MoveSafeFileRepeat(P("none.txt"), P("c.txt")))
        Assert.False(System.IO.File.Exists(P("c.txt")))
        Assert.False(Watcher.MoveSafeFileRepeat(P("e.txt", ""), P("f.txt")))
    End Sub
End Class
