Imports System.IO
Imports SysaLix.Common.Draw

Public Class PictureTests
    <Fact>
    Public Sub PictureSavesTheActiveWindowAsJpegInANewFolder()
        ' A fresh GUID folder keeps runs apart. The JPEG path lies two levels below it, so Picture
        ' has to create the missing "shots" folder itself before it saves.
        Dim dir As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
        Dim file As String = Path.Combine(dir, "shots", "window.jpg")
        Dim coloured As New Form With {.BackColor = Color.Red, .StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(60, 70, 320, 240)}
        Try
            coloured.Show()
            coloured.Activate()
            ' Pumps messages for about half a second so the red form is painted and active before
            ' the capture is taken.
            For i As Integer = 1 To 20
                Application.DoEvents()
                Threading.Thread.Sleep(25)
            Next
            Dim pic As New Picture With {.fileName = file}
            pic.Show()
            Using image As New Bitmap(file)
                ' The image must match the form's size and be red at its centre, so the capture
                ' covers the active window's bounds.
                Assert.Equal(coloured.Size, image.Size)
                Dim middle As Color = image.GetPixel(image.Width \ 2, image.Height \ 2)
                Assert.True(middle.R > 200 AndAlso middle.G < 60 AndAlso middle.B < 60, middle.ToString)
            End Using

            ' With an empty file name, Show leaves the form visible and writes nothing, so the
            ' folder still holds only the first JPEG.
            Dim idle As New Picture With {.fileName = ""}
            idle.Show()
            Assert.True(idle.Visible)
            Assert.Equal(1, Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Length)
            idle.Close()

            Dim modal As New Picture With {.fileName = Path.Combine(dir, "modal.jpg")}
            ' ShowDialog ends with Cancel, yet the file is still written.
            Assert.Equal(DialogResult.Cancel, modal.ShowDialog())
            Assert.True(System.IO.File.Exists(modal.fileName))
        Finally
            coloured.Close()
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub
End Class
