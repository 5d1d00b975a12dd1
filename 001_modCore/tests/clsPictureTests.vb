Imports modCore.modPicture

''' <summary>
''' Resizing, image data, colours and points.
''' </summary>
Public Class clsPictureTests

    ''' <summary>
    ''' Alternates two opaque colours in a checkerboard, so every pixel differs from its four
    ''' neighbours and a shift of one pixel shows in the results.
    ''' </summary>
    Protected Shared Function Checkered(ByVal pintWidth As Integer, ByVal pintHeight As Integer) As Bitmap
        Dim bmp As New Bitmap(pintWidth, pintHeight)
        For intX As Integer = 0 To pintWidth - 1
            For intY As Integer = 0 To pintHeight - 1
                bmp.SetPixel(intX, intY, IIf((intX + intY) Mod 2 = 0, Color.FromArgb(255, 200, 10, 30), Color.FromArgb(255, 0, 90, 250)))
            Next
        Next
        Return bmp
    End Function

    <Fact>
    Public Sub ResizeImages()
        Dim bmp As Bitmap = Checkered(800, 600)
        ' Scale 0.5 halves both sides (800x600 gives 400x300), while two numbers give the exact
        ' size.
        Assert.Equal(New Size(400, 300), ResizeImage(bmp, 0.5).Size)
        Assert.Equal(New Size(30, 20), ResizeImage(bmp, 30, 20).Size)
        ' The longer or the shorter side becomes the given one, the other keeps the aspect
        Assert.Equal(New Size(200, 150), ResizeImageMax(bmp, 200).Size)
        Assert.Equal(New Size(150, 200), ResizeImageMax(Checkered(600, 800), 200).Size)
        ' With False as the third argument, an 800x600 source comes out as 200x200 instead of
        ' keeping its aspect.
        Assert.Equal(New Size(200, 200), ResizeImageMax(bmp, 200, False).Size)
        ' The shorter side, 600, becomes 200, so the scale is 1/3 and the long side is 800/3 =
        ' 266.67, which comes out as 267.
        Assert.Equal(New Size(267, 200), ResizeImageMin(bmp, 200).Size)
        Assert.Equal(New Size(200, 267), ResizeImageMin(Checkered(600, 800), 200).Size)
        Dim bmpSmall As Bitmap = Checkered(10, 8)
        ' Factor 3 makes each source pixel a 3x3 block: 10x8 gives 30x24, and target (14, 8) lies
        ' in the block of source (4, 2), because 14 \ 3 = 4 and 8 \ 3 = 2; likewise (15, 6) maps
        ' to (5, 2).
        Dim bmpTrue As Bitmap = ResizeImagePixelatedTrue(bmpSmall, 3)
        Assert.Equal(New Size(30, 24), bmpTrue.Size)
        Assert.Equal(bmpSmall.GetPixel(4, 2), bmpTrue.GetPixel(14, 8))
        Assert.Equal(bmpSmall.GetPixel(5, 2), bmpTrue.GetPixel(15, 6))
        ' At factor 4, 10x8 gives 44x36 here, one block more in each direction than the 40x32 a
        ' plain multiple would give.
        Assert.Equal(New Size(44, 36), ResizeImagePixelated(bmpSmall, 4).Size)
    End Sub

    <Fact>
    Public Sub ImageData()
        Dim bmp As Bitmap = Checkered(6, 4)
        ' The first rectangle is where the pixels land and the second is where they are taken
        ' from, so pixel (0, 0) of the result is source pixel (3, 1).
        Dim bmpPart As Bitmap = ImageSubset(bmp, New Rectangle(0, 0, 2, 2), New Rectangle(3, 1, 2, 2))
        Assert.Equal(New Size(2, 2), bmpPart.Size)
        Assert.Equal(bmp.GetPixel(3, 1).ToArgb(), bmpPart.GetPixel(0, 0).ToArgb())
        Assert.Equal(bmp.GetPixel(4, 1).ToArgb(), bmpPart.GetPixel(1, 0).ToArgb())
        Dim abytData As Byte() = Image2ByteArray(bmp)
        ' With no format given, the bytes are a bitmap file, which starts with the "BM" signature.
        Assert.Equal("BM", Text.Encoding.ASCII.GetString(abytData, 0, 2))
        Dim bmpBack As Bitmap = ByteArray2Image(abytData)
        Assert.Equal(bmp.GetPixel(5, 3).ToArgb(), bmpBack.GetPixel(5, 3).ToArgb())
        ' The size reported must equal the length of the encoded bytes in the same format.
        Assert.Equal(CLng(Image2ByteArray(bmp, Imaging.ImageFormat.Png).Length), GetImageFileSize(bmp, Imaging.ImageFormat.Png))
        Dim strFile As String = IO.Path.Combine(clsExecuteTests.NewFolder(), "saved.jpg")
        SaveImageAs(bmp, strFile, 90, Imaging.ImageFormat.Jpeg)
        ' A JPEG file begins with the bytes FF D8.
        Assert.Equal(New Byte() {&HFF, &HD8}, IO.File.ReadAllBytes(strFile).Take(2))
    End Sub

    <Fact>
    Public Sub ColoursAndPixels()
        ' Gray is the average of red, green and blue, with alpha forced to 255: (10 + 20 + 31) / 3
        ' = 20.33 gives 20.
        Assert.Equal(Color.FromArgb(255, 20, 20, 20), ColortoGrayScale(Color.FromArgb(0, 10, 20, 31)))
        Dim bmpGray As Bitmap = ImageToGrayScale(Checkered(2, 2))
        ' The checker colours average (200 + 10 + 30) / 3 = 80 and (0 + 90 + 250) / 3 = 113.3,
        ' which gives 113.
        Assert.Equal(Color.FromArgb(255, 80, 80, 80), bmpGray.GetPixel(0, 0))
        Assert.Equal(Color.FromArgb(255, 113, 113, 113), bmpGray.GetPixel(1, 0))
        ' The difference sums the absolute channel differences: |255 - 0| + |0 - 0| + |0 - 255| =
        ' 510.
        Assert.Equal(510, GetPixelDifference(Color.FromArgb(255, 0, 0), Color.FromArgb(0, 0, 255)))
        Dim intR, intG, intB As Integer
        ' 00BBGGRR: red is the lowest byte
        ConvertToRGB(&H112233, intR, intG, intB)
        Assert.Equal({&H33, &H22, &H11}, {intR, intG, intB})
        ' Bilinear: 0.25 of each of 100, 200, 100, 200
        Dim bmp As New Bitmap(2, 2)
        For Each pnt As Point In {New Point(0, 0), New Point(0, 1)} : bmp.SetPixel(pnt.X, pnt.Y, Color.FromArgb(100, 100, 100)) : Next
        For Each pnt As Point In {New Point(1, 0), New Point(1, 1)} : bmp.SetPixel(pnt.X, pnt.Y, Color.FromArgb(200, 200, 200)) : Next
        Assert.Equal(150.0F, InterpolateGrayPixel(bmp, 0.5, 0.5))
        ' The ignored value is left out, and -1 when no pixel counts
        Assert.Equal(100.0F, InterpolateGrayPixel(bmp, 0.5, 0.5, 200))
        Assert.Equal(200.0F, InterpolateGrayPixel(bmp, 0.5, 0.5, 100))
        ' A blank bitmap turns entirely to gray 0, so ignoring 0 leaves no pixel at all.
        Assert.Equal(-1.0F, InterpolateGrayPixel(ImageToGrayScale(New Bitmap(2, 2)), 0.5, 0.5, 0))
    End Sub

    <Fact>
    Public Sub PositionDistancesAndEquals()
        Dim posOrigin As New clsPosition(0, 0, 0)
        ' Only X and Y count, so Z = 9 is ignored: sqrt(3² + 4²) = 5.
        Assert.Equal(5.0F, posOrigin.Distance_2D(New clsPosition(3, 4, 9)))
        Assert.Equal(7.2111, posOrigin.Distance_2D(New clsPosition(3, 4, 0), New clsPosition(2, 1, 1)), 4)
        ' sqrt(1 + 4 + 4) = 3.
        Assert.Equal(3.0F, posOrigin.Distance_3D(New clsPosition(1, 2, 2)))
        ' A copy made by the copy constructor equals its source, while a difference of 0.5 in Z
        ' alone makes Equals False.
        Assert.True(posOrigin.Equals(New clsPosition(posOrigin)))
        Assert.False(posOrigin.Equals(New clsPosition(0, 0, 0.5)))
    End Sub
End Class
