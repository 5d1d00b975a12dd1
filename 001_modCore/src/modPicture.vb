' Helpers for System.Drawing bitmaps. It covers a small 3D point class with per-axis scaled
' distances, and resizing by factor, exact size, or longest or shortest side. It also does blocky
' enlargement, cropping, conversion to and from encoded byte arrays, grayscale conversion, colour
' comparison, quality-controlled saving and bilinear sampling of a grayscale image. Functions that
' produce images return new Bitmap objects for the caller to dispose, and the input bitmap is left
' unchanged. SaveImageAs relies on the private GetEncoder to find a codec, and
' InterpolateGrayPixel reads only the red channel, so it expects a gray image such as
' ImageToGrayScale produces.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO

Public Module modPicture

    ''' <summary>
    ''' A point whose coordinates are read through properties only; the fields are Friend, so only
    ''' code in the same assembly can change them after construction.
    ''' </summary>
    Public Class clsPosition

        Friend csngX As Single
        Friend csngY As Single
        Friend csngZ As Single

        Public Sub New(ByVal psngX As Single, ByVal psngY As Single, ByVal psngZ As Single)
            csngX = psngX : csngY = psngY : csngZ = psngZ
        End Sub

        Public Sub New(ByVal ppos As clsPosition)
            csngX = ppos.X : csngY = ppos.Y : csngZ = ppos.Z
        End Sub

        Public ReadOnly Property X() As Single
            Get
                X = csngX
            End Get

        End Property

        Public ReadOnly Property Y() As Single
            Get
                Y = csngY
            End Get
        End Property

        Public ReadOnly Property Z() As Single
            Get
                Z = csngZ
            End Get
        End Property

        ''' <summary>
        ''' Euclidean distance in the X-Y plane, ignoring Z, with each axis difference multiplied by
        ''' its scaling factor before squaring. From (0,0,0) to (3,4,9) this gives 5 unscaled, and
        ''' sqrt(36+16) ≈ 7.21 with scaling (2,1,1).
        ''' </summary>
        Public Function Distance_2D(ByVal ppos As clsPosition, Optional ByVal pposScaling As clsPosition = Nothing) As Single

            If pposScaling Is Nothing Then pposScaling = New clsPosition(1, 1, 1)
            Distance_2D = Math.Sqrt(((ppos.X - csngX) * pposScaling.X) ^ 2 + ((ppos.Y - csngY) * pposScaling.Y) ^ 2)

        End Function

        ''' <summary>
        ''' As Distance_2D but including Z; from (0,0,0) to (1,2,2) unscaled it gives 3.
        ''' </summary>
        Public Function Distance_3D(ByVal ppos As clsPosition, Optional ByVal pposScaling As clsPosition = Nothing) As Single

            If pposScaling Is Nothing Then pposScaling = New clsPosition(1, 1, 1)
            Distance_3D = Math.Sqrt(((ppos.X - csngX) * pposScaling.X) ^ 2 + ((ppos.Y - csngY) * pposScaling.Y) ^ 2 + ((ppos.Z - csngZ) * pposScaling.Z) ^ 2)

        End Function

        ''' <summary>
        ''' Exact floating-point comparison of all three coordinates; And is not short-circuiting,
        ''' and a Nothing argument raises an exception.
        ''' </summary>
        Public Function Equals(ByVal ppos As clsPosition) As Boolean

            Equals = (ppos.X = csngX And ppos.Y = csngY And ppos.Z = csngZ)

        End Function
    End Class

#Region "RESIZING"
    ''' <summary>
    ''' Both dimensions are multiplied by the factor and the Single results converted to Integer for
    ''' the Bitmap constructor; 200x100 at 0.5 gives 100x50.
    ''' </summary>
    Public Function ResizeImage(ByVal pbmp As Bitmap, ByVal psngScale As Single) As Bitmap
        'normal resize
        ResizeImage = New Bitmap(pbmp, pbmp.Width * psngScale, pbmp.Height * psngScale)
    End Function

    ''' <summary>
    ''' Stretches to the exact size given, without keeping the aspect ratio.
    ''' </summary>
    Public Function ResizeImage(ByVal pbmp As Bitmap, ByVal pintNewWidth As Integer, ByVal pintNewHeight As Integer) As Bitmap
        'normal resize
        ResizeImage = New Bitmap(pbmp, pintNewWidth, pintNewHeight)
    End Function

    ''' <summary>
    ''' The longer side becomes pintNewMaxDimension and the other side shrinks proportionally:
    ''' 400x200 with 100 gives 100x50. Square images take the Else branch with a ratio of 1. With
    ''' pbolKeepAspectRatio False the result is always square.
    ''' </summary>
    Public Function ResizeImageMax(ByVal pbmp As Bitmap, ByVal pintNewMaxDimension As Integer, Optional ByVal pbolKeepAspectRatio As Boolean = True) As Bitmap
        Dim psngNewWidth As Single
        Dim psngNewHeight As Single

        psngNewWidth = pintNewMaxDimension
        psngNewHeight = pintNewMaxDimension

        'maintain aspect ratio
        If pbmp.Width > pbmp.Height Then
            If pbolKeepAspectRatio Then
                psngNewHeight *= pbmp.Height / pbmp.Width
            End If
        Else
            If pbolKeepAspectRatio Then
                psngNewWidth *= pbmp.Width / pbmp.Height
            End If
        End If

        ResizeImageMax = New Bitmap(pbmp, psngNewWidth, psngNewHeight)
    End Function

    ''' <summary>
    ''' The shorter side becomes pintNewMinDimension and the other grows proportionally. For 400x200
    ''' with 100, Width &lt; Height is false, so the width becomes 100*2 and the result is 200x100.
    ''' </summary>
    Public Function ResizeImageMin(ByVal pbmp As Bitmap, ByVal pintNewMinDimension As Integer, Optional ByVal pbolKeepAspectRatio As Boolean = True) As Bitmap
        Dim psngNewWidth As Single
        Dim psngNewHeight As Single

        psngNewWidth = pintNewMinDimension
        psngNewHeight = pintNewMinDimension

        'maintain aspect ratio
        If pbmp.Width < pbmp.Height Then
            If pbolKeepAspectRatio Then
                psngNewHeight *= pbmp.Height / pbmp.Width
            End If
        Else
            If pbolKeepAspectRatio Then
                psngNewWidth *= pbmp.Width / pbmp.Height
            End If
        End If

        ResizeImageMin = New Bitmap(pbmp, psngNewWidth, psngNewHeight)
    End Function

#End Region

    ''' <summary>
    ''' Copies the image into a bitmap one pixel larger, padded on the top and left with duplicated
    ''' edge pixels. It then draws that padded copy, scaled by psngZoom with nearest-neighbour
    ''' interpolation, at a negative offset. For a 10x10 image at zoom 4, the padded copy is 11x11,
    ''' the result 44x44 and the drawing starts at (-3,-3).
    ''' </summary>
    Public Function ResizeImagePixelated(ByVal pbmp As Bitmap, ByVal psngZoom As Single) As Bitmap
        'nearest neighbor algo

        Dim bmpSource As Bitmap
        Dim rectDest As RectangleF
        Dim rectSource As RectangleF
        Dim g As Graphics
        Dim intX As Integer
        Dim intY As Integer
        Dim intX2 As Integer
        Dim intY2 As Integer
        Dim rectPseudoSource As Rectangle

        'create a pseudo-source (add 1 pixel each side
        'to avoid edge artifacts on final picture

        bmpSource = New Bitmap(pbmp.Width + 1, pbmp.Height + 1)

        'to avoid edge artifacts, copy the outer edges
        For intX = 0 To pbmp.Width - 1
            For intY = 0 To pbmp.Height - 1
                ' Each source pixel is shifted by one so that row 0 and column 0 stay free for
                ' padding.
                bmpSource.SetPixel(intX + 1,
                                   intY + 1,
                                   pbmp.GetPixel(intX, intY))
            Next
        Next
        ' Row 0 takes a copy of row 1 for every column except 0, which the corner step fills.
        For intX2 = 1 To bmpSource.Width - 1
            bmpSource.SetPixel(intX2, 0, bmpSource.GetPixel(intX2, 1))
        Next
        For intY2 = 1 To bmpSource.Height - 1
            bmpSource.SetPixel(0, intY2, bmpSource.GetPixel(1, intY2))
        Next
        ' The corner is filled last because both loops above start at index 1.
        bmpSource.SetPixel(0, 0, bmpSource.GetPixel(1, 1))


        'create result
        ResizeImagePixelated = New Bitmap(CInt(bmpSource.Width * psngZoom), CInt(bmpSource.Height * psngZoom))

        'draw
        rectPseudoSource = New Rectangle(0, 0, bmpSource.Width, bmpSource.Height)
        rectSource = rectPseudoSource

        ' The offset of zoom/2 + 1 pulls the drawing up and left, so the padding row and column
        ' fall mostly outside the result.
        rectDest = New RectangleF(-(psngZoom / 2 + 1), -(psngZoom / 2 + 1), bmpSource.Width * psngZoom, bmpSource.Height * psngZoom)

        ' The Graphics object and the padded copy are disposed here; only the returned bitmap
        ' survives.
        g = Graphics.FromImage(ResizeImagePixelated)
        g.InterpolationMode = InterpolationMode.NearestNeighbor
        g.DrawImage(bmpSource, rectDest, rectSource, GraphicsUnit.Pixel)
        g.Dispose()
        bmpSource.Dispose()

    End Function

    ''' <summary>
    ''' Exact integer enlargement: each source pixel becomes a pintZoom x pintZoom block set pixel
    ''' by pixel, so no interpolation is involved. A zoom of 0 or less yields a non-positive size,
    ''' which the Bitmap constructor rejects.
    ''' </summary>
    Public Function ResizeImagePixelatedTrue(ByVal pbmp As Bitmap, ByVal pintZoom As Integer) As Bitmap
        ' add pintzoom pixels to pbmp
        ' to process pixel properly if no interpolation is used.

        Dim intX As Integer
        Dim intY As Integer
        Dim intX2 As Integer
        Dim intY2 As Integer

        ResizeImagePixelatedTrue = New Bitmap(pbmp.Width * pintZoom, pbmp.Height * pintZoom)

        For intX = 0 To pbmp.Width - 1
            For intY = 0 To pbmp.Height - 1
                ' copy all source pixels to the larger bitmap
                For intX2 = 1 To pintZoom
                    For intY2 = 1 To pintZoom
                        ' intX2 and intY2 run from 1, hence the -1. With zoom 3, source pixel
                        ' (2,1) fills x 6..8 and y 3..5.
                        ResizeImagePixelatedTrue.SetPixel(intX * pintZoom + (intX2 - 1),
                                                          intY * pintZoom + (intY2 - 1),
                                                          pbmp.GetPixel(intX, intY))
                    Next intY2
                Next intX2
            Next intY
        Next intX

    End Function

    ''' <summary>
    ''' The result is sized from prectDest's width and height only, and prectSource is drawn into
    ''' prectDest, scaled if their sizes differ. A non-zero origin in prectDest therefore leaves
    ''' transparent space above or to the left and cuts off the far edge. Dest (0,0,50,50) with
    ''' source (100,100,50,50) is a plain 50x50 crop.
    ''' </summary>
    Public Function ImageSubset(ByVal pbmpSource As Bitmap, ByVal prectDest As Rectangle, ByVal prectSource As Rectangle) As Bitmap
        'create a new bmp containing the subset of an existing bmp

        Dim bmpDest As Bitmap

        bmpDest = New Bitmap(prectDest.Width, prectDest.Height)

        'draw destination bitmap
        Dim gp As Graphics = Graphics.FromImage(bmpDest)
        gp.DrawImage(pbmpSource, prectDest, prectSource, GraphicsUnit.Pixel)
        gp.Dispose()

        ImageSubset = bmpDest

    End Function

    ''' <summary>
    ''' Measures the encoded size by saving into memory and returning the stream length; JPEG is
    ''' used when no format is given, with the encoder's default settings.
    ''' </summary>
    Function GetImageFileSize(ByVal pbmp As Bitmap, Optional ByVal pimgFormat As ImageFormat = Nothing) As Long
        Dim objMemStream As MemoryStream

        If pimgFormat Is Nothing Then
            pimgFormat = ImageFormat.Jpeg
        End If

        objMemStream = New MemoryStream
        pbmp.Save(objMemStream, pimgFormat)
        Return objMemStream.Length
    End Function

    ''' <summary>
    ''' Encodes to a byte array, BMP by default; ToArray copies the bytes before the Finally
    ''' disposes the stream.
    ''' </summary>
    Public Function Image2ByteArray(ByVal pbmp As Bitmap, Optional ByVal pimgFormat As ImageFormat = Nothing) As Byte()
        Dim inStream As MemoryStream

        If pimgFormat Is Nothing Then
            pimgFormat = ImageFormat.Bmp
        End If

        inStream = New MemoryStream()
        Try
            pbmp.Save(inStream, pimgFormat)
            Return inStream.ToArray()
        Finally
            If Not inStream Is Nothing Then
                inStream.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' The stream stays open because an Image created by FromStream needs its stream for its
    ''' lifetime. CType fails if the decoded image is not a Bitmap.
    ''' </summary>
    Public Function ByteArray2Image(ByVal abyt As Byte()) As Bitmap
        Dim inStream As MemoryStream

        inStream = New MemoryStream(abyt, False)
        Return CType(Image.FromStream(inStream), Bitmap)
    End Function

#Region "GRAYSCALE"
    ''' <summary>
    ''' Works on a clone with the same pixel format, replacing every pixel through ColortoGrayScale.
    ''' Indexed pixel formats are not supported by SetPixel.
    ''' </summary>
    Public Function ImageToGrayScale(ByRef pbmp As Bitmap) As Bitmap
        Dim intX As Integer
        Dim intY As Integer
        Dim bmp2 As Bitmap

        bmp2 = pbmp.Clone(New Rectangle(0, 0, pbmp.Width, pbmp.Height), pbmp.PixelFormat)

        For intX = 0 To bmp2.Width - 1
            For intY = 0 To bmp2.Height - 1
                bmp2.SetPixel(intX, intY,
                              ColortoGrayScale(bmp2.GetPixel(intX, intY)))
            Next
        Next

        ImageToGrayScale = bmp2
    End Function

    ''' <summary>
    ''' Plain average of R, G and B with alpha forced to 255. The UInt16 holds the sum, up to 765.
    ''' For (200,100,50), 350/3 = 116.67 becomes 117.
    ''' </summary>
    Public Function ColortoGrayScale(ByVal pColor As Color) As Color
        Dim biggy As UInt16

        With pColor
            biggy = .R
            biggy += .G
            biggy += .B
            biggy = CType(biggy / 3, UInt16)
            Return Color.FromArgb(255, biggy, biggy, biggy)
        End With
    End Function

#End Region

    ''' <summary>
    ''' Sum of absolute channel differences, from 0 to 765; alpha is ignored. For (10,20,30) and
    ''' (20,10,30) it returns 20.
    ''' </summary>
    Function GetPixelDifference(ByVal pclr1 As Color, ByVal pclr2 As Color) As Integer
        Return CShort(
            Math.Abs(CShort(pclr1.R) - CShort(pclr2.R)) +
            Math.Abs(CShort(pclr1.G) - CShort(pclr2.G)) +
            Math.Abs(CShort(pclr1.B) - CShort(pclr2.B)))

    End Function

    ''' <summary>
    ''' Unpacks a 00BBGGRR value: &amp;H336699 gives R=153, G=102, B=51. Each division is exact
    ''' because the masked value is a multiple of the divisor.
    ''' </summary>
    Public Sub ConvertToRGB(ByVal Color As Long, ByRef R As Integer, ByRef G As Integer, ByRef B As Integer)
        ' Color 00BBGGRR

        R = Color And &HFF ' Extract lowest byte
        G = (Color And &HFF00) / &H100 ' Extract next byte
        B = (Color And &HFF0000) / &H10000

    End Sub

#Region "SAVING"
    ''' <summary>
    ''' Saves with a single Quality encoder parameter. GetEncoder returns Nothing when no installed
    ''' encoder matches pFormat.
    ''' </summary>
    Public Sub SaveImageAs(ByRef pbmp As Bitmap, ByVal pstrFilename As String, ByVal pintQualityLevel As Integer, ByVal pFormat As ImageFormat)

        Dim pEncoder As ImageCodecInfo
        Dim pEncoderParam As EncoderParameter
        Dim pEncoderParameters As EncoderParameters

        pEncoder = GetEncoder(pFormat)
        pEncoderParam = New EncoderParameter(Encoder.Quality, pintQualityLevel)
        pEncoderParameters = New EncoderParameters(1)
        pEncoderParameters.Param(0) = pEncoderParam

        pbmp.Save(pstrFilename, pEncoder, pEncoderParameters)

    End Sub
#End Region

    ''' <summary>
    ''' Bilinear sample at a fractional position using the red channel of the four surrounding
    ''' pixels. Pixels equal to pintIgnorePixel are left out, and the default -1 never matches a
    ''' 0..255 channel. It returns -1 when all four are left out. Only the right and bottom
    ''' neighbours are clamped to the image, so psngX and psngY must lie inside it. At (2.25, 3.5)
    ''' the weights are 0.375, 0.125, 0.375 and 0.125, which sum to 1.
    ''' </summary>
    Public Function InterpolateGrayPixel(ByRef pbmpGray As Bitmap, ByVal psngX As Single, ByVal psngY As Single, Optional ByVal pintIgnorePixel As Integer = -1) As Single
        'pintIgnorePixel indicates a grayscale value to be ignored during the pixel interpolation - usually an
        ' outlier color previously determined.
        Dim intCount As Integer
        Dim intColor As Integer
        Dim intColorD As Integer
        Dim intX As Integer
        Dim intY As Integer
        'the 4 points surrounding the expected pixel
        Dim sngX1 As Single
        Dim sngY1 As Single
        Dim sngX2 As Single
        Dim sngY2 As Single
        'weights
        Dim sngW11 As Single
        Dim sngW12 As Single
        Dim sngW21 As Single
        Dim sngW22 As Single
        Dim sngWeight As Single

        sngX1 = Math.Truncate(psngX)
        sngY1 = Math.Truncate(psngY)

        sngX2 = sngX1 + 1
        sngY2 = sngY1 + 1

        sngW11 = 0
        sngW12 = 0
        sngW21 = 0
        sngW22 = 0

        intCount = 0

        ' Calculate weights by working out the area's of the rectangles formed by the expected intX and intY

        ' W11
        intX = Math.Truncate(sngX1)
        intY = Math.Truncate(sngY1)
        sngWeight = (sngX2 - psngX) * (sngY2 - psngY)
        intColor = pbmpGray.GetPixel(intX, intY).R

        If intColor <> pintIgnorePixel Then
            sngW11 = intColor * sngWeight
            intCount += 1
            intColorD = intColor
        End If

        ' W12
        intX = Math.Truncate(Math.Min(sngX2, pbmpGray.Width - 1))
        intY = Math.Truncate(sngY1)
        sngWeight = (1 - (sngX2 - psngX)) * (sngY2 - psngY)
        intColor = pbmpGray.GetPixel(intX, intY).R

        If intColor <> pintIgnorePixel Then
            sngW12 = intColor * sngWeight
            intCount += 1
        End If

        'W21
        intX = Math.Truncate(sngX1)
        intY = Math.Truncate(Math.Min(sngY2, pbmpGray.Height - 1))
        sngWeight = (sngX2 - psngX) * (1 - (sngY2 - psngY))
        intColor = pbmpGray.GetPixel(intX, intY).R

        If intColor <> pintIgnorePixel Then
            sngW21 = intColor * sngWeight
            intCount += 1
        End If

        'W22
        intX = Math.Truncate(Math.Min(sngX2, pbmpGray.Width - 1))
        intY = Math.Truncate(Math.Min(sngY2, pbmpGray.Height - 1))
        sngWeight = (1 - (sngX2 - psngX)) * (1 - (sngY2 - psngY))
        intColor = pbmpGray.GetPixel(intX, intY).R

        If intColor <> pintIgnorePixel Then
            sngW22 = intColor * sngWeight
            intCount += 1
        End If

        If intCount <> 0 Then
            ' The weighted sum is scaled by 4/intCount and clamped to 0..255. With all four pixels
            ' at 100 it returns 100. If one pixel of weight 0.125 is ignored and the others are
            ' 100, it returns 87.5*4/3 ≈ 116.7.
            Return Math.Max(Math.Min((sngW11 + sngW12 + sngW21 + sngW22) * 4 / intCount, 255), 0)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Linear search of the installed encoders for one whose FormatID equals the format's Guid; it
    ''' returns Nothing if none matches.
    ''' </summary>
    Private Function GetEncoder(ByVal format As ImageFormat) As ImageCodecInfo
        Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()

        For Each codec As ImageCodecInfo In codecs
            If codec.FormatID = format.Guid Then
                Return codec
            End If
        Next

        Return Nothing
    End Function

End Module
