Namespace Draw
    Public Class ScreenCapture
        ''' <summary>
        ''' An image of the program's active form, or of the primary screen when it has none,
        ''' copied from the screen.
        ''' </summary>
        Public Shared Function GrabActiveWindow() As Image
            Dim bounds As Rectangle = Screen.PrimaryScreen.Bounds
            Dim active As Form = Form.ActiveForm
            ' Without a window manager (plain Xvfb) Mono reports no active form: the program's
            ' last opened visible form stands for it.
            If active Is Nothing Then active = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible)
            If active IsNot Nothing Then bounds = active.Bounds
            Dim capture As New Bitmap(bounds.Width, bounds.Height)
            Using g As Graphics = Graphics.FromImage(capture)
                g.CopyFromScreen(bounds.Location, Point.Empty, bounds.Size)
            End Using
            Return capture
        End Function
    End Class
End Namespace
