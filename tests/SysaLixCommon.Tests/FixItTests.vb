Imports SysaLix.Common.Logger

Public Class FixItTests
    <Fact>
    Public Sub ErrorDetailsNumbersTheExceptionAndItsInnerOnes()
        Dim details As String = FixIt.ErrorDetails(New Exception("outer", New Exception("inner")))
        Assert.StartsWith("<0>outer<StackTrace/>Stack = ", details)
        Assert.Contains("</0><1>inner<StackTrace/>Stack = ", details)
        Assert.EndsWith("</1>", details)
    End Sub
End Class
