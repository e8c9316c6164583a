Option Strict On

''' <summary>The picture functions of the shared globale_Funktionen module that the receipt picture (SelviNo) uses.</summary>
Partial Module globale_Funktionen

    ''' <summary>
    ''' Reads a picture and turns it upright by its EXIF orientation (tag 0x0112), as cameras and
    ''' scanners store it. The file is not kept open. A file that cannot be read gives oErsatz.
    ''' </summary>
    Public Function OrientedImageFromFile(ByVal strDatei As String, ByVal oErsatz As Drawing.Image, ByVal bFarbmanagement As Boolean) As Drawing.Image
        Try
            Using oDatei As Drawing.Image = Drawing.Image.FromFile(strDatei, bFarbmanagement)
                Dim oBild As New Drawing.Bitmap(oDatei)
                If Array.IndexOf(oDatei.PropertyIdList, &H112) >= 0 Then
                    Select Case oDatei.GetPropertyItem(&H112).Value(0)
                        Case 2 : oBild.RotateFlip(Drawing.RotateFlipType.RotateNoneFlipX)
                        Case 3 : oBild.RotateFlip(Drawing.RotateFlipType.Rotate180FlipNone)
                        Case 4 : oBild.RotateFlip(Drawing.RotateFlipType.Rotate180FlipX)
                        Case 5 : oBild.RotateFlip(Drawing.RotateFlipType.Rotate90FlipX)
                        Case 6 : oBild.RotateFlip(Drawing.RotateFlipType.Rotate90FlipNone)
                        Case 7 : oBild.RotateFlip(Drawing.RotateFlipType.Rotate270FlipX)
                        Case 8 : oBild.RotateFlip(Drawing.RotateFlipType.Rotate270FlipNone)
                    End Select
                End If
                Return oBild
            End Using
        Catch ex As Exception
            Return oErsatz
        End Try
    End Function

    ''' <summary>The picture drawn anew at the given size with the given drawing quality, at the picture's resolution where it has one.</summary>
    Public Function ResizeImage(ByVal oBild As Drawing.Image, ByVal oGroesse As Drawing.Size, ByVal eGlaettung As Drawing.Drawing2D.SmoothingMode,
                                ByVal eInterpolation As Drawing.Drawing2D.InterpolationMode, ByVal ePixelOffset As Drawing.Drawing2D.PixelOffsetMode) As Drawing.Image
        Dim oNeu As New Drawing.Bitmap(oGroesse.Width, oGroesse.Height)
        If oBild.HorizontalResolution > 0 AndAlso oBild.VerticalResolution > 0 Then oNeu.SetResolution(oBild.HorizontalResolution, oBild.VerticalResolution)
        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(oNeu)
            g.SmoothingMode = eGlaettung
            g.InterpolationMode = eInterpolation
            g.PixelOffsetMode = ePixelOffset
            g.DrawImage(oBild, New Drawing.Rectangle(0, 0, oGroesse.Width, oGroesse.Height))
        End Using
        Return oNeu
    End Function

End Module
