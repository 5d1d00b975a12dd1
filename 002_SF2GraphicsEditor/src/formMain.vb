' Edits the tiles, palettes, mirroring and sprite offsets of a ROM image held whole in
' gabytFileData, with its characters, positions, sprites and tiles decoded into gCharacters.
' Startup reads saved settings from the registry, loads the ROM, decodes the palettes and 32-byte
' tiles, and restores the last character, position and palette in that order, because each combo
' handler depends on the one before it. DrawPosition paints the current position into a pool of
' picture boxes. Clicking a box copies its tile into the enlarged picEdit for painting with swatch
' colours, and Commit re-encodes the painted tile into the buffer. Tile and sprite edits reach the
' buffer when made, but palette edits reach it only at save, when the whole buffer is written out
' and read back. The flags gbolLoading and gbolOpeningROM suppress redraws and registry writes
' while the form loads or a ROM is reopened.
Imports System.Drawing
Imports System.ComponentModel

Public Class formMain

#Region "Properties and Variables"

    ''' <summary>
    ''' mintTileIndex is the flat number of the tile picked in the position view, counted across all
    ''' sprites of the position in drawing order, and is -1 after a position change. The other three
    ''' fields follow the character, position and palette combo selections, and DrawPosition,
    ''' btnCommit and the coordinate handlers use them to index gCharacters.
    ''' </summary>
    Dim mintTileIndex As Integer, mintPositionIndex As Integer, mintCharacterIndex As Integer, mintPaletteIndex As Integer
    ''' <summary>
    ''' mbolMouseDownOnPatternTile stays set from a painting left press on picEdit until the next
    ''' button release, so mouse moves in between keep painting. mbolColorSelected blocks painting
    ''' until a swatch click or a right-click pick has set picSelectedColor.
    ''' </summary>
    Dim mbolMouseDownOnPatternTile As Boolean, mbolColorSelected As Boolean
    ''' <summary>
    ''' Selections read from the registry by ReadRegistry and applied to the combos at the end of
    ''' form load. OpenROM sets them to 0 when the user picks a different ROM file.
    ''' </summary>
    Dim mintLastCharacterIndex As Integer, mintLastPositionIndex As Integer, mintLastPaletteIndex As Integer
    ''' <summary>
    ''' Set only while picPosition_Click writes the tile's coordinates into txtTileX and txtTileY,
    ''' so their TextChanged handlers record a new baseline without moving the sprite or touching
    ''' the ROM bytes.
    ''' </summary>
    Dim mbolSelectingPic As Boolean

#End Region

#Region " Form Related Functions "

    ''' <summary>
    ''' The swatches and position boxes are created first because the palette refresh and
    ''' DrawPosition look them up by name. The registry is read before OpenROM because OpenROM uses
    ''' the stored path and writes the key.
    ''' </summary>
    Private Sub formMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "SF2 Turbo Graphics Editor" & Space(5) & "v." & Application.ProductVersion

        Call CreatePositionControls()
        Call CreateEditColorChoiceControls()

        LoadPreviousPositionDefinitions()

        Call ReadRegistry()

        Call OpenROM()

        ' From here on the sprite grid checkbox handler redraws, and OpenROM no longer offers the
        ' previous ROM.
        gbolLoading = False


        ' Character goes first because its handler rebuilds the position list, and palette goes
        ' last because its handler reads the chosen character's colours. Each handler skips its
        ' registry write and redraw while gbolOpeningROM is True, so the single DrawPosition below
        ' draws the restored view. Missing registry values read as 0, giving the first entry of
        ' each list.
        cboCharacter.SelectedIndex = mintLastCharacterIndex
        cboPosition.SelectedIndex = mintLastPositionIndex
        cboPalette.SelectedIndex = mintLastPaletteIndex

        gbolOpeningROM = False

        Call DrawPosition()

    End Sub

    Private Sub formMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' KeyData carries the key together with its modifier flags, so this sum matches plain
        ' Ctrl+S and not, for example, Ctrl+Shift+S.
        If e.KeyData = Keys.S + Keys.Control Then
            Call SaveROM()
        End If

    End Sub

#End Region

#Region "Picture Handlers"

    '############################################################
    'NAME:        CreatePositionControls
    'DESCRIPTION: Create position dispay controls
    '############################################################
    Private Sub CreatePositionControls()
        ' gcintNumPositionTiles is an inclusive bound, so gcintNumPositionTiles + 1 boxes named
        ' picPosition0 upward are made, and DrawPosition needs one box per tile of the largest
        ' position. Each box is 40 pixels square, which is an 8-pixel tile at the factor of 5 used
        ' when drawing.
        Dim i As Integer
        Dim myNewPicBox As PictureBox
        For i = 0 To gcintNumPositionTiles
            myNewPicBox = New PictureBox
            myNewPicBox.Name = "picPosition" & i
            myNewPicBox.Margin = New Padding(0, 0, 0, 0)
            myNewPicBox.Width = 40
            myNewPicBox.Height = 40
            ' The handlers are shared by all boxes; they tell boxes apart by sender and by the
            ' number after the 11-character "picPosition" prefix.
            AddHandler myNewPicBox.MouseMove, AddressOf picPosition_MouseMove
            AddHandler myNewPicBox.Click, AddressOf picPosition_Click

            grpPosition.Controls.Add(myNewPicBox)
        Next i

    End Sub

    '############################################################
    'NAME:        CreateEditColorChoiceControls
    'DESCRIPTION: Create the edit coor choices
    '############################################################
    Private Sub CreateEditColorChoiceControls()
        Dim i As Integer
        Dim myNewPicBox As PictureBox
        ' Swatches fill the 4 by 4 table row by row: swatch i goes to column i Mod 4 and row Int(i
        ' / 4), so swatch 6 sits in column 2, row 1. The number in each name is the palette entry
        ' that picEditColor_MouseClick and GetPaletteIndex rely on.
        For i = 0 To 15
            myNewPicBox = New PictureBox
            myNewPicBox.Name = "picEditColor" & i
            myNewPicBox.Margin = New Padding(0, 0, 0, 0)

            AddHandler myNewPicBox.MouseClick, AddressOf picEditColor_MouseClick

            tlpEditColorChoices.Controls.Add(myNewPicBox, i Mod 4, Int(i / 4))
        Next i

    End Sub
    ''' <summary>
    ''' A left click makes the swatch the paint colour. Any other button edits that palette entry
    ''' through formColorSelect and writes the result into both the swatch and the chosen palette of
    ''' the current character, then redraws the position.
    ''' </summary>
    Private Sub picEditColor_MouseClick(sender As Object, e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            'Select Color

            picSelectedColor.BackColor = sender.backcolor
            mbolColorSelected = True

        Else
            Dim pfrmColorSelect As formColorSelect
            pfrmColorSelect = New formColorSelect
            Dim pintPaletteIndex As Integer
            ' The entry number follows the 12-character "picEditColor" prefix, so "picEditColor7"
            ' gives 7 and "picEditColor15" gives 15.
            pintPaletteIndex = CInt(Mid(CType(sender, PictureBox).Name, 13, 2))

            pfrmColorSelect.FormLeft = (Me.Left + Me.Width / 2)
            pfrmColorSelect.FormTop = (Me.Top + Me.Height / 2)

            ' Each channel is scaled from 0–255 to the 0–31 range, so 255 becomes 31 and 128 about
            ' 15.6, before being passed to RGBtoSNES to seed the dialog.
            pfrmColorSelect.cushtSNESColor = RGBtoSNES(sender.backcolor.r * 31 / 255, sender.BackColor.G * 31 / 255, sender.backcolor.b * 31 / 255)
            pfrmColorSelect.ShowDialog()

            ' Read back after the modal dialog closes; whatever value the dialog leaves in
            ' cushtSNESColor is applied.
            Dim puhtSNESColor As UShort = pfrmColorSelect.cushtSNESColor

            'Set the sender picture color to the new color
            sender.backcolor = SNEStoColor(puhtSNESColor)

            'Set the character and palette
            Select Case cboPalette.SelectedIndex
                Case 0
                    gCharacters.Item(mintCharacterIndex).PaletteA(pintPaletteIndex) = SNEStoColor(puhtSNESColor)
                Case 1
                    gCharacters.Item(mintCharacterIndex).PaletteB(pintPaletteIndex) = SNEStoColor(puhtSNESColor)
                Case 2
                    gCharacters.Item(mintCharacterIndex).PaletteC(pintPaletteIndex) = SNEStoColor(puhtSNESColor)
                Case Else
                    gCharacters.Item(mintCharacterIndex).PaletteA(pintPaletteIndex) = SNEStoColor(puhtSNESColor)
            End Select

            Call DrawPosition()

        End If

    End Sub

    '############################################################
    'NAME:        picPosition_Click
    'DESCRIPTION: Load the values of the selected position
    '             NOTE: This also avoids the problem with the validated event
    '############################################################
    Private Sub picPosition_Click(sender As Object, e As EventArgs)
        ' The Tag written by DrawPosition is parsed back here. Splitting on spaces gives parts
        ' such as "Tile:$1A", "MirrorHroizontal:True" and "MirrorVertical:False", and each part is
        ' split on ":" to get its value.
        Dim s() As String, Temp() As String
        Dim pfr As PictureBox = CType(sender, PictureBox)
        ' The tile number follows the 11-character "picPosition" prefix, so "picPosition12" gives
        ' 12.
        mintTileIndex = CInt(Strings.Right(pfr.Name, Len(pfr.Name) - 11))

        s = Split(pfr.Tag)

        Temp = Split(s(0), ":")
        ' "$1A" loses its leading "$", so the text box shows the hex number "1A".
        txtTileNumber.Text = Strings.Right(Temp(1), Len(Temp(1)) - 1)

        Temp = Split(s(1), ":")
        chkMirroredHorizontal.Checked = CBool(Temp(1))

        Temp = Split(s(2), ":")
        chkMirroredVertical.Checked = CBool(Temp(1))

        ' The 40-pixel position image is passed with a factor of 6. The edit code treats the
        ' result as 8 by 8 cells of 30 pixels: SetPatternTileColor snaps to 30, and btnCommit
        ' samples every 30th pixel.
        picEdit.Image = modCore.modPicture.ResizeImagePixelatedTrue(CType(grpPosition.Controls.Item("PicPosition" & mintTileIndex), PictureBox).Image, 6)

        mbolSelectingPic = True

        ' The box was placed at five times the tile location, so dividing by 5 shows the tile's
        ' own coordinates; a box at (80, 120) shows 16 and 24.
        txtTileX.Text = pfr.Location.X / 5
        txtTileY.Text = pfr.Location.Y / 5

        mbolSelectingPic = False

    End Sub

    '############################################################
    'NAME:        picPosition_MouseMove
    'DESCRIPTION: Show tooltip information
    '############################################################
    Private Sub picPosition_MouseMove(sender As Object, e As MouseEventArgs)
        Dim MyPB As PictureBox = CType(sender, PictureBox)

        ' The tooltip is reset only when the Tag differs, not on every mouse move.
        If tip.GetToolTip(sender) <> MyPB.Tag Then
            tip.SetToolTip(MyPB, MyPB.Tag)
        End If

    End Sub

#End Region

#Region "Edit Picture Handlers"
    ''' <summary>
    ''' A left press paints only after a colour has been chosen, and it starts a drag. A right press
    ''' copies the pixel under the pointer into picSelectedColor, so a colour already in the tile
    ''' can be reused.
    ''' </summary>
    Private Sub picEdit_MouseDown(sender As Object, e As MouseEventArgs) Handles picEdit.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            'Color a tile
            If mbolColorSelected Then
                Call SetPatternTileColor(e.X, e.Y) : mbolMouseDownOnPatternTile = True

            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then

            'Pick color
            Dim pbmp As Bitmap
            pbmp = picEdit.Image
            If pbmp IsNot Nothing Then
                picSelectedColor.BackColor = pbmp.GetPixel(e.X, e.Y)
                mbolColorSelected = True
            End If

        End If


    End Sub

    Private Sub picEdit_MouseMove(sender As Object, e As MouseEventArgs) Handles picEdit.MouseMove


        ' Keeps painting cell by cell while the button of a painting press stays down.
        If mbolMouseDownOnPatternTile Then
            Call SetPatternTileColor(e.X, e.Y)

        End If


    End Sub

    Private Sub picEdit_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles picEdit.MouseUp
        ' Any button release ends the drag.
        mbolMouseDownOnPatternTile = False

    End Sub

#End Region

#Region " File Functions "

    '############################################################
    'NAME:        OpenROM
    'DESCRIPTION: Open the rom so it can be edited
    '############################################################
    Private Sub OpenROM(Optional ByVal pstrFilename As String = "")
        Dim myOFD As New OpenFileDialog

        ' This branch runs only at startup. If the stored path still exists and the user answers
        ' Yes, InitROMData reads that path and the last selections from the registry stay in
        ' effect.
        If gbolLoading Then
            If gstrROMFilePath <> Nothing Then
                If System.IO.File.Exists(gstrROMFilePath) Then
                    If ((MsgBox("Would you like to load the previous ROM?", MsgBoxStyle.YesNo)) = MsgBoxResult.Yes) Then
                        Call InitROMData()
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' An empty pstrFilename means ask the user. A non-empty one only selects the reload
        ' branch, because InitROMData always reads gstrROMFilePath rather than the argument.
        If (pstrFilename = "") Then

            myOFD.Filter = "SNES Files|*.SNES;*.SFC"
            myOFD.ShowDialog()

            ' Cancelling leaves FileName empty, and the Else branch then ends the whole
            ' application with End.
            If (myOFD.FileName <> "") Then

                Me.Text = "SF2 Turbo Graphics Editor   v:" & _
                          Application.ProductVersion & Space(20) & _
                          "ROM: " & gstrROMFilePath
                ' The chosen path becomes current and is stored in the registry so the next start
                ' can offer it. InitROMData then sets the title again with this path.
                gstrROMFilePath = myOFD.FileName

                gkeyRegistry.SetValue(gcstrKeyROM, myOFD.FileName)

                Call InitROMData()

                ' A newly chosen ROM starts at the first character, position and palette instead
                ' of the indexes remembered for the previous file.
                mintLastCharacterIndex = 0
                mintLastPaletteIndex = 0
                mintLastPositionIndex = 0

            Else
                End 'Bail

            End If

        Else
            ' Reload path used by SaveROM, which sets gbolOpeningROM first.
            Call InitROMData()

        End If

    End Sub


    '############################################################
    'NAME:        SaveROM
    'DESCRIPTION: Write out changes to ROM - Our Export option
    '############################################################
    Private Sub SaveROM()
        ' Palette edits exist only in the palette lists, so they are encoded into gabytFileData
        ' first; tile, mirror, offset and import edits are already in that buffer. The whole
        ' buffer then overwrites the file. The file is read back with gbolOpeningROM set, so
        ' InitROMData and the combo handlers keep the current selections instead of jumping to the
        ' first character.
        Call WritePaletteData()
        My.Computer.FileSystem.WriteAllBytes(gstrROMFilePath, gabytFileData, False)
        gbolOpeningROM = True
        Call OpenROM(gstrROMFilePath)
        gbolOpeningROM = False
        ' Redraws once, from the re-read data, after the flag is cleared.
        Call DrawPosition()

    End Sub


    '############################################################
    'NAME:        InitROMData
    'DESCRIPTION: Initiall settings lf ROM
    '############################################################
    Private Sub InitROMData()
        Me.Text = "SF2 Turbo Graphics Editor" & Space(5) & "v." & Application.ProductVersion & Space(20) & gstrROMFilePath
        ' The whole file is held in gabytFileData, and every read and write below indexes this one
        ' array.
        gabytFileData = modCore.modFileDIR.GetAllFileData(gstrROMFilePath, True).ReturnData

        ' 2621440 bytes is 2560 × 1024. A file of exactly that length is taken as headerless, and
        ' any other length as having a 512-byte header before the ROM data.
        If (gabytFileData.Length = 2621440) Then
            gintHeaderOffset = 0    'No header
        Else
            gintHeaderOffset = 512  'Has header
        End If

        ' The character definitions must exist before their palettes and tiles can be read from
        ' the buffer.
        Call InitCharacterData()

        Call ReadPaletteData()
        Call ReadCharacterData()

        'Load character list
        Dim i As Integer
        cboCharacter.Items.Clear()
        For i = 0 To gCharacters.Count - 1
            cboCharacter.Items.Add(gCharacters.Item(i).CharacterName)
        Next i

        ' A reload from SaveROM leaves the selection alone. Otherwise the first character is
        ' selected, which fires cboCharacter_SelectedIndexChanged.
        If gbolOpeningROM = False Then
            cboCharacter.SelectedIndex = 0
        End If

    End Sub

#End Region

#Region " ROM Loading/Writing Functions "

#Region " Palette "

    Private Sub ReadPaletteData()
        Dim pintColor As Integer
        Dim pSNESColor As Color

        ' Rebuilds each character's three palettes as 16 colours each from 32 bytes at their
        ' addresses. Each colour is a little-endian 16-bit word, so entry i takes its low byte
        ' from address + 2i and its high byte from address + 2i + 1. Bytes 0x1F and 0x7C at
        ' PaletteAAddress + 6 and + 7 give 0x7C1F for entry 3, which SNEStoColor then converts.
        For Each curCharacter In gCharacters
            curCharacter.PaletteA = New List(Of Color)
            curCharacter.PaletteB = New List(Of Color)
            curCharacter.PaletteC = New List(Of Color)

            For pintColor = 0 To 15

                'Read palettes
                pSNESColor = SNEStoColor(gabytFileData(curCharacter.PaletteAAddress + (2 * pintColor)) + (gabytFileData(curCharacter.PaletteAAddress + (2 * pintColor) + 1) * 256))
                curCharacter.PaletteA.Add(pSNESColor)

                pSNESColor = SNEStoColor(gabytFileData(curCharacter.PaletteBAddress + (2 * pintColor)) + (gabytFileData(curCharacter.PaletteBAddress + (2 * pintColor) + 1) * 256))
                curCharacter.PaletteB.Add(pSNESColor)

                pSNESColor = SNEStoColor(gabytFileData(curCharacter.PaletteCAddress + (2 * pintColor)) + (gabytFileData(curCharacter.PaletteCAddress + (2 * pintColor) + 1) * 256))
                curCharacter.PaletteC.Add(pSNESColor)

            Next pintColor
        Next curCharacter
    End Sub

    Private Sub WritePaletteData()
        Dim pintColor As Integer, pSNESColor As UInt16
        ' This is the reverse of ReadPaletteData. Each colour's channels are scaled from 0–255 to
        ' 0–31, RGBtoSNES gives a 16-bit value, and the value is stored low byte first, so 0x7C1F
        ' is written as 0x1F and then 0x7C.
        For Each curCharacter In gCharacters
            For pintColor = 0 To 15
                pSNESColor = RGBtoSNES((curCharacter.PaletteA.Item(pintColor).R * 31 / 255), (curCharacter.PaletteA.Item(pintColor).G * 31 / 255), (curCharacter.PaletteA.Item(pintColor).B * 31 / 255))
                gabytFileData(curCharacter.PaletteAAddress + (2 * pintColor)) = pSNESColor And 255
                ' And 65280 keeps bits 8–15, and dividing by 256 moves them into the low byte. /
                ' is floating division here, but the result is exact because the masked value is a
                ' multiple of 256.
                gabytFileData(curCharacter.PaletteAAddress + (2 * pintColor) + 1) = (pSNESColor And 65280) / 256


                pSNESColor = RGBtoSNES(curCharacter.PaletteB.Item(pintColor).R * 31 / 255, curCharacter.PaletteB.Item(pintColor).G * 31 / 255, curCharacter.PaletteB.Item(pintColor).B * 31 / 255)
                gabytFileData(curCharacter.PaletteBAddress + (2 * pintColor)) = pSNESColor And 255
                gabytFileData(curCharacter.PaletteBAddress + (2 * pintColor) + 1) = (pSNESColor And 65280) / 256


                pSNESColor = RGBtoSNES(curCharacter.PaletteC.Item(pintColor).R * 31 / 255, curCharacter.PaletteC.Item(pintColor).G * 31 / 255, curCharacter.PaletteC.Item(pintColor).B * 31 / 255)
                gabytFileData(curCharacter.PaletteCAddress + (2 * pintColor)) = pSNESColor And 255
                gabytFileData(curCharacter.PaletteCAddress + (2 * pintColor) + 1) = (pSNESColor And 65280) / 256
            Next pintColor
        Next curCharacter
    End Sub

    ''' <summary>
    ''' Maps a colour back to its palette entry by exact match against the 16 swatches, so it
    ''' depends on the swatches showing the palette the tile was drawn with. With duplicate colours
    ''' the lowest entry wins, and no match returns 255.
    ''' </summary>
    Private Function GetPaletteIndex(ByVal pclr As Drawing.Color) As Byte
        Dim i As Integer
        For i = 0 To 15
            If (CType(tlpEditColorChoices.Controls("picEditColor" & i), PictureBox).BackColor) = pclr Then
                Return i
            End If
        Next i

        Return 255

    End Function


#End Region

#Region " Character Read/Write "

    Private Sub ReadCharacterData()

        Dim curAddressOffset As Integer


        ' Copies 32 bytes, one 8 by 8 tile at 4 bits per pixel, from the buffer into every tile of
        ' every sprite, position and character.
        For Each curCharacter In gCharacters
            'Positions first
            For Each curPosition In curCharacter.Positions

                'Sprites Second
                'Set each sprite data to the first tile
                For Each curSprite In curPosition.Sprites


                    'Tiles third
                    For Each curTile In curSprite.Tiles

                        ' Each tile gets a fresh 32-byte array, which stays all zero when the
                        ' range check below fails.
                        curTile.Data = New Byte(31) {}

                        For curAddressOffset = curTile.MemoryAddress To curTile.MemoryAddress + 31
                            ' The check is on the tile's start address: a tile at address 0, or at
                            ' or past the buffer's last index, is skipped and keeps zero data.
                            If ((curTile.MemoryAddress < UBound(gabytFileData)) And (curTile.MemoryAddress > 0)) Then
                                curTile.Data(curAddressOffset - curTile.MemoryAddress) = gabytFileData(curAddressOffset)
                            End If
                        Next curAddressOffset

                    Next curTile

                Next curSprite

            Next curPosition

        Next curCharacter

    End Sub

    ''' <summary>
    ''' Reverse of ReadCharacterData for one character, used after an import. Tiles that share an
    ''' address are written in loop order, so the last one visited decides those bytes.
    ''' </summary>
    Private Sub WriteCharacterData(ByVal pcharCharacter As clsCharacter)

        Dim curAddressOffset As Integer

        For Each curCharacter In gCharacters
            ' Only the given character: Ken and Ryu share tile addresses, and the other's copies
            ' must not overwrite its tiles.
            If curCharacter IsNot pcharCharacter Then Continue For
            'Positions first
            For Each curPosition In curCharacter.Positions

                'Sprites Second
                'Set each sprite data to the first tile
                For Each curSprite In curPosition.Sprites


                    'Tiles third
                    For Each curTile In curSprite.Tiles

                        For curAddressOffset = curTile.MemoryAddress To curTile.MemoryAddress + 31
                            If ((curTile.MemoryAddress < UBound(gabytFileData)) And (curTile.MemoryAddress > 0)) Then
                                gabytFileData(curAddressOffset) = curTile.Data(curAddressOffset - curTile.MemoryAddress)
                            End If
                        Next curAddressOffset

                    Next curTile

                Next curSprite

            Next curPosition

        Next curCharacter

    End Sub

#End Region

#End Region

#Region " Combobox and Control Handlers "

    '############################################################
    'NAME:        cboPosition_Click
    'DESCRIPTION: Set the DroppedDown property to TRUE.  This avoids
    '             the problem of where the user can select without
    '             expanding the combobox.
    '############################################################
    Private Sub cboPosition_Click(sender As Object, e As EventArgs) Handles cboPosition.Click
        cboPosition.DroppedDown = True

    End Sub

    '############################################################
    'NAME:        cboPosition_SelectedIndexChanged
    'DESCRIPTION: When a position has been selected we need to redraw
    '############################################################
    Private Sub cboPosition_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboPosition.SelectedIndexChanged
        ' A new position invalidates the picked tile: mintTileIndex goes to -1 and the edit image
        ' is cleared, so btnCommit's image check blocks a commit into the old position's tile.
        mintPositionIndex = cboPosition.SelectedIndex()

        'clear out tile information
        mintTileIndex = -1
        picEdit.Image = Nothing
        chkMirroredHorizontal.Checked = False
        chkMirroredVertical.Checked = False
        txtTileNumber.Text = ""

        ' While a ROM is being reopened, the registry keeps its value and no redraw happens; the
        ' caller draws once at the end.
        If (gbolOpeningROM = False) Then
            gkeyRegistry.SetValue(gcstrKeyLastPosition, cboPosition.SelectedIndex)
            Call DrawPosition()
        End If


    End Sub

    '############################################################
    'NAME:        cboCharacter_Click
    'DESCRIPTION: Force the dropped down option to make combobox easier
    '             for use
    '############################################################
    Private Sub cboCharacter_Click(sender As Object, e As EventArgs) Handles cboCharacter.Click
        cboCharacter.DroppedDown = True

    End Sub

    '############################################################
    'NAME:        cboCharacter_SelectedIndexChanged
    'DESCRIPTION: If they switch characters then the HSCrollValue for 
    '             positions will need to be reset to 0
    '            (To be correctly positioned)
    '############################################################
    Private Sub cboCharacter_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboCharacter.SelectedIndexChanged

        ' This runs before mintCharacterIndex changes, so the position handler it fires still sees
        ' the old character.
        If (cboPosition.Items.Count > 0) Then cboPosition.SelectedIndex = 0

        mintCharacterIndex = cboCharacter.SelectedIndex

        'Fill the palette list
        Call LoadPositionsList()
        ' The palette combo keeps its index when the character changes, so its event does not
        ' fire. The handler is called directly to load the new character's colours into the
        ' swatches, and it ignores its sender and e.
        Call cboPalette_SelectedIndexChanged(Nothing, Nothing)

        'clear out tile information
        chkMirroredHorizontal.Checked = False
        chkMirroredVertical.Checked = False
        txtTileNumber.Text = ""

        If (gbolOpeningROM = False) Then
            gkeyRegistry.SetValue(gcstrKeyLastCharacter, cboCharacter.SelectedIndex)
            Call DrawPosition()
        End If
        ' These are cleared after the handler calls above, so no colour or tile image from the
        ' previous character stays active.
        mbolColorSelected = False
        picEdit.Image = Nothing

    End Sub

    '############################################################
    'NAME:        cboPalette_Click
    'DESCRIPTION: Force the cbo to show the dropped down list
    '############################################################
    Private Sub cboPalette_Click(sender As System.Object, e As System.EventArgs) Handles cboPalette.Click
        cboPalette.DroppedDown = True

    End Sub

    '############################################################
    'NAME:        cboPalette_SelectedIndexChanged
    'DESCRIPTION: Change palette and reload the array
    '############################################################
    Private Sub cboPalette_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboPalette.SelectedIndexChanged
        Dim i As Integer

        ' Fills the 16 swatches from the chosen palette of the current character. It then drops
        ' the edit image and the selected colour, whose pixels are in the old palette's colours
        ' and might match no swatch in GetPaletteIndex.
        mintPaletteIndex = cboPalette.SelectedIndex

        For i = 0 To 15

            Select Case mintPaletteIndex
                Case 0
                    ' "PicEditColor" finds the "picEditColor" controls because keyed lookups in a
                    ' control collection ignore case.
                    CType(tlpEditColorChoices.Controls("PicEditColor" & i), PictureBox).BackColor = gCharacters.Item(mintCharacterIndex).PaletteA.Item(i)
                Case 1
                    CType(tlpEditColorChoices.Controls("PicEditColor" & i), PictureBox).BackColor = gCharacters.Item(mintCharacterIndex).PaletteB.Item(i)
                Case 2
                    CType(tlpEditColorChoices.Controls("PicEditColor" & i), PictureBox).BackColor = gCharacters.Item(mintCharacterIndex).PaletteC.Item(i)
                Case Else
                    CType(tlpEditColorChoices.Controls("PicEditColor" & i), PictureBox).BackColor = gCharacters.Item(mintCharacterIndex).PaletteA.Item(i)
            End Select

        Next i


        picEdit.Image = Nothing
        mbolColorSelected = False
        picSelectedColor.BackColor = Control.DefaultBackColor

        If (gbolOpeningROM = False) Then
            gkeyRegistry.SetValue(gcstrKeyLastPalette, cboPalette.SelectedIndex)
            Call DrawPosition()
        End If
    End Sub

    '############################################################
    'NAME:        btnCommit_Click
    'DESCRIPTION: Read color data back to main array
    '############################################################
    Private Sub btnCommit_Click(sender As Object, e As EventArgs) Handles btnCommit.Click
        ' Re-encodes the edit image into the 32-byte planar tile format. For row y, bytes 2y and
        ' 2y + 1 hold bit planes 0 and 1, bytes 16 + 2y and 17 + 2y hold planes 2 and 3, and
        ' column x is bit 2^x. For example, palette entry 5 (binary 0101) at x = 2, y = 3 adds 4
        ' to bytes 6 and 22 only.
        Dim areadBytes(31) As Byte
        Dim i As Integer, x As Integer, y As Integer
        Dim bol0 As Boolean, bol1 As Boolean, bol2 As Boolean, bol3 As Boolean
        Dim pbmpPattern As Bitmap = picEdit.Image
        Dim pbytPaletteIndex As Byte       'value of current color

        ' Only picPosition_Click fills the edit image, and it also sets mintTileIndex, so a
        ' non-empty image means a tile of the current position is selected.
        If Not (picEdit.Image Is Nothing) Then
            ' For a mirrored tile the sample point is mirrored too, so the stored data keeps its
            ' unmirrored orientation while the edit image shows the tile flipped.
            Dim pbolMirrorHorizontal As Boolean = gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).Item(mintTileIndex).MirrorHorizontal
            Dim pbolMirrorVertical As Boolean = gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).Item(mintTileIndex).MirrorVertical
            For x = 0 To 7
                For y = 0 To 7
                    ' Sampling at x * 30 and y * 30 reads the top-left pixel of each 30-pixel
                    ' cell. An unmatched colour gives 255, whose low four bits are all set, so it
                    ' is stored as entry 15.
                    pbytPaletteIndex = GetPaletteIndex(pbmpPattern.GetPixel(IIf(pbolMirrorHorizontal, (7 - x), x) * 30, IIf(pbolMirrorVertical, (7 - y), y) * 30))

                    bol0 = (pbytPaletteIndex And 1) <> 0
                    bol1 = (pbytPaletteIndex And 2) <> 0
                    bol2 = (pbytPaletteIndex And 4) <> 0
                    bol3 = (pbytPaletteIndex And 8) <> 0

                    ' IIf returns Object, so each sum is late-bound and converted back to Byte. No
                    ' byte exceeds 255, because each bit value is added to a given byte at most
                    ' once.
                    areadBytes(2 * y) += IIf(bol0, 2 ^ x, 0)
                    areadBytes(2 * y + 1) += IIf(bol1, 2 ^ x, 0)
                    areadBytes(16 + 2 * y) += IIf(bol2, 2 ^ x, 0)
                    areadBytes(16 + 2 * y + 1) += IIf(bol3, 2 ^ x, 0)
                Next y
            Next x

            ' Cloning gives this tile, and each tile updated below, its own array instead of a
            ' shared reference to areadBytes.
            gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).Item(mintTileIndex).Data = areadBytes.Clone()
            gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).Item(mintTileIndex).Changed = True

            'Updates the hidden memory for the tile
            For i = 0 To 31
                ' The buffer is updated at once, so the edit survives the write and reload in
                ' SaveROM without a separate tile write.
                gabytFileData(gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).Item(mintTileIndex).MemoryAddress + i) = gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).Item(mintTileIndex).Data(i)
            Next i

            'Find all the tiles in the other positions and assign data
            For Each pPosition In gCharacters.Item(mintCharacterIndex).Positions
                For Each pSprite In pPosition.Sprites
                    For Each pTile In pSprite.Tiles
                        If pTile.MemoryAddress = gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).Item(mintTileIndex).MemoryAddress Then
                            pTile.Data = areadBytes.Clone()
                        End If

                    Next pTile
                Next pSprite

            Next pPosition

            Call DrawPosition()

        End If

    End Sub

    '############################################################
    'NAME:        chkMirroredHorizontal_Click
    'DESCRIPTION: Update the memory so that the character flips
    '############################################################
    Private Sub chkMirroredHorizontal_Click(sender As Object, e As EventArgs) Handles chkMirroredHorizontal.Click
        Dim pSprite As clsSprite

        ' GetSprite looks up the sprite that holds the picked tile; when it returns Nothing,
        ' nothing changes.
        pSprite = gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).GetSprite(mintTileIndex)
        If Not pSprite Is Nothing Then


            pSprite.MirrorHorizontal = chkMirroredHorizontal.Checked

            ' SpriteData.Attribute is read after MirrorHorizontal is set and is written to byte 3
            ' of the sprite's record in the buffer. Each tile of the sprite then takes the flag so
            ' DrawPosition draws it flipped.
            gabytFileData(pSprite.SpriteData.MemoryAddress + 3) = pSprite.SpriteData.Attribute

            For Each pTile In pSprite.Tiles
                pTile.MirrorHorizontal = pSprite.MirrorHorizontal
            Next

            Call DrawPosition()
        End If

    End Sub

    '############################################################
    'NAME:        chkMirroredVertical_Click
    '############################################################
    Private Sub chkMirroredVertical_Click(sender As Object, e As EventArgs) Handles chkMirroredVertical.Click
        Dim pSprite As clsSprite

        pSprite = gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).GetSprite(mintTileIndex)
        If Not pSprite Is Nothing Then

            pSprite.MirrorVertical = chkMirroredVertical.Checked

            ' Both mirror handlers write SpriteData.Attribute to the same byte 3 of the sprite's
            ' record.
            gabytFileData(pSprite.SpriteData.MemoryAddress + 3) = pSprite.SpriteData.Attribute

            For Each pTile In pSprite.Tiles
                pTile.MirrorVertical = pSprite.MirrorVertical
            Next

            Call DrawPosition()
        End If

    End Sub

    '############################################################
    'NAME:        chkSpriteGrid_CheckedChanged
    'DESCRIPTION: Save setting in the registry and redraw the position
    '############################################################
    Private Sub chkSpriteGrid_CheckedChanged(sender As Object, e As EventArgs) Handles chkSpriteGrid.CheckedChanged
        ' The setting is saved at once, but the redraw is skipped while gbolLoading is set, as
        ' when ReadRegistry ticks the box.
        gbolSpriteGrid = chkSpriteGrid.Checked
        gkeyRegistry.SetValue(gcstrKeySpriteGrid, gbolSpriteGrid)

        If (gbolLoading = False) Then
            Call DrawPosition()

        End If

    End Sub

#End Region

#Region " Position Read/Writes "

    Private Sub DrawPosition()
        ' Each tile of each sprite, in order, goes into picPosition0, 1, 2 and so on, coloured
        ' with the selected palette, scaled and placed at five times the tile's location. i2
        ' counts the tile within its sprite from 1 and is used for the grid.
        Dim pbmpPiece As Bitmap, pintTile As Integer = 0, i2 As Integer = 1
        For Each pSprite In gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).Sprites
            i2 = 1
            For Each pTile In pSprite.Tiles

                ' grpPosition's keyed lookup ignores case, so "picPosition", "PicPosition" and
                ' "picposition" all name the same boxes.
                Dim pPic As PictureBox = grpPosition.Controls.Item("picPosition" & pintTile)

                Dim pclrPalette As List(Of Color)
                Select Case mintPaletteIndex
                    Case 0
                        pclrPalette = gCharacters.Item(mintCharacterIndex).PaletteA
                    Case 1
                        pclrPalette = gCharacters.Item(mintCharacterIndex).PaletteB
                    Case 2
                        pclrPalette = gCharacters.Item(mintCharacterIndex).PaletteC
                    Case Else
                        pclrPalette = gCharacters.Item(mintCharacterIndex).PaletteA
                End Select

                pbmpPiece = ConvertDatatoTile(pTile, pclrPalette)
                pPic.Image = modCore.modPicture.ResizeImagePixelatedTrue(pbmpPiece, 5)
                pbmpPiece.Dispose()

                If (gbolSpriteGrid = True) Then
                    'Draw the sprite grid on the picture
                    Dim prect As Rectangle
                    Dim pgrfx As Graphics = Graphics.FromImage(pPic.Image)
                    Dim pbrush As New SolidBrush(Color.FromArgb(255, 0, 200, 0))
                    Dim ppen As New Pen(pbrush, 1)

                    ' For a multi-tile sprite each rectangle is 39 pixels wide and high and
                    ' shifted one pixel on each axis, so two of its edges fall outside the
                    ' 40-pixel image and only two lines show. For tile 1, (-1, 1) spans x from -1
                    ' to 38 and y from 1 to 40, leaving lines at y = 1 and x = 38. Mirroring
                    ' negates an offset, which moves the visible edge to the opposite side.
                    If pSprite.Tiles.Count > 1 Then

                        If i2 = 1 Then
                            prect = New Rectangle(-1, 1, pPic.Width - 1, pPic.Height - 1)
                        ElseIf i2 = 2 Then
                            prect = New Rectangle(1, 1, pPic.Width - 1, pPic.Height - 1)
                        ElseIf i2 = 3 Then
                            prect = New Rectangle(-1, -1, pPic.Width - 1, pPic.Height - 1)
                        ElseIf i2 = 4 Then
                            prect = New Rectangle(1, -1, pPic.Width - 1, pPic.Height - 1)
                        End If

                        If pSprite.MirrorHorizontal Then prect = New Rectangle(-prect.Left, prect.Top, prect.Width, prect.Height)
                        If pSprite.MirrorVertical Then prect = New Rectangle(prect.Left, -prect.Top, prect.Width, prect.Height)

                        pgrfx.DrawRectangle(ppen, prect)

                    Else
                        ' A single-tile sprite gets a full box inset by one pixel, with edges at 1
                        ' and 38 on both axes.
                        prect = New Rectangle(1, 1, pPic.Width - 3, pPic.Height - 3)
                        pgrfx.DrawRectangle(ppen, prect)

                    End If
                    ppen.Dispose()
                    pbrush.Dispose()
                    pgrfx.Dispose()

                End If


                ' Tile locations are in unscaled pixels, so a tile at (16, 8) is placed at (80,
                ' 40), and picPosition_Click divides by 5 to show 16 and 8 again.
                pPic.Location = New Point(pTile.Location.X * 5, pTile.Location.Y * 5)
                pPic.Width = 40
                pPic.Height = 40

                ' This Tag is both the tooltip text and the string picPosition_Click parses, so
                ' its field order, colons and space separators must stay as they are.
                pPic.Tag = "Tile:$" & Hex(pTile.TileNumber) & " MirrorHroizontal:" & pTile.MirrorHorizontal & " MirrorVertical:" & pTile.MirrorVertical & " ROMAddress:$" & Hex(pTile.MemoryAddress)
                pPic = Nothing

                pintTile += 1
                i2 += 1


            Next pTile
        Next pSprite


        'Bring the hand to front for the first character's position 41
        If (mintCharacterIndex = 0) And (mintPositionIndex = 41) Then
            ' Boxes 2 to 5 are raised in turn, which leaves picposition5 on top of them.
            CType(grpPosition.Controls("picposition2"), PictureBox).BringToFront()
            CType(grpPosition.Controls("picposition3"), PictureBox).BringToFront()
            CType(grpPosition.Controls("picposition4"), PictureBox).BringToFront()
            CType(grpPosition.Controls("picposition5"), PictureBox).BringToFront()

        Else
            'Otherwise stack the tiles so the first ones are in front
            Dim i As Integer
            ' Calling BringToFront from the highest number down leaves picPosition0 on top, so
            ' earlier tiles cover later ones where they overlap.
            For i = gcintNumPositionTiles To 0 Step -1
                CType(grpPosition.Controls("picposition" & i), PictureBox).BringToFront()
            Next

        End If

        ' Boxes from pintTile, the count of tiles drawn, up to gcintNumPositionTiles lose any
        ' image from the previous position and move out of view.
        For i As Long = pintTile To gcintNumPositionTiles
            Dim pPic As PictureBox = CType(grpPosition.Controls("PicPosition" & i), PictureBox)
            pPic.Image = Nothing
            pPic.Location = New Point(-100, -100)

        Next i
    End Sub

    Private Sub LoadPositionsList()
        cboPosition.Items.Clear()
        ' Names are added in the order of Positions, so a combo index is a direct index into that
        ' list.
        For Each pPosition In gCharacters.Item(mintCharacterIndex).Positions
            cboPosition.Items.Add(pPosition.Name)
        Next pPosition

    End Sub

#End Region

#Region " Edit Picture Box "

    '############################################################
    'NAME:         SetPatternTileColor
    'DESCRIPTION:  Set the color of a pattern point tile
    '############################################################
    Private Sub SetPatternTileColor(ByVal pintX As Integer, ByVal pintY As Integer)
        ' Fills the whole 30-pixel cell under the point with the selected colour, one cell per
        ' tile pixel. Int floors, so (65, 100) snaps to (60, 90), and x 60–89, y 90–119 are
        ' filled.
        Dim pcolorPattern As Color = picSelectedColor.BackColor
        Dim pbmpPattern As Bitmap = picEdit.Image
        Dim pintSnap As Integer = 30
        Dim pint1 As Integer, pint2 As Integer, i As Integer, y As Integer
        If pbmpPattern Is Nothing Then Exit Sub

        pint1 = Int(pintX / pintSnap) * pintSnap
        pint2 = Int(pintY / pintSnap) * pintSnap

        ' The check uses the raw mouse point. A point off the edit image, from a drag outside
        ' picEdit or from the box's area beyond the image, is ignored.
        If (pintX >= 0 And pintX < pbmpPattern.Width) And _
           (pintY >= 0 And pintY < pbmpPattern.Height) Then

            For i = pint1 To pint1 + (pintSnap - 1)
                For y = pint2 To pint2 + (pintSnap - 1)
                    pbmpPattern.SetPixel(i, y, pcolorPattern)
                Next y
            Next i
        End If

        ' SetPixel changes the bitmap in place, so the box is refreshed to show the new pixels.
        picEdit.Refresh()

    End Sub

#End Region

#Region " Form Adjustment "

    Private Sub AdjustForScreenResolution(ByVal aControls As Object)

        ' Scales each control's width and height by the screen size relative to 1920 by 1080,
        ' recursing into children but not into table layout panels. On a 1280 by 720 screen both
        ' factors are 2/3, so a 300 by 150 control becomes 200 by 100.
        Dim fltPercentW As Single = (Screen.PrimaryScreen.Bounds.Width / 1920)
        Dim fltPercentH As Single = (Screen.PrimaryScreen.Bounds.Height / 1080)
        Dim myControl As Windows.Forms.Control


        For Each myControl In aControls

            myControl.Width *= fltPercentW
            myControl.Height *= fltPercentH

            If Not TypeOf (myControl) Is TableLayoutPanel Then
                If myControl.HasChildren Then Call AdjustForScreenResolution(myControl.Controls)
            End If


        Next myControl
    End Sub


#End Region


#Region " Registry "

    Public Sub ReadRegistry()
        ' Opens the settings key under the current user's hive for writing, creating it when
        ' absent. Values that are absent come back as Nothing, which gives no path, False and
        ' index 0.
        gkeyRegistry = My.Computer.Registry.CurrentUser.OpenSubKey(gcstrRegistryRoot, True)

        If (gkeyRegistry Is Nothing) Then
            gkeyRegistry = My.Computer.Registry.CurrentUser.CreateSubKey(gcstrRegistryRoot)
        End If

        gstrROMFilePath = gkeyRegistry.GetValue(gcstrKeyROM)
        gbolSpriteGrid = gkeyRegistry.GetValue(gcstrKeySpriteGrid)

        mintLastCharacterIndex = gkeyRegistry.GetValue(gcstrKeyLastCharacter)
        mintLastPositionIndex = gkeyRegistry.GetValue(gcstrKeyLastPosition)
        mintLastPaletteIndex = gkeyRegistry.GetValue(gcstrKeyLastPalette)

        ' Setting the checkbox fires chkSpriteGrid_CheckedChanged, which writes the value back to
        ' the registry.
        chkSpriteGrid.Checked = gbolSpriteGrid

    End Sub


#End Region

#Region " Main Menu "

    ''' <summary>
    ''' Menu route to the same save as Ctrl+S.
    ''' </summary>
    Private Sub mnuFileSave_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileSave.Click
        Call SaveROM()

    End Sub

    Private Sub mnuHelpAbout_Click(sender As Object, e As EventArgs) Handles mnuHelpAbout.Click
        formAbout.ShowDialog()

    End Sub

    Private Sub mnuToolsExportFullSpriteSheet_Click(sender As Object, e As EventArgs) Handles mnuToolsExportFullSpriteSHeet.Click
        Dim SFD As New SaveFileDialog
        Dim pbmpTile As Bitmap
        ' Draws every position of every character into one 2000 by 5800 bitmap with palette A. A
        ' pixel is set only while it is still transparent black, so earlier tiles win where they
        ' overlap.
        Dim pExportBitmap As Bitmap = New Bitmap(2000, 5800)
        Dim pExportPoint As Point = New Point(1, 1)
        Dim plRight As Integer
        Dim plBottom As Integer = 0
        Dim pColor As Color
        Dim function_result As DialogResult

        For Each pCharacter In gCharacters
            For Each pPosition In pCharacter.Positions

                plRight = 0
                For Each pSprite In pPosition.Sprites
                    For Each pTile In pSprite.Tiles
                        pbmpTile = ConvertDatatoTile(pTile, pCharacter.PaletteA)
                        If pTile.Location.X > plRight Then plRight = pTile.Location.X
                        If pTile.Location.Y > plBottom Then plBottom = pTile.Location.Y
                        For x As Integer = 0 To pbmpTile.Width - 1
                            For y As Integer = 0 To pbmpTile.Height - 1
                                pColor = pExportBitmap.GetPixel(pExportPoint.X + pTile.Location.X + x, pExportPoint.Y + pTile.Location.Y + y)
                                If pColor = Color.FromArgb(0, 0, 0, 0) Then
                                    pExportBitmap.SetPixel(pExportPoint.X + pTile.Location.X + x, pExportPoint.Y + pTile.Location.Y + y, pbmpTile.GetPixel(x, y))

                                End If

                            Next
                        Next
                    Next
                Next

                ' The next position starts to the right by this position's largest tile X. Past
                ' 1800 the point wraps to 0 and moves down by plBottom, which is never reset, so
                ' it is the largest tile Y seen so far in the whole export.
                pExportPoint.X += plRight
                If pExportPoint.X > 1800 Then
                    pExportPoint.X = 0
                    pExportPoint.Y += plBottom

                End If

            Next
        Next

        SFD.FileName = "Export.bmp"
        function_result = SFD.ShowDialog

        ' The image is written only when the dialog returns OK with a non-empty name.
        If function_result = Windows.Forms.DialogResult.OK And Not SFD.FileName = "" Then
            pExportBitmap.Save(SFD.FileName)

        End If

    End Sub

    Private Sub mnuToolsExportSpriteSheetsPerCharacter_Click(sender As Object, e As EventArgs) Handles mnuToolsExportSpriteSheetsPerCharacter.Click
        Dim function_result As DialogResult
        ' Writes one sheet per character, named after it, into the chosen folder. Each position
        ' gets a 256-pixel square cell outlined in black, 16 cells across and 10 down, so the
        ' sheet is 4096 by 2560. The import expects exactly this layout.
        Dim pintWidth As Integer = 64 * 4, pintHeight As Integer = 64 * 4
        Dim FBD As New FolderBrowserDialog
        Dim pColor As Color
        Dim exportBitmap As Bitmap
        Dim pgrfx As Drawing.Graphics
        Dim pbmpTile As Bitmap
        Dim pbrush As New SolidBrush(Color.Black)
        Dim ppen As New Pen(pbrush, 1)

        function_result = FBD.ShowDialog()
        If function_result = Windows.Forms.DialogResult.OK And Not FBD.SelectedPath = "" Then
            For Each pCharacter In gCharacters
                exportBitmap = New Bitmap(pintWidth * 16, pintHeight * 10)
                pgrfx = Graphics.FromImage(exportBitmap)


                Dim x As Integer = 0
                Dim y As Integer = 0

                For Each pPosition In pCharacter.Positions
                    pgrfx.DrawRectangle(ppen,
                    New Rectangle(x, y, pintWidth, pintHeight))

                    For Each pSprite In pPosition.Sprites
                        Dim pCenter As Point = pSprite.SpriteData.Center
                        For Each pTile In pSprite.Tiles
                            pbmpTile = ConvertDatatoTile(pTile, pCharacter.PaletteA)


                            For tx As Integer = 0 To pbmpTile.Width - 1
                                For ty As Integer = 0 To pbmpTile.Height - 1
                                    ' Sprites are drawn so that SpriteData.Center lands at the
                                    ' cell centre: a tile pixel goes to x + 128 - Center.X + tile
                                    ' X + tx. A pixel is set while it is still transparent or
                                    ' equal to palette A entry 0, so later tiles can cover
                                    ' background pixels.
                                    pColor = exportBitmap.GetPixel(x + pintWidth / 2 - pCenter.X + pTile.Location.X + tx, y + pintHeight / 2 - pCenter.Y + pTile.Location.Y + ty)
                                    If (pColor = Color.FromArgb(0, 0, 0, 0)) Or (pColor = pCharacter.PaletteA(0)) Then
                                        exportBitmap.SetPixel(x + pintWidth / 2 - pCenter.X + pTile.Location.X + tx, y + pintHeight / 2 - pCenter.Y + pTile.Location.Y + ty, pbmpTile.GetPixel(tx, ty))

                                    End If

                                Next
                            Next
                            pbmpTile.Dispose()
                        Next
                    Next

                    x += pintWidth
                    ' When x passes 4096 - 256 = 3840, the next cell starts a new row, so each row
                    ' holds 16 cells.
                    If x > exportBitmap.Width - pintWidth Then
                        x = 0
                        y += pintHeight

                    End If

                Next
                exportBitmap.Save(IO.Path.Combine(FBD.SelectedPath, pCharacter.CharacterName & ".bmp"))
                pgrfx.Dispose()
                exportBitmap.Dispose()

            Next pCharacter
        End If
        ppen.Dispose()
        pbrush.Dispose()


    End Sub

    '############################################################
    'NAME:        mnuToolsImportCharacterSpriteSheet
    'DESCRIPTION: Import sprite data for the character (8,3792 bytes)
    '            (88 sprites per character)
    '############################################################
    Private Sub mnuToolsImportCharacterSpriteSheet_Click(sender As Object, e As EventArgs) Handles mnuToolsImportCharacterSpriteSheet.Click
        Dim function_result As DialogResult
        Dim OFD As New OpenFileDialog
        Dim pbmp As Bitmap

        ' Reads a sheet in the per-character export layout back into one character's tiles, using
        ' the same 256-pixel cells.
        Dim pintWidth As Integer = 64 * 4, pintHeight As Integer = 64 * 4
        Dim pcharCharacter As clsCharacter = Nothing
        Dim aColorMap As System.Drawing.Color()

        function_result = OFD.ShowDialog()

        If (function_result = Windows.Forms.DialogResult.OK) Then
            'Figure out which character we are importing
            For Each curCharacter In gCharacters
                ' The character comes from the file name before its first dot, which must equal a
                ' CharacterName exactly, as the export's file names do.
                If (curCharacter.CharacterName = Split(IO.Path.GetFileName(OFD.FileName), ".")(0)) Then
                    pcharCharacter = curCharacter : Exit For
                End If
            Next curCharacter

            If (pcharCharacter Is Nothing) = True Then
                MsgBox("Invalid filename.  Make sure the filename matches a character name", 16) : Exit Sub
            End If

            'Check file size
            pbmp = Bitmap.FromFile(OFD.FileName)

            ' The sheet must be exactly 4096 by 2560, the export's 16 by 10 grid of 256-pixel
            ' cells; any other size is rejected and the bitmap released.
            If (pbmp.Width <> pintWidth * 16) Or (pbmp.Height <> pintHeight * 10) Then
                MsgBox("Import file is not the correct size (" & pintWidth * 16 & "," & pintHeight * 10 & ")" & vbCrLf & vbCrLf & _
                       "imported image width: " & pbmp.Width & vbCrLf & _
                       "imported image height: " & pbmp.Height, 0)
                pbmp.Dispose()
                Exit Sub
            Else

                'Import data into tiles

                Dim x As Integer = 0
                Dim y As Integer = 0
                For Each pPosition In pcharCharacter.Positions
                    ' Each position gets a fresh 16-entry colour map, shared by all of its tiles
                    ' and passed to WriteTiletoData together with palette A.
                    ReDim aColorMap(15)
                    For Each pSprite In pPosition.Sprites
                        Dim pCenter As Point = pSprite.SpriteData.Center
                        For Each pTile In pSprite.Tiles

                            ' Each tile is cut from the spot the export drew it: the 8 by 8 block
                            ' at x + 128 - Center.X + tile X and y + 128 - Center.Y + tile Y.
                            Dim pbmpTile As Bitmap = modCore.modPicture.ImageSubset(pbmp, New Rectangle(0, 0, 8, 8), _
                                    New Rectangle(x + pintWidth / 2 - pCenter.X + pTile.Location.X, _
                                                  y + pintHeight / 2 - pCenter.Y + pTile.Location.Y, 8, 8))

                            WriteTiletoData(pTile, pbmpTile, pcharCharacter.PaletteA, aColorMap)
                            pbmpTile.Dispose()

                        Next pTile
                    Next pSprite
                    ' The cell steps match the export, so position n is read from cell n.
                    x += pintWidth

                    'Set x, y position
                    If x > pbmp.Width - pintWidth Then
                        x = 0
                        y += pintHeight

                    End If

                Next pPosition
                ' After this, the tiles are copied into the ROM buffer for this character only and
                ' the view is redrawn; the bytes reach the file on the next save.
                pbmp.Dispose()

                'Write the data to data file
                Call WriteCharacterData(pcharCharacter)

                'Redraw
                Call DrawPosition()

            End If

        End If

    End Sub
#End Region

#Region " txt Handlers "

    ''' <summary>
    ''' The last value each coordinate box held, in tile coordinates. The handlers move the sprite
    ''' by the difference from this value.
    ''' </summary>
    Dim mintLastTileX, mintLastTileY As Integer

    ''' <summary>
    ''' Typing a new X moves the selected tile's whole sprite. The difference from the last value is
    ''' wrapped to a signed byte (-128 to 127) and subtracted from byte 0 of the sprite's record.
    ''' From 10 to 12 gives 2, so 0x40 becomes 0x3E; from 10 to 8 gives 254 after masking, then -2,
    ''' so 0x40 becomes 0x42.
    ''' </summary>
    Private Sub txtTileX_TextChanged(sender As Object, e As EventArgs) Handles txtTileX.TextChanged
        If (IsNumeric(txtTileX.Text)) Then

            Dim pSprite As clsSprite


            ' While picPosition_Click fills the box, only the baseline at the end is updated.
            If mbolSelectingPic = False Then
                pSprite = gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).GetSprite(mintTileIndex)
                If pSprite Is Nothing = False Then

                    'Write data back to ROM
                    Dim pintOldX As Integer = gabytFileData(pSprite.SpriteData.MemoryAddress)
                    Dim ptemp As Integer

                    ptemp = CInt(txtTileX.Text - mintLastTileX)   ' change (difference from what it was to what it is)
                    ptemp = ptemp And &HFF     'adjust to within range
                    ptemp = IIf(ptemp > 127, ptemp - 256, ptemp)

                    ptemp = (pintOldX - ptemp) And &HFF
                    gabytFileData(pSprite.SpriteData.MemoryAddress) = CByte(ptemp)

                    'Adjust origianl to X value
                    For Each pTile In pSprite.Tiles
                        ' Each tile of the sprite moves by the same difference on screen.
                        pTile.Location = New Point(pTile.Location.X + txtTileX.Text - mintLastTileX, pTile.Location.Y)
                    Next
                    Call DrawPosition()

                End If

            End If

            ' The baseline updates on every numeric text, including the value set by
            ' picPosition_Click, so the first typed change is measured from the displayed
            ' position.
            mintLastTileX = CInt(txtTileX.Text)

        End If

    End Sub

    ''' <summary>
    ''' Same as the X handler, except that the signed difference is added to byte 1 of the record;
    ''' going from 20 to 23 turns 0x10 into 0x13.
    ''' </summary>
    Private Sub txtTileY_TextChanged(sender As Object, e As EventArgs) Handles txtTileY.TextChanged
        If (IsNumeric(txtTileY.Text)) Then
            Dim pSprite As clsSprite
            If mbolSelectingPic = False Then

                pSprite = gCharacters.Item(mintCharacterIndex).Positions.Item(mintPositionIndex).GetSprite(mintTileIndex)
                If pSprite Is Nothing = False Then
                    Dim puhtOldY As UShort = gabytFileData(pSprite.SpriteData.MemoryAddress + 1)
                    Dim ptemp As Integer

                    ptemp = CInt(txtTileY.Text - mintLastTileY)   ' change (difference from what it was to what it is)
                    ptemp = ptemp And &HFF     'adjust to within range
                    ptemp = IIf(ptemp > 127, ptemp - 256, ptemp)

                    ptemp = (puhtOldY + ptemp) And &HFF
                    gabytFileData(pSprite.SpriteData.MemoryAddress + 1) = CByte(ptemp)

                    'Adjust origianl to Y value
                    For Each pTile In pSprite.Tiles
                        pTile.Location = New Point(pTile.Location.X, pTile.Location.Y + (txtTileY.Text) - mintLastTileY)
                    Next
                    Call DrawPosition()

                End If

            End If


            ' Baseline for the next change, set whether or not the sprite moved.
            mintLastTileY = CInt(txtTileY.Text)
        End If

    End Sub

#End Region

End Class
