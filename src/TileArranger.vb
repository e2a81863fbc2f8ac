' An editor surface for a 32x32 nametable held in a NameTableRenderer, shown as a 256x256 image in
' which each 16-pixel square covers a 2x2 group of entries. A left click writes SelectedBlock's
' four tiles and SelectedPalette into the group under the cursor. A right click copies that group
' back into those two properties and raises TsaGrabbed. SetPatterns has to run before the first
' click or RenderAndInvalidate, since it supplies the palette they apply. ExportLayout and
' ImportLayout move the whole table as a tile byte and a palette byte per entry.
Option Strict On
Imports System.Drawing

Public Class TileArranger
    Inherits Control

#Region " Private fields "
    Private patterns As Bitmap
    Private palette As Romulus.Nes.CompositePalette
    Private renderer As New Romulus.Nes.NameTableRenderer

#End Region

#Region " Public properties "
    ''' <summary>
    ''' This is used to store which TSA is currently selected.
    ''' </summary>
    ''' <remarks></remarks>
    Private _SelectedBlock As TSA

    Public Property SelectedBlock() As TSA
        Get
            Return Me._SelectedBlock
        End Get
        Set(ByVal value As TSA)
            Me._SelectedBlock = value
        End Set
    End Property

    Private _SelectedPalette As Integer

#End Region

#Region " Events "
    Public Event TsaGrabbed As System.EventHandler
#End Region

    Public Property SelectedPalette() As Integer
        Get
            Return Me._SelectedPalette
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values are pulled to the nearest end, so 7 becomes 3 and -2 becomes 0.
            Me._SelectedPalette = Clamp(Value, 0, 3)
        End Set
    End Property

#Region " Method overrides "
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        'Determine which block to draw.
        Dim x As Integer = Clamp(e.X \ 16, 0, 15) * 2
        Dim y As Integer = Clamp(e.Y \ 16, 0, 15) * 2


        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Only Alt held alone counts; with Alt+Shift or Alt+Ctrl the tiles are still written.
            Dim doSkipPattern As Boolean = (Control.ModifierKeys = Windows.Forms.Keys.Alt)

            'Draw the tile on the map.
            If Not doSkipPattern Then
                ' tile1 goes top-left, tile2 below it, tile3 to the right and tile4 diagonal, the
                ' same order the right-click grab reads them back in.
                renderer.NameTable.SetTile(x, y, Me._SelectedBlock.tile1)
                renderer.NameTable.SetTile(x, y + 1, Me._SelectedBlock.tile2)
                renderer.NameTable.SetTile(x + 1, y, Me._SelectedBlock.tile3)
                renderer.NameTable.SetTile(x + 1, y + 1, Me._SelectedBlock.tile4)
            End If


            'Draw the color
            renderer.NameTable.SetPalette(x, y, _SelectedPalette)
            renderer.NameTable.SetPalette(x, y + 1, _SelectedPalette)
            renderer.NameTable.SetPalette(x + 1, y, _SelectedPalette)
            renderer.NameTable.SetPalette(x + 1, y + 1, _SelectedPalette)
            RenderAndInvalidate()

        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then 'If they clicked with the right mouse button, we wish to grab the hovered tile.
            'Just set the selected to the current tile.
            Dim grabbed As New TSA

            grabbed.tile1 = CByte(renderer.NameTable.GetTile(x, y))
            grabbed.tile2 = CByte(renderer.NameTable.GetTile(x, y + 1))
            grabbed.tile3 = CByte(renderer.NameTable.GetTile(x + 1, y))
            grabbed.tile4 = CByte(renderer.NameTable.GetTile(x + 1, y + 1))

            SelectedBlock = grabbed
            ' Only the top-left entry's palette is read; the setter then clamps it to 0-3.
            SelectedPalette = renderer.NameTable.GetPalette(x, y)

            'Grabbed the TSA.
            RaiseEvent TsaGrabbed(Me, EventArgs.Empty)
        End If

    End Sub

#End Region

#Region " Non-overriding methods "
    ''' <summary>
    ''' Stores the palette reference for later renders and hands the pattern bitmap to the renderer
    ''' before the first render.
    ''' </summary>
    Public Sub SetPatterns(ByVal renderPatterns As Bitmap, ByVal pal As Romulus.Nes.CompositePalette)
        patterns = renderPatterns
        palette = pal
        renderer.BgPatterns = renderPatterns

        RenderAndInvalidate()
        ' Opaque stops the background from being erased before OnPaint draws the rendered image
        ' over it.
        Me.SetStyle(ControlStyles.Opaque, True)

        Me.BackColor = Color.Black
    End Sub

    ''' <summary>
    ''' The palette is applied to the output after Render, so the colors match the freshly drawn
    ''' tiles; every edit path that changes the table calls this to refresh the view.
    ''' </summary>
    Public Sub RenderAndInvalidate()
        renderer.Render()
        palette.ApplyToBitmap(renderer.OutputBitmap, 0)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim destBounds As New Rectangle(0, 0, 256, 256)
        ' Copies the top-left 256x256 of the renderer's output at 1:1, with the same rectangle
        ' used as source and destination.
        e.Graphics.DrawImage(renderer.OutputBitmap, destBounds, destBounds, GraphicsUnit.Pixel)
    End Sub

    ''' <summary>
    ''' Writes rows top to bottom and, within each row, left to right, as a tile byte then a palette
    ''' byte; 32 x 32 entries x 2 bytes gives 2048 bytes, and entry (1, 0) lands at offsets 2 and 3.
    ''' </summary>
    Public Sub ExportLayout(ByVal s As System.IO.Stream)
        For j As Integer = 0 To 31
            For i As Integer = 0 To 31
                s.WriteByte(CByte(renderer.NameTable(i, j).Tile))
                s.WriteByte(CByte(renderer.NameTable(i, j).Palette))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads in the same order ExportLayout writes. The table changes but is not re-rendered here,
    ''' so callers need RenderAndInvalidate afterwards to see it.
    ''' </summary>
    Public Sub ImportLayout(ByVal s As System.IO.Stream)
        For j As Integer = 0 To 31
            For i As Integer = 0 To 31
                Dim b As Integer = s.ReadByte()
                ' ReadByte returns -1 at the end of the stream; a short stream leaves every later
                ' entry unchanged, and an odd length sets one tile without its palette.
                If b < 0 Then
                    'Did not read. Return
                    Return
                End If
                renderer.NameTable.SetTile(i, j, b)

                b = s.ReadByte()
                If b < 0 Then
                    'Did not read. Return
                    Return
                End If
                renderer.NameTable.SetPalette(i, j, b)
            Next
        Next

    End Sub

#End Region

#Region " Private utility methods "

    ''' <summary>
    ''' Both bounds are inclusive: Clamp(17, 0, 15) gives 15 and Clamp(5, 0, 15) gives 5.
    ''' </summary>
    Private Shared Function Clamp(ByVal value As Integer, ByVal min As Integer, ByVal max As Integer) As Integer
        If value < min Then
            Return min
        ElseIf value > max Then
            Return max
        End If

        Return value
    End Function

#End Region

End Class
