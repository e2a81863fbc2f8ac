' Renders the screens of an area map into bitmaps in the background, one screen per step, driven
' by the WinForms Application.Idle event. Each draw request becomes a task item. A pixel region
' queues one item per screen cell, and a whole-map request queues a single item that walks all 256
' screen indices. The first queued item becomes ProcessingItem and later ones wait in TaskList.
' Each step asks the current item for work, and the item returns itself to keep going or Nothing
' when done. After each step the rendered scale, screen location and renderer output are exposed
' and ScreenRendered is raised, so listeners can take the image before the next step renders.
Imports Romulus.Nes

Public Class MapGenerator
    ''' <summary>
    ''' Number of screens in an area map, a 16 by 16 grid; the whole-map task stops after this many
    ''' indices.
    ''' </summary>
    Const MapSize As Integer = 256
    Public Const ScreenWidth As Integer = 256
    ''' <summary>
    ''' Pixel size of one screen, used to turn a map pixel region into screen cells.
    ''' </summary>
    Public Const ScreenHeight As Integer = 176

    Private TaskList As New List(Of TaskItem)
    ''' <summary>
    ''' Holds the item being worked on. It is filled before TaskList is used, so nothing is pending
    ''' only when this is Nothing and TaskList is empty.
    ''' </summary>
    Private ProcessingItem As TaskItem
    ''' <summary>
    ''' Keeps the idle handler from being added twice, which would make it run twice per idle event.
    ''' </summary>
    Private _RegisteredForIdle As Boolean = False
    Private _Renderer As New NameTableRenderer
    Private _Rom As ZeldaRom
    Private _Area As AreaData

    Public Property Rom() As ZeldaRom
        Get
            Return _Rom
        End Get
        Set(ByVal value As ZeldaRom)
            _Rom = value
        End Set
    End Property

    Public Property Area() As AreaData
        Get
            Return _Area
        End Get
        Set(ByVal value As AreaData)
            _Area = value
        End Set
    End Property

    Friend ReadOnly Property Renderer() As NameTableRenderer
        Get
            Return _Renderer
        End Get
    End Property

    Public Sub DrawMapSection(ByVal region As Rectangle, ByVal scale As MapScale)
        'Convert region to screen coordinates
        'Rectangle is end-exclusive, so subtract one pixel
        Dim xMin As Integer = region.X \ ScreenWidth
        ' Example: a region at X=300 with width 300 has Right=600, giving xMin=1 and
        ' xMax=599\256=2, so screen columns 1 and 2 are queued.
        Dim xMax As Integer = (region.Right - 1) \ ScreenWidth
        Dim yMin As Integer = region.Y \ ScreenHeight
        Dim yMax As Integer = (region.Bottom - 1) \ ScreenHeight
        'clip to map size
        If xMin < 0 Then xMin = 0
        ' Clipping to 0..15 keeps every queued cell inside the 16 by 16 grid, even for regions
        ' partly off the map.
        If xMin > 15 Then xMin = 15
        If yMin < 0 Then yMin = 0
        If yMin > 15 Then yMin = 15
        If xMax < 0 Then xMax = 0
        If xMax > 15 Then xMax = 15
        If yMax < 0 Then yMax = 0
        If yMax > 15 Then yMax = 15
        ' One ScreenTaskItem per cell is appended after anything already queued; pending work is
        ' not cleared here.
        For xscreen As Integer = xMin To xMax
            For yscreen As Integer = yMin To yMax
                Dim loc As New Point(xscreen, yscreen)
                Dim item As New ScreenTaskItem(Me, scale, LocationToIndex(loc), loc)
                QueueTask(item)
            Next
        Next
    End Sub

    Public Sub DrawWholeMap(ByVal scale As MapScale)
        ' Pending work is dropped first, so the whole-map pass replaces any earlier requests.
        ClearTasks()
        Dim item As New WholeMapTaskItem(Me, scale)
        QueueTask(item)
    End Sub

    Public Sub ClearQueue()
        ClearTasks()
        ' This also ends an idle loop that is running, because its loop condition then sees both
        ' the current item and the list empty.
        UnregisterIdleHandler()
    End Sub

    Private Sub ClearTasks()
        TaskList.Clear()
        ProcessingItem = Nothing
    End Sub

    Private Sub QueueTask(ByVal item As TaskItem)
        ' The first item runs directly from ProcessingItem; later items wait in TaskList in
        ' arrival order.
        If ProcessingItem Is Nothing Then
            ProcessingItem = item
        Else
            TaskList.Add(item)
        End If
        If Not _RegisteredForIdle Then
            AddHandler Application.Idle, AddressOf OnApplicationIdle
            _RegisteredForIdle = True
        End If
    End Sub

    Public Sub OnApplicationIdle(ByVal sender As Object, ByVal e As EventArgs)
        ' All pending steps run within one idle event. DoEvents lets the UI repaint and take input
        ' between screens, and tasks queued meanwhile are picked up by the same loop.
        Do While (Not ProcessingItem Is Nothing) Or (TaskList.Count > 0)
            ProcessOneItem()
            Application.DoEvents()
        Loop
        ' Once the work is done the handler is removed, so idle events do nothing until QueueTask
        ' registers it again.
        UnregisterIdleHandler()
    End Sub

    Public Sub ProcessOneItem()
        'Get an item to work on
        If ProcessingItem Is Nothing AndAlso TaskList.Count > 0 Then
            ' Takes the oldest waiting task.
            ProcessingItem = TaskList(0)
            TaskList.RemoveAt(0)
        End If
        If ProcessingItem Is Nothing Then
            'Still nothing?
            UnregisterIdleHandler()
        Else
            ' DoWork writes the scale and screen location it drew into the Rendered fields. It
            ' returns the item to continue with next, or Nothing to fall back to TaskList.
            ProcessingItem = ProcessingItem.DoWork(Me._RenderedScale, Me._RenderedScreen)
            ' Raised after every step so handlers can read RenderedScreen, RenderedScale and
            ' RenderedImage straight away.
            RaiseEvent ScreenRendered(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub UnregisterIdleHandler()
        If _RegisteredForIdle Then
            RemoveHandler Application.Idle, AddressOf OnApplicationIdle
            _RegisteredForIdle = False
        End If
    End Sub

    Private Function LocationToIndex(ByVal loc As Point) As Integer
        ' Row-major index in the 16-wide grid, e.g. (3, 2) gives 3 + 2*16 = 35.
        Return loc.X + loc.Y * 16
    End Function

    Public Event ScreenRendered As EventHandler

    Private _RenderedScreen As Point
    Public ReadOnly Property RenderedScreen() As Point
        Get
            Return _RenderedScreen
        End Get
    End Property

    Public ReadOnly Property RenderedImage() As Bitmap
        Get
            Return Me.Renderer.OutputBitmap
        End Get
    End Property

    Private _RenderedScale As MapScale
    Public ReadOnly Property RenderedScale() As MapScale
        Get
            Return _RenderedScale
        End Get
    End Property

    ''' <summary>
    ''' Base for queued work. DoWork prepares the shared name table and then defers to the subclass,
    ''' whose return value tells the generator which item to run next.
    ''' </summary>
    Private MustInherit Class TaskItem
        Private _map As MapGenerator
        Public Sub New(ByVal map As MapGenerator)
            _map = map
        End Sub

        Public ReadOnly Property Map() As MapGenerator
            Get
                Return _map
            End Get
        End Property

        Public Function DoWork(ByRef outScale As MapScale, ByRef outLocation As Point) As TaskItem
            ' Points the Construct methods at the renderer's current name table before any
            ' subclass work.
            NameTable = Map.Renderer.NameTable
            Return DoWork_Internal(outScale, outLocation)
        End Function

        Protected Sub ConstructNametable(ByVal location As System.Drawing.Point)
            'Only possible if we have a rom to pull data from
            If Map.Rom Is Nothing Then Return

            Dim index As Integer = Map.LocationToIndex(location)
            Dim screen As ScreenData = Map.Area.Screens(index)
            ' TSA-block screens and raw-tile screens are expanded differently; any other layout
            ' type leaves the table unchanged.
            If screen.ScreenType = ScreenLayoutType.TsaArray Then
                ConstructTsaScreen(screen)
            ElseIf screen.ScreenType = ScreenLayoutType.TileArray Then
                ConstructTileScreen(screen)
            End If
        End Sub

        Public Sub ConstructTileScreen(ByVal screen As ScreenData)
            'Screens are drawn in large 32x22 tiles
            For bigX As Integer = 0 To 31
                For bigY As Integer = 0 To 21
                    ' One attribute covers a 2 by 2 tile block, and only its low two bits are
                    ' kept; e.g. tile (5, 7) takes attribute cell (2, 3).
                    Dim attr As Byte = screen.GetTileAttribute(bigX >> 1, bigY >> 1) And 3
                    NameTable(bigX, bigY) = New TileEntry(screen.GetTile(bigX, bigY), attr)
                Next
            Next
        End Sub

        Public Sub ConstructTsaScreen(ByVal screen As ScreenData)
            'Convert TSA's and draw in 16x11 grid
            Dim smallX, smallY As Integer
            Dim bigX, bigY As Integer
            Dim tsaNum As Byte
            Dim attr As Byte
            Dim block As TSA

            For bigX = 0 To 15
                For bigY = 0 To 10
                    ' Each cell of the 16 by 11 block grid covers 2 by 2 tiles, so block (3, 4)
                    ' fills tiles 6..7 across and 8..9 down.
                    smallX = bigX * 2
                    smallY = bigY * 2
                    tsaNum = screen.GetTsa(bigX, bigY)
                    attr = screen.GetTileAttribute(bigX, bigY) And 3
                    ' The TSA number is looked up in the shared TSAs table loaded at startup.
                    block = TSAs.GetTsa(tsaNum)
                    ' tile1 and tile2 form the left column and tile3 and tile4 the right column of
                    ' the block, all sharing one attribute.
                    NameTable(smallX, smallY) = New TileEntry(block.tile1, attr)
                    NameTable(smallX + 1, smallY) = New TileEntry(block.tile3, attr)
                    NameTable(smallX, smallY + 1) = New TileEntry(block.tile2, attr)
                    NameTable(smallX + 1, smallY + 1) = New TileEntry(block.tile4, attr)
                Next
            Next

            'Blank filler
            For smallY = 22 To 31
                For smallX = 0 To 31
                    ' Rows 22 to 31 get tile 36 with attribute 0, so they hold no tiles from a
                    ' screen drawn earlier.
                    NameTable(smallX, smallY) = New TileEntry(36, 0)
                Next
            Next
        End Sub
        Private Function IsSingleTileTsa(ByVal tsaNum As Integer) As Boolean
            Return tsaNum >= 36 And tsaNum <= 39
        End Function


        Public MustOverride Function DoWork_Internal(ByRef outScale As MapScale, ByRef outLocation As Point) As TaskItem

        ''' <summary>
        ''' Set by DoWork at the start of each step.
        ''' </summary>
        Private NameTable As SmallNameTable
    End Class

    ''' <summary>
    ''' Draws one screen and finishes; WholeMapTaskItem also reuses it for each of its screens.
    ''' </summary>
    Private Class ScreenTaskItem
        Inherits TaskItem
        Private _scale As MapScale
        Private _screenIndex As Integer
        Private _Location As Point

        Public Sub New(ByVal map As MapGenerator, ByVal scale As MapScale, ByVal index As Integer, ByVal location As Point)
            MyBase.New(map)
            _scale = scale
            _screenIndex = index
            _Location = location
        End Sub

        Public Overrides Function DoWork_Internal(ByRef outScale As MapScale, ByRef outLocation As Point) As TaskItem
            outScale = _scale
            RenderScreen(outLocation)
            ' Returning Nothing ends this item, so ProcessOneItem moves on to the next task.
            Return Nothing
        End Function

        Private Sub RenderScreen(ByRef outLocation As Point)
            ' A cell past the area's last screen is left blank.
            If _screenIndex >= Map.Area.Screens.Count Then Return
            ' outLocation is set only once the index is known to be within the area's screens.
            outLocation = _Location
            ConstructNametable(outLocation)

            'Set up renderer
            If Map.Area.Index < 2 Then
                'Standard pattern set for world 1 and 2
                Dim pat As Integer = Map.Area.Index * 2 + (_screenIndex \ 128)
                Dim slot As Integer = _screenIndex Mod 128
                Map.Renderer.BgPatterns = Map.Rom.ChrUsage.GetChrImage(pat, slot)
            Else
                'Radically different in other worlds - store patterns in the screendata
                Map.Renderer.BgPatterns = Map.Area.Screens(_screenIndex).GetPatterns()
            End If

            'Render screen
            Map.Renderer.Render()

            'Set palette on the image
            Dim newImage As Bitmap = Map.Renderer.OutputBitmap
            ' The screen's own background palette is applied to the bitmap after rendering.
            Dim pal As CompositePalette = Map.Area.Screens(_screenIndex).GetBgPalette()
            pal.ApplyToBitmap(newImage, 0)
        End Sub

    End Class

    Private Partial Class WholeMapTaskItem
        Inherits TaskItem
        Private _scale As MapScale
        Private _screenIndex As Integer = 0

        Public Sub New(ByVal map As MapGenerator, ByVal scale As MapScale)
            MyBase.New(map)
            _scale = scale
        End Sub

        Public Overrides Function DoWork_Internal(ByRef outScale As MapScale, ByRef outLocation As Point) As TaskItem
            outScale = _scale
            RenderCurrentScreen(outLocation)

            _screenIndex += 1
            ' Returns Me until all 256 indices are done, so the generator renders one screen per
            ' step and the UI stays responsive between them.
            If _screenIndex >= MapSize Then
                Return Nothing
            End If
            Return Me
        End Function
    End Class

    Private Partial Class WholeMapTaskItem
        Private Sub RenderCurrentScreen(ByRef outLocation As Point)
            ' Reverses LocationToIndex, e.g. index 35 gives (3, 2).
            Dim location As New Point(_screenIndex Mod 16, _screenIndex \ 16)
            Dim outScale As MapScale
            ' Runs a ScreenTaskItem directly instead of queueing it. Its scale output is discarded
            ' because _scale is already reported, while the location is passed through.
            Call New ScreenTaskItem(Map, _scale, _screenIndex, location).DoWork(outScale, outLocation)
        End Sub
    End Class

End Class
