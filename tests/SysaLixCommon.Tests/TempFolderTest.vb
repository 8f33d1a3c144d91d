''' <summary>
''' Gives each test a new empty folder under the temp path, deleted after the test.
''' </summary>
Public MustInherit Class TempFolderTest
    Implements IDisposable

    Protected ReadOnly dir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))

    Protected Sub New()
        System.IO.Directory.CreateDirectory(dir)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        System.IO.Directory.Delete(dir, True)
    End Sub
End Class
