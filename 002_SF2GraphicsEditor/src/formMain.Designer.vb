<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class formMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.grpSelect = New System.Windows.Forms.GroupBox()
        Me.cboPalette = New System.Windows.Forms.ComboBox()
        Me.lblCharacterLabel = New System.Windows.Forms.Label()
        Me.cboCharacter = New System.Windows.Forms.ComboBox()
        Me.lblPaletteLabel = New System.Windows.Forms.Label()
        Me.lblPositionLabel = New System.Windows.Forms.Label()
        Me.cboPosition = New System.Windows.Forms.ComboBox()
        Me.grpEdit = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.picSelectedColor = New System.Windows.Forms.PictureBox()
        Me.lblPaletteChooseLabel = New System.Windows.Forms.Label()
        Me.tlpEditColorChoices = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCommit = New System.Windows.Forms.Button()
        Me.picEdit = New System.Windows.Forms.PictureBox()
        Me.grpTileInfo = New System.Windows.Forms.GroupBox()
        Me.lblTileYLabel = New System.Windows.Forms.Label()
        Me.lblTileXLabel = New System.Windows.Forms.Label()
        Me.txtTileY = New System.Windows.Forms.TextBox()
        Me.txtTileX = New System.Windows.Forms.TextBox()
        Me.lblTileNumberLabel = New System.Windows.Forms.Label()
        Me.txtTileNumber = New System.Windows.Forms.TextBox()
        Me.chkMirroredVertical = New System.Windows.Forms.CheckBox()
        Me.chkMirroredHorizontal = New System.Windows.Forms.CheckBox()
        Me.chkSpriteGrid = New System.Windows.Forms.CheckBox()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.grpOptions = New System.Windows.Forms.GroupBox()
        Me.grpPosition = New System.Windows.Forms.GroupBox()
        Me.tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.mnu = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsExportFullSpriteSHeet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsImportCharacterSpriteSheet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsExportSpriteSheetsPerCharacter = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.grpSelect.SuspendLayout()
        Me.grpEdit.SuspendLayout()
        CType(Me.picSelectedColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTileInfo.SuspendLayout()
        Me.tlpMain.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.grpOptions.SuspendLayout()
        Me.mnu.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSelect
        '
        Me.grpSelect.Controls.Add(Me.cboPalette)
        Me.grpSelect.Controls.Add(Me.lblCharacterLabel)
        Me.grpSelect.Controls.Add(Me.cboCharacter)
        Me.grpSelect.Controls.Add(Me.lblPaletteLabel)
        Me.grpSelect.Controls.Add(Me.lblPositionLabel)
        Me.grpSelect.Controls.Add(Me.cboPosition)
        Me.grpSelect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSelect.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSelect.Location = New System.Drawing.Point(3, 3)
        Me.grpSelect.Name = "grpSelect"
        Me.grpSelect.Size = New System.Drawing.Size(413, 94)
        Me.grpSelect.TabIndex = 0
        Me.grpSelect.TabStop = False
        Me.grpSelect.Text = "Select"
        '
        'cboPalette
        '
        Me.cboPalette.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboPalette.FormattingEnabled = True
        Me.cboPalette.Items.AddRange(New Object() {"A", "B", "C"})
        Me.cboPalette.Location = New System.Drawing.Point(314, 50)
        Me.cboPalette.Name = "cboPalette"
        Me.cboPalette.Size = New System.Drawing.Size(69, 26)
        Me.cboPalette.TabIndex = 2
        '
        'lblCharacterLabel
        '
        Me.lblCharacterLabel.AutoSize = True
        Me.lblCharacterLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCharacterLabel.Location = New System.Drawing.Point(41, 25)
        Me.lblCharacterLabel.Name = "lblCharacterLabel"
        Me.lblCharacterLabel.Size = New System.Drawing.Size(73, 18)
        Me.lblCharacterLabel.TabIndex = 3
        Me.lblCharacterLabel.Text = "Character"
        '
        'cboCharacter
        '
        Me.cboCharacter.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboCharacter.FormattingEnabled = True
        Me.cboCharacter.Location = New System.Drawing.Point(14, 50)
        Me.cboCharacter.Name = "cboCharacter"
        Me.cboCharacter.Size = New System.Drawing.Size(138, 26)
        Me.cboCharacter.TabIndex = 0
        '
        'lblPaletteLabel
        '
        Me.lblPaletteLabel.AutoSize = True
        Me.lblPaletteLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPaletteLabel.Location = New System.Drawing.Point(323, 25)
        Me.lblPaletteLabel.Name = "lblPaletteLabel"
        Me.lblPaletteLabel.Size = New System.Drawing.Size(53, 18)
        Me.lblPaletteLabel.TabIndex = 2
        Me.lblPaletteLabel.Text = "Palette"
        '
        'lblPositionLabel
        '
        Me.lblPositionLabel.AutoSize = True
        Me.lblPositionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPositionLabel.Location = New System.Drawing.Point(203, 25)
        Me.lblPositionLabel.Name = "lblPositionLabel"
        Me.lblPositionLabel.Size = New System.Drawing.Size(62, 18)
        Me.lblPositionLabel.TabIndex = 0
        Me.lblPositionLabel.Text = "Position"
        '
        'cboPosition
        '
        Me.cboPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboPosition.FormattingEnabled = True
        Me.cboPosition.Location = New System.Drawing.Point(196, 50)
        Me.cboPosition.Name = "cboPosition"
        Me.cboPosition.Size = New System.Drawing.Size(76, 26)
        Me.cboPosition.TabIndex = 1
        '
        'grpEdit
        '
        Me.grpEdit.Controls.Add(Me.Label1)
        Me.grpEdit.Controls.Add(Me.picSelectedColor)
        Me.grpEdit.Controls.Add(Me.lblPaletteChooseLabel)
        Me.grpEdit.Controls.Add(Me.tlpEditColorChoices)
        Me.grpEdit.Controls.Add(Me.btnCommit)
        Me.grpEdit.Controls.Add(Me.picEdit)
        Me.grpEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpEdit.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpEdit.Location = New System.Drawing.Point(3, 103)
        Me.grpEdit.Name = "grpEdit"
        Me.grpEdit.Size = New System.Drawing.Size(413, 515)
        Me.grpEdit.TabIndex = 4
        Me.grpEdit.TabStop = False
        Me.grpEdit.Text = "Edit"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(66, 303)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 18)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Selected Color"
        '
        'picSelectedColor
        '
        Me.picSelectedColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picSelectedColor.Location = New System.Drawing.Point(85, 326)
        Me.picSelectedColor.Name = "picSelectedColor"
        Me.picSelectedColor.Size = New System.Drawing.Size(64, 64)
        Me.picSelectedColor.TabIndex = 5
        Me.picSelectedColor.TabStop = False
        '
        'lblPaletteChooseLabel
        '
        Me.lblPaletteChooseLabel.AutoSize = True
        Me.lblPaletteChooseLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPaletteChooseLabel.Location = New System.Drawing.Point(278, 277)
        Me.lblPaletteChooseLabel.Name = "lblPaletteChooseLabel"
        Me.lblPaletteChooseLabel.Size = New System.Drawing.Size(53, 18)
        Me.lblPaletteChooseLabel.TabIndex = 4
        Me.lblPaletteChooseLabel.Text = "Palette"
        '
        'tlpEditColorChoices
        '
        Me.tlpEditColorChoices.ColumnCount = 4
        Me.tlpEditColorChoices.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpEditColorChoices.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpEditColorChoices.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpEditColorChoices.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpEditColorChoices.Location = New System.Drawing.Point(217, 303)
        Me.tlpEditColorChoices.Name = "tlpEditColorChoices"
        Me.tlpEditColorChoices.RowCount = 4
        Me.tlpEditColorChoices.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpEditColorChoices.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpEditColorChoices.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpEditColorChoices.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpEditColorChoices.Size = New System.Drawing.Size(175, 175)
        Me.tlpEditColorChoices.TabIndex = 3
        '
        'btnCommit
        '
        Me.btnCommit.BackColor = System.Drawing.Color.Silver
        Me.btnCommit.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCommit.Location = New System.Drawing.Point(281, 104)
        Me.btnCommit.Name = "btnCommit"
        Me.btnCommit.Size = New System.Drawing.Size(78, 68)
        Me.btnCommit.TabIndex = 2
        Me.btnCommit.Text = "Commit Tile"
        Me.btnCommit.UseVisualStyleBackColor = False
        '
        'picEdit
        '
        Me.picEdit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picEdit.Location = New System.Drawing.Point(10, 20)
        Me.picEdit.Name = "picEdit"
        Me.picEdit.Size = New System.Drawing.Size(240, 240)
        Me.picEdit.TabIndex = 1
        Me.picEdit.TabStop = False
        '
        'grpTileInfo
        '
        Me.grpTileInfo.Controls.Add(Me.lblTileYLabel)
        Me.grpTileInfo.Controls.Add(Me.lblTileXLabel)
        Me.grpTileInfo.Controls.Add(Me.txtTileY)
        Me.grpTileInfo.Controls.Add(Me.txtTileX)
        Me.grpTileInfo.Controls.Add(Me.lblTileNumberLabel)
        Me.grpTileInfo.Controls.Add(Me.txtTileNumber)
        Me.grpTileInfo.Controls.Add(Me.chkMirroredVertical)
        Me.grpTileInfo.Controls.Add(Me.chkMirroredHorizontal)
        Me.grpTileInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpTileInfo.Location = New System.Drawing.Point(3, 684)
        Me.grpTileInfo.Name = "grpTileInfo"
        Me.grpTileInfo.Size = New System.Drawing.Size(407, 91)
        Me.grpTileInfo.TabIndex = 0
        Me.grpTileInfo.TabStop = False
        Me.grpTileInfo.Text = "Tile Information"
        '
        'lblTileYLabel
        '
        Me.lblTileYLabel.AutoSize = True
        Me.lblTileYLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTileYLabel.Location = New System.Drawing.Point(138, 59)
        Me.lblTileYLabel.Name = "lblTileYLabel"
        Me.lblTileYLabel.Size = New System.Drawing.Size(17, 18)
        Me.lblTileYLabel.TabIndex = 7
        Me.lblTileYLabel.Text = "Y"
        '
        'lblTileXLabel
        '
        Me.lblTileXLabel.AutoSize = True
        Me.lblTileXLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTileXLabel.Location = New System.Drawing.Point(138, 32)
        Me.lblTileXLabel.Name = "lblTileXLabel"
        Me.lblTileXLabel.Size = New System.Drawing.Size(18, 18)
        Me.lblTileXLabel.TabIndex = 6
        Me.lblTileXLabel.Text = "X"
        '
        'txtTileY
        '
        Me.txtTileY.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTileY.Location = New System.Drawing.Point(158, 57)
        Me.txtTileY.Name = "txtTileY"
        Me.txtTileY.Size = New System.Drawing.Size(48, 24)
        Me.txtTileY.TabIndex = 5
        '
        'txtTileX
        '
        Me.txtTileX.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTileX.Location = New System.Drawing.Point(158, 30)
        Me.txtTileX.Name = "txtTileX"
        Me.txtTileX.Size = New System.Drawing.Size(48, 24)
        Me.txtTileX.TabIndex = 4
        '
        'lblTileNumberLabel
        '
        Me.lblTileNumberLabel.AutoSize = True
        Me.lblTileNumberLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTileNumberLabel.Location = New System.Drawing.Point(9, 30)
        Me.lblTileNumberLabel.Name = "lblTileNumberLabel"
        Me.lblTileNumberLabel.Size = New System.Drawing.Size(88, 18)
        Me.lblTileNumberLabel.TabIndex = 3
        Me.lblTileNumberLabel.Text = "Tile Number"
        '
        'txtTileNumber
        '
        Me.txtTileNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTileNumber.Location = New System.Drawing.Point(28, 53)
        Me.txtTileNumber.Name = "txtTileNumber"
        Me.txtTileNumber.Size = New System.Drawing.Size(48, 24)
        Me.txtTileNumber.TabIndex = 2
        '
        'chkMirroredVertical
        '
        Me.chkMirroredVertical.AutoSize = True
        Me.chkMirroredVertical.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMirroredVertical.Location = New System.Drawing.Point(232, 59)
        Me.chkMirroredVertical.Name = "chkMirroredVertical"
        Me.chkMirroredVertical.Size = New System.Drawing.Size(145, 22)
        Me.chkMirroredVertical.TabIndex = 1
        Me.chkMirroredVertical.Text = "Mirrored Vertically"
        Me.chkMirroredVertical.UseVisualStyleBackColor = True
        '
        'chkMirroredHorizontal
        '
        Me.chkMirroredHorizontal.AutoSize = True
        Me.chkMirroredHorizontal.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMirroredHorizontal.Location = New System.Drawing.Point(232, 29)
        Me.chkMirroredHorizontal.Name = "chkMirroredHorizontal"
        Me.chkMirroredHorizontal.Size = New System.Drawing.Size(165, 22)
        Me.chkMirroredHorizontal.TabIndex = 0
        Me.chkMirroredHorizontal.Text = "Mirrored Horizontally"
        Me.chkMirroredHorizontal.UseVisualStyleBackColor = True
        '
        'chkSpriteGrid
        '
        Me.chkSpriteGrid.AutoSize = True
        Me.chkSpriteGrid.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSpriteGrid.Location = New System.Drawing.Point(10, 23)
        Me.chkSpriteGrid.Name = "chkSpriteGrid"
        Me.chkSpriteGrid.Size = New System.Drawing.Size(97, 22)
        Me.chkSpriteGrid.TabIndex = 7
        Me.chkSpriteGrid.Text = "Sprite Grid"
        Me.chkSpriteGrid.UseVisualStyleBackColor = True
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 2
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 425.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.TableLayoutPanel1, 0, 0)
        Me.tlpMain.Controls.Add(Me.grpPosition, 1, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 24)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 1
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Size = New System.Drawing.Size(1259, 787)
        Me.tlpMain.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.grpSelect, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.grpEdit, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.grpTileInfo, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.grpOptions, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(419, 781)
        Me.TableLayoutPanel1.TabIndex = 5
        '
        'grpOptions
        '
        Me.grpOptions.Controls.Add(Me.chkSpriteGrid)
        Me.grpOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpOptions.Location = New System.Drawing.Point(3, 624)
        Me.grpOptions.Name = "grpOptions"
        Me.grpOptions.Size = New System.Drawing.Size(413, 54)
        Me.grpOptions.TabIndex = 5
        Me.grpOptions.TabStop = False
        Me.grpOptions.Text = "Options"
        '
        'grpPosition
        '
        Me.grpPosition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpPosition.Location = New System.Drawing.Point(428, 3)
        Me.grpPosition.Name = "grpPosition"
        Me.grpPosition.Size = New System.Drawing.Size(828, 781)
        Me.grpPosition.TabIndex = 2
        Me.grpPosition.TabStop = False
        Me.grpPosition.Text = "Position Display"
        '
        'tip
        '
        Me.tip.AutomaticDelay = 50
        Me.tip.AutoPopDelay = 60000
        Me.tip.InitialDelay = 50
        Me.tip.ReshowDelay = 10
        '
        'mnu
        '
        Me.mnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuTools, Me.mnuHelp})
        Me.mnu.Location = New System.Drawing.Point(0, 0)
        Me.mnu.Name = "mnu"
        Me.mnu.Size = New System.Drawing.Size(1259, 24)
        Me.mnu.TabIndex = 1
        Me.mnu.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileSave})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Name = "mnuFileSave"
        Me.mnuFileSave.Size = New System.Drawing.Size(98, 22)
        Me.mnuFileSave.Text = "&Save"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEditOptions})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(39, 20)
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuEditOptions
        '
        Me.mnuEditOptions.Name = "mnuEditOptions"
        Me.mnuEditOptions.Size = New System.Drawing.Size(116, 22)
        Me.mnuEditOptions.Text = "&Options"
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsExportFullSpriteSHeet, Me.mnuToolsExportSpriteSheetsPerCharacter, Me.mnuToolsImportCharacterSpriteSheet})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(48, 20)
        Me.mnuTools.Text = "&Tools"
        '
        'mnuToolsExportFullSpriteSHeet
        '
        Me.mnuToolsExportFullSpriteSHeet.Name = "mnuToolsExportFullSpriteSHeet"
        Me.mnuToolsExportFullSpriteSHeet.Size = New System.Drawing.Size(285, 22)
        Me.mnuToolsExportFullSpriteSHeet.Text = "Export &Full Sprite Sheet (Referecne Only)"
        '
        'mnuToolsImportCharacterSpriteSheet
        '
        Me.mnuToolsImportCharacterSpriteSheet.Name = "mnuToolsImportCharacterSpriteSheet"
        Me.mnuToolsImportCharacterSpriteSheet.Size = New System.Drawing.Size(285, 22)
        Me.mnuToolsImportCharacterSpriteSheet.Text = "Import &Character Sprite Sheet"
        '
        'mnuToolsExportSpriteSheetsPerCharacter
        '
        Me.mnuToolsExportSpriteSheetsPerCharacter.Name = "mnuToolsExportSpriteSheetsPerCharacter"
        Me.mnuToolsExportSpriteSheetsPerCharacter.Size = New System.Drawing.Size(251, 22)
        Me.mnuToolsExportSpriteSheetsPerCharacter.Text = "Export Sprite Sheets Per Character"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(107, 22)
        Me.mnuHelpAbout.Text = "&About"
        '
        'formMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1259, 811)
        Me.Controls.Add(Me.tlpMain)
        Me.Controls.Add(Me.mnu)
        Me.KeyPreview = True
        Me.Name = "formMain"
        Me.Text = "SF2 Turbo Character Editor"
        Me.grpSelect.ResumeLayout(False)
        Me.grpSelect.PerformLayout()
        Me.grpEdit.ResumeLayout(False)
        Me.grpEdit.PerformLayout()
        CType(Me.picSelectedColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTileInfo.ResumeLayout(False)
        Me.grpTileInfo.PerformLayout()
        Me.tlpMain.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.grpOptions.ResumeLayout(False)
        Me.grpOptions.PerformLayout()
        Me.mnu.ResumeLayout(False)
        Me.mnu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpSelect As System.Windows.Forms.GroupBox
    Friend WithEvents lblPositionLabel As System.Windows.Forms.Label
    Friend WithEvents cboPosition As System.Windows.Forms.ComboBox
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblPaletteLabel As System.Windows.Forms.Label
    Friend WithEvents cboPalette As System.Windows.Forms.ComboBox
    Friend WithEvents lblCharacterLabel As System.Windows.Forms.Label
    Friend WithEvents cboCharacter As System.Windows.Forms.ComboBox
    Friend WithEvents grpPosition As System.Windows.Forms.GroupBox
    Friend WithEvents grpEdit As System.Windows.Forms.GroupBox
    Friend WithEvents picSelectedColor As System.Windows.Forms.PictureBox
    Friend WithEvents lblPaletteChooseLabel As System.Windows.Forms.Label
    Friend WithEvents tlpEditColorChoices As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnCommit As System.Windows.Forms.Button
    Friend WithEvents picEdit As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grpTileInfo As System.Windows.Forms.GroupBox
    Friend WithEvents tip As System.Windows.Forms.ToolTip
    Friend WithEvents lblTileNumberLabel As System.Windows.Forms.Label
    Friend WithEvents txtTileNumber As System.Windows.Forms.TextBox
    Friend WithEvents chkMirroredVertical As System.Windows.Forms.CheckBox
    Friend WithEvents chkMirroredHorizontal As System.Windows.Forms.CheckBox
    Friend WithEvents mnu As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsExportFullSpriteSHeet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsImportCharacterSpriteSheet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkSpriteGrid As System.Windows.Forms.CheckBox
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpOptions As System.Windows.Forms.GroupBox
    Friend WithEvents lblTileYLabel As System.Windows.Forms.Label
    Friend WithEvents lblTileXLabel As System.Windows.Forms.Label
    Friend WithEvents txtTileY As System.Windows.Forms.TextBox
    Friend WithEvents txtTileX As System.Windows.Forms.TextBox
    Friend WithEvents mnuToolsExportSpriteSheetsPerCharacter As System.Windows.Forms.ToolStripMenuItem

End Class
