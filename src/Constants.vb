''' <summary>
''' Holds shared string constants and enums: delimiters for flow and Excel-cell text, an HTML page
''' wrapper, and Visual Basic test-fixture snippets kept as text. All are compile-time constants, so
''' changing one changes every place that builds or splits text with it.
''' </summary>
Public Module Constants
    Public Const StartFlow As String = "Start"
    ''' <summary>
    ''' Repeats the text of StartFlow framed by a dash and an equals sign; it is a separate literal,
    ''' so changing StartFlow does not change this separator.
    ''' </summary>
    Public Const StartSeparator As String = " - Start = "
    Public Const StopFlow As String = "Stop"
    Public Const StartIfFlow As String = "StartIf"
    Public Const WhiteColor As String = "(255,255,255)"
    Public Const SeparatorFlow As String = "|"
    Public Const SeparatorRemarks As String = "</remarks/>"
    Public Const ExcelCellSeparator As String = "</xls/>"
    Public Const ExcelCellValueTypeSeparator As String = "<//>"
    Public Const FlowProcessSeparator As String = "</fp/>"
    Public Const MethodDescriptionSeparator As String = "("
    ''' <summary>
    ''' Eleven column titles, Step through Size, joined by ExcelCellSeparator. Splitting on that
    ''' separator yields 11 cells, since the row has no leading or trailing separator.
    ''' </summary>
    Public Const FlowTableHeader As String = "Step" & ExcelCellSeparator & "Task" & ExcelCellSeparator & "Next Step" & ExcelCellSeparator & "Owner" & ExcelCellSeparator & _
                                            "Step Type" & ExcelCellSeparator & "Duration (Days)" & ExcelCellSeparator & "Comments" & ExcelCellSeparator & "Hyperlink" & ExcelCellSeparator & _
                                            "Hyperlink Name" & ExcelCellSeparator & "Connectors Comments" & ExcelCellSeparator & "Size"
    Public Const ListSplitter As String = ","
    Public Const ListEqual As String = "="
    ''' <summary>
    ''' Page prefix that declares windows-1251 as the charset and NewTitle as the title, with CSS
    ''' for classes under .csharpcode. It ends inside an open body element and HtmlFooter supplies
    ''' the closing body and html tags, so page content goes between the two.
    ''' </summary>
    Public Const HtmlHeader As String = "<html><head>" + vbCrLf + "<meta http-equiv='Content-Type' content='text/html; charset=windows-1251'>" + _
                        "<title>NewTitle</title></head><style>.csharpcode, .csharpcode pre" + _
                        "{" + vbTab + _
                        "font-size: small;" + vbTab + _
                        "color: black;" + vbTab + _
                        "font-family: Consolas, ""Courier New"", Courier, Monospace;" + vbTab + _
                        "background-color: #ffffff;" + vbTab + _
                        "/*white-space: pre;*/" + _
                        "}" + _
                        ".csharpcode pre { margin: 0em; }" + _
                        ".csharpcode .rem { color: #008000; }" + _
                        ".csharpcode .kwrd { color: #0000ff; }" + _
                        ".csharpcode .str { color: #006080; }" + _
                        ".csharpcode .op { color: #0000c0; }" + _
                        ".csharpcode .preproc { color: #cc6633; }" + _
                        ".csharpcode .asp { background-color: #ffff00; }" + _
                        ".csharpcode .html { color: #800000; }" + _
                        ".csharpcode .attr { color: #ff0000; }" + _
                        ".csharpcode .alt " + _
                        "{" + vbTab + _
                        "background-color: #f4f4f4;" + vbTab + _
                        "width: 100%;" + vbTab + _
                        "margin: 0em;" + _
                        "}" + _
                        ".csharpcode .lnum { color: #606060; }" + _
                        "</style>" + _
                        "<body>" + vbCrLf
    Public Const HtmlFooter As String = vbCrLf & "</body></html>"
    ''' <summary>
    ''' Visual Basic source held as text: a region with a SetUp-attributed method that assigns a new
    ''' HelpWare to chm. Code it is inserted into must declare chm, projectPath, projectName,
    ''' defaultTopic, title, langId, filter and startPages.
    ''' </summary>
    Public Const SetUp As String = "#Region ""Инициализация теста. Поместите код здесь чтобы инициализировать""" + vbCrLf + _
                                    "    '' тестируемые объекты для всех методов" + vbCrLf + _
                                    "    <SetUp()> Public Sub SetUpTest()" + vbCrLf + _
                                    "        'Инициализация вашего объекта, то то что необходимо тестировать" + vbCrLf + _
                                    "        chm = New SoftHelp.HtmlHelp.HelpWare(projectPath, projectName, defaultTopic, _" + vbCrLf + _
                                    "               defaultTopic, title, langId, filter, startPages)" + vbCrLf + _
                                    "        Console.WriteLine(vbCrLf & ""SetUp() старт начало процедуры, инициализация объекта"")" + vbCrLf + _
                                    "    End Sub" + vbCrLf + _
                                    "#End Region"

    ''' <summary>
    ''' Counterpart text to SetUp: a TearDown-attributed method that sets chm to Nothing and writes
    ''' two console lines.
    ''' </summary>
    Public Const TearDown As String = "#Region ""TearDown """ & vbCrLf & _
                                        "    ''' Деинициализация теста. Поместите код здесь чтобы деинициализировать" & vbCrLf & _
                                        "    ''' тестируемые объекты для всех методов." & vbCrLf & _
                                        "    <TearDown()> Public Sub TearDownTest()" & vbCrLf & _
                                        "        chm = Nothing" & vbCrLf & _
                                        "        Console.WriteLine(""TearDown() завершение процедуры, освобождение ресурсов"" & vbCrLf)" & vbCrLf & _
                                        "        Console.WriteLine(""-----------------------------------------------------"" & vbCrLf)" & vbCrLf & _
                                        "    End Sub" & vbCrLf & _
                                        "#End Region"

    ''' <summary>
    ''' Members take implicit values, from 0 for Bitmap up to 4 for Png.
    ''' </summary>
    Public Enum ImageType
        Bitmap
        Jpeg
        Gif
        Tiff
        Png
    End Enum

    ''' <summary>
    ''' Values are powers of two except ProcessFlow: None 0, Information 1, Failure 2, Warning 4,
    ''' Errors 8. ProcessFlow is 1 + 8 = 9, so a test such as (value And MessageType.Errors)
    ''' &lt;&gt; 0 is true for ProcessFlow as well as for Errors.
    ''' </summary>
    Public Enum MessageType
        None
        Information
        Failure
        Warning = 4
        Errors = 8 'Bad Bad Bad!!!!
        ProcessFlow = Information + Errors
    End Enum

    ''' <summary>
    ''' Declared out of order, but the values run Normal 0, Hidden 1, Minimized 2, Maximized 3, the
    ''' same numbers System.Diagnostics.ProcessWindowStyle uses.
    ''' </summary>
    Public Enum WindowStyle
        Hidden = 1
        Maximized = 3
        Minimized = 2
        Normal = 0
    End Enum

    Public Enum EncodingParameter
        EncodingDefault
        EncodingUTF8
        EncodingUTF7
        EncodingUnicode
    End Enum

End Module
