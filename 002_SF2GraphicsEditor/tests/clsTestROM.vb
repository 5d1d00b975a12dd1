''' <summary>
''' Builds a small game image for the tests: the 12 characters at the addresses InitCharacterData
''' reads, three palettes each and 5 positions of a 16x16 and an 8x8 sprite, some mirrored.
''' Position 4 lists only tiles 16 and 17, so for Sagat (4 shares 3) the rest come from position 3.
''' </summary>
Public Class clsTestROM
    Public Const cintSize As Integer = 2621440
    Public Const cintPositions As Integer = 5

    ' Palette A, B and C, sprite layout header and graphics header of each character
    Protected Shared ReadOnly cintAddresses As Integer(,) = {
        {&HFC800, &HFC7E0, &HFC820, &HE7763, &H40043}, {&HFC5E0, &HFC5C0, &HFC600, &HE0000, &H40043},
        {&HFC860, &HFC880, &HFC8A0, &HE951A, &H415B6}, {&HFC680, &HFC660, &HFC6A0, &HE1BEA, &H40995},
        {&HFC8E0, &HFC900, &HFC920, &HEB394, &H41AEC}, {&HFC700, &HFC6E0, &HFC720, &HE3C1F, &H40D2F},
        {&HFC980, &HFC960, &HFC9A0, &HED879, &H41E58}, {&HFC780, &HFC760, &HFC7A0, &HE570F, &H4121C},
        {&HFCBA0, &HFCB80, &HFCBC0, &HF1574, &H4259A}, {&HFCC20, &HFCC00, &HFCC40, &HF2CAA, &H428CF},
        {&HFC9E0, &HFCA00, &HFCA20, &HEFA11, &H422FC}, {&HFCCA0, &HFCC80, &HFCCC0, &HF4905, &H42D67}}

    ' X, Y, tile and attribute of the two sprites of each position: bit 1 is 16x16, 64 and 128 mirror
    Protected Shared ReadOnly cabytSprites As Byte(,) = {
        {0, 0, 0, 1, &HF0, 0, 2, 0}, {0, 0, 0, 65, &HF0, 8, 2, 128}, {0, 0, 0, 129, &HF0, 0, 3, 0},
        {0, 0, 0, 1, &HF0, 0, 3, 0}, {0, 0, 0, 1, &HF0, 0, 2, 0}}

    ''' <summary>
    ''' The image's bytes, with a 512-byte header in front when pbolHeader is set
    ''' </summary>
    Public Shared Function Build(Optional ByVal pbolHeader As Boolean = False) As Byte()
        Dim abytROM(cintSize - 1) As Byte
        For intCharacter As Integer = 0 To 11
            For intPalette As Integer = 0 To 2
                For intColor As Integer = 0 To 15
                    ' Distinct colours: one channel climbs with the index, another falls
                    Dim intValues As Integer() = {2 * intColor, intCharacter, 31 - 2 * intColor}
                    Dim intWord As Integer = intValues(intPalette Mod 3) + intValues((intPalette + 1) Mod 3) * 32 + intValues((intPalette + 2) Mod 3) * 1024
                    abytROM(cintAddresses(intCharacter, intPalette) + 2 * intColor) = intWord And 255
                    abytROM(cintAddresses(intCharacter, intPalette) + 2 * intColor + 1) = intWord \ 256
                Next
            Next
            WriteSprites(abytROM, cintAddresses(intCharacter, 3))
            WriteGraphics(abytROM, cintAddresses(intCharacter, 4))
        Next
        If pbolHeader Then Return New Byte(511) {}.Concat(abytROM).ToArray()
        Return abytROM
    End Function

    ''' <summary>
    ''' Writes the image to a new file in a new folder and returns its path
    ''' </summary>
    Public Shared Function WriteFile(Optional ByVal pbolHeader As Boolean = False) As String
        Dim strFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(strFolder)
        Dim strPath As String = IO.Path.Combine(strFolder, "test.sfc")
        IO.File.WriteAllBytes(strPath, Build(pbolHeader))
        Return strPath
    End Function

    Protected Shared Sub WriteSprites(ByVal pabytROM As Byte(), ByVal pintHeader As Integer)
        ' Table of offsets, then per position a count and 4 bytes a sprite
        For intPosition As Integer = 0 To cintPositions - 1
            Dim intOffset As Integer = cintPositions * 2 + intPosition * 9
            pabytROM(pintHeader + intPosition * 2) = intOffset
            pabytROM(pintHeader + intOffset) = 2
            For intByte As Integer = 0 To 7
                pabytROM(pintHeader + intOffset + 1 + intByte) = cabytSprites(intPosition, intByte)
            Next
        Next
    End Sub

    Protected Shared Sub WriteGraphics(ByVal pabytROM As Byte(), ByVal pintHeader As Integer)
        ' Each graphics header gets its own tile area
        Dim intTiles As Integer = &H100000 + (pintHeader - &H40000) * 4
        For intPosition As Integer = 0 To cintPositions - 1
            Dim intOffset As Integer = cintPositions * 2 + intPosition * 10
            Dim intBlock As Integer = pintHeader + intOffset
            pabytROM(pintHeader + intPosition * 2) = intOffset
            ' Row 0: tiles 0 to 3, row 1: tiles 16 and 17, the last block
            For Each intRow As Integer In {0, 1}
                Dim intAddress As Integer = intTiles + intPosition * 192 + intRow * 128
                If intPosition = 4 And intRow = 0 Then Continue For
                pabytROM(intBlock) = IIf(intRow = 0, 8, 4)
                pabytROM(intBlock + 1) = intAddress And 255
                pabytROM(intBlock + 2) = (intAddress >> 8) And 255
                pabytROM(intBlock + 3) = (intAddress >> 16) + &HC0
                pabytROM(intBlock + 4) = intRow Or IIf(intRow = 1, &H80, 0)
                intBlock += 5
                For intByte As Integer = 0 To IIf(intRow = 0, 127, 63)
                    pabytROM(intAddress + intByte) = ((intAddress \ 32) * 37 + intByte * 11) And 255
                Next
            Next
        Next
    End Sub
End Class
