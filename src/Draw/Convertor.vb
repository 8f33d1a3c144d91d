' Re-encodes an image as JPEG at a chosen quality, optionally rescaled. ConvertImageToStream
' writes the encoded bytes to a new MemoryStream, and ConvertImage rewinds that stream and decodes
' it back into an Image.
Imports System.Drawing.Imaging
Imports System.IO

Namespace Draw
  Public Class Convertor

    Public Shared Function ConvertImageToStream(ByVal source As Image, ByVal quality As Integer, ByVal resizeWidth As Integer, _
                                                ByVal resizeHeight As Integer) As MemoryStream
      Dim memoryStream As New MemoryStream
      Dim ep As EncoderParameters = New EncoderParameters(1)
      ep.Param(0) = New Imaging.EncoderParameter(Encoder.Quality, quality)
      Dim eci As Imaging.ImageCodecInfo = Nothing

      ' The JPEG encoder is found by its MIME type; eci stays Nothing if none is listed.
      For Each x As ImageCodecInfo In ImageCodecInfo.GetImageEncoders
        If x.MimeType = "image/jpeg" Then
          eci = x
          Exit For
        End If
      Next x

      ' Both sizes must be positive to resize; zero or a negative value in either re-encodes at
      ' the source size.
      If resizeHeight > 0 AndAlso resizeWidth > 0 Then
        ' 32-bit ARGB whatever the source's format: Graphics.FromImage throws for indexed ones (GIF).
        Dim bmp As New Bitmap(resizeWidth, resizeHeight)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        ' An 800x600 source drawn into 400x300 gets factors 0.5 and 0.5, so the full source
        ' rectangle lands exactly on the new bitmap.
        g.ScaleTransform(Convert.ToSingle(resizeWidth) / Convert.ToSingle(source.Width), Convert.ToSingle(resizeHeight) / Convert.ToSingle(source.Height))
        Dim rect As New Rectangle(0, 0, source.Size.Width, source.Size.Height)
        g.DrawImage(source, rect, rect, GraphicsUnit.Pixel)
        g.Dispose()
        bmp.Save(memoryStream, eci, ep)
        bmp.Dispose()
      Else
        source.Save(memoryStream, eci, ep)
      End If

      Return memoryStream
    End Function

    Public Shared Function ConvertImage(ByVal source As Image, ByVal quality As Integer, ByVal resizeWidth As Integer, _
                                        ByVal resizeHeight As Integer) As Image
      Dim output As MemoryStream = ConvertImageToStream(source, quality, resizeWidth, resizeHeight)
      ' Writing leaves the position after the encoded bytes, so the stream is rewound before
      ' decoding.
      output.Position = 0
      Dim result As Image = Image.FromStream(output)
      output.Close()
      Return result
    End Function
  End Class
End Namespace
