''' <summary>
''' The tile and colour formats the editor rests on.
''' </summary>
Public Class clsRuleTests
    ''' <summary>
    ''' Index i is (16i, 255 - 16i, 40), so all 16 entries differ and neighbours are 16 apart in red
    ''' and green.
    ''' </summary>
    Protected Shared ReadOnly clstPalette As List(Of Color) = Enumerable.Range(0, 16).Select(Function(i) Color.FromArgb(255, i * 16, 255 - i * 16, 40)).ToList()

    <Fact>
    Public Sub TileDecodesAndEncodesWithMirroring()
        ' Index 5 (planes 0 and 2) at column 2 of row 1, index 15 at column 0 of row 7
        Dim abytData(31) As Byte
        ' In the layout this test expects, row r keeps planes 0 and 1 in bytes 2r and 2r+1 and
        ' planes 2 and 3 in bytes 16+2r and 17+2r, and bit n is column n; the value 4 is bit 2.
        abytData(2) = 4 : abytData(18) = 4
        ' Bit 0 is set in all four planes of row 7, which gives index 15 at column 0.
        abytData(14) = 1 : abytData(15) = 1 : abytData(30) = 1 : abytData(31) = 1
        For Each bolHorizontal As Boolean In {False, True}
            For Each bolVertical As Boolean In {False, True}
                Dim objTile As New clsTile(Point.Empty, 0, 0, bolHorizontal, bolVertical) With {.Data = abytData.Clone()}
                Dim bmpTile As Bitmap = ConvertDatatoTile(objTile, clstPalette)
                ' Mirroring maps column c to 7-c and row r to 7-r, so (2,1) moves to (5,6) when
                ' both flags are set.
                Assert.Equal(clstPalette(5), bmpTile.GetPixel(IIf(bolHorizontal, 5, 2), IIf(bolVertical, 6, 1)))
                Assert.Equal(clstPalette(15), bmpTile.GetPixel(IIf(bolHorizontal, 7, 0), IIf(bolVertical, 0, 7)))
                ' Whatever the flags, this reads data pixel (7,7), which is index 0.
                Assert.Equal(clstPalette(0), bmpTile.GetPixel(IIf(bolHorizontal, 0, 7), IIf(bolVertical, 0, 7)))
                ' The bytes start at 255, so the check proves every bit is rewritten, zeros
                ' included.
                Dim objWritten As New clsTile(Point.Empty, 0, 0, bolHorizontal, bolVertical) With {.Data = Enumerable.Repeat(CByte(255), 32).ToArray()}
                ' Encoding with the same flags must undo the mirroring that decoding applied.
                WriteTiletoData(objWritten, bmpTile, clstPalette, New Color(15) {})
                Assert.Equal(abytData, objWritten.Data)
            Next
        Next
    End Sub

    <Fact>
    Public Sub EncodingTakesTheNearestColourAndZeroOnlyWhenExact()
        Dim bmpTile As New Bitmap(8, 8)
        For intX As Integer = 0 To 7
            For intY As Integer = 0 To 7
                bmpTile.SetPixel(intX, intY, clstPalette(0))
            Next
        Next
        ' Near colour 3, and near but not equal to colour 0
        bmpTile.SetPixel(0, 0, Color.FromArgb(255, 50, 205, 40))
        ' (2,250,40) is closer to index 0 (off by 2 and 5) than to index 1 (off by 14 and 11), yet
        ' index 1 is expected, because 0 is kept for exact matches.
        bmpTile.SetPixel(1, 0, Color.FromArgb(255, 2, 250, 40))
        Dim objTile As New clsTile(Point.Empty, 0, 0, False, False) With {.Data = New Byte(31) {}}
        WriteTiletoData(objTile, bmpTile, clstPalette, New Color(15) {})
        Dim bmpRead As Bitmap = ConvertDatatoTile(objTile, clstPalette)
        Assert.Equal(clstPalette(3), bmpRead.GetPixel(0, 0))
        Assert.Equal(clstPalette(1), bmpRead.GetPixel(1, 0))
        Assert.Equal(clstPalette(0), bmpRead.GetPixel(2, 0))
    End Sub

    <Fact>
    Public Sub SNESColourConvertsBothWays()
        Assert.Equal(Color.FromArgb(255, 255, 0, 0), SNEStoColor(&H1F))
        ' Green level 16 becomes 132, about 16 x 255 / 31, so each 5-bit level is scaled up by
        ' 255/31.
        Assert.Equal(Color.FromArgb(255, 0, 132, 0), SNEStoColor(&H200))
        Assert.Equal(Color.FromArgb(255, 0, 0, 255), SNEStoColor(&H7C00))
        ' Red sits in bits 0-4, green in 5-9 and blue in 10-14: 31 + 31 x 1024 = &H7C1F.
        Assert.Equal(&H7C1FUS, RGBtoSNES(31, 0, 31))
        Assert.Equal(&H3E0US, RGBtoSNES(0, 31, 0))
        ' Every level back to itself, scaled to 0-31 as the palette writes it
        For intLevel As Integer = 0 To 31
            Dim clrLevel As Color = SNEStoColor(RGBtoSNES(intLevel, 31 - intLevel, intLevel \ 2))
            ' Scaling the 0-255 channels back by 31/255 must give the same word for every level
            ' from 0 to 31.
            Assert.Equal(RGBtoSNES(intLevel, 31 - intLevel, intLevel \ 2), RGBtoSNES(clrLevel.R * 31 / 255, clrLevel.G * 31 / 255, clrLevel.B * 31 / 255))
        Next
    End Sub
End Class
