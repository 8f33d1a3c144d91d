Imports System.IO
Imports H = SysaLix.Common.DevEnv.Helper

Public Class DevEnvHelperTests
    Inherits TempFolderTest

    ''' <summary>
    ''' Fixtures are joined with vbCrLf, the separator the parsers below are given or expect,
    ''' whatever the platform's own newline.
    ''' </summary>
    Private Shared Function Crlf(ParamArray lines() As String) As String
        Return String.Join(vbCrLf, lines)
    End Function

    Private Function WriteTemp(name As String, text As String) As String
        Dim file As String = Path.Combine(dir, name)
        System.IO.File.WriteAllText(file, text)
        Return file
    End Function

    ''' <summary>
    ''' An indented Function header with two Integer parameters, reused as input for stubs, variable
    ''' parsing, templates and procedure info.
    ''' </summary>
    Private Const AddHeader As String = "        Public Function Add(ByVal a As Integer, ByVal b As Integer) As Integer"

    ' L22
    <Fact>
    Public Sub GetTestsProceduresBuildsStubsAndGetMissingTestsReturnsAbsentOnes()
        ' Source for one class: Add with a full summary, then a constructor and Hello, each
        ' preceded by a summary block.
        Dim source As String = Crlf("Namespace App", "    Public Class Calc",
            "        ''' <summary>", "        ''' Adds two numbers", "        ''' </summary>",
            "        ''' <param name='a'> first </param>", AddHeader,
            "            Return a + b", "        End Function",
            "        ''' <summary>", "        ''' Makes one", "        ''' </summary>",
            "        Public Sub New()", "        End Sub",
            "        ''' <summary>", "        ''' Says hello", "        ''' </summary>",
            "        Public Sub Hello(ByVal name As String)", "        End Sub",
            "    End Class", "End Namespace")
        ' The second argument is the SetUp template, whose "classNameSpace" is replaced; the third
        ' opens the output of GetMissingTests.
        Dim tests As ArrayList = H.GetTestsProcedures(source, "init classNameSpace", "done")
        ' SetUp and TearDown come first, then one entry per public method, and the constructor New
        ' gets none. Items are read late bound through methodName and methodTest.
        Assert.Equal({"SetUp", "TearDown", "Add", "Hello"}, tests.ToArray().Select(Function(t) CStr(t.methodName)))
        ' "classNameSpace" becomes the creation of an instance of the namespace-qualified class,
        ' App.Calc.
        Assert.Equal("init myObject = New App.Calc", tests(0).methodTest)
        Dim addTest As String = tests(2).methodTest
        ' The region title joins the test name AddTest with the summary's text, "Adds two
        ' numbers".
        Assert.StartsWith("#Region ""AddTest Adds two numbers""" & vbCrLf & "' <summary>", addTest)
        ' Every stub line is commented out with "'", and each parameter becomes a Dim of its
        ' declared type set to Nothing.
        Assert.Contains("'<Test()> Public Sub AddTest()" & vbCrLf & "'Console.WriteLine(vbTab & ""AddTest - Начало - Adds two numbers"")" & vbCrLf &
                        "'Dim a As Integer = Nothing" & vbCrLf & "'Dim b As Integer = Nothing", addTest)
        ' The assert line calls the method with its parameter names and leaves a placeholder for
        ' the expected object.
        Assert.Contains("'Assert.AreEqual(Add(a, b), Ваш Объект)", addTest)
        Assert.EndsWith("'End Sub" & vbCrLf & "#End Region" & vbCrLf, addTest)
        Assert.Contains("'Assert.AreEqual(Hello(name), Ваш Объект)", tests(3).methodTest)

        Dim testFile As String = Crlf("Public Class CalcTests", "    <SetUp()> Public Sub SetUpTest()", "    End Sub",
                                      "    <Test()> Public Sub AddTest()", "    End Sub", "End Class")
        ' Only Hello's stub is reported, after "done" and a blank line, and each piece is followed
        ' by a blank line. TearDown is absent from the file but is not listed.
        Assert.Equal("done" & vbCrLf & vbCrLf & tests(3).methodTest & vbCrLf & vbCrLf, H.GetMissingTests(testFile, tests))
    End Sub

    <Fact>
    Public Sub GetProcedureNameTellsTheKindOfDeclaration()
        ' Each row holds a declaration, the expected name and the kind code: Function 0, Property
        ' 1, field 2, Enum 3, Class 4, Namespace 5.
        Dim cases(,) As String = {{AddHeader, "Add", "0"}, {"    Public Property Count() As Integer", "Count", "1"},
                                  {"    Private count As Integer", "count", "2"}, {"    Public Enum Colors", "Colors", "3"},
                                  {"    Public Class Calc", "Calc", "4"}, {"Namespace App", "App", "5"}, {"Option Strict On", "", "x"}}
        For i As Integer = 0 To cases.GetUpperBound(0)
            ' The kind is preset to "x", so the last row, an Option line, proves that an
            ' unrecognised line returns "" and leaves the ByRef kind alone.
            Dim kind As String = "x"
            Assert.Equal(cases(i, 1), H.GetProcedureName(cases(i, 0), kind))
            Assert.Equal(cases(i, 2), kind)
        Next
    End Sub

    <Fact>
    Public Sub GetVariablesNamesParametersAndNoneWithoutParenthesis()
        Dim text As String = AddHeader
        Dim names As ArrayList = Nothing
        ' GetVariables returns the names joined with commas, and fills the names list. It also
        ' replaces the ByRef text with one commented Dim per parameter, each ending in CRLF.
        Assert.Equal("a, b", H.GetVariables(text, names))
        Assert.Equal("'Dim a As Integer = Nothing" & vbCrLf & "'Dim b As Integer = Nothing" & vbCrLf, text)
        Assert.Equal({"a", "b"}, names.ToArray())
        ' Empty parentheses, or none at all, give "" and clear the text.
        text = "Public Sub Run() "
        Assert.Equal("", H.GetVariables(text, names))
        Assert.Equal("", text)
        text = "Dim x As Integer"
        Assert.Equal("", H.GetVariables(text, names))
        Assert.Equal("", text)
    End Sub

    <Fact>
    Public Sub GetLastSubstringTakesLastMatchingLineAndLinesAbove()
        Dim text As String = Crlf("A", "S", "B", "S", "C")
        ' The last "S" line is the fourth line. One line above it is "B", and everything from
        ' there to the end comes back with each line ending in CRLF.
        Assert.Equal("B" & vbCrLf & "S" & vbCrLf & "C" & vbCrLf, H.GetLastSubstring(text, "S", vbCrLf, 1))
        ' Asking for more lines above than exist returns the whole text, still CRLF-terminated.
        Assert.Equal(text & vbCrLf, H.GetLastSubstring(text, "S", vbCrLf, 9))
        ' No matching line gives Nothing, not "".
        Assert.Null(H.GetLastSubstring(text, "Q"))
    End Sub

    ' L23
    <Fact>
    Public Sub GetProcedureCommentsBuildsTemplateForEachKind()
        ' The comment templates use Environment.NewLine, unlike the CRLF fixtures, so the expected
        ' values are built with it.
        Dim nl As String = Environment.NewLine
        Dim fn As String = H.GetProcedureComments(AddHeader)
        ' The Function template holds the region title with the name and "(_)", the header and the
        ' summary. Then comes one <param> per argument with a placeholder description, and then
        ' the return section.
        Assert.StartsWith("#Region  "" Add (_)""" & nl & H.CommentHeader & nl & H.CommentSummary & nl &
                          "''' <param name='a'> Description_missing </param>" & nl & "''' <param name='b'> Description_missing </param>" & nl &
                          H.CommentReturn, fn)
        ' The history line carries the current user name, and the rest of it is not fixed, so only
        ' this part is checked.
        Assert.Contains("''' <history>[" & Environment.UserName & "] ", fn)
        Assert.EndsWith(H.CommentHeader, fn)
        ' A Property gets only the summary. An unrecognised line such as Option Strict falls back
        ' to the same.
        Assert.Equal(H.CommentSummary, H.GetProcedureComments("    Public Property Count() As Integer"))
        Assert.Equal(H.CommentSummaryEnum, H.GetProcedureComments("    Public Enum Colors"))
        ' A Class gets the summary, the class remarks, the developer section and a history line.
        Assert.StartsWith(H.CommentSummary & nl & H.CommentRemarksClass & nl & H.CommentDeveloper & nl & "''' <history>[",
                          H.GetProcedureComments("    Public Class Calc"))
        ' A Namespace gets the file section instead, ending with a blank line.
        Assert.Equal(H.CommentFile & nl & H.CommentRemarks & nl & H.CommentDeveloper & nl & nl,
                     H.GetProcedureComments("Namespace App"))
        Assert.Equal(H.CommentSummary, H.GetProcedureComments("Option Strict On"))
    End Sub

    <Fact>
    Public Sub GetAllProcedureInfoReadsNamesCommentsAndControl()
        ' The project's RootNamespace "App" is prefixed to the file's own Namespace Tools, giving
        ' App.Tools below.
        Dim project As String = WriteTemp("App.vbproj", Crlf("<Project>", "  <PropertyGroup>", "    <RootNamespace>App</RootNamespace>", "  </PropertyGroup>", "</Project>"))
        Dim file As String = WriteTemp("Calc.vb", Crlf("Namespace Tools", "    Public Class Calc", "    End Class", "End Namespace"))
        Dim commented As String = Crlf("        ''' <summary>", "        ''' Adds two numbers", "        ''' </summary>",
                                       "        ''' <param name='a'> first </param>", "        ''' <param name='b'> second </param>",
                                       "        ''' <remarks>", "        ''' <para>Sums</para>", "        ''' </remarks>", AddHeader)
        ' The comment block and header give the procedure's details, while the file and project
        ' supply the namespace and class.
        Dim info As H.ProcedureInfo = H.GetAllProcedureInfo(commented, file, project)
        Assert.Equal("App", info.RootNameSpace)
        Assert.Equal("App.Tools", info.ClassNameSpaceFull)
        Assert.Equal("Calc", info.ClassName)
        Assert.Equal("Add", info.ProcedureName)
        Assert.Equal("0", info.ProcedureType)
        Assert.Equal("a, b", info.VariablesList)
        ' The first summary line keeps its "'''" but loses the indentation.
        Assert.Equal("''' Adds two numbers", info.SummaryFirstLine)
        Assert.Equal("</remarks/>         ''' <para>Sums</para>         '''", info.Remarks)
        ' There is one line per parameter. It names the parameter with its <param> description in
        ' parentheses, appends its ToString value and ends in a VB line continuation.
        Assert.Equal("""a( first ) = "" + a.ToString + vbcrlf + _" & vbCrLf & """b( second ) = "" + b.ToString + vbcrlf + _" & vbCrLf, info.VariablesList1)
        ' The comment is valid because a and b each have a <param>. Renaming b's tag to c below
        ' makes it invalid.
        Assert.True(info.IsCommentValid)
        Assert.Equal(H.Region, info.ProcedureRegion)
        Assert.False(H.GetAllProcedureInfo(commented.Replace("'b'", "'c'"), file, project).IsCommentValid)

        ' For an event handler, the name before "_" is the control. Its prefix "btn" is looked up,
        ' and the action text starts with "[".
        info = H.GetAllProcedureInfo("    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs)", file, project)
        Assert.Equal("btnOk", info.ControlName)
        Assert.Equal("btn", info.ShortName)
        Assert.Equal("[Кнопка", info.ActionName)
        ' Without a comment block, the Sub gets a comment that starts like the Function template
        ' from GetProcedureComments.
        Assert.StartsWith("#Region  "" btnOk_Click (_)""", info.ProcedureComment)
        Assert.Equal(H.CommentSummaryEnum, H.GetAllProcedureInfo("    Public Enum Colors", file, project).ProcedureComment)
        Dim names As ArrayList = Nothing
        ' "sender" is left out, and a name in double quotes is not recognised, so only "x" is
        ' collected.
        H.GetVariablesFromComments(Crlf("''' <param name='sender'> s </param>", "''' <param name=""q""> q </param>", "''' <param name='x'> v </param>"), names)
        Assert.Equal({"x"}, names.ToArray())
    End Sub

    <Fact>
    Public Sub ControlPrefixAndActionNames()
        ' Known prefixes are taken from the start of the handler name. "Form1" gives "", and so
        ' does an action lookup for "lbl".
        Assert.Equal("lv", H.GetControlShortName("lvItems_DoubleClick"))
        Assert.Equal("pb", H.GetControlShortName("pbLogo_Click"))
        Assert.Equal("[Таблица выбора", H.GetActionName("lv"))
        Assert.Equal("", H.GetControlShortName("Form1_Load"))
        Assert.Equal("", H.GetActionName("lbl"))
    End Sub

    ' L24
    <Fact>
    Public Sub WriteToStringsReplacesOrAppendsADeclaration()
        Dim file As String = WriteTemp("Strings.vb", Crlf("Friend Class Strings", "    ' Texts shown on the controls of the main form, one line each",
            "    Friend Shared btnOk As String = ""OK""", "    Friend Shared lblName As String = ""Name""", "End Class"))
        ' A pattern matching the whole btnOk line, newline included, is replaced by a new
        ' declaration holding "Done".
        Assert.True(H.WriteToStrings(file, "^.*\sbtnOk\s.*\n", "btnOk", "Done"))
        ' Nothing matches btnNo, so a declaration in the same Friend Shared form is appended
        ' before End Class.
        Assert.True(H.WriteToStrings(file, "\sbtnNo\s", "btnNo", "No"))
        ' A Nothing value writes the declaration with no string literal and adds a comment line
        ' before End Class.
        Assert.True(H.WriteToStrings(file, "\spbLogo\s", "pbLogo", Nothing))
        Dim text As String = System.IO.File.ReadAllText(file)
        ' "End Class" is found only as words of its own, not inside "Friend Class".
        Assert.StartsWith("Friend Class Strings" & vbCrLf, text)
        Assert.Contains(Crlf("    Friend Shared btnOk As String = ""Done""", "    Friend Shared lblName As String = ""Name""",
                             "    Friend Shared btnNo As String = ""No""", "    Friend Shared pbLogo As String = '"), text)
        Assert.Contains(Crlf("'графическая кнопка или контрол без свойства Text", "End Class"), text)
        ' When the pattern matches, a Nothing value throws System.Exception instead of writing.
        Assert.Throws(Of Exception)(Function() H.WriteToStrings(file, "\sbtnOk\s", "btnOk", Nothing))

        ' A Module keeps its End Module line and gets no Shared members.
        Dim moduleFile As String = WriteTemp("ModuleStrings.vb", Crlf("Module Strings", "    ' Texts shown on the controls of the main form, one line each",
            "    Friend btnOk As String = ""OK""", "End Module"))
        ' In a Module, the appended member is Friend without Shared, and it is still placed before
        ' End Module.
        Assert.True(H.WriteToStrings(moduleFile, "\sbtnNo\s", "btnNo", "No"))
        Assert.True(H.WriteToStrings(moduleFile, "^.*\sbtnOk\s.*\n", "btnOk", "Done"))
        Assert.Contains(Crlf("    Friend btnOk As String = ""Done""", "    Friend btnNo As String = ""No""", "End Module"), System.IO.File.ReadAllText(moduleFile))

        ' Without a closing line, the error box (closed here by a timer) is shown and nothing is written.
        Dim noEnd As String = WriteTemp("NoEnd.vb", "Friend Class Strings")
        ' The WinForms timer fires on the message loop that the modal box runs, so Tick can close
        ' the box while WriteToStrings waits.
        Using closer As New Timer With {.Interval = 300, .Enabled = True}
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).ToList().ForEach(Sub(f) f.Close())
            Assert.False(H.WriteToStrings(noEnd, "\sbtnNo\s", "btnNo", "No"))
        End Using
        ' The failed call leaves the file text exactly as it was written.
        Assert.Equal("Friend Class Strings", System.IO.File.ReadAllText(noEnd))
    End Sub

    <Fact>
    Public Sub WriteToPrepareHelpAndControlDescriptionReplaceOrInsert()
        Dim file As String = Path.Combine(dir, "Form.vb")
        ' PrepareHelp ends with the marker "End Sub 'prepareHelp", which is where new lines are
        ' inserted.
        Dim help As String = Crlf("    Private Sub PrepareHelp()", "        btnOk.Text = ""OK""", "    End Sub 'prepareHelp", "")
        ' The match starts at btnOk, so the original indentation stays, and the replacement is
        ' given without indentation.
        help = H.WriteToPrepareHelp("btnOk\.Text[^\r]*", "btnOk.Text = ""Done""", help, file)
        Assert.Equal(Crlf("    Private Sub PrepareHelp()", "        btnOk.Text = ""Done""", "    End Sub 'prepareHelp", ""), help)
        ' With no match, the text goes in, with its own indentation, just before the End Sub
        ' marker.
        help = H.WriteToPrepareHelp("lblName\.Text[^\r]*", "        lblName.Text = ""Name""", help, file)
        Assert.Contains(Crlf("        btnOk.Text = ""Done""", "        lblName.Text = ""Name""", "    End Sub 'prepareHelp"), help)
        ' Each call also writes the whole result to the file.
        Assert.Equal(help, System.IO.File.ReadAllText(file))

        Dim desc As String = Crlf("#Region ""ControlDescription""", "    ' btnOk: OK button", "#End Region 'ControlDescription", "")
        ' The same rule holds in the ControlDescription region, whose end marker is "#End Region
        ' 'ControlDescription". The "    ' " before btnOk survives the replacement.
        desc = H.WriteToControlDescription("btnOk:[^\r]*", "btnOk: Done button", desc, file)
        Assert.Contains("    ' btnOk: Done button" & vbCrLf, desc)
        ' The new line is inserted as given before the end marker, followed by CRLF.
        desc = H.WriteToControlDescription("lblName:[^\r]*", "    ' lblName: name label", desc, file)
        Assert.Contains(Crlf("    ' btnOk: Done button", "    ' lblName: name label", "#End Region 'ControlDescription"), desc)
        Assert.Equal(desc, System.IO.File.ReadAllText(file))
    End Sub

    ' L25
    <Fact>
    Public Sub GetTestResultsReadsFailuresCount()
        ' GetTestResults returns the failures attribute of the test-results root, here 13.
        Dim file As String = WriteTemp("TestResult.xml", Crlf("<?xml version=""1.0"" encoding=""utf-8""?>",
            "<test-results name=""Calc.Tests.dll"" total=""20"" errors=""0"" failures=""13"" not-run=""0"">", "</test-results>"))
        Assert.Equal(13, H.GetTestResults(file))
        ' A missing file gives -1, and a file with a different root element throws
        ' System.Exception.
        Assert.Equal(-1, H.GetTestResults(Path.Combine(dir, "none.xml")))
        Assert.Throws(Of Exception)(Function() H.GetTestResults(WriteTemp("Other.xml", "<results failures=""1""/>")))
    End Sub
End Class
