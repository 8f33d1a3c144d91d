Imports System.IO
Imports SysaLix.Common
Imports SysaLix.Common.Logger

Public Class FixItTests
    <Fact>
    Public Sub ErrorDetailsNumbersTheExceptionAndItsInnerOnes()
        Dim details As String = FixIt.ErrorDetails(New Exception("outer", New Exception("inner")))
        Assert.StartsWith("<0>outer<StackTrace/>Stack = ", details)
        Assert.Contains("</0><1>inner<StackTrace/>Stack = ", details)
        Assert.EndsWith("</1>", details)
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Sub Fail()
        Throw New Exception("inner")
    End Sub

    ' "outer" thrown with a one-line stack around "inner", thrown with a two-line stack (Fail is
    ' not inlined, so it keeps its own stack line under Mono).
    Private Shared Function Thrown() As Exception
        Try
            Try
                Fail()
            Catch ex As Exception
                Throw New Exception("outer", ex)
            End Try
        Catch ex As Exception
            Return ex
        End Try
    End Function

    ' Shows ErrorForm non-modally with text + blocks; returns (first error, details) and closes it.
    Private Shared Function Shown(ByVal message As String, Optional ByVal obfuscation As Boolean = False) As String()
        Dim form As New ErrorForm
        form.ClipboardMsg = message
        form.Obfuscation = obfuscation
        form.Show()
        Application.DoEvents()
        Dim texts() As String = {form.Controls("txtFirstError").Text, form.Controls("txtStackTrace").Text}
        form.Close()
        Return texts
    End Function

    <Fact>
    Public Sub ErrorFormShowsTheFirstErrorOnTopAndTheRestBehindDetails()
        Dim saved As String = Wrapper.appConfigFile
        Dim texts() As String = Shown("While saving" & FixIt.ErrorDetails(Thrown()))
        Assert.StartsWith("While saving", texts(0))
        Assert.Contains("outerError source", texts(0))
        Assert.Contains("Thrown", texts(0))
        Assert.DoesNotContain("inner", texts(0))
        Assert.Contains("inner", texts(1))
        ' With no Obfuscation config the form leaves Wrapper's config file as it found it.
        Assert.Equal(saved, Wrapper.appConfigFile)
    End Sub

    ' The Obfuscation setting is read from %APPDATA%/<entry assembly>/<entry assembly>.exe.config, but
    ' xunit runs tests in an AppDomain without an entry assembly, so it is set here directly.
    <Fact>
    Public Sub ObfuscationHidesTheStack()
        Dim texts() As String = Shown(FixIt.ErrorDetails(Thrown()), True)
        Assert.Equal("outer", texts(0).Trim)
        Assert.DoesNotContain("at ", texts(1))
        Assert.Contains("inner", texts(1))
    End Sub

    <Fact>
    Public Sub WrapperReadsItsConfigAndLogsBesideIt()
        Dim saved As String = Wrapper.appConfigFile
        Dim dir As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
        Directory.CreateDirectory(dir)
        Try
            Wrapper.appConfigFile = Path.Combine(dir, "Shop.exe.config")
            File.WriteAllText(Wrapper.appConfigFile, _
                "<configuration><appSettings><add key=""Port"" value=""8080""/></appSettings></configuration>")
            Assert.Equal("8080", Wrapper.GetValueFromAppConfig("Port", "appSettings"))
            Wrapper.ShowError("Disk full", Constants.MessageType.Errors, False)
            Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d Errors Disk full", File.ReadAllText(Path.Combine(dir, "Shop.exe.log")))
        Finally
            Wrapper.appConfigFile = saved
            Directory.Delete(dir, True)
        End Try
    End Sub
End Class
