Imports System.Drawing.Imaging
Imports System.IO
Imports SysaLix.Common.Draw

''' <summary>
''' Tests the Images helpers on small in-memory bitmaps held in PictureBoxes, covering saving,
''' loading, cropping, crop validation, aspect-ratio sizing and crop-area calculation. Files are
''' written under the dir folder that the tests take from TempFolderTest.
''' </summary>
Public Class ImagesTests
    Inherits TempFolderTest

    ''' <summary>
    ''' The single red pixel at (2, 1) lets crop tests see which region was copied.
    ''' </summary>
    Private Shared Function Box(w As Integer, h As Integer) As PictureBox
        Dim bmp As New Bitmap(w, h)
        bmp.SetPixel(2, 1, Color.Red)
        Return New PictureBox With {.Image = bmp}
    End Function

    <Fact>
    Public Sub LoadCropAndSaveAPicture()
        Dim file As String = Path.Combine(dir, "a.bmp")
        Images.ImageSaveAs(Box(8, 6), file, "Bmp")
        Dim pic As PictureBox = Images.LoadImageFile(file)
        ' A crop from x 2, y 1 puts the red pixel at (0, 0) of the 2 by 2 result.
        Using cropped As Bitmap = Images.Crop(pic, 2, 1, 2, 2)
            Assert.Equal(New Size(2, 2), cropped.Size)
            Assert.Equal(Color.Red.ToArgb(), cropped.GetPixel(0, 0).ToArgb())
            Assert.NotEqual(Color.Red.ToArgb(), cropped.GetPixel(1, 1).ToArgb())
        End Using
        pic.Image.Dispose()
    End Sub

    <Fact>
    Public Sub NegativeCropValuesThrowAndZeroPasses()
        Assert.True(Images.IsValidCropValues(0, 0, 0, 0))
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() Images.IsValidCropValues(0, -1, 0, 0))
        Assert.Equal("Value must be a positive integer." & vbCrLf & "Exception: Value must be a positive integer." & vbCrLf, ex.Message)
        ex = Assert.Throws(Of Exception)(Function() Images.Crop(Box(8, 6), -1, 0, 2, 2))
        ' Crop wraps the failure in a message that starts with its own name.
        Assert.StartsWith("Ошибка в Crop ()", ex.Message)
    End Sub

    <Fact>
    Public Sub AspectRatioResizesTheBoxSideAcrossTheLongerImageSide()
        Dim landscape As PictureBox = Box(8, 6)
        landscape.Width = 40
        ' The ratio is the long side over the short side, 8/6, so a width of 40 gives a height of
        ' 40 / (8/6) = 30.
        Assert.Equal(8 / 6, Images.CalculateAspectRatioAndSetDimensions(landscape))
        Assert.Equal(30, landscape.Height)
        Dim portrait As PictureBox = Box(6, 8)
        portrait.Height = 40
        ' The portrait image gives the same ratio, and its height of 40 gives a width of 30.
        Assert.Equal(8 / 6, Images.CalculateAspectRatioAndSetDimensions(portrait))
        Assert.Equal(30, portrait.Width)
    End Sub

    <Fact>
    Public Sub CenterCropAndMaxCropGiveTheAreaAsStrings()
        Dim cx, cy, cw, ch As String
        ' Centering a 4 by 2 area in 8 by 6 gives x = (8 - 4) / 2 = 2 and y = (6 - 2) / 2 = 2.
        Images.CenterCrop(Box(8, 6), "4", "2", cx, cy, cw, ch)
        Assert.Equal({"2", "2", "4", "2"}, {cx, cy, cw, ch})
        Dim pic As PictureBox = Box(16, 9)
        ' In the 16 by 9 image, ratio 1 gives the largest square, 9 by 9, and ratio 2 gives 16 by
        ' 8.
        Images.MaxCrop(pic, 1, cw, ch)
        Assert.Equal({"9", "9"}, {cw, ch})
        Images.MaxCrop(pic, 2, cw, ch)
        Assert.Equal({"16", "8"}, {cw, ch})
        ' A width that is not a number throws.
        Assert.Throws(Of Exception)(Sub() Images.CenterCrop(pic, "wide", "2"))
    End Sub

    <Fact>
    Public Sub SaveAsPicksTheFormatOrAJpegThumbnail()
        Dim pic As PictureBox = Box(8, 6)
        Dim files As String() = {"t.tif", "p.png", "th.bmp"}.Select(Function(f) Path.Combine(dir, f)).ToArray()
        Images.ImageSaveAs(pic, files(0), "Tiff")
        Images.ImageSaveAs(pic, files(1), "png")
        Images.ImageSaveAs(pic, files(2), "Bmp", "90", True, "3", "2")
        ' The lowercase "png" is not read as PNG and the file comes out as JPEG. The thumbnail
        ' call also gives a 3 by 2 JPEG even though "Bmp" was asked for.
        For Each pair In {Tuple.Create(0, ImageFormat.Tiff), Tuple.Create(1, ImageFormat.Jpeg), Tuple.Create(2, ImageFormat.Jpeg)}
            Using img As Image = Image.FromFile(files(pair.Item1))
                Assert.Equal(pair.Item2.Guid, img.RawFormat.Guid)
                If pair.Item1 = 2 Then Assert.Equal(New Size(3, 2), img.Size)
            End Using
        Next
        ' A quality of "high" cannot be cast to a number.
        Assert.Throws(Of InvalidCastException)(Sub() Images.ImageSaveAs(pic, files(0), "Bmp", "high"))
        Assert.StartsWith("Exception: ", Assert.Throws(Of Exception)(Function() Images.LoadImageFile(Path.Combine(dir, "none.bmp"))).Message)
    End Sub
End Class
