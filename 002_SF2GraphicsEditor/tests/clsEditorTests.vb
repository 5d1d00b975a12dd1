Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The editor at work, through formMain as the program starts it, on the image clsTestROM builds.
''' </summary>
Public Class clsEditorTests

    ''' <summary>
    ''' Stores the settings ReadRegistry restores, then opens the main window and answers Yes to
    ''' loading the stored image
    ''' </summary>
    Protected Shared Function StartEditor(ByVal pstrROM As String, Optional ByVal pintCharacter As Integer = 0, Optional ByVal pintPosition As Integer = 0, Optional ByVal pintPalette As Integer = 0, Optional ByVal pbolSpriteGrid As Boolean = False, Optional ByVal plstMessages As List(Of String) = Nothing) As formMain
        ' Writes into the current user's registry hive, so these values outlast the test and are
        ' what a later start without this helper reads, apart from any value that start
        ' overwrites.
        Dim keyEditor As RegistryKey = Registry.CurrentUser.CreateSubKey(gcstrRegistryRoot)
        keyEditor.SetValue(gcstrKeyROM, pstrROM)
        keyEditor.SetValue(gcstrKeyLastCharacter, pintCharacter)
        keyEditor.SetValue(gcstrKeyLastPosition, pintPosition)
        keyEditor.SetValue(gcstrKeyLastPalette, pintPalette)
        keyEditor.SetValue(gcstrKeySpriteGrid, pbolSpriteGrid)
        ' Yes answers the start's question about loading the stored image, so no open dialog
        ' follows.
        Return ShowEditor(Sub(f) clsDialogAnswerer.Press(f, "Yes"), plstMessages)
    End Function

    ''' <summary>
    ''' Opens the main window as at the program's start, answering its dialogs with pdelAnswer
    ''' </summary>
    Protected Shared Function ShowEditor(ByVal pdelAnswer As Action(Of Form), Optional ByVal plstMessages As List(Of String) = Nothing) As formMain
        ' These shared flags live for the whole test process, so they are set to True again before
        ' each new window.
        gbolLoading = True
        gbolOpeningROM = True
        Dim frm As New formMain
        ' The answerer lives only while Show runs: its Windows Forms timer ticks on this thread,
        ' so it fires inside the message loops of the modal dialogs that Show opens, and each
        ' dialog is answered before Show returns.
        Using objAnswerer As New clsDialogAnswerer(pdelAnswer)
            frm.Show()
            ' Messages are copied into the caller's list before the answerer is disposed at the
            ' end of the Using.
            If plstMessages IsNot Nothing Then plstMessages.AddRange(objAnswerer.Messages)
        End Using
        Return frm
    End Function

    ''' <summary>
    ''' Calls a control's protected On... method, which raises the event the form handles
    ''' </summary>
    Protected Shared Sub Raise(ByVal pctl As Control, ByVal pstrMethod As String, ByVal pargs As EventArgs)
        ' Looks up the non-public method by name and invokes it with the given arguments, so the
        ' form's handlers run as if the user had acted, with no real mouse, keyboard or focus.
        pctl.GetType().GetMethod(pstrMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pctl, {pargs})
    End Sub

    <Fact>
    Public Sub StartRestoresTheStoredSettingsAndImage()
        Dim strROM As String = clsTestROM.WriteFile()
        Dim lstMessages As New List(Of String)
        Using frm As formMain = StartEditor(strROM, 8, 3, 2, True, lstMessages)
            ' The load question must be the only message at start; any other dialog would show up
            ' in this list.
            Assert.Equal({"Would you like to load the previous ROM?"}, lstMessages)
            Assert.Equal(strROM, gstrROMFilePath)
            Assert.Equal("Sagat", frm.cboCharacter.Text)
            Assert.Equal(3, frm.cboPosition.SelectedIndex)
            Assert.Equal(2, frm.cboPalette.SelectedIndex)
            Assert.True(frm.chkSpriteGrid.Checked)
        End Using
    End Sub

    ''' <summary>
    ''' Box of the pintIndex-th tile of the position shown
    ''' </summary>
    Protected Shared Function TileBox(ByVal pfrm As formMain, ByVal pintIndex As Integer) As PictureBox
        ' Boxes are looked up by name, picPosition followed by the tile's index, inside the
        ' position group box.
        Return CType(pfrm.grpPosition.Controls("picPosition" & pintIndex), PictureBox)
    End Function

    <Fact>
    Public Sub OpenDialogLoadsTheImage()
        Dim strROM As String = clsTestROM.WriteFile()
        ' The stored path names a missing file, so the editor has to ask for one, and the answerer
        ' types the real path into that dialog.
        Registry.CurrentUser.CreateSubKey(gcstrRegistryRoot).SetValue(gcstrKeyROM, strROM & ".gone")
        Using frm As formMain = ShowEditor(Sub(f) clsDialogAnswerer.ChoosePath(f, strROM))
            ' This image has no header, so its data is read with no offset.
            Assert.Equal(0, gintHeaderOffset)
            Assert.Equal({"Ken", "Ryu", "Chun Li", "E Honda", "Zangief", "Blanka", "Dhalsim", "Guile", "Sagat", "Balrog", "M Bison", "Vega"}, frm.cboCharacter.Items.Cast(Of String)())
            Assert.EndsWith(strROM, frm.Text)
            ' After opening, the chosen path replaces the missing one in the registry.
            Assert.Equal(strROM, Registry.CurrentUser.OpenSubKey(gcstrRegistryRoot).GetValue(gcstrKeyROM))
            For Each objCharacter As clsCharacter In gCharacters
                Assert.Equal(clsTestROM.cintPositions, objCharacter.Positions.Count)
                Assert.Equal(16, objCharacter.PaletteC.Count)
            Next
            ' Vega's palette A, entry 3: red 6, green 11, blue 25
            Assert.Equal(SNEStoColor(RGBtoSNES(6, 11, 25)), gCharacters(11).PaletteA(3))
        End Using
    End Sub

    <Fact>
    Public Sub ImageOfAnyOtherSizeHasA512ByteHeader()
        ' The image without a header is loaded first to take a tile and a palette for reference;
        ' that window is disposed before the image with a header is opened.
        Dim objPlain As formMain = StartEditor(clsTestROM.WriteFile())
        Dim abytTile As Byte() = gCharacters(2).Positions(1).Sprites(0).Tiles(3).Data
        Dim lstPalette As List(Of Color) = gCharacters(2).PaletteB
        objPlain.Dispose()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile(True))
            ' The header makes the file 512 bytes longer, yet the tile and palette below must
            ' match the plain image, so reads are shifted past the header.
            Assert.Equal(512, gintHeaderOffset)
            Assert.Equal(clsTestROM.cintSize + 512, gabytFileData.Length)
            Assert.Equal(abytTile, gCharacters(2).Positions(1).Sprites(0).Tiles(3).Data)
            Assert.Equal(lstPalette, gCharacters(2).PaletteB)
        End Using
    End Sub

    <Fact>
    Public Sub PositionsListedAsPreviousShareItsGraphics()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile())
            ' Sagat's position 4 lists tiles 16 and 17 only and takes 0 to 3 from position 3
            Dim objOwn As clsPosition = gCharacters(8).Positions(3), objShared As clsPosition = gCharacters(8).Positions(4)
            ' Shared tiles point at the same address and hold equal data.
            Assert.Equal(objOwn(0).MemoryAddress, objShared(0).MemoryAddress)
            Assert.Equal(objOwn(0).Data, objShared(0).Data)
            Assert.NotEqual(objOwn(2).MemoryAddress, objShared(2).MemoryAddress)
            ' Balrog's position 4 is not listed, so its tile 0 has no address
            Assert.Equal(0, gCharacters(9).Positions(4)(0).MemoryAddress)
        End Using
    End Sub

    <Fact>
    Public Sub ChoicesDrawThePositionAndAreKept()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile())
            ' Setting SelectedIndex raises the change events, which redraw the position and store
            ' each choice, as the registry checks below show.
            frm.cboCharacter.SelectedIndex = 6
            frm.cboPosition.SelectedIndex = 2
            frm.cboPalette.SelectedIndex = 1
            Dim objPosition As clsPosition = gCharacters(6).Positions(2)
            For intIndex As Integer = 0 To 15
                ' Palette index 1 selects palette B, whose sixteen colours fill the colour boxes.
                Assert.Equal(gCharacters(6).PaletteB(intIndex), frm.tlpEditColorChoices.Controls("picEditColor" & intIndex).BackColor)
            Next
            ' Each tile at 5x, at five times its location
            For intTile As Integer = 0 To 4
                Dim bmpTile As Bitmap = ConvertDatatoTile(objPosition(intTile), gCharacters(6).PaletteB)
                Dim picTile As PictureBox = TileBox(frm, intTile)
                Assert.Equal(New Point(objPosition(intTile).Location.X * 5, objPosition(intTile).Location.Y * 5), picTile.Location)
                ' Tile pixel (7, 3) is drawn at 5x as the 5x5 block from (35, 15), and (37, 17) is
                ' that block's centre.
                Assert.Equal(bmpTile.GetPixel(7, 3), CType(picTile.Image, Bitmap).GetPixel(37, 17))
            Next
            ' A box beyond the position's tiles is left without an image.
            Assert.Null(TileBox(frm, 5).Image)
            Dim keyEditor As RegistryKey = Registry.CurrentUser.OpenSubKey(gcstrRegistryRoot)
            ' Each choice is written to the registry as soon as it is made.
            Assert.Equal({"6", "2", "1"}, {keyEditor.GetValue(gcstrKeyLastCharacter).ToString(), keyEditor.GetValue(gcstrKeyLastPosition).ToString(), keyEditor.GetValue(gcstrKeyLastPalette).ToString()})
            ' The sprite grid's green lines
            Dim clrGrid As Color = Color.FromArgb(255, 0, 200, 0)
            ' With the grid off, no pixel of the box is grid green; ticking the box redraws the
            ' tile with the green lines and stores the setting.
            Assert.DoesNotContain(clrGrid, Pixels(TileBox(frm, 4).Image))
            frm.chkSpriteGrid.Checked = True
            Assert.Contains(clrGrid, Pixels(TileBox(frm, 4).Image))
            Assert.Equal("True", keyEditor.GetValue(gcstrKeySpriteGrid).ToString())
        End Using
    End Sub

    Protected Shared Function Pixels(ByVal pimg As Image) As List(Of Color)
        Dim bmp As Bitmap = CType(pimg, Bitmap)
        ' Collects every pixel, column by column, so two images compare as ordered lists.
        Return (From intX In Enumerable.Range(0, bmp.Width) From intY In Enumerable.Range(0, bmp.Height) Select bmp.GetPixel(intX, intY)).ToList()
    End Function

    <Fact>
    Public Sub ClickingATileShowsItsDetails()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile(), 2, 2)
            Dim objTile As clsTile = gCharacters(2).Positions(2)(0)
            Dim picTile As PictureBox = TileBox(frm, 0)
            ' A click on the box selects its tile: the detail boxes fill with its number, mirror
            ' flags and location.
            Raise(picTile, "OnClick", EventArgs.Empty)
            Assert.Equal("0", frm.txtTileNumber.Text)
            Assert.False(frm.chkMirroredHorizontal.Checked)
            Assert.True(frm.chkMirroredVertical.Checked)
            Assert.Equal({objTile.Location.X.ToString(), objTile.Location.Y.ToString()}, {frm.txtTileX.Text, frm.txtTileY.Text})
            ' The edit view shows the 8x8 tile at 30x, which is 240x240.
            Assert.Equal(New Size(240, 240), frm.picEdit.Image.Size)
            ' Tile pixel (7, 0) is the top-right pixel: it is (39, 0) in the 5x box and (239, 0)
            ' in the 30x view.
            Assert.Equal(CType(picTile.Image, Bitmap).GetPixel(39, 0), CType(frm.picEdit.Image, Bitmap).GetPixel(239, 0))
            Raise(picTile, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 5, 5, 0))
            ' The tool tip text must match character for character, with the tile number and
            ' address in hex after "$".
            Assert.Equal("Tile:$0 MirrorHroizontal:False MirrorVertical:True ROMAddress:$" & Hex(objTile.MemoryAddress), frm.tip.GetToolTip(picTile))
        End Using
    End Sub

    <Fact>
    Public Sub PaintedTileIsCommittedToEveryTileAtItsAddress()
        ' Sagat's position 3 and 4 share tile 0
        Using frm As formMain = StartEditor(clsTestROM.WriteFile(), 8, 3)
            Dim objTile As clsTile = gCharacters(8).Positions(3)(0)
            ' The 32 bytes are cloned before painting, because Data is the tile's own array and
            ' would change along with it.
            Dim abytExpected As Byte() = objTile.Data.Clone()
            Raise(TileBox(frm, 0), "OnClick", EventArgs.Empty)
            ' Colour 5 (planes 0 and 2) at the top-left pixel
            Raise(frm.tlpEditColorChoices.Controls("picEditColor5"), "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
            ' (10, 10) at 30x is tile pixel (0, 0); the button goes down and then up, as in a real
            ' click.
            Raise(frm.picEdit, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
            Raise(frm.picEdit, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
            frm.btnCommit.PerformClick()
            ' Row 0's planes are bytes 0 and 1 and bytes 16 and 17, and the leftmost pixel is
            ' expected in bit 0 of each: colour 5 is 0101, which sets planes 0 and 2 (bytes 0 and
            ' 16) and clears planes 1 and 3 (bytes 1 and 17).
            abytExpected(0) = abytExpected(0) Or 1 : abytExpected(1) = abytExpected(1) And &HFE
            abytExpected(16) = abytExpected(16) Or 1 : abytExpected(17) = abytExpected(17) And &HFE
            ' The commit writes the tile into the image data at its address.
            Assert.Equal(abytExpected, gabytFileData.Skip(objTile.MemoryAddress).Take(32))
            ' Position 4's tile 0 has the same address, so its data must have changed too.
            Assert.Equal(abytExpected, gCharacters(8).Positions(4)(0).Data)
            Assert.Equal(gCharacters(8).PaletteA(5), CType(TileBox(frm, 0).Image, Bitmap).GetPixel(0, 0))
            ' The right button picks the colour under it
            Raise(frm.picEdit, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 235, 235, 0))
            ' A right press copies the colour under the pointer into the selected colour box.
            Assert.Equal(CType(frm.picEdit.Image, Bitmap).GetPixel(235, 235), frm.picSelectedColor.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub PaintOffTheImageAndCommitWithNoTileDoNothing()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile(), 8, 3)
            Raise(TileBox(frm, 0), "OnClick", EventArgs.Empty)
            Raise(frm.tlpEditColorChoices.Controls("picEditColor5"), "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
            ' The box may be laid out larger than its 240x240 image; X = 245 lies in the box only
            frm.picEdit.Width = Math.Max(frm.picEdit.Width, 280)
            Dim lstBefore As List(Of Color) = Pixels(frm.picEdit.Image)
            ' X = 245 lies past the 240-pixel image, so the stroke must change nothing.
            Raise(frm.picEdit, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 245, 10, 0))
            Raise(frm.picEdit, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 245, 10, 0))
            Assert.Equal(lstBefore, Pixels(frm.picEdit.Image))
            ' Another position clears the tile selection
            frm.cboPosition.SelectedIndex = 1
            Dim abytBefore As Byte() = gabytFileData.Clone()
            frm.btnCommit.PerformClick()
            ' With no tile selected, the commit leaves every byte unchanged.
            Assert.Equal(abytBefore, gabytFileData)
        End Using
    End Sub

    <Fact>
    Public Sub ColourDialogChangesThePaletteEntry()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile(), 4, 0, 2)
            ' Filled in inside the answer, because the dialog is closed once Accept is pressed.
            Dim strClamped As String() = Nothing
            Using objAnswerer As New clsDialogAnswerer(
                Sub(f)
                    Dim frmColor As formColorSelect = CType(f, formColorSelect)
                    frmColor.txtRed.Text = "40"
                    frmColor.txtGreen.Text = "-5"
                    frmColor.txtBlue.Text = "9"
                    ' The entries are clamped as they are typed (40 becomes 31 and -5 becomes 0),
                    ' and the red track bar follows the text.
                    strClamped = {frmColor.txtRed.Text, frmColor.txtGreen.Text, frmColor.tbrRed.Value.ToString()}
                    clsDialogAnswerer.Press(f, "Accept")
                End Sub)
                ' A right click on a colour box opens the colour dialog for that entry, and the
                ' answer above runs while it is open.
                Raise(frm.tlpEditColorChoices.Controls("picEditColor3"), "OnMouseClick", New MouseEventArgs(MouseButtons.Right, 1, 1, 1, 0))
            End Using
            Assert.Equal({"31", "0", "31"}, strClamped)
            ' The expected colour goes through the same two conversions as palette entries, with
            ' red clamped to 31.
            Dim clrNew As Color = SNEStoColor(RGBtoSNES(31, 0, 9))
            Assert.Equal(clrNew, gCharacters(4).PaletteC(3))
            Assert.Equal(clrNew, frm.tlpEditColorChoices.Controls("picEditColor3").BackColor)
            ' Some tile of the position must now show the new colour, which shows the tiles were
            ' redrawn.
            Assert.Contains(clrNew, Enumerable.Range(0, 5).SelectMany(Function(i) Pixels(TileBox(frm, i).Image)))
        End Using
    End Sub

    <Fact>
    Public Sub MirrorBoxesSetTheAttributeBits()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile(), 3)
            Dim objSprite As clsSprite = gCharacters(3).Positions(0).Sprites(1)
            ' Box 4 shows the first tile of sprite 1 in this position, as the Tag checked below
            ' confirms.
            Raise(TileBox(frm, 4), "OnClick", EventArgs.Empty)
            Raise(frm.chkMirroredHorizontal, "OnClick", EventArgs.Empty)
            ' Byte 3 of the 4-byte record is the attribute; this sprite's attribute starts with no
            ' bits set, so it reads 64 and then 192 (64 + 128).
            Assert.Equal(64, gabytFileData(objSprite.SpriteData.MemoryAddress + 3))
            Raise(frm.chkMirroredVertical, "OnClick", EventArgs.Empty)
            Assert.Equal(192, gabytFileData(objSprite.SpriteData.MemoryAddress + 3))
            ' The flags reach the sprite's tiles as well, not just the record.
            Assert.True(objSprite.Tiles(0).MirrorHorizontal And objSprite.Tiles(0).MirrorVertical)
            Assert.EndsWith("MirrorHroizontal:True MirrorVertical:True ROMAddress:$" & Hex(objSprite.Tiles(0).MemoryAddress), TileBox(frm, 4).Tag)
            Raise(frm.chkMirroredHorizontal, "OnClick", EventArgs.Empty)
            ' A second click clears bit 64 and leaves 128.
            Assert.Equal(128, gabytFileData(objSprite.SpriteData.MemoryAddress + 3))
        End Using
    End Sub

    <Fact>
    Public Sub XAndYBoxesMoveTheSprite()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile(), 5)
            Dim objSprite As clsSprite = gCharacters(5).Positions(0).Sprites(1)
            Raise(TileBox(frm, 4), "OnClick", EventArgs.Empty)
            ' X runs flipped in the record: 3 to the right is 3 less
            frm.txtTileX.Text = CInt(frm.txtTileX.Text) + 3
            frm.txtTileY.Text = CInt(frm.txtTileY.Text) - 2
            Assert.Equal(&HED, gabytFileData(objSprite.SpriteData.MemoryAddress))
            Assert.Equal(&HFE, gabytFileData(objSprite.SpriteData.MemoryAddress + 1))
            ' The tile's location moves with the sprite, and so does its box at 5x: 35 * 5 = 175
            ' and 6 * 5 = 30.
            Assert.Equal(New Point(35, 6), objSprite.Tiles(0).Location)
            Assert.Equal(New Point(175, 30), TileBox(frm, 4).Location)
        End Using
    End Sub

    <Fact>
    Public Sub SaveWritesTheImageAndReloadsIt()
        Dim strROM As String = clsTestROM.WriteFile()
        Using frm As formMain = StartEditor(strROM, 7, 1)
            ' The record's address is taken before saving, because saving reloads the characters.
            Dim intRecord As Integer = gCharacters(7).Positions(1).Sprites(0).SpriteData.MemoryAddress
            ' Entry 1 of palette A is changed directly in the list, without the dialog.
            gCharacters(7).PaletteA(1) = SNEStoColor(RGBtoSNES(31, 1, 0))
            Raise(TileBox(frm, 0), "OnClick", EventArgs.Empty)
            Raise(frm.chkMirroredVertical, "OnClick", EventArgs.Empty)
            ' Ctrl+S on the form saves the image data to the file.
            Raise(frm, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.S))
            Dim abytFile As Byte() = IO.File.ReadAllBytes(strROM)
            ' Entry 1 starts 2 bytes after the palette, and the value &H3F is stored low byte
            ' first, as 3F 00.
            Assert.Equal({CByte(&H3F), CByte(0)}, abytFile.Skip(gCharacters(7).PaletteAAddress + 2).Take(2))
            ' The record keeps its other bits and gains 128 from the click.
            Assert.Equal(1 Or 64 Or 128, abytFile(intRecord + 3))
            ' Reloaded from the file, with the choices kept
            Assert.True(gCharacters(7).Positions(1).Sprites(0).MirrorVertical)
            Assert.Equal(SNEStoColor(&H3F), gCharacters(7).PaletteA(1))
            Assert.Equal(1, frm.cboPosition.SelectedIndex)
            ' Tile pixel (0, 7) is the 5x5 block from (0, 35) in the box, and row 39 is that
            ' block's bottom row.
            Assert.Equal(ConvertDatatoTile(gCharacters(7).Positions(1)(0), gCharacters(7).PaletteA).GetPixel(0, 7), CType(TileBox(frm, 0).Image, Bitmap).GetPixel(0, 39))
        End Using
    End Sub

    <Fact>
    Public Sub ExportFullSpriteSheet()
        ' The sheet is written next to the image, under the same base name.
        Dim strSheet As String = IO.Path.ChangeExtension(clsTestROM.WriteFile(), ".bmp")
        Using frm As formMain = StartEditor(IO.Path.ChangeExtension(strSheet, ".sfc"))
            Using objAnswerer As New clsDialogAnswerer(Sub(f) clsDialogAnswerer.ChoosePath(f, strSheet))
                frm.mnuToolsExportFullSpriteSHeet.PerformClick()
            End Using
            Using bmpSheet As New Bitmap(strSheet)
                Assert.Equal(New Size(2000, 5800), bmpSheet.Size)
                ' Ken's first position starts at (1, 1): its tile 0 is at (16, 8)
                Dim bmpTile As Bitmap = ConvertDatatoTile(gCharacters(0).Positions(0)(0), gCharacters(0).PaletteA)
                ' The tile's pixel (3, 4) lands at (1 + 16 + 3, 1 + 8 + 4) = (20, 13).
                Assert.Equal(bmpTile.GetPixel(3, 4).ToArgb(), bmpSheet.GetPixel(20, 13).ToArgb())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheAboutDialog()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile())
            Dim strTitle As String = Nothing
            Using objAnswerer As New clsDialogAnswerer(
                Sub(f)
                    ' The labels are read inside the answer, while the dialog still exists.
                    strTitle = CType(f, formAbout).lblTitle.Text & " " & CType(f, formAbout).lblVersion.Text
                    clsDialogAnswerer.Press(f, "OK")
                End Sub)
                frm.mnuHelpAbout.PerformClick()
            End Using
            Assert.Equal("SF2GraphicsEditor Version 1.0.0.0", strTitle)
        End Using
    End Sub

    ''' <summary>
    ''' Exports a sprite sheet per character into a new folder and returns the folder
    ''' </summary>
    Protected Shared Function ExportSheets(ByVal pfrm As formMain) As String
        ' A new empty folder, so the listing below holds only the exported sheets.
        Dim strFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(strFolder)
        Using objAnswerer As New clsDialogAnswerer(Sub(f) clsDialogAnswerer.ChoosePath(f, strFolder))
            pfrm.mnuToolsExportSpriteSheetsPerCharacter.PerformClick()
        End Using
        Return strFolder
    End Function

    ''' <summary>
    ''' Imports pstrSheet, answering OK to any message, and returns the messages
    ''' </summary>
    Protected Shared Function ImportSheet(ByVal pfrm As formMain, ByVal pstrSheet As String) As List(Of String)
        ' Message boxes are told apart from the file dialog by their form type's name: OK closes a
        ' message, and any other dialog is given the path.
        Using objAnswerer As New clsDialogAnswerer(Sub(f) If f.GetType().Name = "MessageBoxForm" Then clsDialogAnswerer.Press(f, "OK") Else clsDialogAnswerer.ChoosePath(f, pstrSheet))
            pfrm.mnuToolsImportCharacterSpriteSheet.PerformClick()
            ' The list is returned from inside the Using; Dispose only disposes the timer, so the
            ' list stays readable.
            Return objAnswerer.Messages
        End Using
    End Function

    <Fact>
    Public Sub ExportSpriteSheetsPerCharacter()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile())
            Dim strFolder As String = ExportSheets(frm)
            ' Exactly one sheet per character, named after it, and no other file.
            Assert.Equal(gCharacters.Select(Function(c) c.CharacterName & ".bmp").OrderBy(Function(n) n), IO.Directory.GetFiles(strFolder).Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(n) n))
            For Each strSheet As String In IO.Directory.GetFiles(strFolder)
                Using bmpSheet As New Bitmap(strSheet)
                    Assert.Equal(New Size(4096, 2560), bmpSheet.Size)
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ImportedSheetRewritesThatCharactersTiles()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile())
            Dim strSheet As String = IO.Path.Combine(ExportSheets(frm), "Ken.bmp")
            ' Ken's position 0, 8x8 sprite: two pixels to the next colour of palette A. Ryu, written
            ' after Ken, shares Ken's tile addresses.
            Dim objSprite As clsSprite = gCharacters(0).Positions(0).Sprites(1)
            Dim objTile As clsTile = objSprite.Tiles(0)
            Assert.Equal(objTile.MemoryAddress, gCharacters(1).Positions(0).Sprites(1).Tiles(0).MemoryAddress)
            Dim lstPalette As List(Of Color) = gCharacters(0).PaletteA
            Dim bmpExpected As Bitmap = ConvertDatatoTile(objTile, lstPalette)
            ' The edited sheet gets a name other than the exported file's, yet the import below
            ' accepts it.
            Dim strChanged As String = IO.Path.Combine(IO.Path.GetDirectoryName(strSheet), "new", "Ken.sheet.bmp")
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strChanged))
            Using bmpSheet As New Bitmap(strSheet)
                For Each pntPixel As Point In {New Point(1, 2), New Point(6, 5)}
                    ' Each of the two pixels moves to the next palette entry, wrapping from 15
                    ' back to 0, so the colour stays within palette A.
                    Dim clrNew As Color = lstPalette((lstPalette.IndexOf(bmpExpected.GetPixel(pntPixel.X, pntPixel.Y)) + 1) Mod 16)
                    bmpExpected.SetPixel(pntPixel.X, pntPixel.Y, clrNew)
                    ' Position 0's cell starts at (0, 0) with the extent's middle at (128, 128),
                    ' so a tile pixel lands at 128 - centre + tile location + pixel.
                    bmpSheet.SetPixel(128 - objSprite.SpriteData.Center.X + objTile.Location.X + pntPixel.X, 128 - objSprite.SpriteData.Center.Y + objTile.Location.Y + pntPixel.Y, clrNew)
                Next
                bmpSheet.Save(strChanged, Imaging.ImageFormat.Bmp)
            End Using
            ' An earlier import of Ryu's sheet does not overwrite the later import of Ken's
            Assert.Empty(ImportSheet(frm, IO.Path.Combine(IO.Path.GetDirectoryName(strSheet), "Ryu.bmp")))
            Dim abytBefore As Byte() = gabytFileData.Clone()
            Assert.Empty(ImportSheet(frm, strChanged))
            ' Indices of every byte that the import changed.
            Dim lstChanged As List(Of Integer) = Enumerable.Range(0, abytBefore.Length).Where(Function(i) abytBefore(i) <> gabytFileData(i)).ToList()
            Assert.NotEmpty(lstChanged)
            ' Every changed byte must lie within the edited tile's 32 bytes.
            Assert.All(lstChanged, Sub(i) Assert.InRange(i, objTile.MemoryAddress, objTile.MemoryAddress + 31))
            ' A new tile holding the bytes now in the image is decoded with the same palette and
            ' must match the edited pixels.
            Dim objRead As New clsTile(Point.Empty, 0, 0, False, False)
            objRead.Data = gabytFileData.Skip(objTile.MemoryAddress).Take(32).ToArray()
            Assert.Equal(Pixels(bmpExpected), Pixels(ConvertDatatoTile(objRead, lstPalette)))
        End Using
    End Sub

    <Fact>
    Public Sub ImportRefusesOtherNamesAndSizes()
        Using frm As formMain = StartEditor(clsTestROM.WriteFile())
            Dim strFolder As String = IO.Path.GetDirectoryName(gstrROMFilePath)
            Dim abytBefore As Byte() = gabytFileData.Clone()
            Dim strNobody As String = IO.Path.Combine(strFolder, "Nobody.bmp"), strSmall As String = IO.Path.Combine(strFolder, "Vega.bmp")
            ' A sheet of the right size whose name matches no character.
            Call New Bitmap(4096, 2560).Save(strNobody, Imaging.ImageFormat.Bmp)
            ' A name that matches a character, but a size that doesn't.
            Call New Bitmap(64, 64).Save(strSmall, Imaging.ImageFormat.Bmp)
            Assert.Equal({"Invalid filename.  Make sure the filename matches a character name"}, ImportSheet(frm, strNobody))
            Assert.StartsWith("Import file is not the correct size (4096,2560)", ImportSheet(frm, strSmall).Single())
            ' Neither refused import may change the image data.
            Assert.Equal(abytBefore, gabytFileData)
        End Using
    End Sub
End Class
