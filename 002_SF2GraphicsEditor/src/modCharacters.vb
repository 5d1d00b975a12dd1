' Builds every character's positions, sprites and tiles by walking offset tables in gabytFileData.
' InitCharacterData calls InitCharacter once per character in index order. Each call combines two
' per-position lists: sprite placements from ReadCharacterSpriteData and 256-slot tile address
' tables from ReadGraphicsAddresses. ReadGraphicsAddresses decodes each position's block list with
' ReadPositionAddresses and, through HasPreviousPosition, first layers in a base position's
' addresses. gabytFileData, gintHeaderOffset and glstPreviousPositions must all be set beforehand.
Imports System.Drawing
Module modCharacters
    ''' <summary>
    ''' Clearing first makes a reload replace the list instead of appending to it. List order
    ''' follows the first argument, which is also the character index used for the previous-position
    ''' lookup.
    ''' </summary>
    Public Sub InitCharacterData()
        gCharacters.Clear()
        InitCharacter(0, "Ken", &HFC800, &HFC7E0, &HFC820, &HE7763, &H40043)
        InitCharacter(1, "Ryu", &HFC5E0, &HFC5C0, &HFC600, &HE0000, &H40043)
        InitCharacter(2, "Chun Li", &HFC860, &HFC880, &HFC8A0, &HE951A, &H415B6)
        InitCharacter(3, "E Honda", &HFC680, &HFC660, &HFC6A0, &HE1BEA, &H40995)
        InitCharacter(4, "Zangief", &HFC8E0, &HFC900, &HFC920, &HEB394, &H41AEC)
        InitCharacter(5, "Blanka", &HFC700, &HFC6E0, &HFC720, &HE3C1F, &H40D2F)
        InitCharacter(6, "Dhalsim", &HFC980, &HFC960, &HFC9A0, &HED879, &H41E58)
        InitCharacter(7, "Guile", &HFC780, &HFC760, &HFC7A0, &HE570F, &H4121C)
        InitCharacter(8, "Sagat", &HFCBA0, &HFCB80, &HFCBC0, &HF1574, &H4259A)
        InitCharacter(9, "Balrog", &HFCC20, &HFCC00, &HFCC40, &HF2CAA, &H428CF)
        InitCharacter(10, "M Bison", &HFC9E0, &HFCA00, &HFCA20, &HEFA11, &H422FC)
        InitCharacter(11, "Vega", &HFCCA0, &HFCC80, &HFCCC0, &HF4905, &H42D67)
    End Sub

    Private Sub InitCharacter(ByVal pintCharacterIndex As Integer, ByVal pstrCharactername As String, ByVal pintPaletteAAddress As Integer, ByVal pintPaletteBAddress As Integer, ByVal pintPaletteCAddress As Integer, ByVal pintOAMHeaderAddress As Integer, ByVal pintGraphicsHeaderAddress As Integer)
        Dim objCharacter As New clsCharacter
        Dim intCount As Integer
        intCount = 0
        objCharacter.CharacterName = pstrCharactername
        ' Every fixed address is shifted by gintHeaderOffset before any read. Graphics addresses
        ' decoded in ReadPositionAddresses get the same shift.
        objCharacter.PaletteAAddress = pintPaletteAAddress + gintHeaderOffset
        objCharacter.PaletteBAddress = pintPaletteBAddress + gintHeaderOffset
        objCharacter.PaletteCAddress = pintPaletteCAddress + gintHeaderOffset
        objCharacter.OAMHeaderAddress = pintOAMHeaderAddress + gintHeaderOffset
        objCharacter.GraphicsHeaderAddress = pintGraphicsHeaderAddress + gintHeaderOffset
        objCharacter.Positions = New List(Of clsPosition)
        Dim lstPositions As List(Of List(Of clsSpriteData))
        Dim lstGraphics As List(Of List(Of Integer))
        lstPositions = ReadCharacterSpriteData(objCharacter.OAMHeaderAddress)
        ' Both lists are indexed by the same position number below, so the two header tables must
        ' hold the same number of entries.
        lstGraphics = ReadGraphicsAddresses(pintCharacterIndex, objCharacter.GraphicsHeaderAddress)
        For intPosition As Integer = 0 To lstPositions.Count - 1 Step 1
            Dim lstSprites As New List(Of clsSprite)
            ' intCount runs one ahead of intPosition, giving 1-based position numbers.
            intCount += 1
            'Create the sprites for this position
            For Each objData As clsSpriteData In lstPositions(intPosition)
                Dim lstTiles As New List(Of clsTile)
                'Is the tile part of a multi tile object
                Dim bolMirrorHorizontal As Boolean = (objData.Attribute And 64) = 64
                Dim bolMirrorVertical As Boolean = (objData.Attribute And 128) = 128
                Dim bolMultiTile As Boolean = (objData.Attribute And 1) = 1
                Dim shtX As Int16 = objData.X
                Dim shtY As Int16 = objData.Y
                'Create the tiles for this sprite
                If bolMultiTile Then
                    'Create the 4 associated tiles
                    lstTiles.Add(New clsTile(New Point(IIf(bolMirrorHorizontal, shtX - 8, shtX), IIf(bolMirrorVertical, shtY + 8, shtY)), objData.Tile, lstGraphics(intPosition)(objData.Tile), bolMirrorHorizontal, bolMirrorVertical))
                    lstTiles.Add(New clsTile(New Point(IIf(bolMirrorHorizontal, shtX, shtX - 8), IIf(bolMirrorVertical, shtY + 8, shtY)), objData.Tile + 1, lstGraphics(intPosition)(objData.Tile + 1), bolMirrorHorizontal, bolMirrorVertical))
                    lstTiles.Add(New clsTile(New Point(IIf(bolMirrorHorizontal, shtX - 8, shtX), IIf(bolMirrorVertical, shtY, shtY + 8)), objData.Tile + 16, lstGraphics(intPosition)(objData.Tile + 16), bolMirrorHorizontal, bolMirrorVertical))
                    lstTiles.Add(New clsTile(New Point(IIf(bolMirrorHorizontal, shtX, shtX - 8), IIf(bolMirrorVertical, shtY, shtY + 8)), objData.Tile + 17, lstGraphics(intPosition)(objData.Tile + 17), bolMirrorHorizontal, bolMirrorVertical))
                Else
                    'Only 1 tile for this sprite
                    lstTiles.Add(New clsTile(New Point(shtX, shtY), objData.Tile, lstGraphics(intPosition)(objData.Tile), bolMirrorHorizontal, bolMirrorVertical))
                End If
                ' The sprite keeps the raw entry, the address of its first tile and the tiles
                ' built above.
                lstSprites.Add(New clsSprite(objData, lstGraphics(intPosition)(objData.Tile), lstTiles))
            Next
            objCharacter.Positions.Add(New clsPosition(intCount, lstSprites, -1))

        Next
        gCharacters.Add(objCharacter)
    End Sub
    ''' <summary>
    ''' The header is a table of 16-bit little-endian offsets relative to its own start. The first
    ''' word is read both as the table's length in bytes and as the first entry, so &amp;H0010 gives
    ''' 8 positions read from bytes 0, 2, …, 14.
    ''' </summary>
    Private Function ReadGraphicsAddresses(ByVal pintCharacterIndex As Integer, ByVal pintHeaderAddress As Integer) As List(Of List(Of Integer))
        'Returns a list of graphics addresses where the 1st dimension are positions and the 2nd are tiles
        Dim intOldpositionIndex As Integer
        Dim lstGraphics As New List(Of List(Of Integer))
        Dim intGraphicsAddress As Integer
        For intH2 As Integer = 0 To gabytFileData(pintHeaderAddress) + gabytFileData(pintHeaderAddress + 1) * 256 - 2 Step 2
            ' A fresh 256-slot array per position; ToList copies it into the result.
            Dim intGraphicsIndex(255) As Integer
            intGraphicsAddress = gabytFileData(pintHeaderAddress + intH2) + gabytFileData(pintHeaderAddress + intH2 + 1) * 256 + pintHeaderAddress
            ' A position listed in glstPreviousPositions starts from its base position's slots,
            ' and its own nonzero slots then overwrite them. For example, Ken's position 15 keeps
            ' position 14's address in every slot it doesn't set itself.
            If HasPreviousPosition(pintCharacterIndex, CInt(intH2 / 2), intOldpositionIndex) Then
                Dim tmpGraphics() As Integer
                Dim intOldAddress = gabytFileData(pintHeaderAddress + intOldpositionIndex * 2) + gabytFileData(pintHeaderAddress + intOldpositionIndex * 2 + 1) * 256 + pintHeaderAddress
                tmpGraphics = ReadPositionAddresses(intOldAddress)
                For intIndex As Integer = 0 To 255 Step 1
                    ' Zero marks a slot ReadPositionAddresses never filled, so only positive
                    ' addresses are copied.
                    If tmpGraphics(intIndex) <> 0 And tmpGraphics(intIndex) > 0 Then
                        intGraphicsIndex(intIndex) = tmpGraphics(intIndex)
                    End If
                Next
            End If
            Dim intTmpGraphics() As Integer = ReadPositionAddresses(intGraphicsAddress)
            For intIndex1 As Integer = 0 To 255 Step 1
                If intTmpGraphics(intIndex1) <> 0 And intTmpGraphics(intIndex1) > 0 Then
                    intGraphicsIndex(intIndex1) = intTmpGraphics(intIndex1)
                End If
            Next
            lstGraphics.Add(intGraphicsIndex.ToList())
        Next
        Return lstGraphics
    End Function
    ''' <summary>
    ''' Each block is 5 bytes. Byte 0 is twice the tile count. Bytes 1–3 are a 24-bit little-endian
    ''' address whose top byte has &amp;HC0 taken off. The low 3 bits of byte 4, times 16, pick the
    ''' first slot. Consecutive tiles are 32 bytes apart, the size of one tile as ConvertDatatoTile
    ''' reads it.
    ''' </summary>
    Private Function ReadPositionAddresses(ByVal pintHeaderAddress As Integer) As Integer()
        'given an 0 based offset to a table for a positions graphics returns
        'the graphics to use for a character, offset to its address
        Dim intTmpAddress As Integer
        Dim intIndex As Integer
        Dim intQuantity As Integer
        Dim intGraphicsIndex(255) As Integer
        'Read the builder data which determines how
        'the data in the header should be organized into
        'a list of offsets to each tile
        Do
            'Read the data in this block
            intQuantity = gabytFileData(pintHeaderAddress)
            ' /= on an Integer goes through Double and rounds to even, so a count byte of 8 gives
            ' 4 but 5 gives 2.
            intQuantity /= 2
            intTmpAddress = gabytFileData(pintHeaderAddress + 1) + gabytFileData(pintHeaderAddress + 2) * 256 + (gabytFileData(pintHeaderAddress + 3) - &HC0) * &H10000 + gintHeaderOffset
            ' For example, bytes 08 00 80 C5 82 give 4 tiles starting at &H058000 plus the offset.
            ' They fill slots 32 to 35 with that address, then +32, +64 and +96.
            intIndex = (gabytFileData(pintHeaderAddress + 4) And 7) * 16
            'Read the addresses specified in this block
            For intCount As Integer = 1 To intQuantity Step 1
                intGraphicsIndex(intIndex) = intTmpAddress
                intTmpAddress += 32
                intIndex += 1
            Next
            pintHeaderAddress += 5
        Loop Until (gabytFileData(pintHeaderAddress - 1) And &H80) = &H80
        Return intGraphicsIndex
    End Function
    ''' <summary>
    ''' Uses the same offset-table header as ReadGraphicsAddresses. Each position record is a count
    ''' byte followed by that many 4-byte entries: signed X, signed Y, tile and attribute.
    ''' </summary>
    Public Function ReadCharacterSpriteData(ByVal pintHeaderAddress As Integer) As List(Of List(Of clsSpriteData))
        'The game draws a sprite by loading data from a list of offsets in the header which point
        'to graphic and location data.
        Dim bytAttribute As Byte
        Dim shtY As Int16
        Dim shtX As Int16
        Dim bytTile As Byte
        Dim intDataAddress As Integer
        Dim intQuantity As Integer
        Dim lstSprites As List(Of clsSpriteData)
        Dim lstPositions As New List(Of List(Of clsSpriteData))
        Dim intXMin As Integer
        Dim intXMax As Integer
        Dim intYMin As Integer
        Dim intYMax As Integer
        For intH2 As Integer = 0 To gabytFileData(pintHeaderAddress) + gabytFileData(pintHeaderAddress + 1) * 256 - 2 Step 2
            intDataAddress = gabytFileData(pintHeaderAddress + intH2) + gabytFileData(pintHeaderAddress + intH2 + 1) * 256 + pintHeaderAddress
            intQuantity = gabytFileData(intDataAddress)
            intDataAddress += 1
            lstSprites = New List(Of clsSpriteData)
            ' The extremes start at sentinels. With a count of 0 no entry is built, so the
            ' sentinels are never used.
            intXMin = Integer.MaxValue
            intXMax = Integer.MinValue
            intYMin = Integer.MaxValue
            intYMax = Integer.MinValue
            For intIndex As Integer = 0 To intQuantity - 1 Step 1
                ' Bytes above 127 are read as negative, so &HF8 counts as −8 when finding the
                ' bounds.
                If IIf(gabytFileData(intDataAddress + intIndex * 4) > 127, gabytFileData(intDataAddress + intIndex * 4) - 256, gabytFileData(intDataAddress + intIndex * 4)) > intXMax Then intXMax = IIf(gabytFileData(intDataAddress + intIndex * 4) > 127, gabytFileData(intDataAddress + intIndex * 4) - 256, gabytFileData(intDataAddress + intIndex * 4))
                If IIf(gabytFileData(intDataAddress + 1 + intIndex * 4) > 127, gabytFileData(intDataAddress + 1 + intIndex * 4) - 256, gabytFileData(intDataAddress + 1 + intIndex * 4)) < intYMin Then intYMin = IIf(gabytFileData(intDataAddress + 1 + intIndex * 4) > 127, gabytFileData(intDataAddress + 1 + intIndex * 4) - 256, gabytFileData(intDataAddress + 1 + intIndex * 4))
                If IIf(gabytFileData(intDataAddress + intIndex * 4) > 127, gabytFileData(intDataAddress + intIndex * 4) - 256, gabytFileData(intDataAddress + intIndex * 4)) < intXMin Then intXMin = IIf(gabytFileData(intDataAddress + intIndex * 4) > 127, gabytFileData(intDataAddress + intIndex * 4) - 256, gabytFileData(intDataAddress + intIndex * 4))
                If IIf(gabytFileData(intDataAddress + 1 + intIndex * 4) > 127, gabytFileData(intDataAddress + 1 + intIndex * 4) - 256, gabytFileData(intDataAddress + 1 + intIndex * 4)) > intYMax Then intYMax = IIf(gabytFileData(intDataAddress + 1 + intIndex * 4) > 127, gabytFileData(intDataAddress + 1 + intIndex * 4) - 256, gabytFileData(intDataAddress + 1 + intIndex * 4))
            Next

            'Each sprite is defined in 4 bytes containing the x, y, tileindex & attributes
            For intIndex As Integer = 1 To intQuantity Step 1
                shtX = gabytFileData(intDataAddress)
                ' X is turned around so the largest X lands at 16, and Y is shifted so the
                ' smallest Y lands at 8. With X values −8 and 24 and Y values −40 and 0: X 24→16,
                ' X −8→48, Y −40→8 and Y 0→48.
                shtX = intXMax + 16 - IIf(shtX > 127, shtX - 256, shtX)
                shtY = gabytFileData(intDataAddress + 1)
                shtY = 8 - intYMin + IIf(shtY > 127, shtY - 256, shtY)
                bytTile = gabytFileData(intDataAddress + 2)
                bytAttribute = gabytFileData(intDataAddress + 3)
                ' intDataAddress is still the file index of this entry's own 4 bytes. The Point is
                ' the position's width and height from the bounds, (32, 40) in the example above,
                ' and every entry of the position gets the same one.
                lstSprites.Add(New clsSpriteData(intDataAddress, shtX, shtY, bytTile, bytAttribute, New Point(intXMax - intXMin, intYMax - intYMin)))
                intDataAddress += 4
            Next
            lstPositions.Add(lstSprites)
        Next
        Return lstPositions
    End Function
    ''' <summary>
    ''' Scans the list and returns on the first entry that matches both the character and the
    ''' position; the ByRef index stays −1 when none matches. With no declared return type, the
    ''' Boolean comes back as Object.
    ''' </summary>
    Private Function HasPreviousPosition(ByVal pintCharacterIndex As Integer, ByVal pintPositionIndex As Integer, ByRef pintPreviousPositionIndex As Integer)
        'Does the position have an associated base position that shares its graphics
        'If position has a base sequence then return it
        HasPreviousPosition = False
        pintPreviousPositionIndex = -1
        For intIndex As Integer = 0 To glstPreviousPositions.Count - 1 Step 1
            If glstPreviousPositions(intIndex).CharacterIndex = pintCharacterIndex Then
                If glstPreviousPositions(intIndex).Position = pintPositionIndex Then
                    pintPreviousPositionIndex = glstPreviousPositions(intIndex).PreviousPosition
                    HasPreviousPosition = True
                    Exit Function
                End If
            End If
        Next
    End Function
End Module
