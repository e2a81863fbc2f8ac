Option Strict On
Imports System.Drawing

''' <summary>
''' Shows four 4-colour palettes. Clicking one selects it and raises PalettePicked.
''' </summary>
Public Class PaletteControl
    Inherits Control

#Region " Private constants "
    'Padding around the edge of the control in which pixels will be drawn.
    Private Const CellSize As Integer = 16
    Private Const GroupSize As Integer = 64
    Private Const GroupPadding As Integer = 16
    Private Const OutlineSpacing As Integer = 4
    ''' <summary>
    ''' The groups sit in a 2x2 layout at (8,8), (88,8), (8,32) and (88,32). Each is four 16-pixel
    ''' cells, 64 pixels wide.
    ''' </summary>
    Private Const GroupMargin As Integer = 8

    ''' <summary>
    ''' Contains the locations of the four groups.
    ''' </summary>
    ''' <remarks></remarks>
    Shared GroupLocations() As Point = New Point() {New Point(GroupMargin, GroupMargin), New Point(GroupMargin + (GroupSize + GroupPadding), GroupMargin), _
                                                         New Point(GroupMargin, GroupMargin + (CellSize + GroupMargin)), _
                                                         New Point(GroupMargin + (GroupSize + GroupPadding), GroupMargin + (CellSize + GroupMargin))}

#End Region

#Region " Events "
    Public Event PalettePicked As EventHandler
#End Region

#Region " Public Property "
    Public Property PaletteData() As Romulus.Nes.CompositePalette
        Get
            Return _PaletteData
        End Get
        Set(ByVal Value As Romulus.Nes.CompositePalette)
            'Cannot set the palette if it is empty.
            If Not Value.IsEmpty Then
                _PaletteData = Value
            End If

            ' An empty value is ignored and the previous palette is kept.
            Me.Invalidate()
        End Set
    End Property
    Private _PaletteData As Romulus.Nes.CompositePalette = Romulus.Nes.CompositePalette.CreateNewPalette()

#End Region

    'Initialize the palette pallete and such.
    Public Sub New()
        MyBase.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

    End Sub

    ''' <summary>
    ''' Record which palette number was selected when clicked. (0-3)
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        'If the user clicks in the margins between palletes do nothing.
        For n As Integer = 0 To GroupLocations.Length - 1
            Dim r As New Rectangle(GroupLocations(n).X, GroupLocations(n).Y, GroupSize, CellSize)

            ' The groups do not overlap, so at most one matches. Clicks in the gaps change
            ' nothing.
            If r.Contains(e.Location) Then
                ' This sets the field directly, bypassing the SelectedIndex setter. n is always
                ' 0-3 here.
                _SelectedIndex = n
                Me.Invalidate()

                'Raise the event.
                RaiseEvent PalettePicked(Me, EventArgs.Empty)

            End If

        Next

    End Sub


    Public Property SelectedIndex() As Integer
        Get
            Return _SelectedIndex
        End Get
        Set(ByVal value As Integer)
            ' Mod keeps the sign, so Abs folds negatives: 6 gives 2 and -5 gives 1.
            Me._SelectedIndex = Math.Abs(value Mod 4)
            Me.Invalidate()
        End Set
    End Property
    Private _SelectedIndex As Integer


    ''' <summary>
    ''' Draw the four selectable colors and the currently selected color.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        'Draw the four palette groups.
        For i As Integer = 0 To 3
            'Get the origin for this group.
            Dim corner As Point = GroupLocations(i)

            For j As Integer = 0 To 3
                'Get the color and draw it.

                Dim dotColor As Color
                Dim palColorIndex As Integer

                'Where j = offset of this color relative to the start of the group. 
                palColorIndex = Me._PaletteData(i * 4 + j)

                ' Group i, colour j is entry i * 4 + j, so group 2 colour 3 is entry 11. That
                ' entry's value indexes the NES colour table.
                dotColor = Romulus.Nes.NesPalette.NesColors(palColorIndex)

                Using dotBrush As New SolidBrush(dotColor)
                    ' The fill is one pixel larger because DrawRectangle covers width + 1 pixels.
                    ' Adjacent cells overlap on the shared outline.
                    Dim cellBounds As New Rectangle(corner.X + j * CellSize, corner.Y, CellSize + 1, CellSize + 1)
                    Dim outline As New Rectangle(corner.X + j * CellSize, corner.Y, CellSize, CellSize)

                    e.Graphics.FillRectangle(dotBrush, cellBounds)
                    e.Graphics.DrawRectangle(Pens.Black, outline)
                End Using
            Next
        Next


        'Draw the selection rectangle.
        Dim selCorner As Point = GroupLocations(_SelectedIndex)
        ' 72x24 is the 64x16 group plus an OutlineSpacing of 4 on each side.
        Dim selectionBounds As New Rectangle(selCorner.X - OutlineSpacing, selCorner.Y - OutlineSpacing, 72, 24)

        e.Graphics.DrawRectangle(Pens.White, selectionBounds)

    End Sub

End Class
