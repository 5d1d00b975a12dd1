' Holds the editor's shared state (the loaded byte array, the character list, the header offset
' and the previous-position table) and converts between 32-byte tile data and 8×8 bitmaps.
' ConvertDatatoTile decodes four bit planes into palette indices for display. WriteTiletoData runs
' the other way, matching each bitmap color to a palette index through a caller-held color map and
' GetPaletteIndex. SNEStoColor and RGBtoSNES convert between 15-bit color words and colors.
' LoadPreviousPositionDefinitions fills glstPreviousPositions, which character loading reads, so
' it has to run before characters are built.
Imports System.Drawing.Imaging
Imports System.Drawing
Imports Microsoft.Win32
Module modBase
    Public gstrROMFilePath As String
    Public gCharacters As New List(Of clsCharacter)
    ''' <summary>
    ''' Every table and graphics address computed in modCharacters is an index into this array.
    ''' </summary>
    Public gabytFileData As Byte()
    Public gbolSpriteGrid As Boolean
    ''' <summary>
    ''' Stays Nothing until LoadPreviousPositionDefinitions runs, and HasPreviousPosition scans it
    ''' without checking.
    ''' </summary>
    Public glstPreviousPositions As List(Of clsPreviousPosition)
    ''' <summary>
    ''' Sub-key path and value names for the settings kept in the registry through gkeyRegistry.
    ''' </summary>
    Public Const gcstrRegistryRoot As String = "Software\Microsoft\VB.NET\SF2 Turbo Editor"
    Public Const gcstrKeyROM As String = "ROMFilepath"
    Public Const gcstrKeySpriteGrid As String = "SpriteGrid"
    Public Const gcstrKeyLastCharacter As String = "LastCharacter"
    Public Const gcstrKeyLastPosition As String = "LastPosition"
    Public Const gcstrKeyLastPalette As String = "LastPalette"
    Public gkeyRegistry As RegistryKey
    Public gbolLoading As Boolean = True
    ''' <summary>
    ''' Added to every fixed table address in InitCharacter and to each graphics address decoded in
    ''' ReadPositionAddresses, so it must be set before InitCharacterData runs.
    ''' </summary>
    Public gintHeaderOffset As Integer
    Public gbolOpeningROM As Boolean = True
    Public Const gcintNumPositionTiles As Integer = 110
    ''' <summary>
    ''' Each of the 8 rows uses four bytes: planes 0 and 1 interleaved at 2*row and 2*row+1, and
    ''' planes 2 and 3 at the same places plus 16. Bit n of those bytes gives column n. pclrPalette
    ''' needs at least 16 entries, since the index can reach 15.
    ''' </summary>
    Public Function ConvertDatatoTile(ByVal pTile As clsTile, ByVal pclrPalette As List(Of Color)) As Bitmap
        'Writes the pixel data to the bitmap, taking into account mirroring

        'draw the tile to the bitmap
        Dim p0 As Boolean
        Dim p1 As Boolean
        Dim p2 As Boolean
        Dim p3 As Boolean
        Dim bytPaletteIndex As Byte
        Dim bmpDraw As New Bitmap(8, 8)
        For Y As Integer = 0 To 7
            For X As Integer = 0 To 7
                ' Here X walks the rows and Y the bit, which is the column; WriteTiletoData writes
                ' the same layout with its loop variables the other way round.
                p0 = CBool(pTile.Data(2 * X) And (CLng(2 ^ Y)))
                p1 = CBool(pTile.Data(2 * X + 1) And (CLng(2 ^ Y)))
                p2 = CBool(pTile.Data(16 + 2 * X) And (CLng(2 ^ Y)))
                p3 = CBool(pTile.Data(16 + 2 * X + 1) And (CLng(2 ^ Y)))
                ' For row 0, column 0, bytes 0 and 1 holding &H01 and bytes 16 and 17 holding 0
                ' give index 1 + 2 = 3.
                bytPaletteIndex = IIf(p0, 1, 0) + IIf(p1, 2, 0) + IIf(p2, 4, 0) + IIf(p3, 8, 0)
                ' Mirroring is applied only on output: the bitmap column is Y or 7-Y and the
                ' bitmap row is X or 7-X, so the stored data itself is never flipped.
                bmpDraw.SetPixel(IIf(pTile.MirrorHorizontal, 7 - Y, Y), IIf(pTile.MirrorVertical, 7 - X, X), pclrPalette(bytPaletteIndex))
            Next
        Next
        ConvertDatatoTile = bmpDraw
    End Function
    ''' <summary>
    ''' Inverse of ConvertDatatoTile, and pbmp must be at least 8×8. paColorMap is indexed like the
    ''' palette and records which bitmap color claimed each index, so callers that pass the same
    ''' array keep a color on one index across tiles.
    ''' </summary>
    Public Sub WriteTiletoData(ByRef pTile As clsTile, ByVal pbmp As Bitmap, ByVal pclrPalette As List(Of Color), ByRef paColorMap As Color())
        'populate the tile data array
        Dim p0 As Boolean
        Dim p1 As Boolean
        Dim p2 As Boolean
        Dim p3 As Boolean
        ' The bits below are added with +=, which only gives the right byte when every bit starts
        ' at zero.
        For intIndex As Integer = 0 To UBound(pTile.Data)
            pTile.Data(intIndex) = 0
        Next
        Dim clrCurrent As Color
        Dim bytPaletteIndex As Byte
        For X As Integer = 0 To 7
            For Y As Integer = 0 To 7
                'get the pixel color
                clrCurrent = pbmp.GetPixel(X, Y)
                'Lookup the color in the palette and return the index
                bytPaletteIndex = 255
                ' Slot 0 of the map is never searched, so a pixel reaches index 0 only through the
                ' exact-match check in GetPaletteIndex.
                For intIndex As Integer = 1 To UBound(paColorMap) Step 1
                    If clrCurrent = paColorMap(intIndex) Then
                        bytPaletteIndex = intIndex
                        Exit For
                    End If
                Next
                ' 255 marks not found. The nearest palette entry is then used, and it is recorded
                ' in the map only while that slot is still empty, so the first color to claim an
                ' index keeps it.
                If bytPaletteIndex = 255 Then
                    bytPaletteIndex = GetPaletteIndex(clrCurrent, pclrPalette, paColorMap)
                    If paColorMap(bytPaletteIndex) = Color.Empty Then
                        paColorMap(bytPaletteIndex) = clrCurrent
                    End If
                End If
                p0 = bytPaletteIndex And 1
                p1 = bytPaletteIndex And 2
                p2 = bytPaletteIndex And 4
                p3 = bytPaletteIndex And 8

                'draw the data into the tile data - taking into account mirroring
                pTile.Data(2 * IIf(pTile.MirrorVertical, 7 - Y, Y)) += (CInt(p0)) And (CLng(2 ^ IIf(pTile.MirrorHorizontal, 7 - X, X)))
                pTile.Data(2 * IIf(pTile.MirrorVertical, 7 - Y, Y) + 1) += (CInt(p1)) And (CLng(2 ^ IIf(pTile.MirrorHorizontal, 7 - X, X)))
                pTile.Data(16 + 2 * IIf(pTile.MirrorVertical, 7 - Y, Y)) += (CInt(p2)) And (CLng(2 ^ IIf(pTile.MirrorHorizontal, 7 - X, X)))
                pTile.Data(16 + 2 * IIf(pTile.MirrorVertical, 7 - Y, Y) + 1) += (CInt(p3)) And (CLng(2 ^ IIf(pTile.MirrorHorizontal, 7 - X, X)))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Finds the nearest match among entries 1 onward by the score from GetPixelDifference, where
    ''' strict &lt; keeps the lowest index on ties. Entry 0 is chosen only when the pixel equals it
    ''' exactly, overriding the nearest match. With a one-entry palette the loop doesn't run and 0
    ''' is returned.
    ''' </summary>
    Private Function GetPaletteIndex(ByVal pclrPixel As Color, ByVal pclrpalette As List(Of Color), ByRef paColorMap As Color()) As Byte
        'Obtain the index into the color palette in which to set the pixel to
        Dim intDiff As Integer
        Dim intPaletteIndex As Integer
        Dim intDiffMin As Integer = Integer.MaxValue
        For intIndex As Integer = 1 To pclrpalette.Count - 1 Step 1
            intDiff = modCore.modPicture.GetPixelDifference(pclrPixel, pclrpalette.Item(intIndex))
            If intDiff < intDiffMin Then
                intDiffMin = intDiff
                intPaletteIndex = intIndex
            End If
        Next
        If pclrPixel = pclrpalette.Item(0) Then
            intPaletteIndex = 0
        End If
        Return intPaletteIndex
    End Function
    ''' <summary>
    ''' Red is in bits 0–4, green in bits 5–9 and blue in bits 10–14. Each masked field is divided
    ''' by its own mask (992 = &amp;H3E0, 31744 = &amp;H7C00) to get a 0–1 fraction, then scaled to
    ''' 255, so &amp;H001F gives pure red and &amp;H7FFF white. The Single results are rounded to
    ''' Integer on the way into FromArgb.
    ''' </summary>
    Public Function SNEStoColor(ByVal pushtValue As UInt16) As Color
        Return Color.FromArgb(255, 255 * (pushtValue And 31) / 31.0F, 255 * (pushtValue And &H3E0) / 992.0F, 255 * (pushtValue And &H7C00) / 31744.0F)
    End Function
    ''' <summary>
    ''' Packs components that are already 5-bit (0–31) into the layout SNEStoColor reads; it doesn't
    ''' scale from 0–255. For example, (31, 31, 0) gives 31 + 992 = 1023.
    ''' </summary>
    Public Function RGBtoSNES(ByVal pR As Byte, ByVal pG As Byte, ByVal pB As Byte) As UInt16
        Return pR + pG * 32 + pB * 1024
    End Function
    ''' <summary>
    ''' Rebuilds the list from scratch. The groups are labeled with the names InitCharacterData uses
    ''' at the same character indices. HasPreviousPosition takes only the first entry for a
    ''' character and position, and ReadGraphicsAddresses follows one level, so a base position's
    ''' own base is not chained.
    ''' </summary>
    Public Sub LoadPreviousPositionDefinitions()
        glstPreviousPositions = New List(Of clsPreviousPosition)
        'Ken
        glstPreviousPositions.Add(New clsPreviousPosition(0, 15, 14))
        glstPreviousPositions.Add(New clsPreviousPosition(0, 22, 21))
        glstPreviousPositions.Add(New clsPreviousPosition(0, 102, 0))
        glstPreviousPositions.Add(New clsPreviousPosition(0, 103, 0))
        'Ryu
        glstPreviousPositions.Add(New clsPreviousPosition(1, 15, 14))
        glstPreviousPositions.Add(New clsPreviousPosition(1, 22, 21))
        glstPreviousPositions.Add(New clsPreviousPosition(1, 84, 83))
        glstPreviousPositions.Add(New clsPreviousPosition(1, 85, 83))
        'Chun Li
        glstPreviousPositions.Add(New clsPreviousPosition(2, 17, 16))
        glstPreviousPositions.Add(New clsPreviousPosition(2, 18, 16))
        glstPreviousPositions.Add(New clsPreviousPosition(2, 19, 16))
        glstPreviousPositions.Add(New clsPreviousPosition(2, 20, 16))
        glstPreviousPositions.Add(New clsPreviousPosition(2, 21, 16))
        glstPreviousPositions.Add(New clsPreviousPosition(2, 22, 16))
        glstPreviousPositions.Add(New clsPreviousPosition(2, 107, 39))
        glstPreviousPositions.Add(New clsPreviousPosition(2, 109, 16))
        'E Honda
        glstPreviousPositions.Add(New clsPreviousPosition(3, 25, 24))
        glstPreviousPositions.Add(New clsPreviousPosition(3, 26, 24))
        glstPreviousPositions.Add(New clsPreviousPosition(3, 27, 24))
        glstPreviousPositions.Add(New clsPreviousPosition(3, 28, 24))
        glstPreviousPositions.Add(New clsPreviousPosition(3, 29, 24))
        glstPreviousPositions.Add(New clsPreviousPosition(3, 32, 31))
        glstPreviousPositions.Add(New clsPreviousPosition(3, 33, 31))
        glstPreviousPositions.Add(New clsPreviousPosition(3, 68, 67))
        glstPreviousPositions.Add(New clsPreviousPosition(3, 72, 71))
        glstPreviousPositions.Add(New clsPreviousPosition(3, 95, 24))
        'Zangief
        glstPreviousPositions.Add(New clsPreviousPosition(4, 40, 39))
        glstPreviousPositions.Add(New clsPreviousPosition(4, 54, 53))
        glstPreviousPositions.Add(New clsPreviousPosition(4, 55, 53))
        glstPreviousPositions.Add(New clsPreviousPosition(4, 64, 63))
        glstPreviousPositions.Add(New clsPreviousPosition(4, 76, 75))
        glstPreviousPositions.Add(New clsPreviousPosition(4, 86, 85))
        glstPreviousPositions.Add(New clsPreviousPosition(4, 87, 85))
        glstPreviousPositions.Add(New clsPreviousPosition(4, 91, 90))
        glstPreviousPositions.Add(New clsPreviousPosition(4, 100, 99))
        'Dhalsim
        glstPreviousPositions.Add(New clsPreviousPosition(6, 98, 97))
        'Sagat
        glstPreviousPositions.Add(New clsPreviousPosition(8, 4, 3))
        glstPreviousPositions.Add(New clsPreviousPosition(8, 5, 3))
        glstPreviousPositions.Add(New clsPreviousPosition(8, 37, 36))
        glstPreviousPositions.Add(New clsPreviousPosition(8, 59, 58))
        'Balrog
        glstPreviousPositions.Add(New clsPreviousPosition(9, 27, 26))
        glstPreviousPositions.Add(New clsPreviousPosition(9, 29, 28))
        ' A base position may carry a higher number than the position that borrows from it,
        ' because ReadGraphicsAddresses reads the base straight from the header table.
        glstPreviousPositions.Add(New clsPreviousPosition(9, 71, 72))
        glstPreviousPositions.Add(New clsPreviousPosition(9, 73, 72))
        glstPreviousPositions.Add(New clsPreviousPosition(9, 74, 72))
        'M Bison
        glstPreviousPositions.Add(New clsPreviousPosition(10, 50, 52))
        glstPreviousPositions.Add(New clsPreviousPosition(10, 51, 52))
        glstPreviousPositions.Add(New clsPreviousPosition(10, 56, 55))
        glstPreviousPositions.Add(New clsPreviousPosition(10, 70, 52))
    End Sub
End Module
