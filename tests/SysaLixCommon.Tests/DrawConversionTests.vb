Imports System.Drawing.Imaging
Imports System.IO
Imports SysaLix.Common.Draw

Public Class DrawConversionTests
    <Fact>
    Public Sub ConvertImageReencodesAsResizedJpeg()
        ' An 8x6 blank bitmap comes back as a JPEG, at quality 80, sized to the given 4x3.
        Using source As New Bitmap(8, 6), result As Image = Convertor.ConvertImage(source, 80, 4, 3)
            Assert.Equal(ImageFormat.Jpeg.Guid, result.RawFormat.Guid)
            Assert.Equal(New Size(4, 3), result.Size)
        End Using
        ' An indexed source, as a GIF decodes to.
        Using gif As New Bitmap(8, 6, PixelFormat.Format8bppIndexed), result As Image = Convertor.ConvertImage(gif, 80, 4, 3)
            Assert.Equal(New Size(4, 3), result.Size)
        End Using
    End Sub

    ' Without both sizes the image keeps its size; the stream is left at its end.
    <Fact>
    Public Sub ConvertImageToStreamKeepsTheSizeWhenASizeIsZero()
        ' A height of 0 leaves the size at 8x6; the quality here is 50.
        Using source As New Bitmap(8, 6), stream As MemoryStream = Convertor.ConvertImageToStream(source, 50, 4, 0)
            Assert.Equal(stream.Length, stream.Position)
            ' Rewound because Image.FromStream reads from the current position.
            stream.Position = 0
            Using result As Image = Image.FromStream(stream)
                Assert.Equal(ImageFormat.Jpeg.Guid, result.RawFormat.Guid)
                Assert.Equal(New Size(8, 6), result.Size)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ColourStringsConvertBothWays()
        ' Each channel becomes two uppercase hex digits after "#": 10 gives 0A, 200 gives C8, and
        ' 255 gives FF.
        Assert.Equal("#0AC8FF", ColorConversion.RgbToHex(10, 200, 255))
        ' Alpha comes first, so 128 gives the leading 80.
        Assert.Equal("#80FF0000", ColorConversion.ARgbToHex(128, 255, 0, 0))
        ' Eight digits are read as alpha, red, green and blue; six digits get an alpha of 255.
        Assert.Equal(Color.FromArgb(128, 255, 0, 0), ColorConversion.HexToRGB("#80FF0000"))
        Assert.Equal(Color.FromArgb(255, 255, 128, 0), ColorConversion.HexToRGB("#FF8000"))
        ' A three-digit form is not expanded and gives Color.Black.
        Assert.Equal(Color.Black, ColorConversion.HexToRGB("#FFF"))
        ' A non-hex digit throws System.Exception itself.
        Assert.Throws(Of Exception)(Function() ColorConversion.HexToRGB("#GG8000"))
    End Sub

    <Fact>
    Public Sub ColorStringToColorReadsColorToStringText()
        Dim argb As Color = Color.FromArgb(1, 2, 3, 4)
        ' Color.ToString of an unnamed colour gives the A, R, G, B form, which reads back to the
        ' same value.
        Assert.Equal(argb, ColorConversion.ColorStringToColor(argb.ToString()))
        Assert.Equal(Color.FromArgb(10, 20, 30), ColorConversion.ColorStringToColor("10, 20, 30"))
        ' A named colour's ToString gives its name, and the result equals the named Color.Red.
        Assert.Equal(Color.Red, ColorConversion.ColorStringToColor(Color.Red.ToString()))
        ' Two numbers give Color.Empty, while a component of 300, outside 0-255, throws.
        Assert.Equal(Color.Empty, ColorConversion.ColorStringToColor("1, 2"))
        Assert.Throws(Of Exception)(Function() ColorConversion.ColorStringToColor("1, 2, 300"))
    End Sub
End Class
