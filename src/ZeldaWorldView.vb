' A map viewport that lays out screens sixteen per row, each cell 256 by 176 pixels, and creates a
' ZeldaScreenView for every cell it loads. For each screen it supplies a pattern image from one of
' three sources: a user-chosen pair of CHR banks, the ROM's CHR usage data, or the screen's own
' data. Display toggles redraw the whole view when set, while tool state such as the selected
' tile, palette, TSA clipboard and reveal modes is only stored here for editing tools to read.
' Public Raise methods let outside tool code fire the grab and drag events.
Imports Romulus
Imports Romulus.Nes

Public Class ZeldaWorldView
    Inherits ScreenViewport

    Public Event TsaGrabbed As EventHandler
    ''' <summary>
    ''' Public so that tool code outside the class can raise the event; the same pattern holds for
    ''' each Raise method below.
    ''' </summary>
    Public Sub RaiseTsaGrabbed()
        RaiseEvent TsaGrabbed(Me, EventArgs.Empty)
    End Sub

    Public Event TileGrabbed As EventHandler
    Public Sub RaiseTileGrabbed()
        RaiseEvent TileGrabbed(Me, EventArgs.Empty)
    End Sub

    Public Event FocusedScreenChanged As EventHandler
    Public Sub RaiseScreenFocusChanged()
        RaiseEvent FocusedScreenChanged(Me, EventArgs.Empty)
    End Sub

    Public Event CaveExitDragged As EventHandler
    Public Sub RaiseCaveExitDragged()
        RaiseEvent CaveExitDragged(Me, EventArgs.Empty)
    End Sub

    Public Event SecretLocationDragged As EventHandler
    Public Sub RaiseSecretLocationDragged()
        RaiseEvent SecretLocationDragged(Me, EventArgs.Empty)
    End Sub

    Public Event BoulderCaveDragged As EventHandler
    Public Sub RaiseBoulderCaveDragged()
        RaiseEvent BoulderCaveDragged(Me, EventArgs.Empty)
    End Sub

    Public Event GraveCaveDragged As EventHandler
    Public Sub RaiseGraveCaveDragged()
        RaiseEvent GraveCaveDragged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Taking focus on any click lets keyboard input reach this viewport after the user clicks a
    ''' screen.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        Me.Focus()
    End Sub

    Private _ShowAllSecrets As Boolean
    Public Property ShowAllSecrets() As Boolean
        Get
            Return Me._ShowAllSecrets
        End Get
        Set(ByVal value As Boolean)
            Me._ShowAllSecrets = value
            Me.RedrawAll()
        End Set
    End Property

    Private _ShowBoulderCaves As Boolean = True
    Public Property ShowBoulderCaves() As Boolean
        Get
            Return Me._ShowBoulderCaves
        End Get
        Set(ByVal value As Boolean)
            Me._ShowBoulderCaves = value
            Me.RedrawAll()
        End Set
    End Property

    Private _ShowGraveCaves As Boolean = True
    Public Property ShowGraveCaves() As Boolean
        Get
            Return Me._ShowGraveCaves
        End Get
        Set(ByVal value As Boolean)
            Me._ShowGraveCaves = value
            Me.RedrawAll()
        End Set
    End Property

    Private _ShowArmosSecrets As Boolean = True
    Public Property ShowArmosSecrets() As Boolean
        Get
            Return Me._ShowArmosSecrets
        End Get
        Set(ByVal value As Boolean)
            Me._ShowArmosSecrets = value
            Me.RedrawAll()
        End Set
    End Property

    Private _ArmosEditMode As ArmosEditModes
    Public Property ArmosEditMode() As ArmosEditModes
        Get
            Return Me._ArmosEditMode
        End Get
        Set(ByVal value As ArmosEditModes)
            Me._ArmosEditMode = value
            Me.RedrawAll()
        End Set
    End Property

    ''' <summary>
    ''' Unlike the display toggles, changing this flag does not trigger a redraw.
    ''' </summary>
    Private _AlignBlocksToGrid As Boolean
    Public Property AlignBlocksToGrid() As Boolean
        Get
            Return Me._AlignBlocksToGrid
        End Get
        Set(ByVal value As Boolean)
            Me._AlignBlocksToGrid = value
        End Set
    End Property

    Private _TsaClipboard As TSA
    Public Property TsaClipboard() As TSA
        Get
            Return Me._TsaClipboard
        End Get
        Set(ByVal value As TSA)
            _TsaClipboard = value
        End Set
    End Property

    Private _SelectedPalette As Integer
    Public Property SelectedPalette() As Integer
        Get
            Return _SelectedPalette
        End Get
        Set(ByVal value As Integer)
            ' Keeps the palette in the range 0 to 3 even for negative input; for example 6 becomes
            ' 2, and -5 Mod 4 gives -1, which becomes 1.
            _SelectedPalette = Math.Abs(value Mod 4)
        End Set
    End Property

    Private _SelectedTile As Byte
    Public Property SelectedTile() As Byte
        Get
            Return _SelectedTile
        End Get
        Set(ByVal value As Byte)
            _SelectedTile = value
        End Set
    End Property

    Private customPatterns As New Romulus.Nes.PatternTable(True)
    Private customPatternsDisplay As New Romulus.Nes.PatternTable(False)
    Private customPatternsLoaded As Boolean
    Private _UsingCustomChr As Boolean
    Private _CustomChrBank1 As Integer = 0
    Private _CustomChrBank2 As Integer = 0
    Public ReadOnly Property UsingCustomChr() As Boolean
        Get
            Return _UsingCustomChr
        End Get
    End Property
    ''' <summary>
    ''' Only records the banks and clears the loaded flag, so the actual loading happens on the next
    ''' GetScreenPatterns call while a ROM is set.
    ''' </summary>
    Public Sub UseCustomChr(ByVal bank1 As Integer, ByVal bank2 As Integer)
        Me._CustomChrBank1 = bank1
        Me._CustomChrBank2 = bank2
        Me._UsingCustomChr = True
        Me.customPatternsLoaded = False

        Me.RedrawAll()
    End Sub
    ''' <summary>
    ''' Leaves the banks and the loaded tables as they are; a later UseCustomChr call reloads them
    ''' anyway.
    ''' </summary>
    Public Sub DisableCustomChr()
        Me._UsingCustomChr = False
        Me.RedrawAll()
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CustomChrBank1() As Integer
        Get
            Return Me._CustomChrBank1
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CustomChrBank2() As Integer
        Get
            Return Me._CustomChrBank2
        End Get
    End Property

    Private _EditRevealMode As Boolean
    Public Property EditRevealMode() As Boolean
        Get
            Return _EditRevealMode
        End Get
        Set(ByVal value As Boolean)
            If _EditRevealMode = value Then Return
            _EditRevealMode = value
            Me.RedrawAll()
        End Set
    End Property

    Private _MoveRevealMode As Boolean
    Public Property MoveRevealMode() As Boolean
        Get
            Return _MoveRevealMode
        End Get
        Set(ByVal value As Boolean)
            If _MoveRevealMode = value Then Return
            _MoveRevealMode = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False only when nothing is focused and no view is loaded; otherwise it focuses the
    ''' first loaded view the enumeration yields.
    ''' </summary>
    Public Function SelectAnyScreen() As Boolean
        If Me.FocusedScreenView Is Nothing Then
            For Each view As ScreenView In Me.Screens.AllLoadedViews
                Me.SetFocus(view)
                Return True
            Next
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Every screen shares the custom table while custom CHR is on. If no ROM is set, the table is
    ''' returned without being loaded.
    ''' </summary>
    Public Function GetScreenPatterns(ByVal screen As ZeldaScreenView) As Bitmap
        If Me._UsingCustomChr Then
            If Me.customPatternsLoaded = False And Me.Rom IsNot Nothing Then
                LoadCustomChr()
            End If
            Return Me.customPatterns.PatternImage
        End If
        ' Areas 0 and 1 each use two banks of 128 screens; for example, area 1 screen 130 gives
        ' lbank 1*2+1 = 3 and index 130 Mod 128 = 2.
        If screen.ScreenData.Area.Index < 2 And Me.Rom IsNot Nothing Then
            Dim lbank As Integer = screen.ScreenData.Area.Index * 2 + screen.ScreenData.Index \ 128
            Return CType(Me.Rom, ZeldaRom).ChrUsage.GetChrImage(lbank, screen.ScreenData.Index Mod 128)
        Else
            Return screen.ScreenData.GetPatterns()
        End If
    End Function
    ''' <summary>
    ''' Needs Rom to be set. Each bank starts 1024 bytes per bank number past ChrOffset, with the
    ''' first bank filling tiles from 0 and the second from 128. Both tables get identical data and
    ''' differ only in the flag they were constructed with.
    ''' </summary>
    Public Sub LoadCustomChr()
        Me.customPatterns.BeginWrite()
        Me.customPatterns.LoadTiles(Me.Rom, Me.Rom.ChrOffset + 1024 * Me._CustomChrBank1, 0, 128)
        Me.customPatterns.LoadTiles(Me.Rom, Me.Rom.ChrOffset + 1024 * Me._CustomChrBank2, 128, 128)
        Me.customPatterns.EndWrite()

        Me.customPatternsDisplay.BeginWrite()
        Me.customPatternsDisplay.LoadTiles(Me.Rom, Me.Rom.ChrOffset + 1024 * Me._CustomChrBank1, 0, 128)
        Me.customPatternsDisplay.LoadTiles(Me.Rom, Me.Rom.ChrOffset + 1024 * Me._CustomChrBank2, 128, 128)
        Me.customPatternsDisplay.EndWrite()

        Me.customPatternsLoaded = True
    End Sub
    Public Function GetCustomChr() As Bitmap
        Return Me.customPatterns.PatternImage
    End Function
    Public Function GetCustomChrDisplay() As Bitmap
        Return Me.customPatternsDisplay.PatternImage
    End Function

    ''' <summary>
    ''' The pixel size of one screen cell in the viewport grid.
    ''' </summary>
    Protected Overrides ReadOnly Property CustomCellSize() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(256, 176)
        End Get
    End Property
    Public ReadOnly Property SelectedScreen() As ZeldaScreenView
        Get
            ' The cast holds for views made by CreateNewScreenView; it throws if the focused view
            ' is of another type.
            Return CType(Me.FocusedScreenView, ZeldaScreenView)
        End Get
    End Property

    ''' <summary>
    ''' Limits the grid to columns 0 to 15. Without area data it allows 8 rows, which is 128 cells.
    ''' With area data, the index X+Y*16 must fall below the screen count; with 130 screens, row 8
    ''' column 1 (index 129) loads, but column 2 (index 130) does not.
    ''' </summary>
    Public Overrides Function ShouldLoadScreen(ByVal cellLocation As CellIndex) As Boolean
        If cellLocation.X < 0 Or cellLocation.X > 15 Or cellLocation.Y < 0 Then Return False
        If Me.AreaData Is Nothing Then Return cellLocation.Y < 8
        If cellLocation.X + cellLocation.Y * 16 >= Me.AreaData.Screens.Count Then Return False
        Return True
    End Function
    Public Overrides Function CreateNewScreenView() As ScreenView
        Return New ZeldaScreenView()
    End Function

    ''' <summary>
    ''' Setting this does not redraw or reload cells.
    ''' </summary>
    Private _AreaData As AreaData
    Public Property AreaData() As AreaData
        Get
            Return Me._AreaData
        End Get
        Set(ByVal value As AreaData)
            Me._AreaData = value
        End Set
    End Property

    ''' <summary>
    ''' A do-nothing default, so TsaSelector is not Nothing before a real selector is assigned; its
    ''' getters return 0 and its setters discard the value.
    ''' </summary>
    Private Class DummyTsaSelector
        Implements ITsaSelector
        Public Property SelectedTsa() As Byte Implements ITsaSelector.SelectedTsa
            Get
            End Get
            Set(ByVal value As Byte)
            End Set
        End Property
        Public Property SelectedPal() As Byte Implements ITsaSelector.SelectedPal
            Get
            End Get
            Set(ByVal value As Byte)
            End Set
        End Property
    End Class

    Private _tsaSelector As ITsaSelector = New DummyTsaSelector()
    ''' <summary>
    ''' Hidden from the property grid, and ShouldSerializeTsaSelector returning False keeps the
    ''' designer from writing it to generated code.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property TsaSelector() As ITsaSelector
        Get
            Return Me._tsaSelector
        End Get
        Set(ByVal value As ITsaSelector)
            Me._tsaSelector = value
        End Set
    End Property

    Private Function ShouldSerializeTsaSelector() As Boolean
        Return False
    End Function
End Class

''' <summary>
''' The current TSA and palette selection that a selector exposes to this viewport.
''' </summary>
Public Interface ITsaSelector
    Property SelectedTsa() As Byte
    Property SelectedPal() As Byte
End Interface
