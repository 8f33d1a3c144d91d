Option Explicit On 

Imports System.Drawing.Image
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports SysaLix.Common.Logger.FixIt
Imports SysaLix.Common.IO

Namespace Draw
Public Class Picture
    Public fileName As String

    Public Sub Picture_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Caller must set fileName before showing the form; when empty, nothing is captured and
        ' the form stays open.
        If fileName = "" Then Exit Sub
        Me.Hide()
        Try
            With picImage
                .Image = ScreenCapture.GrabActiveWindow()
                .SizeMode = PictureBoxSizeMode.Normal
            End With
            ' Create the target folder first so saving to a new path does not fail.
            FilesAndDir.CreateDir(System.IO.Path.GetDirectoryName(fileName), "")
            Images.ImageSaveAs(picImage, fileName, "Jpeg", 100, False, "50", "50")
            ' Closed once Show or ShowDialog is done with the form, not while it is being shown.
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
        Catch ex As Exception
            ' Message includes the path so a failed capture can be traced.
            Throw New Exception("Неправильные данные  - " & vbCrLf & "fileName - " & fileName & vbCrLf & ErrorDetails(ex))
        Finally
        End Try
    End Sub
End Class
End Namespace
