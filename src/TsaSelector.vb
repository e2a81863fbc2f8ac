Option Strict On
''' <summary>
''' Shows all 256 blocks from Program.TSAs on a 16x16 grid, each block 2x2 tiles, all drawn with one
''' palette. The selected block is outlined on top.
''' </summary>
Public Class TsaSelector
    Inherits Romulus.Nes.ScreenControl
    Implements ITsaSelector
#Region " Public declarations "
    Public Enum TsaDisplay
        Fourth
        Second
        All
    End Enum

    Private _currentPal As Byte = 0

#End Region

#Region " Private declarations "
    Private _Rom As Infedit.ZeldaRom

    Private _TsaDisplayMode As TsaSelector.TsaDisplay

    'The index of the Tile entry whose Tile should be the TSA expanded to show
    ' the 4 changeable patterns.
    Private _selectedTsa As Byte

#End Region

    Public Sub New()
        ' Opaque means the control paints its whole area itself, so no background is erased first.
        ' FixedWidth and FixedHeight keep the 256x256 grid's size when the form scales.
        Me.SetStyle(ControlStyles.Opaque Or ControlStyles.FixedWidth Or ControlStyles.FixedHeight, True)
    End Sub

    Protected Overrides Sub BeforeRender()
        MyBase.BeforeRender()
    End Sub

#Region " Public properties "
    Public Property SelectedPal() As Byte Implements ITsaSelector.SelectedPal
        Get
            Return _currentPal
        End Get
        Set(ByVal value As Byte)
            ' Only palettes 0-3 exist. Masking keeps the low two bits, so 5 becomes 1.
            _currentPal = CByte(value And 3)
            Me.RenderScreen()
        End Set
    End Property

    Public Property Rom() As Infedit.ZeldaRom
        Get
            Return _Rom
        End Get
        Set(ByVal value As Infedit.ZeldaRom)
            _Rom = value
        End Set
    End Property

    Public Property TsaDisplayMode() As TsaSelector.TsaDisplay
        Get
            Return _TsaDisplayMode
        End Get
        Set(ByVal value As TsaSelector.TsaDisplay)
            _TsaDisplayMode = value
            Me.RenderScreen()
        End Set
    End Property

    Public Property SelectedTsa() As Byte Implements ITsaSelector.SelectedTsa
        Get
            Return _selectedTsa
        End Get
        Set(ByVal value As Byte)
            _selectedTsa = value
            Me.RenderScreen()
        End Set
    End Property

    Public Property Palette() As Romulus.Nes.CompositePalette
        Get
            Return _Palette
        End Get
        Set(ByVal value As Romulus.Nes.CompositePalette)
            'The palette CANNOT be empty.
            If Not value.IsEmpty Then
                _Palette = value
            End If
            ' An empty value is ignored and the previous palette is kept, but the control is still
            ' invalidated.
            Me.Invalidate()
        End Set
    End Property
#End Region

    Private _Palette As Romulus.Nes.CompositePalette = Romulus.Nes.CompositePalette.CreateNewPalette()

    Protected Overrides Sub LoadBgPalette(ByVal result As Romulus.ReturnEventArgs(Of Romulus.Nes.CompositePalette))
        MyBase.LoadBgPalette(result)
        ' This overwrites whatever the base put in result, so this control's palette is always the
        ' one used.
        result.ReturnValue = _Palette
    End Sub

    Protected Overrides Sub ConstructNametable()
        MyBase.ConstructNametable()

        'Clear the entire nametable to a solid color.
        For clearX As Integer = 0 To 31
            For clearY As Integer = 0 To 31
                ' The grid is cleared first so the cells of blocks skipped in Second or Fourth
                ' mode show tile 36 instead of stale tiles.
                NameTable.SetTile(clearX, clearY, 36)
            Next
        Next

        'x and y are used for the selected Tile but
        'TsaX and TsaY are used for all of the Tiles
        Dim x As Integer
        Dim y As Integer

        Dim tempTsa As TSA

        'skip = how many rows of text to draw.
        Dim skip As Integer = 1
        ' Second draws every other block and Fourth every fourth. Positions stay fixed, so skipped
        ' blocks leave gaps.
        If Me.TsaDisplayMode = TsaDisplay.Second Then skip = 2
        If Me.TsaDisplayMode = TsaDisplay.Fourth Then skip = 4

        'Where to start displaying the Tsas.
        Dim tsaStart As Integer = 0

        ' Tiles go column by column: tile1 top-left, tile2 below it, tile3 top-right, tile4 below
        ' that.
        For i As Integer = tsaStart To 255 Step skip
            Dim tsaX As Integer
            Dim tsaY As Integer

            'Namely assign values to TsaX and TsaY based on i.
            tsaX = (i Mod 16) * 2
            tsaY = (i \ 16) * 2

            'Get the Tsa to draw.
            tempTsa = Program.TSAs.GetTsa(i)

            'Draw the Tsa
            NameTable(tsaX, tsaY) = New Romulus.Nes.TileEntry(tempTsa.tile1, _currentPal)
            NameTable(tsaX, tsaY + 1) = New Romulus.Nes.TileEntry(tempTsa.tile2, _currentPal)
            NameTable(tsaX + 1, tsaY) = New Romulus.Nes.TileEntry(tempTsa.tile3, _currentPal)
            NameTable(tsaX + 1, tsaY + 1) = New Romulus.Nes.TileEntry(tempTsa.tile4, _currentPal)
        Next

        'Get the selected Tsa
        tempTsa = Program.TSAs.GetTsa(_selectedTsa)

        'Calculate the x and y for the selected Tsa
        x = (_selectedTsa Mod 16) * 2
        ' The selected block is drawn again after the loop so it still shows when the display mode
        ' skipped it.
        y = (_selectedTsa \ 16) * 2

        'Draw the selected Tsa in the nametable builder.
        NameTable(x, y) = New Romulus.Nes.TileEntry(tempTsa.tile1, _currentPal)
        NameTable(x, y + 1) = New Romulus.Nes.TileEntry(tempTsa.tile2, _currentPal)
        NameTable(x + 1, y) = New Romulus.Nes.TileEntry(tempTsa.tile3, _currentPal)
        NameTable(x + 1, y + 1) = New Romulus.Nes.TileEntry(tempTsa.tile4, _currentPal)


    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim origin As Integer = Me.SelectedTsa
        ' Here each block takes 16x16 pixels, so index 37 is outlined at (80, 32).
        Dim x As Integer = origin Mod 16
        Dim y As Integer = origin \ 16

        'Draw the black,white, and black again to give a nice highlight.
        Dim bounds As New Rectangle(x * 16, y * 16, 16, 16)
        e.Graphics.DrawRectangle(Pens.Black, bounds)

        ' Each inflate shrinks the box by one pixel per side, nesting black, white and black
        ' outlines.
        bounds.Inflate(-1, -1)
        e.Graphics.DrawRectangle(Pens.White, bounds)

        bounds.Inflate(-1, -1)
        e.Graphics.DrawRectangle(Pens.Black, bounds)

    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        ' A left click selects a block. A right click cycles the palette 0, 1, 2, 3 and back to 0.
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Dim x As Integer = e.X \ 16
            Dim y As Integer = e.Y \ 16

            ' This is the inverse of the layout: a click at (40, 20) picks block 2 + 1 * 16 = 18.
            Dim tsaIndex As Integer = x + y * 16

            ' CByte throws OverflowException above 255, so clicks must fall within the 256x256
            ' grid.
            Me.SelectedTsa = CByte(tsaIndex)
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            'Set the selected palette if they right-click it.
            SelectedPal = CByte((SelectedPal + 1) Mod 4)
        End If
    End Sub


End Class
