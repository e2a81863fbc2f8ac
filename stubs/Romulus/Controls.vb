' Stand-in for the Romulus library (not in the repository, served by no registry): controls that
' show NES name tables, with only the members Infedit calls.
Namespace Nes

    ''' <summary>
    ''' Shows one 32x32 name table. RenderScreen asks BeforeRender, ConstructNametable and
    ''' LoadBgPalette in turn, then draws with the palette the last one returns.
    ''' </summary>
    Public Class ScreenControl
        Inherits Control

        Private ReadOnly _Renderer As New NameTableRenderer
        Private _Patterns As Bitmap

        ''' <summary>The linear pattern image; setting it shows the new tiles.</summary>
        Public Property Patterns() As Bitmap
            Get
                Return _Patterns
            End Get
            Set(ByVal value As Bitmap)
                _Patterns = value
                RenderScreen()
            End Set
        End Property

        Public Property SpritePatterns As Bitmap

        Public ReadOnly Property NameTable() As SmallNameTable
            Get
                Return _Renderer.NameTable
            End Get
        End Property

        Public Sub RenderScreen()
            BeforeRender()
            ConstructNametable()
            _Renderer.BgPatterns = _Patterns
            _Renderer.Render()
            Dim result As New ReturnEventArgs(Of CompositePalette)
            LoadBgPalette(result)
            If Not result.ReturnValue.IsEmpty Then result.ReturnValue.ApplyToBitmap(_Renderer.OutputBitmap, 0)
            Invalidate()
        End Sub

        Protected Overridable Sub BeforeRender()
        End Sub

        Protected Overridable Sub ConstructNametable()
        End Sub

        Protected Overridable Sub LoadBgPalette(ByVal result As ReturnEventArgs(Of CompositePalette))
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.DrawImage(_Renderer.OutputBitmap, New Rectangle(0, 0, 256, 256), New Rectangle(0, 0, 256, 256), GraphicsUnit.Pixel)
            MyBase.OnPaint(e)
        End Sub
    End Class

    Public Structure CellIndex
        Private ReadOnly _X As Integer
        Private ReadOnly _Y As Integer

        Public Sub New(ByVal x As Integer, ByVal y As Integer)
            _X = x
            _Y = y
        End Sub

        Public ReadOnly Property X() As Integer
            Get
                Return _X
            End Get
        End Property

        Public ReadOnly Property Y() As Integer
            Get
                Return _Y
            End Get
        End Property
    End Structure

    ''' <summary>The views a viewport has loaded, in row order.</summary>
    Public Class ScreenViewCollection
        Private ReadOnly _Views As New List(Of ScreenView)

        Public ReadOnly Property AllLoadedViews() As IEnumerable(Of ScreenView)
            Get
                Return _Views
            End Get
        End Property

        Friend ReadOnly Property List() As List(Of ScreenView)
            Get
                Return _Views
            End Get
        End Property

        Friend Function Find(ByVal cell As CellIndex) As ScreenView
            For Each view As ScreenView In _Views
                If view.GridLocation.Equals(cell) Then Return view
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' One cell of a ScreenViewport: renders its name table and takes the mouse input of its cell.
    ''' </summary>
    Public Class ScreenView
        Private ReadOnly _Renderer As New NameTableRenderer
        Private _Host As ScreenViewport
        Private _GridLocation As CellIndex

        Friend Sub Attach(ByVal host As ScreenViewport, ByVal cell As CellIndex)
            _Host = host
            _GridLocation = cell
        End Sub

        Public ReadOnly Property Host() As ScreenViewport
            Get
                Return _Host
            End Get
        End Property

        Public ReadOnly Property GridLocation() As CellIndex
            Get
                Return _GridLocation
            End Get
        End Property

        ''' <summary>The cell in world coordinates.</summary>
        Public ReadOnly Property WorldBounds() As Rectangle
            Get
                Dim size As Size = _Host.CellSize
                Return New Rectangle(_GridLocation.X * size.Width, _GridLocation.Y * size.Height, size.Width, size.Height)
            End Get
        End Property

        ''' <summary>The cell in the coordinates of the host control, scrolling included.</summary>
        Public ReadOnly Property ScreenBounds() As Rectangle
            Get
                Dim bounds As Rectangle = WorldBounds
                bounds.Offset(_Host.AutoScrollPosition)
                Return bounds
            End Get
        End Property

        Public ReadOnly Property HasFocus() As Boolean
            Get
                Return _Host IsNot Nothing AndAlso _Host.FocusedScreenView Is Me
            End Get
        End Property

        Public Property Patterns As Bitmap

        Public ReadOnly Property NameTable() As SmallNameTable
            Get
                Return _Renderer.NameTable
            End Get
        End Property

        Public Function GetScreenImage() As Bitmap
            Return _Renderer.OutputBitmap
        End Function

        Public Sub RenderScreen()
            OnBeforeRender()
            OnConstructNametable()
            OnConstructSpriteList(_Renderer)
            _Renderer.BgPatterns = Patterns
            _Renderer.Render()
            Dim palette As New ReturnEventArgs(Of CompositePalette)
            OnLoadBgPalette(palette)
            If Not palette.ReturnValue.IsEmpty Then ApplyBgPalette(palette.ReturnValue, 0)
            Dim sprites As New ReturnEventArgs(Of CompositePalette)
            OnLoadSpritePalette(sprites)
            If Not sprites.ReturnValue.IsEmpty Then sprites.ReturnValue.ApplyToBitmap(_Renderer.OutputBitmap, 16)
        End Sub

        Public Sub Redraw()
            RenderScreen()
            Invalidate()
        End Sub

        Public Sub Invalidate()
            _Host.InvalidateWorld(WorldBounds)
        End Sub

        Protected Overridable Sub OnBeforeRender()
        End Sub

        Protected Overridable Sub OnConstructNametable()
        End Sub

        Protected Overridable Sub OnConstructSpriteList(ByVal nametable As NameTableRenderer)
        End Sub

        Protected Overridable Sub OnLoadBgPalette(ByVal result As ReturnEventArgs(Of CompositePalette))
        End Sub

        ''' <summary>Writes the 16 background colours from entry paletteIndex * 16 on.</summary>
        Protected Overridable Sub ApplyBgPalette(ByVal palette As CompositePalette, ByVal paletteIndex As Integer)
            palette.ApplyToBitmap(_Renderer.OutputBitmap, paletteIndex * 16)
        End Sub

        Protected Overridable Sub OnLoadSpritePalette(ByVal result As ReturnEventArgs(Of CompositePalette))
        End Sub

        Protected Overridable Sub OnGetFocus()
        End Sub

        Protected Overridable Sub OnLoseFocus()
        End Sub

        Protected Overridable Sub OnMouseDown(ByVal e As MouseEventArgs, ByVal screenX As Integer, ByVal screenY As Integer)
        End Sub

        Protected Overridable Sub OnMouseMove(ByVal e As MouseEventArgs, ByVal screenX As Integer, ByVal screenY As Integer)
        End Sub

        Protected Overridable Sub OnMouseUp(ByVal e As MouseEventArgs, ByVal screenX As Integer, ByVal screenY As Integer)
        End Sub

        ''' <summary>Draws the part of the screen image that the viewport's clip shows.</summary>
        Protected Overridable Sub OnPaint(ByVal g As Graphics, ByVal controlClipRect As Rectangle, ByVal clippedSourceRect As Rectangle)
            g.DrawImage(GetScreenImage(), controlClipRect, clippedSourceRect, GraphicsUnit.Pixel)
        End Sub

        Friend Sub RaiseGetFocus()
            OnGetFocus()
        End Sub

        Friend Sub RaiseLoseFocus()
            OnLoseFocus()
        End Sub

        Friend Sub RaiseMouse(ByVal kind As Integer, ByVal e As MouseEventArgs, ByVal screenX As Integer, ByVal screenY As Integer)
            Select Case kind
                Case 0 : OnMouseDown(e, screenX, screenY)
                Case 1 : OnMouseMove(e, screenX, screenY)
                Case Else : OnMouseUp(e, screenX, screenY)
            End Select
        End Sub

        Friend Sub RaisePaint(ByVal g As Graphics, ByVal controlClipRect As Rectangle, ByVal clippedSourceRect As Rectangle)
            OnPaint(g, controlClipRect, clippedSourceRect)
        End Sub
    End Class

    ''' <summary>
    ''' A scrolling grid of cells of CustomCellSize, with a ScreenView from CreateNewScreenView in
    ''' each cell for which ShouldLoadScreen is True.
    ''' </summary>
    Public MustInherit Class ScreenViewport
        Inherits ScrollableControl

        Private Const MaxCells As Integer = 64
        Private ReadOnly _Screens As New ScreenViewCollection
        Private _FocusedScreenView As ScreenView
        Private _MouseView As ScreenView
        Private _ViewportScrollBounds As Rectangle

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.Selectable, True)
        End Sub

        Public Property Rom As Rom
        Public Property ScrollKeys As Keys
        Public Property ScrollSpeed As Integer = 1

        ''' <summary>Shows scroll bars and lets the mouse wheel scroll.</summary>
        Public Property AllowUserScroll() As Boolean
            Get
                Return AutoScroll
            End Get
            Set(ByVal value As Boolean)
                AutoScroll = value
            End Set
        End Property

        ''' <summary>The world area the user may scroll over; empty means the loaded cells.</summary>
        Public Property ViewportScrollBounds() As Rectangle
            Get
                Return _ViewportScrollBounds
            End Get
            Set(ByVal value As Rectangle)
                _ViewportScrollBounds = value
                UpdateScrollSize()
            End Set
        End Property

        Protected Overridable ReadOnly Property CustomCellSize() As Size
            Get
                Return New Size(256, 256)
            End Get
        End Property

        Friend ReadOnly Property CellSize() As Size
            Get
                Return CustomCellSize
            End Get
        End Property

        Public ReadOnly Property Screens() As ScreenViewCollection
            Get
                Return _Screens
            End Get
        End Property

        Public ReadOnly Property FocusedScreenView() As ScreenView
            Get
                Return _FocusedScreenView
            End Get
        End Property

        Public MustOverride Function ShouldLoadScreen(ByVal cellLocation As CellIndex) As Boolean
        Public MustOverride Function CreateNewScreenView() As ScreenView

        ''' <summary>
        ''' Replaces every view with a fresh one in each cell that should load. Focus moves to the
        ''' new view in the focused cell, if that cell still loads.
        ''' </summary>
        Public Sub ReevaluateEmptyScreens()
            Dim focusedCell As CellIndex? = Nothing
            If _FocusedScreenView IsNot Nothing Then focusedCell = _FocusedScreenView.GridLocation
            _FocusedScreenView = Nothing
            _MouseView = Nothing
            _Screens.List.Clear()
            For y As Integer = 0 To MaxCells - 1
                For x As Integer = 0 To MaxCells - 1
                    Dim cell As New CellIndex(x, y)
                    If ShouldLoadScreen(cell) Then
                        Dim view As ScreenView = CreateNewScreenView()
                        view.Attach(Me, cell)
                        _Screens.List.Add(view)
                    End If
                Next
            Next
            UpdateScrollSize()
            If focusedCell.HasValue Then SetFocus(_Screens.Find(focusedCell.Value))
            Invalidate()
        End Sub

        Private Sub UpdateScrollSize()
            Dim world As Rectangle = _ViewportScrollBounds
            If world.IsEmpty Then
                For Each view As ScreenView In _Screens.List
                    world = Rectangle.Union(world, view.WorldBounds)
                Next
            End If
            AutoScrollMinSize = New Size(world.Right, world.Bottom)
        End Sub

        Public Sub RedrawAll()
            For Each view As ScreenView In _Screens.List
                view.RenderScreen()
            Next
            Invalidate()
        End Sub

        Public Sub Redraw(ByVal cell As CellIndex)
            Dim view As ScreenView = _Screens.Find(cell)
            If view IsNot Nothing Then view.Redraw()
        End Sub

        Public Sub SetFocus(ByVal view As ScreenView)
            If view Is _FocusedScreenView Then Return
            Dim previous As ScreenView = _FocusedScreenView
            _FocusedScreenView = view
            If previous IsNot Nothing Then previous.RaiseLoseFocus()
            If view IsNot Nothing Then view.RaiseGetFocus()
        End Sub

        Public Sub ClearFocus()
            SetFocus(Nothing)
        End Sub

        ''' <summary>Repaints a rectangle given in world coordinates.</summary>
        Public Sub InvalidateWorld(ByVal rect As Rectangle)
            rect.Offset(AutoScrollPosition)
            Invalidate(rect)
        End Sub

        Private Function ViewAt(ByVal location As Point) As ScreenView
            Dim worldX As Integer = location.X - AutoScrollPosition.X
            Dim worldY As Integer = location.Y - AutoScrollPosition.Y
            If worldX < 0 OrElse worldY < 0 Then Return Nothing
            Return _Screens.Find(New CellIndex(worldX \ CellSize.Width, worldY \ CellSize.Height))
        End Function

        Private Sub SendMouse(ByVal view As ScreenView, ByVal kind As Integer, ByVal e As MouseEventArgs)
            Dim bounds As Rectangle = view.ScreenBounds
            view.RaiseMouse(kind, e, e.X - bounds.X, e.Y - bounds.Y)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim view As ScreenView = ViewAt(e.Location)
            If view Is Nothing Then Return
            SetFocus(view)
            _MouseView = view
            SendMouse(view, 0, e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If _MouseView IsNot Nothing Then SendMouse(_MouseView, 1, e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim view As ScreenView = _MouseView
            _MouseView = Nothing
            If view IsNot Nothing Then SendMouse(view, 2, e)
        End Sub

        ''' <summary>The wheel scrolls down and up, or sideways while ScrollKeys are held.</summary>
        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            If Not AllowUserScroll Then Return
            Dim amount As Integer = -e.Delta * ScrollSpeed \ 2
            Dim position As New Point(-AutoScrollPosition.X, -AutoScrollPosition.Y)
            If ScrollKeys <> Keys.None AndAlso (ModifierKeys And ScrollKeys) = ScrollKeys Then
                position.X += amount
            Else
                position.Y += amount
            End If
            AutoScrollPosition = position
            Invalidate()
        End Sub

        Protected Overrides Sub OnScroll(ByVal se As ScrollEventArgs)
            MyBase.OnScroll(se)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Using background As New SolidBrush(BackColor)
                e.Graphics.FillRectangle(background, e.ClipRectangle)
            End Using
            For Each view As ScreenView In _Screens.List
                Dim bounds As Rectangle = view.ScreenBounds
                Dim clip As Rectangle = Rectangle.Intersect(bounds, e.ClipRectangle)
                If clip.Width > 0 AndAlso clip.Height > 0 Then
                    view.RaisePaint(e.Graphics, clip, New Rectangle(clip.X - bounds.X, clip.Y - bounds.Y, clip.Width, clip.Height))
                End If
            Next
            MyBase.OnPaint(e)
        End Sub
    End Class
End Namespace
