' Shows a map in a scrollable window, drawing it piece by piece as a MapGenerator renders screens.
' The form sizes a MapWnd control to the full map divided by the chosen scale. The control's paint
' handler either asks the generator to draw the exposed area or, right after a screen is rendered,
' copies that screen's image into place. ScreenRendered sets a shared flag, forces a synchronous
' repaint of just that screen's rectangle, then clears the flag, which lets the paint handler tell
' the two cases apart.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class frmMap

    'the generator class that can draw the map
    Private WithEvents MapGen As New MapGenerator
    ''' <summary>
    ''' Painted by MapView_Paint through WithEvents, and created in the constructor before
    ''' SetMapScale first uses it.
    ''' </summary>
    Private WithEvents MapView As MapWnd

    'speaks for itself
    Private CurrentScale As MapScale = MapScale.FullSize
    Private CurrentQuality As InterpolationMode = InterpolationMode.NearestNeighbor

#Region "Construction"
    Public Sub New()
        MyBase.New()

        'enable double buffering on this window
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.Opaque Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)

        InitializeComponent()

        ' Must exist before SetMapScale below, which resizes and invalidates it.
        MapView = New MapWnd
        ScrollPanel.Controls.Add(MapView) 'scroll panel displays map-drawing control
        MapGen.Rom = Program.Rom
        MapGen.Area = Program.MainForm.LoadedArea

        'start drawing
        SetMapScale(CurrentScale, CurrentQuality)
    End Sub
#End Region

#Region "Drawing"
    Public Sub SetMapScale(ByVal scale As MapScale, ByVal qual As InterpolationMode)
        'change map size/quality, set up control, redraw map
        CurrentScale = scale
        CurrentQuality = qual

        ' Drops pending work for the old scale before the view is resized. The area is read again
        ' so that a refresh picks up whatever area the main form now has loaded.
        MapGen.ClearQueue()
        MapGen.Area = Program.MainForm.LoadedArea
        ' The full map is 4096 by 2816 pixels. For example, a scale value of 4 gives a 1024 by 704
        ' control for the scroll panel to scroll.
        MapView.Size = New Size(4096 \ scale, 2816 \ scale)
        MapView.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        'The MapView control specifically does the painting
    End Sub

    ''' <summary>
    ''' True only during the forced Update in ScreenRendered, so only that synchronous paint copies
    ''' the rendered image.
    ''' </summary>
    Dim _screenReady As Boolean
    Private Sub MapView_Paint(ByVal s As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MapView.Paint
        'This is the real drawing
        Dim sizer As Integer = CurrentScale
        ' Converts the clip from view pixels back to full-size map pixels. With scale 4, a clip at
        ' (10,20) sized 100x50 becomes (40,80) sized 400x200.
        Dim section As New Rectangle(e.ClipRectangle.X * sizer, e.ClipRectangle.Y * sizer, e.ClipRectangle.Width * sizer, e.ClipRectangle.Height * sizer)

        If _screenReady Then
            'screen is invalidated and repainted as its rendered

            'first grab the rendered screen location, and convert it to a zoom-independant rectangle
            Dim screenpos As New Rectangle(MapGen.RenderedScreen.X * MapGenerator.ScreenWidth, MapGen.RenderedScreen.Y * MapGenerator.ScreenHeight, MapGenerator.ScreenWidth, MapGenerator.ScreenHeight)
            ' The screen index times the screen size gives its full-size position, and integer
            ' division by the scale places it in view pixels.
            Dim drawpos As New Rectangle(screenpos.X \ sizer, screenpos.Y \ sizer, MapGenerator.ScreenWidth \ sizer, MapGenerator.ScreenHeight \ sizer)
            ' The whole rendered image is the source, one screen in size.
            Dim source As New Rectangle(0, 0, MapGenerator.ScreenWidth, MapGenerator.ScreenHeight)

            'save state
            Dim drawmode As InterpolationMode = e.Graphics.InterpolationMode
            Dim offsetmode As PixelOffsetMode = e.Graphics.PixelOffsetMode

            'set state to user specified
            e.Graphics.InterpolationMode = CurrentQuality
            ' Half offset samples pixel centres while scaling. The previous modes are restored
            ' afterwards so later drawing on this Graphics is unaffected.
            e.Graphics.PixelOffsetMode = PixelOffsetMode.Half

            'draw
            e.Graphics.DrawImage(MapGen.RenderedImage, drawpos, source, GraphicsUnit.Pixel)

            'restore state
            e.Graphics.InterpolationMode = drawmode
            e.Graphics.PixelOffsetMode = offsetmode
        Else
            'no screen, try to draw some tiles
            MapGen.DrawMapSection(section, CurrentScale)
            ' The control is opaque and paints no background, so the exposed area is cleared to
            ' the control colour.
            e.Graphics.FillRectangle(SystemBrushes.Control, e.ClipRectangle)
        End If
    End Sub

    Private Sub ScreenRendered(ByVal s As Object, ByVal e As System.EventArgs) Handles MapGen.ScreenRendered
        'a new screen was rendered, invalidate only that area and cause a repaint
        _screenReady = True
        Dim sizer As Integer = CurrentScale

        Dim screenpos As New Rectangle(MapGen.RenderedScreen.X * MapGenerator.ScreenWidth, MapGen.RenderedScreen.Y * MapGenerator.ScreenHeight, MapGenerator.ScreenWidth, MapGenerator.ScreenHeight)
        Dim drawpos As New Rectangle(screenpos.X \ sizer, screenpos.Y \ sizer, MapGenerator.ScreenWidth \ sizer, MapGenerator.ScreenHeight \ sizer)

        ' Invalidating only drawpos keeps the repaint to one screen.
        MapView.Invalidate(drawpos)
        ' Paints now, while _screenReady is still True, rather than later after the flag is reset.
        MapView.Update() 'force update to insure "ready" state happens before screen advances 
        _screenReady = False
    End Sub
#End Region

    'these just call SetMapScale, nothing special
#Region "Buttons"
    ''' <summary>
    ''' Each button restarts drawing with one setting changed and the other kept.
    ''' </summary>
    Private Sub btnSize1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSize1.Click
        SetMapScale(MapScale.Half, CurrentQuality)
    End Sub

    Private Sub btnSize2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSize2.Click
        SetMapScale(MapScale.Quarter, CurrentQuality)
    End Sub

    Private Sub btnSize3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSize3.Click
        SetMapScale(MapScale.Eighth, CurrentQuality)
    End Sub

    Private Sub btnSize4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSize4.Click
        SetMapScale(MapScale.Sixteenth, CurrentQuality)
    End Sub

    Private Sub btnFull_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFull.Click
        SetMapScale(MapScale.FullSize, CurrentQuality)
    End Sub

    Private Sub btnNN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNN.Click
        SetMapScale(CurrentScale, InterpolationMode.NearestNeighbor)
    End Sub

    Private Sub btnBilin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBilin.Click
        SetMapScale(CurrentScale, InterpolationMode.HighQualityBilinear)
    End Sub

    Private Sub btnBicub_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBicub.Click
        SetMapScale(CurrentScale, InterpolationMode.HighQualityBicubic)
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        SetMapScale(CurrentScale, CurrentQuality)
    End Sub
#End Region

    'turn off toolstrip when not active
    Private Sub frmMap_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' The toolbar is disabled while the form is inactive and enabled again in Activated.
        ToolStrip1.Enabled = False
    End Sub

    Private Sub frmMap_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ToolStrip1.Enabled = True
    End Sub
End Class

''' <summary>
''' An opaque, double-buffered control with no painting of its own; frmMap draws it through its
''' Paint event.
''' </summary>
Friend Class MapWnd
    Inherits System.Windows.Forms.Control
    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.Opaque Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub
End Class
