' Main editor window. Opening a ROM file builds a ZeldaRom, fills the area list and wires it into
' the world editor (the screen map), the block picker, the tile picker, the palette control and
' the arranger tabs. Whatever is picked in one of these views is copied to the others through the
' shared GrabbedTsa, GrabbedTile and GrabbedPalette fields. _UseCustomCHR decides whether every
' view draws from the selected screen's own patterns or from the two banks chosen in nudChrA and
' nudChrB. Most handlers expect a ROM to be open, and EnableControls enables the controls only
' after one is. Saving writes the whole byte buffer back to the opened file, and closing the form
' saves the arranger files.
Imports System.Reflection
Imports Romulus.Nes

Public Class Form1
#Region "Class Constants and Fields"
    ''' <summary>
    ''' Hotkey labels shown on arranger tab titles. Arranger i is on tab page i+1, so
    ''' ArrangerKeys(i) matches the key that ProcessCmdKey uses to select that page: F6 selects
    ''' arranger 0 and F9 selects arranger 3.
    ''' </summary>
    Private Shared ReadOnly ArrangerKeys() As String = {"F6", "F7", "F8", "F9"}
    ''' <summary>
    ''' Fallback palette that GetActivePalette returns when no screen is selected, so a newly sited
    ''' arranger always has a palette to draw with.
    ''' </summary>
    Private Shared DummyPalette As CompositePalette = CompositePalette.CreateNewPalette
    ''' <summary>
    ''' Blank pattern strip that GetActivePatterns returns when no screen is selected. It is 2048 by
    ''' 8 pixels, so one row holds 256 cells that are 8 pixels wide.
    ''' </summary>
    Private Shared DummyPatterns As New Drawing.Bitmap(2048, 8, System.Drawing.Imaging.PixelFormat.Format8bppIndexed)

    ''' <summary>
    ''' Declared WithEvents so that its VisualChange event redraws the selected screen on the map.
    ''' </summary>
    Private WithEvents ScreenDataEditor As New ScreenDataProxy
    ''' <summary>
    ''' Object that the property grid shows for ROM-wide settings. It is given the ROM once a file
    ''' is opened.
    ''' </summary>
    Private GlobalDataEditor As New GlobalOptionsProxy
    ''' <summary>
    ''' Object that the property grid shows for the loaded area's settings. Its Area is set each
    ''' time the area options menu is used.
    ''' </summary>
    Private AreaDataEditor As New AreaOptionsProxy
    ''' <summary>
    ''' Object that the property grid shows for one cave at a time. The cave is chosen through
    ''' CaveIndex, which cboCaves drives.
    ''' </summary>
    Private CaveEditor As New CaveDataProxy

    ' Temp values while editing.
    Private GrabbedTsa As New TSA
    Private GrabbedPalette As Integer
    Private GrabbedTile As Byte

    ''' <summary>
    ''' While this is true, SetCustomChrMode returns at once, so value changes raised before the
    ''' constructor finishes do not switch to custom CHR mode.
    ''' </summary>
    Private initializing As Boolean = True
#End Region

#Region "New Arranger Code"

    ''' <summary>
    ''' Owns the arranger tab pages. Its ArrangerSited, ArrangerUnsited and TsaGrabbed events are
    ''' handled further down.
    ''' </summary>
    Private WithEvents Arrangers As New ArrangerManager

#End Region


    ''' <summary>
    ''' Sets the title before any ROM exists, so it shows only the version. Checking mnuAlignBlocks
    ''' raises its handler, which turns on grid alignment in the world editor. The initializing flag
    ''' is cleared before the arrangers are sited onto TilePanel.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Program.MapVisibleChanged, AddressOf OnMapVisibleChanged

        ' Initialize text.
        UpdateText()

        ' Initialize menu checkboxes.
        mnuAlignBlocks.Checked = True

        ' Mark end of initialization.
        initializing = False

        ' Add starting arranger to form.
        Arrangers.SiteArrangers(TilePanel)

    End Sub

#Region "Public Utility Methods"

    Public Sub UpdateText()
        Dim ver As Version = Assembly.GetExecutingAssembly.GetName.Version
        Me.Text = "Infedit {version}".Replace("{version}", ver.Major.ToString & "." & ver.Minor.ToString & "." & ver.Build.ToString)
        ' Rom stays Nothing until a file has been opened, so the file name is added only after
        ' that.
        If Me.Rom IsNot Nothing Then Me.Text &= " - " & System.IO.Path.GetFileName(RomOpener.FileName)
    End Sub

    ''' <summary>
    ''' Saves the arranger files after the base handler runs. A return value of -1 means a file
    ''' error, which is reported, but the close still goes ahead.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)

        If Arrangers.SaveArrangerFiles() = -1 Then
            MessageBox.Show("A file error occurred while saving arrangers.", "OH NOES", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub


#End Region

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

#Region "ClassName Variables"


    ''' <summary>
    ''' True while the CHR banks chosen in nudChrA and nudChrB replace each screen's own patterns.
    ''' SetCustomChrMode and DisableCustomChrMode switch it.
    ''' </summary>
    Public ReadOnly Property UseCustomCHR() As Boolean
        Get
            Return _UseCustomCHR
        End Get
    End Property

    Private _UseCustomCHR As Boolean

    Public ReadOnly Property Rom() As ZeldaRom
        Get
            Return _Rom
        End Get
    End Property

    Private _Rom As ZeldaRom

    ''' <summary>
    ''' Reads the area straight from worldEditor each time, so it always matches whatever LoadArea
    ''' set last.
    ''' </summary>
    Public ReadOnly Property LoadedArea() As AreaData
        Get
            Return worldEditor.AreaData
        End Get
    End Property


    ''' <summary>
    ''' True shows the tile panel and the palette control; False shows the block picker and its
    ''' three display-mode buttons. Setting the value it already has returns early. The field starts
    ''' True, so the first assignment of True changes no visibility.
    ''' </summary>
    Public Property TileEditMode() As Boolean
        Get
            Return _TileEditMode
        End Get
        Set(ByVal value As Boolean)
            If value = TileEditMode Then Return

            _TileEditMode = value

            Dim showBlocks As Boolean = Not _TileEditMode

            TilePanel.Visible = _TileEditMode
            tsaPicker.Visible = showBlocks
            radTsaAll.Visible = showBlocks
            radTsaHalf.Visible = showBlocks
            radTsaNormal.Visible = showBlocks

            PaletteControl1.Visible = _TileEditMode

        End Set
    End Property
    Private _TileEditMode As Boolean = True
#End Region

#Region "Screen Data Editing Code"

    ''' <summary>
    ''' Keeps the map button's checked state in step with Program.ShowMap. It returns early if the
    ''' button is gone, because Program can raise this event after the button has been disposed.
    ''' </summary>
    Public Sub OnMapVisibleChanged(ByVal s As Object, ByVal e As EventArgs)
        If btnShowmap Is Nothing OrElse btnShowmap.IsDisposed Then Return
        btnShowmap.Checked = Program.ShowMap
    End Sub

    ''' <summary>
    ''' Points the property grid at the selected screen's data. It shows nothing when no screen is
    ''' selected, no area is loaded or the area is a cave area. It also hides cboCaves and replaces
    ''' any global, area or cave options the grid was showing.
    ''' </summary>
    Public Sub RefreshScreenData()
        cboCaves.Visible = False
        If worldEditor.SelectedScreen Is Nothing OrElse _
           worldEditor.AreaData Is Nothing OrElse _
           worldEditor.AreaData.IsCaveArea = True Then
            ScreenDataEditor.Data = Nothing
        Else
            ScreenDataEditor.Data = worldEditor.SelectedScreen.ScreenData
        End If

        If ScreenDataEditor.Data Is Nothing Then
            PropertyGrid1.SelectedObject = Nothing
            lblScreen.Text = "Nothing configurable selected"
        Else
            PropertyGrid1.SelectedObject = ScreenDataEditor
            PropertyGrid1.Refresh()
            ' The screen index is shown as two hex digits, so screen 10 is labelled "Screen 0A".
            lblScreen.Text = "Screen " & worldEditor.SelectedScreen.ScreenData.Index.ToString("X2")
        End If
    End Sub
#End Region

#Region "Toolstrip General Code"

    ''' <summary>
    ''' Moving focus out of the grid first commits any value still being edited there. The whole ROM
    ''' buffer then overwrites the file it was read from.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If PropertyGrid1.ContainsFocus() Then cboArea.Focus()
        IO.File.WriteAllBytes(RomOpener.FileName, _Rom.data)
    End Sub


#End Region

#Region "tsa picker code"

    ''' <summary>
    ''' Each of these three handlers acts only for the button being checked, because CheckedChanged
    ''' is also raised for the button being unchecked.
    ''' </summary>
    Private Sub radTsaNormal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radTsaNormal.CheckedChanged
        If radTsaNormal.Checked Then tsaPicker.TsaDisplayMode = TsaSelector.TsaDisplay.Fourth
    End Sub

    Private Sub radTsaHalf_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radTsaHalf.CheckedChanged
        If radTsaHalf.Checked Then tsaPicker.TsaDisplayMode = TsaSelector.TsaDisplay.Second
    End Sub

    Private Sub radTsaAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radTsaAll.CheckedChanged
        If radTsaAll.Checked Then tsaPicker.TsaDisplayMode = TsaSelector.TsaDisplay.All
    End Sub

#End Region

#Region "combination code"

    Private Sub cboArea_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboArea.SelectedIndexChanged
        LoadArea()
    End Sub


    ''' <summary>
    ''' Needs an open ROM and a valid cboArea index. After loading the area it redraws the map,
    ''' disables the area and cave menus for cave areas, and picks tile or block editing from the
    ''' area's layout type. It then refreshes the property grid for the new area.
    ''' </summary>
    Public Sub LoadArea()
        ' Give tilepicker the tile data.
        worldEditor.AreaData = _Rom.Areas(cboArea.SelectedIndex)
        worldEditor.ReevaluateEmptyScreens()
        worldEditor.RedrawAll()
        mnuEditAreaOptions.Enabled = Not worldEditor.AreaData.IsCaveArea
        mnuEditCaves.Enabled = mnuEditAreaOptions.Enabled
        TileEditMode = worldEditor.AreaData.ScreenType = ScreenLayoutType.TileArray
        RefreshScreenData()
    End Sub

    ''' <summary>
    ''' Setting SelectedIndex to 0 already runs LoadArea through cboArea's handler, before the
    ''' pickers and worldEditor.Rom are set. LoadArea runs again once everything is wired. Arranger
    ''' files are loaded only when no arrangers exist yet, so opening a second ROM keeps the current
    ''' ones.
    ''' </summary>
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        If RomOpener.ShowDialog() = Windows.Forms.DialogResult.OK Then

            _Rom = New ZeldaRom(IO.File.ReadAllBytes(RomOpener.FileName), Program.RomFormat.GetNode("Rom"))

            InitAreaList()
            cboArea.SelectedIndex = 0

            tsaPicker.Rom = _Rom
            tsaPicker.RenderScreen()
            tsaPicker.SelectedPal = 2

            worldEditor.TsaSelector = tsaPicker
            worldEditor.Rom = _Rom
            worldEditor.RedrawAll()
            worldEditor.SelectAnyScreen()
            Program.ShowMap = False

            EnableControls()

            GlobalDataEditor.Rom = _Rom

            PropertyGrid1.SelectedObject = Nothing
            lblScreen.Text = "Select something to configure."

            LoadArea()
            If Arrangers.ArrangerCount = 0 Then
                If Arrangers.LoadArrangerFiles() = -1 Then
                    MessageBox.Show("A file error occurred while loading arrangers.", "OH NOES", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If

        End If
        ' Runs even when the dialog is cancelled, which leaves the title unchanged.
        UpdateText()
    End Sub

    ''' <summary>
    ''' Adds the area names in ROM order, so a cboArea index is the same as the Areas index that
    ''' LoadArea reads.
    ''' </summary>
    Private Sub InitAreaList()
        cboArea.Items.Clear()
        For areaIndex As Integer = 0 To _Rom.Areas.Count - 1
            cboArea.Items.Add(_Rom.Areas(areaIndex).Name)
        Next
    End Sub

    ''' <summary>
    ''' Ignored during construction or before a ROM is open. Builds patterns from both bank values
    ''' in the world editor, then gives them to the block picker, the tile picker and the arrangers.
    ''' btnAutoCHR is shown so the user can switch back.
    ''' </summary>
    Public Sub SetCustomChrMode()
        If initializing Then Return
        If _Rom Is Nothing Then Return
        btnAutoCHR.Visible = True
        _UseCustomCHR = True
        worldEditor.UseCustomChr(nudChrA.Value, nudChrB.Value)
        tsaPicker.Patterns = worldEditor.GetCustomChr
        tsaPicker.RenderScreen()
        UpdateTilePickerPatterns()
        UpdateArrangerPatterns()
    End Sub

    ''' <summary>
    ''' Undoes SetCustomChrMode. The block picker goes back to the selected screen's own patterns.
    ''' If no screen is selected, it keeps the custom bitmap until the next refresh.
    ''' </summary>
    Public Sub DisableCustomChrMode()
        btnAutoCHR.Visible = False
        _UseCustomCHR = False
        worldEditor.DisableCustomChr()
        UpdateTilePickerPatterns()
        UpdateArrangerPatterns()
        If worldEditor.SelectedScreen IsNot Nothing Then
            If worldEditor.SelectedScreen.ScreenData IsNot Nothing Then
                tsaPicker.Patterns = worldEditor.SelectedScreen.ScreenData.GetPatterns()
                tsaPicker.RenderScreen()
            End If
        End If
    End Sub

    ''' <summary>
    ''' In custom CHR mode with no screen selected, the arrangers get a newly created palette.
    ''' Without custom CHR and with no screen selected, the arrangers are left unchanged.
    ''' </summary>
    Public Sub UpdateArrangerPatterns()
        If _UseCustomCHR Then
            If worldEditor.SelectedScreen Is Nothing OrElse worldEditor.SelectedScreen.ScreenData Is Nothing Then
                Arrangers.SetPatterns(worldEditor.GetCustomChr, CompositePalette.CreateNewPalette)
            Else
                Arrangers.SetPatterns(worldEditor.GetCustomChr, worldEditor.SelectedScreen.ScreenData.GetBgPalette)
            End If
        Else
            If worldEditor.SelectedScreen IsNot Nothing AndAlso worldEditor.SelectedScreen.ScreenData IsNot Nothing Then
                With worldEditor.SelectedScreen.ScreenData
                    Arrangers.SetPatterns(.GetPatterns(), .GetBgPalette())
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' This event is raised only while ScreenDataEditor holds data, which RefreshScreenData sets
    ''' only when a screen is selected.
    ''' </summary>
    Public Sub ScreenEditor_VisualChange() Handles ScreenDataEditor.VisualChange
        worldEditor.Redraw(worldEditor.SelectedScreen.GridLocation)
    End Sub

    ''' <summary>
    ''' Called after a ROM is loaded to enable the controls that need one.
    ''' </summary>
    Private Sub EnableControls()
        cboArea.Enabled = True
        radTsaAll.Enabled = True
        radTsaHalf.Enabled = True
        radTsaNormal.Enabled = True
        tsaPicker.Enabled = True
        worldEditor.Enabled = True
        btnSave.Enabled = True
        btnShowmap.Enabled = True
    End Sub


#End Region

#Region "worldEditor Code"

    ''' <summary>
    ''' Raised when the user selects a different screen on the map.
    ''' </summary>
    Private Sub worldEditor_FocusedScreenChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles worldEditor.FocusedScreenChanged
        RefreshScreenData()
        RefreshTilePalettes()
    End Sub

    ''' <summary>
    ''' Gives the selected screen's background palette to the block picker, tile picker, arrangers
    ''' and palette control. Patterns come through GetActivePatterns, so custom CHR mode is
    ''' respected.
    ''' </summary>
    Public Sub RefreshTilePalettes()
        If worldEditor.SelectedScreen IsNot Nothing AndAlso worldEditor.SelectedScreen.ScreenData IsNot Nothing Then
            Dim sdata As ScreenData = worldEditor.SelectedScreen.ScreenData
            tsaPicker.Palette = sdata.GetBgPalette
            ' GrabbedPalette picks which sub-palette of the composite palette the tile picker
            ' uses.
            TilePicker1.SetPatternTable(sdata.GetDisplayPatterns, sdata.GetBgPalette.GetPalette(GrabbedPalette))
            UpdateArrangerPatterns()

            PaletteControl1.PaletteData = sdata.GetBgPalette
            tsaPicker.Patterns = GetActivePatterns()
        End If
        ' Runs last so that, in custom CHR mode, it replaces the pattern table just set on
        ' TilePicker1 with the custom one.
        UpdateTilePickerPatterns()

    End Sub

    ''' <summary>
    ''' Uses the display form of the patterns, which is the custom bitmap in custom CHR mode and the
    ''' screen's own otherwise, drawn with the grabbed sub-palette. It does nothing when no screen
    ''' is selected.
    ''' </summary>
    Private Sub UpdateTilePickerPatterns()
        If worldEditor.SelectedScreen IsNot Nothing AndAlso worldEditor.SelectedScreen.ScreenData IsNot Nothing Then
            With worldEditor.SelectedScreen.ScreenData
                If _UseCustomCHR Then
                    TilePicker1.SetPatternTable(worldEditor.GetCustomChrDisplay, worldEditor.SelectedScreen.ScreenData.GetBgPalette.GetPalette(GrabbedPalette))
                Else
                    TilePicker1.SetPatternTable(.GetDisplayPatterns, .GetBgPalette.GetPalette(GrabbedPalette))
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Writes a 2x2 block as the four reveal tiles at the screen's secret location. Pixel positions
    ''' are divided by 8 and the row has 8 subtracted, clamped at 0. For example, X=64, Y=96 gives
    ''' tiles at (8,4) top-left, (8,5) below it, (9,4) to the right and (9,5) below-right.
    ''' </summary>
    Private Sub btnSecretTsa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSecretTsa.Click
        If worldEditor.SelectedScreen Is Nothing Then Return
        If worldEditor.SelectedScreen.ScreenData Is Nothing Then Return

        With worldEditor.SelectedScreen.ScreenData
            Dim TilePicked As TSA
            ' Block-array screens take the block chosen in the block picker; tile-array screens
            ' take the last grabbed block.
            If worldEditor.SelectedScreen.ScreenData.ScreenType = ScreenLayoutType.TsaArray Then
                TilePicked = Program.TSAs.GetTsa(tsaPicker.SelectedTsa)
            Else
                TilePicked = GrabbedTsa
            End If

            Dim gridX As Integer = .GetSecretX \ 8
            Dim gridY As Integer = Math.Max(.GetSecretY \ 8 - 8, 0)
            Dim screenSecret As SecretRevealData = .GetSecretReveal

            Dim s As New SecretRevealTile
            s.Tile = TilePicked.tile1
            s.X = gridX
            s.Y = gridY
            screenSecret.Tile1 = s
            s.Tile = TilePicked.tile2
            s.X = gridX
            s.Y = gridY + 1
            screenSecret.Tile2 = s
            s.Tile = TilePicked.tile3
            s.X = gridX + 1
            s.Y = gridY
            screenSecret.Tile3 = s
            s.Tile = TilePicked.tile4
            s.X = gridX + 1
            s.Y = gridY + 1
            screenSecret.Tile4 = s
            .SetSecretReveal(screenSecret)
        End With

    End Sub

#End Region

#Region " Global, Area, and Cave Property Selection "

    ''' <summary>
    ''' ClearFocus deselects the map screen before the grid switches to the ROM-wide settings.
    ''' </summary>
    Private Sub GlobalOptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GlobalOptionsToolStripMenuItem.Click
        worldEditor.ClearFocus()
        PropertyGrid1.SelectedObject = GlobalDataEditor
        lblScreen.Text = "Global Data"
    End Sub


    ''' <summary>
    ''' LoadArea disables this menu for cave areas, so the area given here is never a cave area. The
    ''' index is shown in hex.
    ''' </summary>
    Private Sub AreaOptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditAreaOptions.Click
        worldEditor.ClearFocus()
        AreaDataEditor.Area = worldEditor.AreaData
        PropertyGrid1.SelectedObject = AreaDataEditor
        lblScreen.Text = "Area " & AreaDataEditor.Area.Index.ToString("X") & " Data"
    End Sub

    ''' <summary>
    ''' Starts at cave 0 and shows the cave selector. Setting the selector's index raises its
    ''' handler only if the index changes, which is why the grid is pointed at the cave editor here
    ''' as well. The next RefreshScreenData hides the selector again.
    ''' </summary>
    Private Sub mnuEditCaves_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditCaves.Click
        CaveEditor.CaveIndex = 0
        CaveEditor.Area = worldEditor.AreaData
        worldEditor.ClearFocus()
        PropertyGrid1.SelectedObject = CaveEditor
        PropertyGrid1.Refresh()
        cboCaves.Visible = True
        cboCaves.SelectedIndex = 0
    End Sub

#End Region

#Region "Custom CHR Bank Options Code"

    ''' <summary>
    ''' A change to either bank turns on custom CHR mode, using the values of both banks.
    ''' </summary>
    Private Sub nudChrA_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudChrA.ValueChanged
        SetCustomChrMode()
    End Sub

    Private Sub nudChrB_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudChrB.ValueChanged
        SetCustomChrMode()
    End Sub

#End Region

    ''' <summary>
    ''' Refreshes the property grid so it shows the position that was dragged. The next three
    ''' handlers do the same for other draggable markers.
    ''' </summary>
    Private Sub worldEditor_CaveExitDragged(ByVal sender As Object, ByVal e As System.EventArgs) Handles worldEditor.CaveExitDragged
        RefreshScreenData()
    End Sub

    Private Sub worldEditor_SecretLocationDragged(ByVal sender As Object, ByVal e As System.EventArgs) Handles worldEditor.SecretLocationDragged
        RefreshScreenData()
    End Sub

    Private Sub worldEditor_BoulderCaveDragged(ByVal sender As Object, ByVal e As System.EventArgs) Handles worldEditor.BoulderCaveDragged
        RefreshScreenData()
    End Sub

    Private Sub worldEditor_GraveCaveDragged(ByVal sender As Object, ByVal e As System.EventArgs) Handles worldEditor.GraveCaveDragged
        RefreshScreenData()
    End Sub

    ''' <summary>
    ''' Shows or hides secret markers on every screen of the map.
    ''' </summary>
    Private Sub mnuAllSecrets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAllSecrets.Click
        worldEditor.ShowAllSecrets = mnuAllSecrets.Checked
    End Sub

    Private Sub cboCaves_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCaves.SelectedIndexChanged
        CaveEditor.CaveIndex = cboCaves.SelectedIndex
        PropertyGrid1.SelectedObject = CaveEditor
        PropertyGrid1.Refresh()
    End Sub

    ''' <summary>
    ''' This one menu item switches three map overlays together.
    ''' </summary>
    Private Sub mnuBoulderGraveSecrets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBoulderGraveSecrets.Click
        worldEditor.ShowBoulderCaves = mnuBoulderGraveSecrets.Checked
        worldEditor.ShowGraveCaves = mnuBoulderGraveSecrets.Checked
        worldEditor.ShowArmosSecrets = mnuBoulderGraveSecrets.Checked
    End Sub

    ''' <summary>
    ''' Function keys are handled only if the base class did not use them. F5 selects the tile
    ''' picker page, and F6 to F9 select pages 1 to 4 if they exist. The key is consumed either way:
    ''' with two arrangers there are three pages, so F8 selects nothing but still returns True.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim res As Boolean = MyBase.ProcessCmdKey(msg, keyData)
        If res = False Then
            If keyData = Keys.F5 Then
                TilePanel.SelectedIndex = 0
                Return True
            ElseIf keyData = Keys.F6 Then
                If TilePanel.TabPages.Count > 1 Then TilePanel.SelectedIndex = 1
                Return True
            ElseIf keyData = Keys.F7 Then
                If TilePanel.TabPages.Count > 2 Then TilePanel.SelectedIndex = 2
                Return True
            ElseIf keyData = Keys.F8 Then
                If TilePanel.TabPages.Count > 3 Then TilePanel.SelectedIndex = 3
                Return True
            ElseIf keyData = Keys.F9 Then
                If TilePanel.TabPages.Count > 4 Then TilePanel.SelectedIndex = 4
                Return True
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' A block picked on the map becomes the arranger's block. Its palette is copied to the
    ''' arrangers and the palette control.
    ''' </summary>
    Private Sub worldEditor_TsaGrabbed(ByVal sender As Object, ByVal e As System.EventArgs) Handles worldEditor.TsaGrabbed
        GrabbedTsa = worldEditor.TsaClipboard
        Arrangers.SelectedBlock = GrabbedTsa
        GrabbedPalette = worldEditor.SelectedPalette
        Arrangers.SelectedPalette = GrabbedPalette
        PaletteControl1.SelectedIndex = GrabbedPalette
        UpdateTilePickerPatterns()
    End Sub

    ''' <summary>
    ''' A tile picked on the map is copied to the tile picker, and its palette goes to the arrangers
    ''' and the palette control.
    ''' </summary>
    Private Sub worldEditor_TileGrabbed(ByVal sender As Object, ByVal e As System.EventArgs) Handles worldEditor.TileGrabbed
        GrabbedTile = worldEditor.SelectedTile
        TilePicker1.SelectedTile = GrabbedTile
        GrabbedPalette = worldEditor.SelectedPalette
        Arrangers.SelectedPalette = GrabbedPalette
        PaletteControl1.SelectedIndex = GrabbedPalette
        UpdateTilePickerPatterns()
    End Sub

    ''' <summary>
    ''' A tile chosen in the tile picker becomes the world editor's drawing tile.
    ''' </summary>
    Private Sub TilePicker1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TilePicker1.SelectionChanged
        GrabbedTile = TilePicker1.SelectedTile
        worldEditor.SelectedTile = GrabbedTile
    End Sub

    ''' <summary>
    ''' A sub-palette chosen in the palette control is copied to the map and the arrangers. The tile
    ''' picker is redrawn in that sub-palette.
    ''' </summary>
    Private Sub PaletteControl1_PalettePicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles PaletteControl1.PalettePicked
        GrabbedPalette = PaletteControl1.SelectedIndex
        worldEditor.SelectedPalette = GrabbedPalette
        Arrangers.SelectedPalette = GrabbedPalette
        UpdateTilePickerPatterns()
    End Sub

    ''' <summary>
    ''' The reverse of the map's block grab: a block picked in an arranger becomes the map's
    ''' clipboard block.
    ''' </summary>
    Private Sub Arrangers_BlockGrabbed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Arrangers.TsaGrabbed
        GrabbedTsa = Arrangers.SelectedBlock
        worldEditor.TsaClipboard = GrabbedTsa
        GrabbedPalette = Arrangers.SelectedPalette
        worldEditor.SelectedPalette = GrabbedPalette
        PaletteControl1.SelectedIndex = GrabbedPalette
        UpdateTilePickerPatterns()
    End Sub

    Private Sub mnuAlignBlocks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlignBlocks.CheckedChanged
        worldEditor.AlignBlocksToGrid = mnuAlignBlocks.Checked
    End Sub

    ''' <summary>
    ''' Tile-array screens are filled with the grabbed tile, and block-array screens with the block
    ''' picker's block and palette. The selected screen is assumed to have screen data.
    ''' </summary>
    Private Sub mnuClearWithTile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearWithTile.Click
        Dim scview As ZeldaScreenView = worldEditor.SelectedScreen
        If scview Is Nothing Then Return

        If scview.ScreenData.ScreenType = ScreenLayoutType.TileArray Then
            scview.ClearScreen(GrabbedTile, GrabbedPalette)
        Else
            scview.ClearScreen(tsaPicker.SelectedTsa, tsaPicker.SelectedPal)
        End If

    End Sub

    ''' <summary>
    ''' Same as the command above, except that tile-array screens are filled with the grabbed block
    ''' instead of a single tile.
    ''' </summary>
    Private Sub mnuClearWithBlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearWithBlock.Click
        Dim scview As ZeldaScreenView = worldEditor.SelectedScreen
        If scview Is Nothing Then Return

        If scview.ScreenData.ScreenType = ScreenLayoutType.TileArray Then
            scview.ClearScreen(GrabbedTsa, GrabbedPalette)
        Else
            scview.ClearScreen(tsaPicker.SelectedTsa, tsaPicker.SelectedPal)
        End If
    End Sub

    Private Sub btnAutoCHR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoCHR.Click
        DisableCustomChrMode()
    End Sub

    Private Sub mnuNewArranger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewArranger.Click
        Arrangers.AddNewArranger()
    End Sub

    ''' <summary>
    ''' Titles the new tab and gives it the current patterns and palette. Only arrangers sited
    ''' outside custom CHR mode are moved to the tile picker's position.
    ''' </summary>
    Private Sub Arrangers_ArrangerSited(ByVal sender As Object, ByVal e As ArrangerSitedEventArgs) Handles Arrangers.ArrangerSited
        Dim index As Integer = Arrangers.IndexOf(e.TileArranger)
        SetArrangerTitle(index)
        Dim palette As CompositePalette = GetActivePalette()
        If _UseCustomCHR Then
            e.TileArranger.SetPatterns(worldEditor.GetCustomChr, palette)
        Else
            e.TileArranger.SetPatterns(GetActivePatterns, palette)
            e.TileArranger.Location = New Point(TilePicker1.Left, TilePicker1.Top)
        End If
    End Sub

    ''' <summary>
    ''' Tab page 0 is the tile picker, so arranger n is on page n+1. Arranger 0 is titled "[F6] #0",
    ''' while arranger 4 has no hotkey and is titled "#4".
    ''' </summary>
    Private Sub SetArrangerTitle(ByVal index As Integer)
        Dim tPage As TabPage = TilePanel.TabPages(index + 1)
        If index < ArrangerKeys.Length Then
            tPage.Text = "[" & ArrangerKeys(index) & "] " & "#" & index.ToString
        Else
            tPage.Text = "#" & index.ToString
        End If
    End Sub

    ''' <summary>
    ''' Retitles every arranger tab so numbers and hotkeys shift down after one is removed.
    ''' </summary>
    Private Sub RetitleTabPages()
        For i As Integer = 0 To Arrangers.ArrangerCount - 1
            SetArrangerTitle(i)
        Next
    End Sub

    Private Sub Arrangers_ArrangerUnsiting(ByVal sender As Object, ByVal e As ArrangerSitedEventArgs) Handles Arrangers.ArrangerUnsiting
    End Sub

    Private Sub Arrangers_ArrangerUnsited(ByVal sender As Object, ByVal e As ArrangerSitedEventArgs) Handles Arrangers.ArrangerUnsited
        RetitleTabPages()

    End Sub

    ''' <summary>
    ''' Returns the selected screen's background palette, or the shared fallback palette when there
    ''' is none.
    ''' </summary>
    Private Function GetActivePalette() As CompositePalette
        If worldEditor.SelectedScreen Is Nothing OrElse worldEditor.SelectedScreen.ScreenData Is Nothing Then
            Return DummyPalette
        Else
            Return worldEditor.SelectedScreen.ScreenData.GetBgPalette
        End If
    End Function

    ''' <summary>
    ''' Priority order: the blank strip when no screen is selected, then the custom CHR bitmap, then
    ''' the screen's own patterns.
    ''' </summary>
    Private Function GetActivePatterns() As Drawing.Bitmap
        If worldEditor.SelectedScreen Is Nothing OrElse worldEditor.SelectedScreen.ScreenData Is Nothing Then
            Return DummyPatterns
        ElseIf UseCustomCHR Then
            Return worldEditor.GetCustomChr
        Else
            Return worldEditor.SelectedScreen.ScreenData.GetPatterns
        End If
    End Function

    ''' <summary>
    ''' Page 0 is the tile picker and cannot be removed. Arranger n is on page n+1, so the selected
    ''' page minus one is passed. The True argument goes with the warning that the arranger's file
    ''' is deleted.
    ''' </summary>
    Private Sub mnuRemoveArranger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveArranger.Click
        If TilePanel.SelectedIndex < 1 Then Return
        If MessageBox.Show("The associated arranger file will be deleted.", "OH NOES", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Cancel Then
            Return
        End If
        Arrangers.RemoveArranger(TilePanel.SelectedIndex - 1, True)
    End Sub

    ''' <summary>
    ''' The three Armos menu items act as a radio group: each sets the world editor's mode and
    ''' checks only itself.
    ''' </summary>
    Private Sub NeverToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuArmosNever.Click
        worldEditor.ArmosEditMode = ArmosEditModes.Normal
        mnuArmosNever.Checked = True
        mnuArmosSecret.Checked = False
        mnuArmosItem.Checked = False
    End Sub

    Private Sub mnuArmosSecret_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuArmosSecret.Click
        worldEditor.ArmosEditMode = ArmosEditModes.RedRectForSecret102
        mnuArmosNever.Checked = False
        mnuArmosSecret.Checked = True
        mnuArmosItem.Checked = False
    End Sub

    Private Sub mnuArmosItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuArmosItem.Click
        worldEditor.ArmosEditMode = ArmosEditModes.RedRectForArmosItemFF
        mnuArmosNever.Checked = False
        mnuArmosSecret.Checked = False
        mnuArmosItem.Checked = True
    End Sub

    ''' <summary>
    ''' Toggles the map. Program raises MapVisibleChanged, and OnMapVisibleChanged updates this
    ''' button's checked state.
    ''' </summary>
    Private Sub btnShowmap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowmap.Click
        Program.ShowMap = Not Program.ShowMap
    End Sub

    ''' <summary>
    ''' The toolstrip is enabled only while this form is the active window.
    ''' </summary>
    Private Sub Form1_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ToolStrip1.Enabled = False
    End Sub

    Private Sub Form1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ToolStrip1.Enabled = True
    End Sub

    ''' <summary>
    ''' Edit and move are mutually exclusive, and edit mode is on whenever either button is checked.
    ''' For example, clicking edit while move is checked clears move, so MoveRevealMode becomes
    ''' False and EditRevealMode becomes True.
    ''' </summary>
    Private Sub btnEditReveal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditReveal.Click
        If btnEditReveal.Checked Then btnMoveReveals.Checked = False
        worldEditor.MoveRevealMode = btnMoveReveals.Checked
        worldEditor.EditRevealMode = btnEditReveal.Checked Or btnMoveReveals.Checked
    End Sub

    ''' <summary>
    ''' Mirror of the edit handler: checking move clears edit, and edit mode stays on while either
    ''' button is checked.
    ''' </summary>
    Private Sub btnMoveReveals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveReveals.Click
        If btnMoveReveals.Checked Then btnEditReveal.Checked = False
        worldEditor.MoveRevealMode = btnMoveReveals.Checked
        worldEditor.EditRevealMode = btnEditReveal.Checked Or btnMoveReveals.Checked
    End Sub

    Private Sub btnLegend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLegend.Click
        Program.ShowLegend()
    End Sub
End Class
