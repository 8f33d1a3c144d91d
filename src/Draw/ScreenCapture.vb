Namespace Draw
    Public Class ScreenCapture
        ''' <summary>
        ''' An image of the program's active form, or of the primary screen when it has none,
        ''' copied from the screen.
        ''' </summary>
        Public Shared Function GrabActiveWindow() As Image
            Dim bounds As Rectangle = Screen.PrimaryScreen.Bounds
            If Form.ActiveForm IsNot Nothing Then bounds = Form.ActiveForm.Bounds
            Dim capture As New Bitmap(bounds.Width, bounds.Height)
            Using g As Graphics = Graphics.FromImage(capture)
                g.CopyFromScreen(bounds.Location, Point.Empty, bounds.Size)
            End Using
            Return capture
        End Function
    End Class
End Namespace
