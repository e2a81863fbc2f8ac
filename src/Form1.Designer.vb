<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.RomOpener = New System.Windows.Forms.OpenFileDialog
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.tsaPicker = New Infedit.TsaSelector
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid
        Me.cboCaves = New System.Windows.Forms.ComboBox
        Me.nudChrB = New System.Windows.Forms.NumericUpDown
        Me.nudChrA = New System.Windows.Forms.NumericUpDown
        Me.btnSecretTsa = New System.Windows.Forms.Button
        Me.lblScreen = New System.Windows.Forms.Label
        Me.TilePanel = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TilePicker1 = New Infedit.TilePicker
        Me.radTsaAll = New System.Windows.Forms.RadioButton
        Me.radTsaHalf = New System.Windows.Forms.RadioButton
        Me.radTsaNormal = New System.Windows.Forms.RadioButton
        Me.btnAutoCHR = New System.Windows.Forms.Button
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnOpen = New System.Windows.Forms.ToolStripButton
        Me.btnSave = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.cboArea = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.GlobalOptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEditAreaOptions = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEditCaves = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripDropDownButton2 = New System.Windows.Forms.ToolStripDropDownButton
        Me.mnuAllSecrets = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBoulderGraveSecrets = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAlignBlocks = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuArmosNever = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuArmosSecret = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuArmosItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuClearWithTile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuClearWithBlock = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuNewArranger = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRemoveArranger = New System.Windows.Forms.ToolStripMenuItem
        Me.btnEditReveal = New System.Windows.Forms.ToolStripButton
        Me.btnMoveReveals = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.btnShowmap = New System.Windows.Forms.ToolStripButton
        Me.btnLegend = New System.Windows.Forms.ToolStripButton
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PaletteControl1 = New Infedit.PaletteControl
        Me.worldEditor = New Infedit.ZeldaWorldView
        Me.Panel1.SuspendLayout()
        CType(Me.nudChrB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudChrA, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TilePanel.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'RomOpener
        '
        Me.RomOpener.Filter = "Zelda Roms|*zeld*.nes|NES Roms|*.nes|All Files|*.*"
        Me.RomOpener.Title = "Open MEGA ENHANCED Zelda ROM"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.tsaPicker)
        Me.Panel1.Controls.Add(Me.PropertyGrid1)
        Me.Panel1.Controls.Add(Me.cboCaves)
        Me.Panel1.Controls.Add(Me.nudChrB)
        Me.Panel1.Controls.Add(Me.nudChrA)
        Me.Panel1.Controls.Add(Me.btnSecretTsa)
        Me.Panel1.Controls.Add(Me.lblScreen)
        Me.Panel1.Controls.Add(Me.TilePanel)
        Me.Panel1.Controls.Add(Me.radTsaAll)
        Me.Panel1.Controls.Add(Me.radTsaHalf)
        Me.Panel1.Controls.Add(Me.radTsaNormal)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 25)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(290, 671)
        Me.Panel1.TabIndex = 1
        '
        'tsaPicker
        '
        Me.tsaPicker.Enabled = False
        Me.tsaPicker.Location = New System.Drawing.Point(16, 6)
        Me.tsaPicker.Name = "tsaPicker"
        Me.tsaPicker.Patterns = Nothing
        Me.tsaPicker.Rom = Nothing
        Me.tsaPicker.SelectedPal = 0
        Me.tsaPicker.SelectedTsa = 0
        Me.tsaPicker.Size = New System.Drawing.Size(256, 256)
        Me.tsaPicker.SpritePatterns = Nothing
        Me.tsaPicker.TabIndex = 2
        Me.tsaPicker.Text = "TsaSelector1"
        Me.tsaPicker.TsaDisplayMode = Infedit.TsaSelector.TsaDisplay.Fourth
        Me.tsaPicker.Visible = False
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertyGrid1.Location = New System.Drawing.Point(6, 390)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(278, 240)
        Me.PropertyGrid1.TabIndex = 7
        Me.PropertyGrid1.ToolbarVisible = False
        '
        'cboCaves
        '
        Me.cboCaves.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboCaves.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCaves.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboCaves.FormattingEnabled = True
        Me.cboCaves.Items.AddRange(New Object() {"Cave 0", "Cave 1", "Cave 2", "Cave 3", "Cave 4", "Cave 5", "Cave 6", "Cave 7", "Cave 8", "Cave 9", "Cave 10", "Cave 11", "Cave 12", "Cave 13", "Cave 14", "Cave 15", "Cave 16", "Cave 17", "Cave 18", "Cave 19"})
        Me.cboCaves.Location = New System.Drawing.Point(6, 360)
        Me.cboCaves.Name = "cboCaves"
        Me.cboCaves.Size = New System.Drawing.Size(278, 21)
        Me.cboCaves.TabIndex = 4
        '
        'nudChrB
        '
        Me.nudChrB.Hexadecimal = True
        Me.nudChrB.Location = New System.Drawing.Point(241, 324)
        Me.nudChrB.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudChrB.Name = "nudChrB"
        Me.nudChrB.Size = New System.Drawing.Size(38, 20)
        Me.nudChrB.TabIndex = 10
        Me.nudChrB.Value = New Decimal(New Integer() {6, 0, 0, 0})
        '
        'nudChrA
        '
        Me.nudChrA.Hexadecimal = True
        Me.nudChrA.Location = New System.Drawing.Point(241, 298)
        Me.nudChrA.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudChrA.Name = "nudChrA"
        Me.nudChrA.Size = New System.Drawing.Size(38, 20)
        Me.nudChrA.TabIndex = 9
        Me.nudChrA.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'btnSecretTsa
        '
        Me.btnSecretTsa.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSecretTsa.Enabled = False
        Me.btnSecretTsa.Location = New System.Drawing.Point(12, 636)
        Me.btnSecretTsa.Name = "btnSecretTsa"
        Me.btnSecretTsa.Size = New System.Drawing.Size(248, 23)
        Me.btnSecretTsa.TabIndex = 8
        Me.btnSecretTsa.Text = "Create secret TSA with selected TSA"
        Me.ToolTip1.SetToolTip(Me.btnSecretTsa, "Click this button to pick the TSA that " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "will be shown f" & _
                "or the secret when the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "player leaves and comes back.")
        Me.btnSecretTsa.UseVisualStyleBackColor = True
        '
        'lblScreen
        '
        Me.lblScreen.Location = New System.Drawing.Point(21, 368)
        Me.lblScreen.Name = "lblScreen"
        Me.lblScreen.Size = New System.Drawing.Size(251, 13)
        Me.lblScreen.TabIndex = 6
        Me.lblScreen.Text = "Hello Moto"
        Me.lblScreen.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TilePanel
        '
        Me.TilePanel.Controls.Add(Me.TabPage1)
        Me.TilePanel.Location = New System.Drawing.Point(0, 3)
        Me.TilePanel.Name = "TilePanel"
        Me.TilePanel.SelectedIndex = 0
        Me.TilePanel.Size = New System.Drawing.Size(288, 351)
        Me.TilePanel.TabIndex = 11
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TilePicker1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(280, 325)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "[F5] Tiles"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TilePicker1
        '
        Me.TilePicker1.Location = New System.Drawing.Point(12, 8)
        Me.TilePicker1.Name = "TilePicker1"
        Me.TilePicker1.SelectedTile = 0
        Me.TilePicker1.Size = New System.Drawing.Size(256, 256)
        Me.TilePicker1.TabIndex = 0
        Me.TilePicker1.Text = "TilePicker1"
        '
        'radTsaAll
        '
        Me.radTsaAll.AutoSize = True
        Me.radTsaAll.Enabled = False
        Me.radTsaAll.Location = New System.Drawing.Point(218, 265)
        Me.radTsaAll.Name = "radTsaAll"
        Me.radTsaAll.Size = New System.Drawing.Size(36, 17)
        Me.radTsaAll.TabIndex = 5
        Me.radTsaAll.Text = "All"
        Me.radTsaAll.UseVisualStyleBackColor = True
        '
        'radTsaHalf
        '
        Me.radTsaHalf.AutoSize = True
        Me.radTsaHalf.Enabled = False
        Me.radTsaHalf.Location = New System.Drawing.Point(154, 265)
        Me.radTsaHalf.Name = "radTsaHalf"
        Me.radTsaHalf.Size = New System.Drawing.Size(58, 17)
        Me.radTsaHalf.TabIndex = 4
        Me.radTsaHalf.Text = "Halves"
        Me.radTsaHalf.UseVisualStyleBackColor = True
        '
        'radTsaNormal
        '
        Me.radTsaNormal.AutoSize = True
        Me.radTsaNormal.Checked = True
        Me.radTsaNormal.Enabled = False
        Me.radTsaNormal.Location = New System.Drawing.Point(90, 265)
        Me.radTsaNormal.Name = "radTsaNormal"
        Me.radTsaNormal.Size = New System.Drawing.Size(58, 17)
        Me.radTsaNormal.TabIndex = 3
        Me.radTsaNormal.TabStop = True
        Me.radTsaNormal.Text = "Normal"
        Me.radTsaNormal.UseVisualStyleBackColor = True
        '
        'btnAutoCHR
        '
        Me.btnAutoCHR.Location = New System.Drawing.Point(183, 334)
        Me.btnAutoCHR.Name = "btnAutoCHR"
        Me.btnAutoCHR.Size = New System.Drawing.Size(52, 23)
        Me.btnAutoCHR.TabIndex = 2
        Me.btnAutoCHR.Text = "Auto"
        Me.btnAutoCHR.UseVisualStyleBackColor = True
        Me.btnAutoCHR.Visible = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnOpen, Me.btnSave, Me.ToolStripSeparator1, Me.cboArea, Me.ToolStripDropDownButton1, Me.ToolStripDropDownButton2, Me.btnEditReveal, Me.btnMoveReveals, Me.ToolStripSeparator4, Me.btnShowmap, Me.btnLegend})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(710, 25)
        Me.ToolStrip1.TabIndex = 3
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnOpen
        '
        Me.btnOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOpen.Image = CType(resources.GetObject("btnOpen.Image"), System.Drawing.Image)
        Me.btnOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(23, 22)
        Me.btnOpen.Text = "Open"
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSave.Enabled = False
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(23, 22)
        Me.btnSave.Text = "&Save"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'cboArea
        '
        Me.cboArea.DropDownHeight = 1024
        Me.cboArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboArea.IntegralHeight = False
        Me.cboArea.Name = "cboArea"
        Me.cboArea.Size = New System.Drawing.Size(200, 25)
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GlobalOptionsToolStripMenuItem, Me.mnuEditAreaOptions, Me.mnuEditCaves})
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(93, 22)
        Me.ToolStripDropDownButton1.Text = "Rom Properties"
        '
        'GlobalOptionsToolStripMenuItem
        '
        Me.GlobalOptionsToolStripMenuItem.Name = "GlobalOptionsToolStripMenuItem"
        Me.GlobalOptionsToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.GlobalOptionsToolStripMenuItem.Text = "Global Options"
        '
        'mnuEditAreaOptions
        '
        Me.mnuEditAreaOptions.Name = "mnuEditAreaOptions"
        Me.mnuEditAreaOptions.Size = New System.Drawing.Size(174, 22)
        Me.mnuEditAreaOptions.Text = "Area Options"
        '
        'mnuEditCaves
        '
        Me.mnuEditCaves.Name = "mnuEditCaves"
        Me.mnuEditCaves.Size = New System.Drawing.Size(174, 22)
        Me.mnuEditCaves.Text = "Edit Area Caves..."
        '
        'ToolStripDropDownButton2
        '
        Me.ToolStripDropDownButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAllSecrets, Me.mnuBoulderGraveSecrets, Me.mnuAlignBlocks, Me.ToolStripMenuItem1, Me.ToolStripSeparator2, Me.mnuClearWithTile, Me.mnuClearWithBlock, Me.ToolStripSeparator3, Me.mnuNewArranger, Me.mnuRemoveArranger})
        Me.ToolStripDropDownButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton2.Name = "ToolStripDropDownButton2"
        Me.ToolStripDropDownButton2.Size = New System.Drawing.Size(57, 22)
        Me.ToolStripDropDownButton2.Text = "Options"
        '
        'mnuAllSecrets
        '
        Me.mnuAllSecrets.CheckOnClick = True
        Me.mnuAllSecrets.Name = "mnuAllSecrets"
        Me.mnuAllSecrets.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.mnuAllSecrets.Size = New System.Drawing.Size(291, 22)
        Me.mnuAllSecrets.Text = "Show secrets for all screens"
        '
        'mnuBoulderGraveSecrets
        '
        Me.mnuBoulderGraveSecrets.Checked = True
        Me.mnuBoulderGraveSecrets.CheckOnClick = True
        Me.mnuBoulderGraveSecrets.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuBoulderGraveSecrets.Name = "mnuBoulderGraveSecrets"
        Me.mnuBoulderGraveSecrets.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.mnuBoulderGraveSecrets.Size = New System.Drawing.Size(291, 22)
        Me.mnuBoulderGraveSecrets.Text = "Show boulder/grave/armos secrets"
        '
        'mnuAlignBlocks
        '
        Me.mnuAlignBlocks.CheckOnClick = True
        Me.mnuAlignBlocks.Name = "mnuAlignBlocks"
        Me.mnuAlignBlocks.Size = New System.Drawing.Size(291, 22)
        Me.mnuAlignBlocks.Text = "Align blocks to grid"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuArmosNever, Me.mnuArmosSecret, Me.mnuArmosItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(291, 22)
        Me.ToolStripMenuItem1.Text = "Use red box for armos"
        '
        'mnuArmosNever
        '
        Me.mnuArmosNever.Name = "mnuArmosNever"
        Me.mnuArmosNever.Size = New System.Drawing.Size(218, 22)
        Me.mnuArmosNever.Text = "Never"
        '
        'mnuArmosSecret
        '
        Me.mnuArmosSecret.Checked = True
        Me.mnuArmosSecret.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuArmosSecret.Name = "mnuArmosSecret"
        Me.mnuArmosSecret.Size = New System.Drawing.Size(218, 22)
        Me.mnuArmosSecret.Text = "When secret type is 102"
        '
        'mnuArmosItem
        '
        Me.mnuArmosItem.Name = "mnuArmosItem"
        Me.mnuArmosItem.Size = New System.Drawing.Size(218, 22)
        Me.mnuArmosItem.Text = "When armos item is not $FF"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(288, 6)
        '
        'mnuClearWithTile
        '
        Me.mnuClearWithTile.Name = "mnuClearWithTile"
        Me.mnuClearWithTile.Size = New System.Drawing.Size(291, 22)
        Me.mnuClearWithTile.Text = "Clear screen with selected tile"
        '
        'mnuClearWithBlock
        '
        Me.mnuClearWithBlock.Name = "mnuClearWithBlock"
        Me.mnuClearWithBlock.Size = New System.Drawing.Size(291, 22)
        Me.mnuClearWithBlock.Text = "Clear screen with selected block"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(288, 6)
        '
        'mnuNewArranger
        '
        Me.mnuNewArranger.Name = "mnuNewArranger"
        Me.mnuNewArranger.Size = New System.Drawing.Size(291, 22)
        Me.mnuNewArranger.Text = "Add New Arranger"
        '
        'mnuRemoveArranger
        '
        Me.mnuRemoveArranger.Name = "mnuRemoveArranger"
        Me.mnuRemoveArranger.Size = New System.Drawing.Size(291, 22)
        Me.mnuRemoveArranger.Text = "Remove Active Arranger"
        '
        'btnEditReveal
        '
        Me.btnEditReveal.CheckOnClick = True
        Me.btnEditReveal.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnEditReveal.Image = My.Resources.Resources.RevealIcon
        Me.btnEditReveal.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnEditReveal.Name = "btnEditReveal"
        Me.btnEditReveal.Size = New System.Drawing.Size(23, 22)
        Me.btnEditReveal.Text = "Edit Reveals"
        '
        'btnMoveReveals
        '
        Me.btnMoveReveals.CheckOnClick = True
        Me.btnMoveReveals.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMoveReveals.Image = My.Resources.Resources.RevealMoveIcon
        Me.btnMoveReveals.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMoveReveals.Name = "btnMoveReveals"
        Me.btnMoveReveals.Size = New System.Drawing.Size(23, 22)
        Me.btnMoveReveals.Text = "Move Reveals"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'btnShowmap
        '
        Me.btnShowmap.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnShowmap.Enabled = False
        Me.btnShowmap.Image = CType(resources.GetObject("btnShowmap.Image"), System.Drawing.Image)
        Me.btnShowmap.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnShowmap.Name = "btnShowmap"
        Me.btnShowmap.Size = New System.Drawing.Size(23, 22)
        Me.btnShowmap.Text = "Show Map"
        '
        'btnLegend
        '
        Me.btnLegend.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnLegend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnLegend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLegend.Name = "btnLegend"
        Me.btnLegend.Size = New System.Drawing.Size(46, 22)
        Me.btnLegend.Text = "Legend"
        '
        'PaletteControl1
        '
        Me.PaletteControl1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PaletteControl1.Location = New System.Drawing.Point(18, 316)
        Me.PaletteControl1.Name = "PaletteControl1"
        Me.PaletteControl1.SelectedIndex = 0
        Me.PaletteControl1.Size = New System.Drawing.Size(154, 56)
        Me.PaletteControl1.TabIndex = 1
        Me.PaletteControl1.Text = "PaletteControl1"
        '
        'worldEditor
        '
        Me.worldEditor.AlignBlocksToGrid = False
        Me.worldEditor.AllowUserScroll = True
        Me.worldEditor.AreaData = Nothing
        Me.worldEditor.ArmosEditMode = Infedit.ArmosEditModes.RedRectForSecret102
        Me.worldEditor.BackColor = System.Drawing.Color.White
        Me.worldEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.worldEditor.EditRevealMode = False
        Me.worldEditor.Enabled = False
        Me.worldEditor.Location = New System.Drawing.Point(0, 25)
        Me.worldEditor.MoveRevealMode = False
        Me.worldEditor.Name = "worldEditor"
        Me.worldEditor.Rom = Nothing
        Me.worldEditor.ScrollKeys = System.Windows.Forms.Keys.Control
        Me.worldEditor.ScrollSpeed = 2
        Me.worldEditor.SelectedPalette = 0
        Me.worldEditor.SelectedTile = CType(0, Byte)
        Me.worldEditor.ShowAllSecrets = False
        Me.worldEditor.ShowArmosSecrets = True
        Me.worldEditor.ShowBoulderCaves = True
        Me.worldEditor.ShowGraveCaves = True
        Me.worldEditor.Size = New System.Drawing.Size(710, 671)
        Me.worldEditor.TabIndex = 0
        Me.worldEditor.Text = "ZeldaWorldView1"
        Me.worldEditor.ViewportScrollBounds = New System.Drawing.Rectangle(0, 0, 0, 0)
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(710, 696)
        Me.Controls.Add(Me.PaletteControl1)
        Me.Controls.Add(Me.btnAutoCHR)
        Me.Controls.Add(Me.worldEditor)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Infedit {version}"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.nudChrB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudChrA, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TilePanel.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents worldEditor As ZeldaWorldView
    Friend WithEvents RomOpener As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tsaPicker As TsaSelector
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cboArea As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents radTsaAll As System.Windows.Forms.RadioButton
    Friend WithEvents radTsaHalf As System.Windows.Forms.RadioButton
    Friend WithEvents radTsaNormal As System.Windows.Forms.RadioButton
    Friend WithEvents btnOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblScreen As System.Windows.Forms.Label
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
    Friend WithEvents btnSecretTsa As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents GlobalOptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditAreaOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditCaves As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents nudChrA As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudChrB As System.Windows.Forms.NumericUpDown
    Friend WithEvents ToolStripDropDownButton2 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuAllSecrets As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cboCaves As System.Windows.Forms.ComboBox
    Friend WithEvents mnuBoulderGraveSecrets As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TilePanel As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TilePicker1 As TilePicker
    Friend WithEvents PaletteControl1 As PaletteControl
    Friend WithEvents mnuAlignBlocks As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClearWithTile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClearWithBlock As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnAutoCHR As System.Windows.Forms.Button
    Friend WithEvents mnuNewArranger As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemoveArranger As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuArmosNever As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuArmosSecret As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuArmosItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnShowmap As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnEditReveal As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnMoveReveals As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLegend As System.Windows.Forms.ToolStripButton

End Class
