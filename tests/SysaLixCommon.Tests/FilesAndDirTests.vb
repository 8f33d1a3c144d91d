Imports SysaLix.Common.IO

Public Class FilesAndDirTests
    Inherits TempFolderTest

    ''' <summary>
    ''' UTF-8 without a BOM, so the written fixtures start with their text bytes.
    ''' </summary>
    Private ReadOnly utf8 As New System.Text.UTF8Encoding(False)

    ' Path of name under the test's folder; with text, the file is first written as UTF-8 without BOM.
    Private Function P(ByVal name As String, Optional ByVal text As String = Nothing) As String
        ' Parent folders are created so nested names such as "sub/w.txt" work. Without text only
        ' the path is built, and nothing is created.
        Dim f As String = System.IO.Path.Combine(dir, name)
        If text IsNot Nothing Then
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(f))
            System.IO.File.WriteAllText(f, text, utf8)
        End If
        Return f
    End Function

    ''' <summary>
    ''' Keeps file names only, sorted ordinally and joined with commas, so listings compare
    ''' regardless of order or folder.
    ''' </summary>
    Private Function Names(ByVal list As ArrayList) As String
        Dim a As New List(Of String)
        For Each s As String In list
            a.Add(System.IO.Path.GetFileName(s))
        Next
        a.Sort(StringComparer.Ordinal)
        Return String.Join(",", a)
    End Function

    ' L6
    <Fact>
    Public Sub ReadingJobsReturnTheFileText()
        ' The text holds a CRLF and a lone CR, and the whole-file readers below keep both
        ' unchanged.
        Dim f As String = P("a.txt", "a" & vbCrLf & "b" & vbCr & "c")
        Assert.Equal("a" & vbCrLf & "b" & vbCr & "c", FilesAndDir.FileToString(f))
        Assert.Equal("a" & vbCrLf & "b" & vbCr & "c", FilesAndDir.FileToString(f, System.Text.Encoding.UTF8))
        Assert.Equal("a" & vbCrLf & "b" & vbCr & "c", FilesAndDir.FileToStringBuilder(f, System.Text.Encoding.UTF8).ToString)
        ' With vbCrLf as the separator, the lone CR still splits "b" from "c".
        Assert.Equal({"a", "b", "c"}, FilesAndDir.FileToArray(f, vbCrLf, FilesAndDir.Codes.UTF8))
        ' The default separator handles LF-only text and keeps the empty line as "".
        Assert.Equal({"one", "", "two", "three"}, FilesAndDir.FileToArray(P("lf.txt", "one" & vbLf & vbLf & "two" & vbLf & "three")))
        ' A ";;" separator splits "x;y" at its single ";".
        Assert.Equal({"x", "y"}, FilesAndDir.FileToArray(P("s.txt", "x;y"), ";;"))
        Dim nl As String = Environment.NewLine
        Using fs As New System.IO.FileStream(f, System.IO.FileMode.Open)
            ' The stream is moved to offset 3, yet the result starts with "a". ReadFileStream
            ' reads from the start and ends each line, CR-only ones included, with
            ' Environment.NewLine.
            fs.Seek(3, System.IO.SeekOrigin.Begin)
            Assert.Equal("a" & nl & "b" & nl & "c" & nl, FilesAndDir.ReadFileStream(fs))
        End Using
        ' One Cyrillic letter in UTF-8 without a BOM, read through a StreamReader with its default
        ' encoding.
        Using r As New System.IO.StreamReader(P("r.txt", "б"))
            Assert.Equal("б", FilesAndDir.StreamUtfToString(r))
        End Using
        Using r As New System.IO.StreamReader(f)
            Assert.Equal("a" & vbCrLf & "b" & vbCr & "c", FilesAndDir.StreamWinToString(r))
        End Using
        ' A missing file gives "" here, Nothing from the builder and array forms.
        Assert.Equal("", FilesAndDir.FileToString(P("none.txt")))
        Assert.Null(FilesAndDir.FileToStringBuilder(P("none.txt"), System.Text.Encoding.UTF8))
        Assert.Null(FilesAndDir.FileToArray(P("none.txt")))
    End Sub

    <Fact>
    Public Sub FileToStringGuessesUtf8WithAndWithoutBom()
        ' The ByRef third argument receives the name of the encoding chosen.
        Dim enc As String = ""
        ' Multibyte UTF-8 without a BOM is detected as "UTF8", as is the BOM form below.
        Assert.Equal("aбв", FilesAndDir.FileToString(P("u.txt", "aбв"), "", enc))
        Assert.Equal("UTF8", enc)
        Dim bom As String = P("bom.txt")
        System.IO.File.WriteAllText(bom, "aбв", New System.Text.UTF8Encoding(True))
        Assert.Equal("aбв", FilesAndDir.FileToString(bom, "", enc))
        Assert.Equal("UTF8", enc)
        ' One byte per character: read with the default code page.
        FilesAndDir.FileToString(P("ascii.txt", "abc"), "", enc)
        Assert.Equal("Default", enc)
        ' UTF-8 letters mixed with a byte that is not UTF-8: the round trip fails, so Default.
        Dim mixed As String = P("mixed.txt")
        System.IO.File.WriteAllBytes(mixed, {&HD0, &HB1, &HE0})
        FilesAndDir.FileToString(mixed, "", enc)
        Assert.Equal("Default", enc)
        ' Only the four files written here remain, so the guess removes its ".u.bak" copies.
        Assert.Equal(4, System.IO.Directory.GetFiles(dir).Length)
        ' CompareFiles compares the decoded texts.
        Assert.True(FilesAndDir.CompareFiles(P("u.txt"), bom))
        ' "aбв" and "abc" differ once decoded, and a missing file gives False rather than an
        ' error.
        Assert.False(FilesAndDir.CompareFiles(P("u.txt"), P("ascii.txt")))
        Assert.False(FilesAndDir.CompareFiles(P("u.txt"), P("none.txt")))
        ' Two UTF-8 files whose ".u.bak" names are too long cannot be read: an error, not "equal".
        Assert.Throws(Of Exception)(Sub() FilesAndDir.CompareFiles(P(New String("ж"c, 125) & ".txt", "ж"), P(New String("ж"c, 124) & "a.txt", "жж")))
    End Sub

    ' L7
    <Fact>
    Public Sub WritingJobsWriteTheText()
        Dim nl As String = Environment.NewLine
        ' Neither "sub" here nor "new" below exists yet; WriteFile creates the folder.
        Dim f As String = P("sub/w.txt")
        Assert.True(FilesAndDir.WriteFile(f, "abc" & vbCrLf))
        Assert.Equal("abc" & vbCrLf, System.IO.File.ReadAllText(f))
        ' True appends, so "d" follows the first text.
        Assert.True(FilesAndDir.WriteFile(f, "d", utf8, True))
        Assert.True(FilesAndDir.WriteFile(P("new/n.txt"), "n", utf8))
        Assert.Equal("abc" & vbCrLf & "d", System.IO.File.ReadAllText(f))
        ' The file is overwritten and then appended in UTF-16. The appended part adds no second
        ' BOM, since the file reads back as "бвг".
        Assert.True(FilesAndDir.WriteEncodedFile(f, "бв", System.Text.Encoding.Unicode))
        Assert.True(FilesAndDir.WriteEncodedFile(f, "г", System.Text.Encoding.Unicode, True))
        Assert.Equal("бвг", System.IO.File.ReadAllText(f, System.Text.Encoding.Unicode))
        ' ArrayToFile replaces the file, writes each item followed by the separator, and returns
        ' that text.
        Assert.Equal("x;y;", FilesAndDir.ArrayToFile(f, {"x", "y"}, ";"))
        Assert.True(FilesAndDir.AppendToFile(f, "z"))
        FilesAndDir.AppendTextToFile1(f, "!")
        ' Between them, the two appends add a CRLF before "z" and one after "!".
        Assert.Equal("x;y;" & vbCrLf & "z!" & vbCrLf, System.IO.File.ReadAllText(f))
        ' A 2500-byte buffer whose last byte is 7 checks that the end of a longer stream is
        ' written. "" from WriteStreamToFile means success.
        Dim big(2499) As Byte
        big(2499) = 7
        For Each data As Byte() In {New Byte() {1, 2, 3}, big}
            Using ms As New System.IO.MemoryStream(data)
                Assert.Equal("", FilesAndDir.WriteStreamToFile(ms, f))
            End Using
            Assert.Equal(data, System.IO.File.ReadAllBytes(f))
        Next
    End Sub

    <Fact>
    Public Sub WriteFileRefusesEmptyTextAndReportsFailures()
        Dim f As String = P("w.txt", "keep")
        ' Each writer refuses empty text, and the file keeps "keep".
        Assert.False(FilesAndDir.WriteFile(f, ""))
        Assert.False(FilesAndDir.WriteFile(f, "", utf8))
        Assert.False(FilesAndDir.WriteEncodedFile(f, "", utf8))
        Assert.Equal("keep", System.IO.File.ReadAllText(f))
        ' WriteEncodedFile creates no folder.
        Dim err As String = ""
        ' The ByRef error text names the file.
        Assert.False(FilesAndDir.WriteEncodedFile(P("none/w.txt"), "x", utf8, False, err))
        Assert.Contains("w.txt", err)
        err = ""
        ' A folder path as the target fails with a message in both overloads.
        Assert.False(FilesAndDir.WriteFile(dir, "x", utf8, False, err))
        Assert.NotEqual("", err)
        err = ""
        Assert.False(FilesAndDir.WriteFile(dir, "x", err))
        Assert.NotEqual("", err)
        ' The read fails (the encoding guess's ".u.bak" copy of this UTF-8 file's name is too
        ' long), so AppendTextToFile1 throws and keeps the text.
        Dim longName As String = P(New String("ж"c, 125) & ".txt", "ж")
        Assert.Throws(Of Exception)(Sub() FilesAndDir.AppendTextToFile1(longName, "!"))
        Assert.Equal("ж", System.IO.File.ReadAllText(longName))
    End Sub

    ' L8
    <Fact>
    Public Sub ReplaceInFileAndSearchInFile()
        Dim f As String = P("r.txt", "one two one")
        ' Every occurrence is replaced in place.
        FilesAndDir.ReplaceInFile(f, "one", "1")
        Assert.Equal("1 two 1", System.IO.File.ReadAllText(f))
        ' The search text is a regular expression, so "t\w+" matches "two".
        Assert.True(FilesAndDir.SearchInFile(f, "t\w+"))
        Assert.False(FilesAndDir.SearchInFile(f, "three"))
        ' A missing file gives False, while a read failure, as with the long name, throws.
        Assert.False(FilesAndDir.SearchInFile(P("none.txt"), "t"))
        Assert.Throws(Of Exception)(Sub() FilesAndDir.SearchInFile(P(New String("ж"c, 125) & ".txt", "ж"), "ж"))
        ' An empty search text throws System.Exception itself.
        Assert.Throws(Of Exception)(Sub() FilesAndDir.ReplaceInFile(f, "", "x"))
        ' A missing file causes no error and is not created.
        FilesAndDir.ReplaceInFile(P("none.txt"), "1", "x")
        Assert.False(System.IO.File.Exists(P("none.txt")))
    End Sub

    ' L9
    <Fact>
    Public Sub CopyJobsCopyFilesAndFolders()
        ' The source has a file with an extension, one without, and a folder whose name holds a
        ' dot.
        Dim src As String = P("src")
        P("src/a.txt", "a")
        P("src/LICENSE", "n")
        P("src/v1.2/z.txt", "z")
        System.IO.Directory.CreateDirectory(P("cf"))
        ' The call takes level 0, the entries of src, and a target with a trailing "/". Every
        ' entry is copied, subfolders included.
        FilesAndDir.CopyFolders(0, New System.IO.DirectoryInfo(src).GetFileSystemInfos, P("cf") & "/")
        Assert.Equal("a", System.IO.File.ReadAllText(P("cf/a.txt")))
        Assert.Equal("n", System.IO.File.ReadAllText(P("cf/LICENSE")))
        Assert.Equal("z", System.IO.File.ReadAllText(P("cf/v1.2/z.txt")))
        ' CopyDirRecurse's default filter ".*" skips a file without extension.
        Assert.Equal("x" & System.IO.Path.DirectorySeparatorChar, FilesAndDir.AppendTerminalBackSlash("x" & New String(System.IO.Path.DirectorySeparatorChar, 2)))
        ' The target "dr" does not exist beforehand.
        FilesAndDir.CopyDirRecurse(src, P("dr"))
        Assert.Equal("a", System.IO.File.ReadAllText(P("dr/a.txt")))
        Assert.Equal("z", System.IO.File.ReadAllText(P("dr/v1.2/z.txt")))
        Assert.False(System.IO.File.Exists(P("dr/LICENSE")))
        ' CopyFile replaces an existing target and leaves no .bak.
        Dim t As String = P("c/t.txt", "old")
        Assert.True(FilesAndDir.CopyFile(P("src/a.txt"), t))
        Assert.Equal("a", System.IO.File.ReadAllText(t))
        Assert.False(System.IO.File.Exists(t & ".bak"))
        ' A missing source gives False.
        Assert.False(FilesAndDir.CopyFile(P("none.txt"), t))
    End Sub

    <Fact>
    Public Sub MoveJobsMoveFiles()
        Dim a As String = P("a.txt", "a")
        ' The move creates the target folder "m".
        Assert.True(FilesAndDir.MoveFile(a, P("m/a.txt")))
        Assert.False(System.IO.File.Exists(a))
        Assert.False(FilesAndDir.MoveFile(a, P("m/a.txt")))
        Assert.False(System.IO.File.Exists(P("m/a.txt")))
        ' MoveFileWithLock copies the file, then deletes the source.
        Assert.True(FilesAndDir.MoveFileWithLock(P("b.txt", "b"), P("l.txt")))
        Assert.Equal("b", System.IO.File.ReadAllText(P("l.txt")))
        Assert.False(System.IO.File.Exists(P("b.txt")))
        P("s/1.txt", "1")
        P("s/2.txt", "2")
        ' Every file of "s" goes to "bk", which is created, and "s" is left with no files.
        Assert.True(FilesAndDir.MoveAllFilesToBackup(P("s"), P("bk")))
        Assert.Equal("1.txt,2.txt", String.Join(",", System.IO.Directory.GetFiles(P("bk")).Select(Function(x) System.IO.Path.GetFileName(x)).OrderBy(Function(x) x)))
        Assert.Empty(System.IO.Directory.GetFiles(P("s")))
    End Sub

    <Fact>
    Public Sub MoveFileWithLockFailsWhenTheCopyFails()
        ' /proc/self/mem opens for reading and writing but cannot be read from offset 0.
        Assert.False(FilesAndDir.MoveFileWithLock("/proc/self/mem", P("mem")))
        ' This one is copied but cannot be deleted: the copy is removed and the result is False.
        Assert.False(FilesAndDir.MoveFileWithLock("/proc/self/oom_score_adj", P("oom")))
        Assert.False(System.IO.File.Exists(P("oom")))
    End Sub

    <Fact>
    Public Sub DeleteAndCreateJobs()
        Dim f As String = P("ro.txt", "x")
        System.IO.File.SetAttributes(f, System.IO.FileAttributes.ReadOnly)
        ' A read-only file is still deleted, and deleting a missing file also returns True.
        Assert.True(FilesAndDir.FileDelete(f))
        Assert.False(System.IO.File.Exists(f))
        Assert.True(FilesAndDir.FileDelete(f))
        P("dd/x.txt", "x")
        ' Without recursion a non-empty folder is not removed, and the Shared ErrorString names
        ' it.
        Assert.False(FilesAndDir.DeleteDir(P("dd"), False))
        Assert.Contains("dd", FilesAndDir.ErrorString)
        Assert.True(FilesAndDir.DeleteDir(P("dd"), True))
        Assert.False(System.IO.Directory.Exists(P("dd")))
        ' A folder that is already gone counts as success.
        Assert.True(FilesAndDir.DeleteDir(P("dd"), False))
        ' Intermediate folders are created too.
        Assert.True(FilesAndDir.CreateDir(P("cd/e")))
        Assert.True(System.IO.Directory.Exists(P("cd/e")))
        ' Failures, such as "/t" at the root or a path already taken by a file, return False
        ' instead of throwing.
        Assert.False(FilesAndDir.CreateDir("/t"))
        Assert.False(FilesAndDir.CreateDir(P("ro2.txt", "x")))
    End Sub

    <Fact>
    Public Sub KillTmpFilesDeletesFilesWhoseNameHoldsTheMask()
        ' The folder's own name contains the mask, but only files are deleted.
        Dim k As String = P("x~tmp")
        P("x~tmp/a~tmp.txt", "a")
        P("x~tmp/b.txt", "b")
        Dim inSub As String = P("x~tmp/sub/f~tmp.txt", "f")
        ' Without the third argument, only files directly in the folder are checked; True also
        ' walks the subfolders.
        FilesAndDir.KillTmpFiles("~tmp", k)
        Assert.Equal({System.IO.Path.Combine(k, "b.txt")}, System.IO.Directory.GetFiles(k))
        Assert.True(System.IO.File.Exists(inSub))
        FilesAndDir.KillTmpFiles("~tmp", k, True)
        Assert.False(System.IO.File.Exists(inSub))
    End Sub

    <Fact>
    Public Sub DeleteOldFilesKeepsTheLastNames()
        For i As Integer = 1 To 5
            P(i & ".log", "x")
        Next
        P("6.txt", "x")
        ' Of the five .log files, the last two names, 4 and 5, stay. 6.txt does not match the
        ' mask.
        Assert.True(FilesAndDir.DeleteOldFiles(dir, "*.log", 2))
        Assert.Equal("4.log,5.log,6.txt", String.Join(",", System.IO.Directory.GetFiles(dir).Select(Function(x) System.IO.Path.GetFileName(x)).OrderBy(Function(x) x)))
        Dim missing As String = P("none")
        Assert.False(FilesAndDir.DeleteOldFiles(missing, "*", 0))
        Assert.Contains("none", missing)
        Assert.NotEqual(P("none"), missing)
    End Sub

    ' L10
    <Fact>
    Public Sub ListingJobsListFilesAndFolders()
        P("a.txt", "a")
        P("b.log", "b")
        P("c.dat", "c")
        P("sub/d.txt", "d")
        P("sub/e.log", "e")
        P("sub/deep/f.txt", "f")
        Dim l As New ArrayList
        ' TrueRecursion with "*.txt" finds a, sub/d and sub/deep/f.
        Assert.True(FilesAndDir.GetFilesListRecursion(dir, l, FilesAndDir.IsRecursion.TrueRecursion, "*.txt"))
        Assert.Equal("a.txt,d.txt,f.txt", Names(l))
        l.Clear()
        ' FalseRecursion with the default mask lists every file of the top folder only.
        Assert.True(FilesAndDir.GetFilesListRecursion(dir, l, FilesAndDir.IsRecursion.FalseRecursion))
        Assert.Equal("a.txt,b.log,c.dat", Names(l))
        l.Clear()
        ' A file path gives a list holding just that path.
        Assert.True(FilesAndDir.GetFilesListRecursion(P("a.txt"), l))
        Assert.Equal({P("a.txt")}, l.ToArray)
        l.Clear()
        ' Folders are listed recursively by default, so "deep" appears beside "sub".
        Assert.True(FilesAndDir.GetFoldersListRecursion(dir, l))
        Assert.Equal("deep,sub", Names(l))
        l.Clear()
        Assert.True(FilesAndDir.GetFoldersListRecursion(dir, l, FilesAndDir.IsRecursion.FalseRecursion))
        Assert.Equal("sub", Names(l))
        Dim err As String = ""
        ' A missing folder gives False and an error naming it; the two skipped optional arguments
        ' keep their defaults.
        Assert.False(FilesAndDir.GetFoldersListRecursion(P("none"), l, , , err))
        Assert.Contains("none", err)
    End Sub

    <Fact>
    Public Sub GetFilesListByFilterAppliesFilterMaskAndNameFormAtEveryLevel()
        P("a.txt", "a")
        P("b.log", "b")
        P("sub/d.txt", "d")
        P("sub/e.log", "e")
        P("sub/f.dat", "f")
        Dim l As New ArrayList
        ' With the defaults, every file at every level is listed.
        Assert.True(FilesAndDir.GetFilesListByFilter(dir, l))
        Assert.Equal("a.txt,b.log,d.txt,e.log,f.dat", Names(l))
        l.Clear()
        ' The extensions ".txt .log", an empty mask and "sub" leave only sub's .txt and .log
        ' files. False makes the list hold bare names, unlike the full path in the last case.
        Assert.True(FilesAndDir.GetFilesListByFilter(dir, l, FilesAndDir.IsRecursion.TrueRecursion, ".txt .log", "", "sub", False))
        Assert.Equal({"d.txt", "e.log"}, l.ToArray.Cast(Of String).OrderBy(Function(x) x))
        l.Clear()
        Assert.True(FilesAndDir.GetFilesListByFilter(dir, l, FilesAndDir.IsRecursion.FalseRecursion, ".log"))
        Assert.Equal({P("b.log")}, l.ToArray)
    End Sub

    <Fact>
    Public Sub AcceptFileMatchesExtensionPatterns()
        ' Patterns are separated by spaces, "?" matches one character, and case is ignored. True
        ' keeps the matches, False keeps the rest.
        Assert.True(FilesAndDir.AcceptFile("a.LOG", ".txt .lo?", True))
        Assert.False(FilesAndDir.AcceptFile("a.dat", ".txt .lo?", True))
        Assert.True(FilesAndDir.AcceptFile("a.dat", ".txt .lo?", False))
        ' With ";" as the separator, the empty pattern after it accepts a name without an
        ' extension.
        Assert.True(FilesAndDir.AcceptFile("noext", ".txt;", True, ";"))
    End Sub

    ' L11
    <Fact>
    Public Sub FileStatusSizeAndOpen()
        Dim f As String = P("s.txt", "12345")
        Assert.True(FilesAndDir.GetStatusFile(f))
        ' With True the file is also opened, which fails below while a handle holds it with
        ' FileShare.None.
        Assert.True(FilesAndDir.GetStatusFile(f, True))
        Assert.False(FilesAndDir.GetStatusFile(P("none.txt")))
        ' The size is in bytes, and a missing file gives 0.
        Assert.Equal(5L, FilesAndDir.GetFileSize(f))
        Assert.Equal(0L, FilesAndDir.GetFileSize(P("none.txt")))
        Using fs As System.IO.FileStream = FilesAndDir.OpenFileWithParameters(f, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None)
            Dim response As String = ""
            Assert.False(FilesAndDir.GetStatusFile(f, True, response))
            Assert.NotEqual("", response)
        End Using
        ' A missing file gives Nothing instead of throwing.
        Assert.Null(FilesAndDir.OpenFileWithParameters(P("none.txt"), System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read))
    End Sub

    <Fact>
    Public Sub PathTextHelpers()
        ' Gives the name of the folder holding the file, with a leading separator.
        Assert.Equal("/b", FilesAndDir.GetParentDirectoryName("/r/a/b/f.txt"))
        ' The page sits two levels below /site, so two "../" lead back before img/x.png.
        Assert.Equal("../../img/x.png", FilesAndDir.GetRelativePathFromCurrentFile("/site/a/b/page.htm", "/site/img/x.png", "/site"))
        Assert.Equal("img/x.png", FilesAndDir.GetRelativePathFromCurrentFile("/site/page.htm", "/site/img/x.png", "/site"))
        ' An empty current file makes the path relative to the root.
        Assert.Equal("img/x.png", FilesAndDir.GetRelativePathFromCurrentFile("", "/site/img/x.png", "/site"))
        ' A path outside the root comes back unchanged, and an empty root gives "".
        Assert.Equal("D:\x.png", FilesAndDir.GetRelativePathFromCurrentFile("", "D:\x.png", "/site"))
        Assert.Equal("", FilesAndDir.GetRelativePathFromCurrentFile("", "/site/x.png", ""))
        ' The trailing separator is ignored and two levels are dropped. Asking for more levels
        ' than exist gives "".
        Assert.Equal("/a", FilesAndDir.BackToRoot("/a/b/c/", 2))
        Assert.Equal("/srv/data", FilesAndDir.BackToRoot("/srv/data/logs", 1))
        Assert.Equal("", FilesAndDir.BackToRoot("/a", 2))
        ' ":", "," and "?" are removed. IsBadFileName flags "," but not "|".
        Assert.Equal("abc.txt", FilesAndDir.GetSafeFileName("a:b,c?.txt"))
        Assert.True(FilesAndDir.IsBadFileName("a,b.txt"))
        Assert.False(FilesAndDir.IsBadFileName("a|b.txt"))
    End Sub

    <Fact>
    Public Sub EnvironmentAndCultureLookups()
        Dim oldApp As String = Environment.GetEnvironmentVariable("APPDATA")
        Dim oldUser As String = Environment.GetEnvironmentVariable("USERPROFILE")
        Dim oldCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' With APPDATA unset, its value is built from USERPROFILE plus "Application Data".
            Environment.SetEnvironmentVariable("APPDATA", Nothing)
            Environment.SetEnvironmentVariable("USERPROFILE", "/home/u")
            Assert.Equal("/home/u", FilesAndDir.GetEnvironmentInfo("USERPROFILE"))
            Assert.StartsWith("/home/u", FilesAndDir.GetEnvironmentInfo("APPDATA"))
            Assert.EndsWith("Application Data", FilesAndDir.GetEnvironmentInfo("APPDATA"))
            ' With an unknown name, the ByRef text gets the variables as "NAME = value" lines
            ' ending in CRLF.
            Dim all As String = "-" & vbCrLf
            FilesAndDir.GetEnvironmentInfo("none", all)
            Assert.Contains("USERPROFILE = /home/u" & vbCrLf, all)
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
            ' ru-RU uses "," as its currency decimal separator, and an unknown property name gives
            ' "".
            Assert.Equal(",", FilesAndDir.GetCurrentCultureInfo("CurrencyDecimalSeparator"))
            Assert.Equal("", FilesAndDir.GetCurrentCultureInfo("Other"))
        Finally
            Environment.SetEnvironmentVariable("APPDATA", oldApp)
            Environment.SetEnvironmentVariable("USERPROFILE", oldUser)
            Threading.Thread.CurrentThread.CurrentCulture = oldCulture
        End Try
    End Sub

    <Fact>
    Public Sub GetTemplatePathReadsTheRegistry()
        ' A unique key under HKLM\SOFTWARE. Substring(9) cuts the 9 characters of "SOFTWARE\", so
        ' GetTemplatePath gets the rest and must find it below SOFTWARE.
        Dim key As String = "SOFTWARE\SysaLixTest" & Guid.NewGuid.ToString("N")
        Try
            Using k As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(key)
                k.SetValue("TemplatePath", "/templates")
            End Using
            Assert.Equal("/templates", FilesAndDir.GetTemplatePath(key.Substring(9)))
        Finally
            ' False lets the cleanup pass quietly if the key was never made.
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(key, False)
        End Try
    End Sub

    <Fact>
    Public Sub GetEmbeddedResourceReadsAFormResource()
        ' The path of the assembly holding FilesAndDir, whose form resources are read.
        Dim exe As String = GetType(FilesAndDir).Assembly.Location
        Using s As System.IO.Stream = FilesAndDir.GetEmbeddedResource(exe, "AppConfigForm.resources")
            Dim b(3) As Byte
            ' Only the first four bytes are read, and they are compared as one UInt32 against a
            ' fixed header value.
            s.Read(b, 0, 4)
            Assert.Equal(&HBEEFCACEUI, BitConverter.ToUInt32(b, 0))
        End Using
        ' An unknown resource name gives Nothing.
        Assert.Null(FilesAndDir.GetEmbeddedResource(exe, "none.txt"))
    End Sub
End Class
