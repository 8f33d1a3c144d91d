Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Namespace Draw
  ''' <summary>
  ''' Shared helpers that work on the Image inside a PictureBox. Sizes and offsets are often passed
  ''' and returned as strings.
  ''' </summary>
  Public Class Images

    ''' <summary>
    ''' Copies a Width by Height area starting at (XCoord, YCoord) of the source image into a new
    ''' Bitmap at (0, 0). Negative values throw from IsValidCropValues rather than returning
    ''' Nothing.
    ''' </summary>
    Public Shared Function Crop( _
    ByVal sourceImage As PictureBox, _
    ByVal XCoord As Integer, _
    ByVal YCoord As Integer, _
    ByVal Width As Integer, _
    ByVal Height As Integer) As Bitmap
      Try

        If IsValidCropValues(
            XCoord,
            YCoord,
            Width,
            Height) = False Then Return Nothing

        ' The destination is the same size as the source area, so pixels are copied one to one
        ' without scaling.
        Dim r As New Rectangle( _
            0, _
            0, _
            Width, _
            Height)

        Dim bmp As New Bitmap(Width, Height)

        Dim g As Graphics = Graphics.FromImage(bmp)

        g.DrawImage(sourceImage.Image, r, XCoord, YCoord, _
            Width, Height, GraphicsUnit.Pixel)
        g.Dispose()

        Return bmp

      Catch ex As Exception
        Throw New Exception("Ошибка в Crop ()" & vbCrLf & _
    "данные в момент ошибки" & vbCrLf & _
    "PicImage(объект картинка с которой мы работаем) = " + sourceImage.ToString + vbCrLf + "XCoord(Координата X относительно вехнего левого угла) = " + XCoord.ToString + vbCrLf + _
    "YCoord(Координата Y относительно вехнего левого угла) = " + YCoord.ToString + vbCrLf + _
    "Width(ширина обрезания) = " + Width.ToString + vbCrLf + _
    "Height(высота обрезания) = " + Height.ToString + vbCrLf + vbCrLf + vbCrLf + _
    Logger.FixIt.ErrorDetails(ex))
      End Try
    End Function

    ''' <summary>
    ''' Only negative values are rejected; zero passes. The inner Throw is caught and wrapped again,
    ''' so the message holds the text twice, and the function never returns False.
    ''' </summary>
    Public Shared Function IsValidCropValues( _
    ByVal XCoord As Integer, _
    ByVal YCoord As Integer, _
    ByVal Width As Integer, _
    ByVal Height As Integer) As Boolean

      Try
        If XCoord < 0 _
      Or YCoord < 0 _
      Or Width < 0 _
      Or Height < 0 Then

          Throw New Exception("Value must be a positive integer." & vbCrLf)

        End If
      Catch ex As Exception
        Throw New Exception("Value must be a positive integer." & vbCrLf & _
            "Exception: " & ex.Message)
      End Try

      Return True

    End Function

    ''' <summary>
    ''' The ratio is always the longer side over the shorter, so it is at least 1. A landscape image
    ''' keeps the box width and sets its height; otherwise the height is kept and the width is set.
    ''' Example: an 800x600 image in a 400-wide box gives 1.333 and a height of 300.
    ''' </summary>
    Public Shared Function CalculateAspectRatioAndSetDimensions(ByVal picImage As PictureBox) As Double

      Dim dAspectRatio As Double

      ' Если длина изображения больше, чем высота, то вычисляем
      ' соотношение (частное от деления) длины к высоте
      ' и устанавливаем длину пикчербокса на основании  этого соотношения
      If picImage.Image.Width > picImage.Image.Height Then

        dAspectRatio = _
            picImage.Image.Width / picImage.Image.Height
        ' The Double is rounded into the Integer property, with halves going to even.
        picImage.Height = (picImage.Width) / dAspectRatio

        ' Если длина изображения меньше, чем высота, то вычисляем
        ' соотношение (частное от деления) длины к высоте
        ' и устанавливаем высоту пикчербокса на основании  этого соотношения
      Else

        dAspectRatio = _
            picImage.Image.Height / picImage.Image.Width
        picImage.Width = (picImage.Height) / dAspectRatio

      End If

      Return dAspectRatio

    End Function

    ' Центровка изображения
    Public Shared Sub CenterCrop( _
    ByVal picImage As PictureBox, _
    ByVal Width As String, _
    ByVal Height As String, _
    Optional ByRef CX As String = "0", _
    Optional ByRef CY As String = "0", _
    Optional ByRef CWidth As String = "0", _
    Optional ByRef CHeight As String = "0")

      Try
        ' Устанавливаем значение Х
        Dim x As Integer = (picImage.Image.Width / 2)
        x = x - CInt(CInt(Width.ToString) / 2)

        ' Устанавливаем значение У
        Dim y As Integer = (picImage.Image.Height / 2)
        y = y - CInt(CInt(Height.ToString) / 2)

        ' Results go back through ByRef strings. CWidth and CHeight only echo the inputs.
        CX = x.ToString
        CY = y.ToString

        CWidth = Width
        CHeight = Height


      Catch ex As Exception
        Throw New Exception("Value must be a positive integer." & vbCrLf & _
            "Exception: " & ex.Message)

      End Try

    End Sub

    ' Установка значения, относительно общего значения
    Public Shared Sub MaxCrop( _
        ByVal picImage As PictureBox, _
        ByVal MaxRatio As Single, _
            Optional ByRef CWidth As String = "", _
            Optional ByRef CHeight As String = "")


      ' Finds the largest area with width/height = MaxRatio that fits the image. Example: 1600x900
      ' with ratio 1 keeps the full height and gives 900x900; 900x1600 with ratio 1 keeps the full
      ' width and gives 900x900.
      Try
        ' Если соотношение задается мамксимальным
        ' соотнсошением из загруженной картинки
        If MaxRatio <= _
            picImage.Image.Width / picImage.Image.Height Then
          ' В данном случае при обрезания из ширины,
          ' мы берем высоту изображения
          CWidth = CInt(picImage.Image.Height * _
              MaxRatio).ToString

          CHeight = (picImage.Image.Height).ToString

        Else

          ' В данном случае при обрезания из ширины,
          ' мы берем ширину изображения

          CHeight = CInt(picImage.Image.Width / _
              MaxRatio).ToString

          CWidth = (picImage.Image.Width).ToString

        End If

      Catch ex As Exception
        Throw New Exception("Exception: " & _
            ex.Message)
      End Try

    End Sub


    ''' <summary>
    ''' ImageFormat must match "Bmp", "Jpeg", "Tiff" or "Gif" exactly; anything else saves as Jpeg.
    ''' Quality is applied only on the thumbnail path, and that path ignores ImageFormat.
    ''' </summary>
    Public Shared Sub ImageSaveAs( _
    ByVal picImage As PictureBox, _
    ByVal sFile As String, _
    ByVal ImageFormat As String, _
    Optional ByVal JpegQuality As String = "50", _
    Optional ByVal Thumbnail As Boolean = False, _
    Optional ByVal ThumbWidth As String = "50", _
    Optional ByVal ThumbHeight As String = "50")

      ' This is parsed before the Try, so a non-numeric quality throws an unwrapped
      ' InvalidCastException.
      Dim iJpegQuality As Integer = CType(JpegQuality, Integer)

      ' Извлекаем данные списка расширений существующих декодеров
      Dim info() As ImageCodecInfo = _
          ImageCodecInfo.GetImageEncoders

      ' Объявляем объект формата картинки
      Dim imgFormat As System.Drawing.Imaging.ImageFormat

      ' Присваиваем возвращаемое значение, которое зависит
      ' от выбранного формата, переменной обЪявленного формата
      Select Case ImageFormat
        Case "Bmp"
          imgFormat = System.Drawing.Imaging.ImageFormat.Bmp
        Case "Jpeg"
          imgFormat = System.Drawing.Imaging.ImageFormat.Jpeg
        Case "Tiff"
          imgFormat = System.Drawing.Imaging.ImageFormat.Tiff
        Case "Gif"
          imgFormat = System.Drawing.Imaging.ImageFormat.Gif
        Case Else
          imgFormat = System.Drawing.Imaging.ImageFormat.Jpeg
      End Select

      ' Объявляем объект параметров энкодера
      Dim eps As New EncoderParameters(1)

      ' Объявляем объект параметра энкодера
      Dim ep As New EncoderParameter( _
          Encoder.Quality, _
          iJpegQuality)

      Try
        ' Если сохраняем миниатюру
        If Thumbnail = True Then

          ' The encoder is taken by its position in GetImageEncoders, using the integer value of
          ' Constants.ImageType.Jpeg, not by MIME type.
          With picImage

            ' Called for its side effect of resizing the PictureBox. The returned ratio is not
            ' used.
            CalculateAspectRatioAndSetDimensions( _
                picImage)

            Dim iThumbWidth As Integer = CType( _
                ThumbWidth, _
                Integer)

            ' The thumbnail is exactly ThumbWidth by ThumbHeight whatever the aspect ratio.
            ' GetThumbnailImage may scale an embedded thumbnail when the image has one.
            Dim iThumbHeight As Integer = CType( _
                ThumbHeight, _
                Integer)

            ' Объявляем объект изображения,
            ' устанавливаем его значение для создания миниатюры
            Dim img As Image = .Image

            ' Объявляем и экземпляр видового типа картинки.
            Dim imageTypes As Constants.ImageType = Constants.ImageType.Jpeg

            ' Устанавливаем для объекта энкодера его параметр
            eps.Param(0) = ep

            ' Объявляем объект изображения, устанавливая значение
            ' его свойству эскиза
            Dim imgThumb As Image = img.GetThumbnailImage( _
                iThumbWidth, _
                iThumbHeight, _
                Nothing, _
                System.IntPtr.Zero)

            ' Сохраняем миниатюру с определённым качеством
            imgThumb.Save( _
                sFile, _
                info(imageTypes), _
                eps)
            imgThumb.Dispose()

          End With

          ' Если сохраняем как изображение
        Else

          ' Saved with default encoder settings; JpegQuality has no effect here.
          picImage.Image.Save(sFile, imgFormat)

        End If

      Catch ex As Exception
        Throw New Exception("Exception: " & _
            ex.Message)

      End Try

    End Sub

    ' Загрузка картинки из файла
    Public Shared Function LoadImageFile( _
    ByVal FileName As String) As PictureBox

      ' Image.FromFile keeps the file locked until the image is disposed.
      Try
        ' Объявляем объект пикчерБоксы
        Dim picImage As New PictureBox

        ' Устанавливаем свойсту изображения объекта изображения
        picImage.Image = Image.FromFile(FileName)

        ' Возвращаем результат выполнения, которым является сам объект
        Return picImage

      Catch ex As Exception
        Throw New Exception("Exception: " & ex.Message)

      End Try

    End Function

  End Class
End Namespace
