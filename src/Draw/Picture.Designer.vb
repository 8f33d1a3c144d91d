Namespace Draw
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Picture
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents picImage As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.picImage = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'picImage
        '
        Me.picImage.AccessibleDescription = "PictureBox to display images"
        Me.picImage.AccessibleName = "PictureBox"
        Me.picImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picImage.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picImage.Location = New System.Drawing.Point(8, 8)
        Me.picImage.Name = "picImage"
        Me.picImage.Size = New System.Drawing.Size(432, 384)
        Me.picImage.TabIndex = 13
        Me.picImage.TabStop = False
        '
        'Picture
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(448, 379)
        Me.Controls.Add(Me.picImage)
        Me.Name = "Picture"
        Me.Text = "Picture"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
