Option Strict On
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Shows one 16x16-tile pattern table, 128x128 pixels, at double size and tracks the selected tile.
''' </summary>
Public Class TilePicker
    Inherits Control

#Region " Private fields "
    Private patterns As Bitmap
    Private gPatterns As Graphics

    'Holds the location of the selected tile, allowing the tile doesn't exceed
    ' bounds. (Excluding -1 for transparent tiles.)
    Private _selection As Point

    'Holds the width and height of each tile.
    Private Const tileSize As Integer = 16

#End Region

#Region " Public event "
    Public Event SelectionChanged As EventHandler

#End Region

    Public Sub New()
        'Construct the tables.
        patterns = New Bitmap(128, 128, Imaging.PixelFormat.Format32bppRgb)
        gPatterns = Graphics.FromImage(patterns)

        ' Selectable lets the picker take focus. Opaque skips erasing the background, since
        ' OnPaint covers the 256x256 area, whose size FixedWidth and FixedHeight keep when the form
        ' scales.
        MyBase.SetStyle(ControlStyles.Selectable Or ControlStyles.Opaque Or ControlStyles.FixedWidth Or ControlStyles.FixedHeight, True)
    End Sub

    ''' <summary>
    ''' Sets the pattern table to be displayed and stores the palette using-- without modifying it--
    ''' to use when displaying the patterns.
    ''' </summary>
    ''' <param name="patternDisplay">The 128x128, not pallette'd bitmap to be drawn.</param>
    ''' <param name="pal">The palette to apply to it.</param>
    ''' <remarks>The bitmap is expected to be formatted as follows:
    ''' 16 tiles wide
    ''' 8 tiles tall (128 tiles)
    ''' or
    ''' 1 pattern table.
    ''' </remarks>
    Public Sub SetPatternTable(ByVal patternDisplay As Bitmap, _
                                  ByVal pal As Romulus.Nes.SinglePalette)
        pal.ApplyToBitmap(patternDisplay, 0)

        'Copy the new data to the local bitmap.
        Dim pBounds As New Rectangle(0, 0, patterns.Width, patterns.Height)
        ' The pixels are copied into the picker's own bitmap, so later changes to patternDisplay
        ' only show after another call.
        gPatterns.DrawImage(patternDisplay, pBounds, pBounds, GraphicsUnit.Pixel)


        Me.Invalidate()
    End Sub

    Public Property SelectedTile() As Byte
        Get
            ' Index = X + Y * 16 in on-screen tile units, so 37 maps to X 5, Y 2 and back.
            Return CByte(_selection.X + _selection.Y * tileSize)
        End Get
        Set(ByVal Value As Byte)
            _selection.X = Value Mod tileSize
            _selection.Y = Value \ tileSize
            Me.Invalidate()
        End Set
    End Property

#Region " Event overrides "
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        'Draw the texture she has loaded.
        Dim dControlBounds As Rectangle

        'Get the originals so we can be courteous and put them back.
        Dim originalInterpolation As InterpolationMode = e.Graphics.InterpolationMode
        Dim originalPixelOffsetMode As PixelOffsetMode = e.Graphics.PixelOffsetMode

        'Set the new ones so we don't get crappy graphics.
        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        ' Nearest neighbour with a half-pixel offset keeps each source pixel a sharp 2x2 square
        ' without shifting the edges.
        e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half

        Dim sTextureBounds As New Rectangle(0, 0, 128, 128)
        dControlBounds = New Rectangle(0, 0, 256, 256)

        e.Graphics.DrawImage(patterns, dControlBounds, sTextureBounds, GraphicsUnit.Pixel)

        'Set them back.
        e.Graphics.InterpolationMode = originalInterpolation
        ' Both modes are restored before the outlines are drawn, so later painting on this
        ' Graphics sees the original settings.
        e.Graphics.PixelOffsetMode = originalPixelOffsetMode


        'Draw the selection rectangle.
        Dim selectionRectangle As New Rectangle(_selection.X * tileSize - 1, _selection.Y * tileSize - 1, 19, 19)
        Dim selectionOutlineRectangle As New Rectangle(_selection.X * tileSize, _selection.Y * tileSize, 17, 17)
        Dim selectionInnerOutlineRectangle As New Rectangle(_selection.X * tileSize + 1, _selection.Y * tileSize + 1, 15, 15)

        e.Graphics.DrawRectangle(Pens.Black, selectionRectangle)
        e.Graphics.DrawRectangle(SystemPens.Highlight, selectionOutlineRectangle)
        e.Graphics.DrawRectangle(Pens.Black, selectionInnerOutlineRectangle)

    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        ' Inverse of the layout: a click at (40, 20) picks tile 2 + 1 * 16 = 18.
        Me.SelectedTile = CByte(e.X \ tileSize + (e.Y \ tileSize) * tileSize)
        RaiseEvent SelectionChanged(Me, EventArgs.Empty)
    End Sub

    'Invalidate whenever the selection changes as a result of getting the focus.
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)

        Me.Invalidate()
    End Sub

    Public Overrides Function GetPreferredSize(ByVal proposedSize As System.Drawing.Size) As System.Drawing.Size
        ' Always 256x256, twice the pattern table, whatever size is proposed.
        Return New Size(256, 256)
    End Function
#End Region

End Class
