Imports SysaLix.Common.DevEnv

Public Class CodeMetricsTests
    ''' <summary>
    ''' The procedure Add spans 16 lines, from its Function line to End Function, with one of its
    ''' parameters continued onto the next line.
    ''' </summary>
    Private Shared ReadOnly ClassText As String = String.Join(vbCrLf, {
        "Public Class Calc",
        "    ''' <summary>Adds</summary>",
        "    Public Shared Function Add(ByVal a As Integer, _",
        "                               ByVal b As Integer) As Integer",
        "        ' first a, then b",
        "",
        "        If a > 0 Then",
        "            For i As Integer = 1 To 2",
        "            Next",
        "        ElseIf b > 0 Then",
        "        End If",
        "        Select Case a",
        "            Case 1",
        "        End Select",
        "        Do While a < 0",
        "        Loop",
        "        Return a + b",
        "    End Function",
        "End Class"})

    <Fact>
    Public Sub MeasuresAProcedureInItsClass()
        Dim m As CodeMetrics.Metrics = CodeMetrics.GetProcedireMetrics(ClassText, "Add")
        Assert.Equal("Add", m.procedureName)
        Assert.Equal(16, m.totalLinesProcedure)
        ' Only the line "' first a, then b" counts as a comment, because the XML summary stands
        ' above the Function line and is outside the procedure.
        Assert.Equal(1, m.commnentsLine)
        Assert.Equal(1, m.emptyLinesCount)
        Assert.Equal(1, m.logicalLines)
        Assert.Equal(13, m.linesOfCode)
        ' If, ElseIf, Case, Do and For, plus the one path; Select Case and End If add nothing.
        Assert.Equal(6, m.cyclomaticComplexity)
    End Sub

    <Fact>
    Public Sub MissingProcedureGivesEmptyMetrics()
        ' A name that matches no procedure gives Metrics whose name is Nothing and whose counts
        ' are zero.
        Dim m As CodeMetrics.Metrics = CodeMetrics.GetProcedireMetrics(ClassText, "Sub2")
        Assert.Null(m.procedureName)
        Assert.Equal(0, m.totalLinesProcedure)
        Assert.Equal(0, m.cyclomaticComplexity)
    End Sub
End Class
