' Converts between Color values and their text forms. RgbToHex and ARgbToHex build "#RRGGBB" and
' "#AARRGGBB" strings, and HexToRGB parses either length back into a Color. ColorStringToColor
' parses text printed by a Color, such as "Color [A=255, R=0, G=0, B=0]". The methods share no
' state, and every failure except one in ARgbToHex is rethrown with the input in the message.
Imports System.Drawing.Drawing2D

Namespace Draw
  Public Class ColorConversion
    Public Shared Function RgbToHex(ByVal r As Byte, ByVal g As Byte, ByVal b As Byte) As String
      Try
        Dim ColorR As String
        Dim ColorG As String
        Dim ColorB As String

        ' Hex gives no leading zero, so components below 16 are padded to keep two digits each:
        ' (10, 200, 255) yields "#0AC8FF".
        If r < 16 Then
          ColorR = 0 & Hex(r)
        Else
          ColorR = Hex(r)
        End If

        If g < 16 Then
          ColorG = 0 & Hex(g)
        Else
          ColorG = Hex(g)
        End If

        If b < 16 Then
          ColorB = 0 & Hex(b)
        Else
          ColorB = Hex(b)
        End If

        RgbToHex = "#" & ColorR & ColorG & ColorB
      Catch ex As Exception
        Throw New Exception("Ошибка в ColorConversion.RgbToHex (RGB в HTML цвет.)" & vbCrLf & _
      "данные в момент ошибки" & vbCrLf & _
      "r(значение красного цвета) = " + r.ToString + vbCrLf + _
      "g(значение зеленого цвета) = " + g.ToString + vbCrLf + _
      "b(значение голубого цвета) = " + b.ToString + vbCrLf + vbCrLf + vbCrLf + _
      Logger.FixIt.ErrorDetails(ex))
      End Try
    End Function 'RGBtoHEX

    Public Shared Function ARgbToHex(ByVal a As Byte, ByVal r As Byte, ByVal g As Byte, ByVal b As Byte) As String
      Try
        Dim ColorA As String
        Dim ColorR As String
        Dim ColorG As String
        Dim ColorB As String

        ' Alpha comes first, so (128, 10, 200, 255) yields "#800AC8FF"; unlike RgbToHex, a failure
        ' returns an empty string instead of throwing.
        If a < 16 Then
          ColorA = 0 & Hex(a)
        Else
          ColorA = Hex(a)
        End If

        If r < 16 Then
          ColorR = 0 & Hex(r)
        Else
          ColorR = Hex(r)
        End If

        If g < 16 Then
          ColorG = 0 & Hex(g)
        Else
          ColorG = Hex(g)
        End If

        If b < 16 Then
          ColorB = 0 & Hex(b)
        Else
          ColorB = Hex(b)
        End If

        ARgbToHex = "#" & ColorA & ColorR & ColorG & ColorB
      Catch ex As Exception
        ARgbToHex = ""
      End Try

    End Function 'RGBtoHEX

    'Входные данные в RGB строку созданную из object Color
    Public Shared Function ColorStringToColor(ByVal colorString As String) As Color
      Try
        'Входные данные colorString = Color [A=255, R=0, G=0, B=0]
        colorString = colorString.Replace("Color [", "")
        ' After both replacements "Color [A=255, R=0, G=0, B=0]" becomes "255, 0, 0, 0" and "Color
        ' [Red]" becomes "Red"; the Catch message shows this stripped text, not the argument as
        ' passed.
        colorString = colorString.Replace("]", "").Replace("[", "").Replace("A=", "").Replace("R=", "").Replace("G=", "").Replace("B=", "")
        Dim val() As String
        If colorString.Length > 2 Then
          val = colorString.Split(New Char() {","c})
          ' One part is read as a color name, three as red, green and blue with full alpha, and
          ' four as alpha, red, green and blue. Any other count, or text of two characters or
          ' fewer, reaches End Function and returns an empty Color. A part that is not a number or
          ' lies outside 0 to 255 makes the Byte conversion throw.
          Select Case val.GetUpperBound(0)
            Case Is = 0
              Return Color.FromName(val(0).Trim)
            Case Is = 2
              Return Color.FromArgb(CType(val(0).Trim, Byte), CType(val(1).Trim, Byte), CType(val(2).Trim, Byte))
            Case Is = 3
              Return Color.FromArgb(CType(val(0).Trim, Byte), CType(val(1).Trim, Byte), CType(val(2).Trim, Byte), CType(val(3).Trim, Byte))
          End Select
        End If
      Catch ex As Exception
        Throw New Exception("Ошибка в ColorConversion.ColorStringToColor (Color объект - из RGB строки создаю объект Color.)" & vbCrLf & _
              "данные в момент ошибки" & vbCrLf & _
              "colorString(Строковое представление RGB, прим. 128,0,0) = " + colorString.ToString + vbCrLf + vbCrLf + vbCrLf + _
        Logger.FixIt.ErrorDetails(ex))
      End Try
    End Function

    Public Shared Function HexToRGB(ByVal hexcolor As String) As Color
      Try
        ' Mid counts from 1, after the "#". A nine-character string is read as alpha, red, green,
        ' blue. A seven-character one passes 255 and then the three pairs to FromArgb in order, so
        ' "#0AC8FF" gives alpha 255, red 10, green 200, blue 255. Any other length gives Black,
        ' and a pair that is not hex throws.
        If hexcolor.Length = 9 Or hexcolor.Length = 7 Then
          If hexcolor.Length = 9 Then
            Dim a As Byte = CType("&H" & Mid(hexcolor, 2, 2), Byte)
            Dim r As Byte = CType("&H" & Mid(hexcolor, 4, 2), Byte)
            Dim g As Byte = CType("&H" & Mid(hexcolor, 6, 2), Byte)
            Dim b As Byte = CType("&H" & Mid(hexcolor, 8, 2), Byte)
            Return Color.FromArgb(a, r, g, b)
          Else

            Dim r As Byte = 255
            Dim g As Byte = CType("&H" & Mid(hexcolor, 2, 2), Byte)
            Dim b As Byte = CType("&H" & Mid(hexcolor, 4, 2), Byte)
            Dim a As Byte = CType("&H" & Mid(hexcolor, 6, 2), Byte)
            Return Color.FromArgb(r, g, b, a)
          End If
        Else
          Return Color.Black
        End If

      Catch ex As Exception
        Throw New Exception("Ошибка в ColorConversion.HexToRGB)" & vbCrLf & _
                "данные в момент ошибки" & vbCrLf & _
                ex.ToString)
      End Try


    End Function

  End Class
End Namespace
