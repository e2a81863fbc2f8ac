' Displays one screen of a world map grid and lets the user edit it with the mouse. The screen's
' layout is either a 32×22 tile array or a 16×11 array of 2×2 blocks. OnConstructNametable turns
' whichever one ScreenData holds into name-table entries, and in reveal editing it overlays the
' secret and armos reveal tiles. Mouse down either starts dragging a marker (cave exit, secret,
' boulder, grave, armos, reveals) or paints through PaintLayout. Mouse move continues that action
' using flags kept in the fields, and mouse up raises the host's events and clears every flag.
' OnPaint draws the markers and focus frame over the rendered image, using the same pixel
' conversions as the Get...Rect hit tests.
Imports Romulus
Imports Romulus.Nes
Imports Romulus.Graphic

Public Class ZeldaScreenView
    Inherits ScreenView

    ''' <summary>
    ''' Cached on the first read of ScreenData and never reloaded afterwards, so this view stays
    ''' bound to the screen object it first found at its grid index.
    ''' </summary>
    Private _ScreenData As ScreenData

    ''' <summary>
    ''' Set by a left click that paints rather than grabs or stamps a ready block. While true,
    ''' OnMouseMove keeps painting with the modes saved in the two flags below, until OnMouseUp
    ''' clears it.
    ''' </summary>
    Private _IsDrawing As Boolean
    Private _DrawingBlockMode As Boolean
    Private _DrawingPaletteMode As Boolean

    ''' <summary>
    ''' Drag flags: OnMouseDown sets at most one per click from its hit tests, OnMouseMove moves the
    ''' matching marker while it is set, and OnMouseUp raises the host event for it and clears all
    ''' of them.
    ''' </summary>
    Private _IsDraggingSecret As Boolean
    Private _IsDraggingArmos As Boolean
    Private _IsDraggingBoulder As Boolean
    Private _IsDraggingGrave As Boolean
    Private _IsDraggingExit As Boolean
    Private _IsDraggingSecretReveal As Boolean
    Private _IsDraggingArmosReveal As Boolean

    ''' <summary>
    ''' Returns Nothing when there is no host of the world view type or it has no area data;
    ''' otherwise looks up Screens(ScreenID) once and caches it in _ScreenData.
    ''' </summary>
    Public ReadOnly Property ScreenData As ScreenData
        Get
            If _ScreenData Is Nothing Then
                If Host Is Nothing Then Return Nothing
                If Host.AreaData Is Nothing Then Return Nothing
                _ScreenData = Host.AreaData.Screens(ScreenID)
            End If

            Return _ScreenData
        End Get
    End Property

    Public ReadOnly Property Host As ZeldaWorldView
        Get
            ' TryCast yields Nothing when the base host is some other type, which makes ScreenData
            ' return Nothing as well.
            Return TryCast(MyBase.Host, ZeldaWorldView)
        End Get
    End Property

    Public ReadOnly Property TsaMode As Boolean
        Get
            If ScreenData Is Nothing Then Return False
            ' True only for block layouts; PaintLayout uses it to work in 16-pixel block
            ' coordinates instead of 8-pixel tile coordinates.
            Return ScreenData.ScreenType = ScreenLayoutType.TsaArray
        End Get
    End Property

    Public ReadOnly Property ScreenID As Integer
        Get
            ' Screens are numbered row by row, 16 per row, so grid cell (3, 2) is screen 35.
            Return Me.GridLocation.X + (Me.GridLocation.Y * 16)
        End Get
    End Property

    Protected Overrides Sub OnBeforeRender()
        MyBase.OnBeforeRender()
        ' Reading the property here is what first loads and caches _ScreenData, which
        ' OnConstructNametable then reads directly.
        If Me.ScreenData Is Nothing Then Return
        Me.Patterns = Host.GetScreenPatterns(Me)
    End Sub

    Protected Overrides Sub OnConstructNametable()
        MyBase.OnConstructNametable()

        ' Uses the field rather than the property, so nothing is built unless ScreenData has
        ' already been loaded, as OnBeforeRender does.
        If _ScreenData Is Nothing Then Return

        If _ScreenData.ScreenType = ScreenLayoutType.TsaArray Then
            ConstructTsaScreen()
        ElseIf _ScreenData.ScreenType = ScreenLayoutType.TileArray Then
            ConstructTileScreen()
        End If
    End Sub

    ''' <summary>
    ''' Fills tile columns 0..31 and rows 0..21 straight from the tile array; each tile's palette
    ''' comes from the attribute of its 2×2 cell, so tile (5, 7) uses cell (2, 3).
    ''' </summary>
    Public Sub ConstructTileScreen()
        Dim pal As Byte

        For x As Integer = 0 To 31
            For y As Integer = 0 To 21
                ' Only the low two bits of the attribute select the palette.
                pal = _ScreenData.GetTileAttribute(x >> 1, y >> 1) And 3
                ' Tiles in the last row, 21, get 8 added to their palette value, unlike every
                ' other row.
                If y = 21 Then pal += 8
                Me.NameTable(x, y) = New TileEntry(_ScreenData.GetTile(x, y), pal)
            Next
        Next

        ' Render secrets
        If Host.EditRevealMode Then
            Dim Reveal As SecretRevealData = Me.ScreenData.GetSecretReveal()
            Dim tile1 As SecretRevealTile
            Dim x, y As Integer

            ' Secret reveal tiles are drawn only when the reveal reports itself valid, at the tile
            ' positions they carry.
            If Reveal.Valid Then
                For n As Integer = 0 To 3
                    tile1 = Reveal(n)
                    Me.NameTable.SetTile(tile1.X, tile1.Y, tile1.Tile)
                Next
            End If

            Reveal = Me.ScreenData.GetArmosReveal()

            ' Armos reveal tiles are drawn whether or not the reveal is valid, at the fixed tiles
            ' (2..3, 2..3): n = 0 → (2, 2), 1 → (2, 3), 2 → (3, 2), 3 → (3, 3). DrawTile and
            ' GetArmosRevealRect use the same placement.
            For n As Integer = 0 To 3
                tile1 = Reveal(n)
                y = 2 + (n Mod 2)
                x = 2 + (n \ 2)
                Me.NameTable.SetTile(x, y, tile1.Tile)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Expands the 16×11 block array into name-table tiles, two by two per block; all four tiles of
    ''' a block share the block's palette.
    ''' </summary>
    Public Sub ConstructTsaScreen()
        Dim tempX As Integer
        Dim tempY As Integer
        Dim tsaID As Integer
        Dim block As TSA
        Dim pal As Byte

        For x = 0 To 15
            For y = 0 To 10
                tempX = x * 2
                tempY = y * 2

                tsaID = _ScreenData.GetTsa(x, y)
                pal = _ScreenData.GetTileAttribute(x, y) And 3
                block = Program.TSAs.GetTsa(tsaID)

                ' Block tiles are ordered tile1 top-left, tile2 bottom-left, tile3 top-right,
                ' tile4 bottom-right; ClearScreen and PaintLayout use the same order.
                Me.NameTable(tempX, tempY) = New TileEntry(block.tile1, pal)
                Me.NameTable(tempX + 1, tempY) = New TileEntry(block.tile3, pal)
                Me.NameTable(tempX, tempY + 1) = New TileEntry(block.tile2, pal)
                Me.NameTable(tempX + 1, tempY + 1) = New TileEntry(block.tile4, pal)
            Next
        Next

        ' Rows 22 to 31 lie below the 22 tile rows the blocks cover and are filled with tile &H24
        ' in palette 0.
        For y = 22 To 31
            For x = 0 To 31
                Me.NameTable(x, y) = New TileEntry(&H24, 0)
            Next
        Next
    End Sub

    ''' <summary>
    ''' True for block numbers &amp;H24 through &amp;H27 inclusive.
    ''' </summary>
    Private Function IsSingleTileTsa(tsaNum As Integer) As Boolean
        Return tsaNum >= &H24 And tsaNum <= &H27
    End Function

    Protected Overrides Sub OnConstructSpriteList(nametable As NameTableRenderer)
        MyBase.OnConstructSpriteList(nametable)
    End Sub

    Protected Overrides Sub OnLoadBgPalette(result As ReturnEventArgs(Of CompositePalette))
        MyBase.OnLoadBgPalette(result)
        If Me.ScreenData Is Nothing Then Return
        ' When no screen data is loaded, the base class's result is left as it was.
        result.ReturnValue = Me.ScreenData.GetBgPalette
    End Sub

    Protected Overrides Sub ApplyBgPalette(palette As CompositePalette, paletteIndex As Integer)
        MyBase.ApplyBgPalette(palette, paletteIndex)

        Dim screenImage As Bitmap = MyBase.GetScreenImage

        If palette.IsEmpty = False AndAlso screenImage IsNot Nothing Then
            ' After the base class has applied the palette, it is applied again to the already
            ' rendered image with the Darken filter.
            palette.ApplyToBitmap(screenImage, 32, ColorFilters.Darken)
        End If
    End Sub

    Protected Overrides Sub OnLoadSpritePalette(result As ReturnEventArgs(Of CompositePalette))
        MyBase.OnLoadSpritePalette(result)
        If Me.ScreenData Is Nothing Then Return
        ' Sprites take OverworldSprPalette from the screen's Rom, the same for whichever screen
        ' this is.
        result.ReturnValue = Me.ScreenData.Rom.OverworldSprPalette
    End Sub

    Protected Overrides Sub OnGetFocus()
        MyBase.OnGetFocus()
        ' The invalidation matters because OnPaint draws the focus frame and, unless the host
        ' shows all secrets, the markers only for the focused screen.
        Host.RaiseScreenFocusChanged()

        Invalidate()
    End Sub

    Protected Overrides Sub OnLoseFocus()
        MyBase.OnLoseFocus()

        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs, ByVal screenX As Integer, ByVal screenY As Integer)
        MyBase.OnMouseDown(e, screenX, screenY)

        If Me.ScreenData Is Nothing Then Return

        Dim Right As Boolean
        Dim Shift As Boolean
        Dim Alt As Boolean
        Dim Ctrl As Boolean

        ' Clicks at pixel row 176 or below fall outside the 11 block rows (11 × 16 = 176) and are
        ' ignored.
        If screenY >= 176 Then Return


        ' Marker hit tests run in a fixed order and the first hit starts a drag and ends the
        ' click, so a marker over another shadows it. A left click that misses every marker paints
        ' instead, and right clicks never start drags.
        If (e.Button = Windows.Forms.MouseButtons.Left) Then

            If Host.EditRevealMode And Host.MoveRevealMode Then
                If GetSecretRevealRect().Contains(screenX, screenY) Then
                    _IsDraggingSecretReveal = True
                    Exit Sub
                ElseIf GetArmosRevealRect().Contains(screenX, screenY) Then
                    _IsDraggingArmosReveal = True
                    Exit Sub
                End If
            End If

            If GetCaveExitRect().Contains(screenX, screenY) Then
                _IsDraggingExit = True
                Exit Sub
            ElseIf GetSecretRect().Contains(screenX, screenY) Then
                _IsDraggingSecret = True
                Exit Sub
            ElseIf Host.ShowBoulderCaves AndAlso GetBoulderRect().Contains(screenX, screenY) Then
                _IsDraggingBoulder = True
                Exit Sub
            ElseIf Host.ShowGraveCaves AndAlso GetGraveRect().Contains(screenX, screenY) Then
                _IsDraggingGrave = True
                Exit Sub
            ElseIf Host.ShowArmosSecrets And Host.ArmosEditMode = ArmosEditModes.Normal And GetArmosRect().Contains(screenX, screenY) Then
                _IsDraggingArmos = True
                Exit Sub
            ElseIf SecretForArmos And GetArmosRect().Contains(screenX, screenY) Then
                _IsDraggingSecret = True
                Exit Sub
            End If
        End If

        Right = (e.Button = Windows.Forms.MouseButtons.Right)
        ' ModifierKeys is compared for equality, so a mode is chosen only when that key is the
        ' only modifier held; Shift+Alt selects neither block nor palette mode.
        Shift = Control.ModifierKeys = Keys.Shift
        Alt = Control.ModifierKeys = Keys.Alt
        Ctrl = False

        ' Ctrl with a right click turns a grab into ready-block mode, which stamps the 2×2 group
        ' that the selected tile belongs to.
        If (e.Button = Windows.Forms.MouseButtons.Right) And Control.ModifierKeys = Keys.Control Then
            Right = False
            Ctrl = True
        End If

        PaintLayout(screenX, screenY, _
            blockMode:=Shift, _
            grabMode:=Right, _
            paletteMode:=Alt, _
            readyBlockMode:=Ctrl)

        ' Grabs and ready-block stamps act once per click; only plain, block and palette painting
        ' continue while the mouse moves.
        If Right = False And Ctrl = False Then
            _IsDrawing = True
            _DrawingBlockMode = Shift
            _DrawingPaletteMode = Alt
        End If
    End Sub

    ''' <summary>
    ''' Tile coordinates outside columns 0..31 and rows 0..22 are ignored.
    ''' </summary>
    Public Sub DrawTile(tileX As Integer, tileY As Integer, tile As Byte, pal As Byte)
        If tileX < 0 OrElse tileY < 0 OrElse tileX > 31 OrElse tileY > 22 Then Return

        Dim handledSecretRev As Boolean = False

        ' In reveal editing, a tile drawn on a reveal position changes that reveal tile instead of
        ' the layout, checking the armos reveal first, then the secret reveal. The loops count
        ' down and stop updating after the first match, so among duplicate secret positions the
        ' highest index wins.
        If Host.EditRevealMode Then
            Dim armosreveal As SecretRevealData = Me.ScreenData.GetArmosReveal
            Dim reveal As SecretRevealData
            Dim x, y As Integer
            Dim tempR As SecretRevealTile
            For n As Integer = 3 To 0 Step -1
                y = 2 + (n Mod 2)
                x = 2 + (n \ 2)
                If handledSecretRev = False AndAlso tileX = x AndAlso tileY = y Then
                    tempR = armosreveal(n)
                    tempR.Tile = tile
                    armosreveal(n) = tempR
                    Me.ScreenData.SetArmosReveal(armosreveal)
                    handledSecretRev = True
                End If
            Next

            reveal = Me.ScreenData.GetSecretReveal

            For n As Integer = 3 To 0 Step -1
                If handledSecretRev = False AndAlso tileX = reveal(n).X AndAlso _
                tileY = reveal(n).Y Then
                    Dim tempRev As SecretRevealTile = reveal(n)
                    tempRev.Tile = tile
                    reveal(n) = tempRev
                    Me.ScreenData.SetSecretReveal(reveal)
                    handledSecretRev = True
                End If
            Next
        End If

        ' The layout tile changes only when no reveal tile took the write; the palette attribute
        ' of the 2×2 cell is written either way.
        If handledSecretRev = False Then
            Me.ScreenData.SetTile(tileX, tileY, tile)
        End If

        Me.ScreenData.SetTileAttribute(tileX \ 2, tileY \ 2, pal)

        ' The whole screen is re-rendered, but only the block holding the tile is invalidated, so
        ' InvalidateTile gets block coordinates: tile (9, 4) gives block (4, 2).
        Me.RenderScreen()
        InvalidateTile(tileX \ 2, tileY \ 2)

    End Sub

    Public Sub DrawTsa(tsaX As Integer, tsaY As Integer, tsa As Byte, pal As Byte)
        ' Block coordinates must be 0..15 by 0..10; anything else, including the row 11
        ' PaintLayout can pass, is ignored.
        If tsaX < 0 OrElse tsaY < 0 OrElse tsaX > 15 OrElse tsaY > 10 Then Return

        Me.ScreenData.SetTsa(tsaX, tsaY, tsa)
        Me.ScreenData.SetTileAttribute(tsaX, tsaY, pal)

        Me.RenderScreen()
        InvalidateTile(tsaX, tsaY)
    End Sub

    ''' <summary>
    ''' For tile layouts fills every tile with one tile number and every 2×2 cell with one palette;
    ''' for block layouts the same byte becomes the block number of every block.
    ''' </summary>
    Public Sub ClearScreen(tile As Byte, pal As Byte)

        If Me.ScreenData.ScreenType = ScreenLayoutType.TileArray Then
            For x As Integer = 0 To 31
                For y As Integer = 0 To 21
                    Me.ScreenData.SetTile(x, y, tile)
                Next
            Next

            For x As Integer = 0 To 15
                For y As Integer = 0 To 10
                    Me.ScreenData.SetTileAttribute(x, y, pal)
                Next
            Next
        ElseIf Me.ScreenData.ScreenType = ScreenLayoutType.TsaArray Then
            For x As Integer = 0 To 15
                For y As Integer = 0 To 10
                    Me.ScreenData.SetTsa(x, y, tile)
                    Me.ScreenData.SetTileAttribute(x, y, pal)
                Next
            Next
        End If

        Me.Redraw()
    End Sub

    ''' <summary>
    ''' Stamps the block's 2×2 pattern across the tile layout at even tile positions, ending with
    ''' tiles (30, 20) to (31, 21). Block layouts are left unchanged but are still redrawn.
    ''' </summary>
    Public Sub ClearScreen(block As TSA, pal As Byte)

        If Me.ScreenData.ScreenType = ScreenLayoutType.TileArray Then
            For x As Integer = 0 To 31 Step 2
                For y As Integer = 0 To 21 Step 2
                    Me.ScreenData.SetTile(x, y, block.tile1)
                    Me.ScreenData.SetTile(x, y + 1, block.tile2)
                    Me.ScreenData.SetTile(x + 1, y, block.tile3)
                    Me.ScreenData.SetTile(x + 1, y + 1, block.tile4)
                Next
            Next

            For x As Integer = 0 To 15
                For y As Integer = 0 To 10
                    Me.ScreenData.SetTileAttribute(x, y, pal)
                Next
            Next
        End If

        Me.Redraw()
    End Sub

    ''' <summary>
    ''' Applies one paint or grab action at a pixel position. For block layouts the order is
    ''' palette, grab, draw, and the block flags are ignored. For tile layouts it is palette,
    ''' ready-block, block, grab, draw, so a later mode applies only when every earlier flag is
    ''' false.
    ''' </summary>
    Private Sub PaintLayout(pixelX As Integer, pixelY As Integer, _
                          blockMode As Boolean, _
                          grabMode As Boolean, _
                          paletteMode As Boolean, _
                          readyBlockMode As Boolean)
        ' The 16-pixel cell is the unit of blocks and palette attributes; secY can reach 11 when
        ' the pointer is below the layout.
        Dim secX As Integer = Clamp(pixelX \ 16, 0, 15)
        Dim secY As Integer = Clamp(pixelY \ 16, 0, 11)

        If TsaMode Then
            If paletteMode Then
                Dim currentTsa As Byte = Me.ScreenData.GetTsa(secX, secY)
                ' Palette mode keeps the existing block and only repaints its palette.
                DrawTsa(secX, secY, currentTsa, Host.TsaSelector.SelectedPal)
            ElseIf grabMode Then
                Host.TsaSelector.SelectedTsa = Me.ScreenData.GetTsa(secX, secY)
                Host.TsaSelector.SelectedPal = Me.ScreenData.GetTileAttribute(secX, secY)
            Else
                DrawTsa(secX, secY, Host.TsaSelector.SelectedTsa, Host.TsaSelector.SelectedPal)
            End If
        Else
            Dim tileX As Integer = Clamp(pixelX \ 8, 0, 31)
            Dim tileY As Integer = Clamp(pixelY \ 8, 0, 21)
            If paletteMode Then
                Dim currentTile As Byte = Me.ScreenData.GetTile(tileX, tileY)
                DrawTile(tileX, tileY, currentTile, CByte(Host.SelectedPalette))
            ElseIf readyBlockMode Then
                ' &HEE clears bits 0 and 4, giving the top-left tile of a group whose other tiles
                ' are +1 to the right, +&H10 below and +&H11 diagonally. A selected &H35 gives
                ' &H24, &H25, &H34 and &H35, and the largest sum, &HEE + &H11 = &HFF, still fits
                ' CByte.
                Dim baseTile As Byte = Host.SelectedTile And &HEE
                Dim pal As Byte = CByte(Host.SelectedPalette)
                ' Both assignments belong to the single-line If; clearing bit 0 snaps to an even
                ' tile so the group lines up with one 2×2 palette cell.
                If Host.AlignBlocksToGrid Then tileX = tileX And Not 1 : tileY = tileY And Not 1
                DrawTile(tileX, tileY, baseTile, pal)
                ' Parts that would fall past row 21 or column 31 are skipped, so a group at the
                ' edge is drawn partially.
                If tileY < 21 Then DrawTile(tileX, tileY + 1, CByte(baseTile + &H10), pal)
                If tileX < 31 Then DrawTile(tileX + 1, tileY, CByte(baseTile + 1), pal)
                If tileY < 21 And tileX < 31 Then DrawTile(tileX + 1, tileY + 1, CByte(baseTile + &H11), pal)
            ElseIf blockMode Then
                If Host.AlignBlocksToGrid Then tileX = tileX And Not 1 : tileY = tileY And Not 1
                ' Shift with a right click copies the 2×2 tiles into the host's block clipboard
                ' and the cell's palette into the selected palette; plain Shift painting stamps
                ' that clipboard.
                If grabMode Then
                    Dim selectedBlock As TSA
                    selectedBlock.tile1 = Me.ScreenData.GetTile(tileX, tileY)
                    selectedBlock.tile2 = Me.ScreenData.GetTile(tileX, tileY + 1)
                    selectedBlock.tile3 = Me.ScreenData.GetTile(tileX + 1, tileY)
                    selectedBlock.tile4 = Me.ScreenData.GetTile(tileX + 1, tileY + 1)
                    Host.TsaClipboard = selectedBlock
                    Host.SelectedPalette = Me.ScreenData.GetTileAttribute(secX, secY)
                    Host.RaiseTsaGrabbed()
                Else
                    Dim block As TSA = Host.TsaClipboard
                    Dim pal As Byte = CByte(Host.SelectedPalette)
                    DrawTile(tileX, tileY, block.tile1, pal)
                    If tileY < 21 Then DrawTile(tileX, tileY + 1, block.tile2, pal)
                    If tileX < 31 Then DrawTile(tileX + 1, tileY, block.tile3, pal)
                    If tileY < 21 And tileX < 31 Then DrawTile(tileX + 1, tileY + 1, block.tile4, pal)
                End If
            ElseIf grabMode Then
                ' A plain right click picks up the tile and its cell's palette, and the host is
                ' notified so it can update its selection.
                Host.SelectedTile = Me.ScreenData.GetTile(tileX, tileY)
                Host.SelectedPalette = Me.ScreenData.GetTileAttribute(secX, secY)
                Host.RaiseTileGrabbed()
            Else
                DrawTile(tileX, tileY, Host.SelectedTile, CByte(Host.SelectedPalette))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns min when below and max when above, so for min ≤ max the result always lies in range.
    ''' </summary>
    Private Shared Function Clamp(ByVal value As Integer, ByVal min As Integer, ByVal max As Integer) As Integer
        If value < min Then Return min
        If value > max Then Return max
        Return value
    End Function

    ''' <summary>
    ''' Takes block coordinates, not tile coordinates: block (2, 3) covers screen pixels (32, 48) to
    ''' (47, 63), shifted by WorldBounds into world coordinates before the host invalidates it.
    ''' </summary>
    Public Sub InvalidateTile(tileX As Integer, tileY As Integer)
        Dim rect As New Rectangle(tileX * 16, tileY * 16, 16, 16)
        rect.X += WorldBounds.X
        rect.Y += WorldBounds.Y
        Host.InvalidateWorld(rect)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs, _
            ByVal screenX As Integer, ByVal screenY As Integer)
        MyBase.OnMouseMove(e, screenX, screenY)

        If Me.ScreenData Is Nothing Then Return

        ' Pointer position in 16-pixel blocks; it can be negative or beyond the screen while
        ' dragging, so each branch clamps it.
        Dim blockX As Integer = screenX \ 16
        Dim blockY As Integer = screenY \ 16

        If _IsDrawing Then
            ' Grab and ready-block are forced off, so dragging repeats only painting.
            PaintLayout(screenX, screenY, _DrawingBlockMode, False, _DrawingPaletteMode, False)
        End If

        If _IsDraggingSecretReveal Or _IsDraggingArmosReveal Then

            ' The old position is read before the move so that both the old and the new block get
            ' invalidated.
            Dim oldX As Integer = GetSecretRevealRect.X \ 16
            Dim oldY As Integer = GetSecretRevealRect.Y \ 16
            Dim secX As Integer
            Dim secY As Integer

            If _IsDraggingArmosReveal Then
                oldX = GetArmosRevealRect.X \ 16
                oldY = GetArmosRevealRect.Y \ 16
            End If

            secY = blockY
            If secY < 0 Then secY = 0
            If secY > 10 Then secY = 10

            secX = blockX
            If secX < 0 Then secX = 0
            If secX > 15 Then secX = 15

            Dim reveal As SecretRevealData

            If _IsDraggingArmosReveal Then
                reveal = Me.ScreenData.GetArmosReveal
            Else
                reveal = Me.ScreenData.GetSecretReveal
            End If

            ' The four reveal tiles become a 2×2 group at the block's tiles with Tile1 top-left:
            ' block (5, 3) gives Tile1 (10, 6), Tile2 (10, 7), Tile3 (11, 6), Tile4 (11, 7).
            ' GetRevealRect reads Tile1 back, so that placement must hold.
            Dim tile As SecretRevealTile = reveal.Tile1
            tile.X = CByte(secX * 2)
            tile.Y = CByte(secY * 2)
            reveal.Tile1 = tile

            tile = reveal.Tile2
            tile.X = CByte(secX * 2)
            tile.Y = CByte((secY * 2) + 1)
            reveal.Tile2 = tile

            tile = reveal.Tile3
            tile.X = CByte((secX * 2) + 1)
            tile.Y = CByte(secY * 2)
            reveal.Tile3 = tile

            tile = reveal.Tile4
            tile.X = CByte((secX * 2) + 1)
            tile.Y = CByte((secY * 2) + 1)
            reveal.Tile4 = tile

            If _IsDraggingArmosReveal Then
            Else
                Me.ScreenData.SetSecretReveal(reveal)
            End If
            InvalidateTile(oldX, oldY)
            InvalidateTile(secX, secY)
        End If

        If _IsDraggingExit Then
            ' Cave exit X and Y are kept in block units, unlike the secret, armos, boulder and
            ' grave positions, which are stored in pixels.
            Dim oldX As Integer = Me.ScreenData.GetCaveExitX
            Dim oldY As Integer = Me.ScreenData.GetCaveExitY + 1
            ' The stored exit Y is one block above where its marker is drawn (see GetCaveExitRect).
            ' With the pointer on block row 5, the stored value is 4 and the marker sits on row 5.
            ' The clamp to 0..7 keeps the marker on rows 1 to 8.
            Dim secY As Integer = blockY - 1
            If secY < 0 Then secY = 0
            If secY > 7 Then secY = 7

            Dim secX As Integer = blockX
            If secX < 0 Then secX = 0
            If secX > 15 Then secX = 15

            Dim markerY As Integer = secY + 1

            Me.ScreenData.SetCaveExitX(secX)
            Me.ScreenData.SetCaveExitY(secY)

            InvalidateTile(oldX, oldY)
            InvalidateTile(secX, markerY)
        End If

        If _IsDraggingSecret Or _IsDraggingArmos Then
            ' With SecretForArmos on, dragging the secret marker moves the armos position,
            ' matching the armos square OnMouseDown hit-tested.
            Dim armos As Boolean = (_IsDraggingArmos Or SecretForArmos)
            Dim oldX As Integer = GetSecretRect().X \ 16
            Dim oldY As Integer = GetSecretRect().Y \ 16
            Dim secX As Integer
            Dim secY As Integer

            If armos Then
                oldX = GetArmosRect().X \ 16
                oldY = GetArmosRect().Y \ 16
            End If

            secY = blockY
            If secY < 0 Then secY = 0
            If secY > 10 Then secY = 10

            secX = blockX
            If secX < 0 Then secX = 0
            If secX > 15 Then secX = 15

            If armos Then
                ' Positions are stored in pixels with Y pushed down by four blocks: block (3, 2)
                ' stores X 48 and Y 96, and GetArmosRect subtracts 64 to draw it back at pixel row
                ' 32. The largest values, 240 and 224, fit a byte, so the &HFF mask leaves them
                ' unchanged.
                Me.ScreenData.ArmosX = CByte((secX * 16) And &HFF)
                Me.ScreenData.ArmosY = CByte(((secY + 4) * 16) And &HFF)
            Else
                Me.ScreenData.SetSecretX(CByte((secX * 16) And &HFF))
                Me.ScreenData.SetSecretY(CByte(((secY + 4) * 16) And &HFF))
            End If

            InvalidateTile(oldX, oldY)
            InvalidateTile(secX, secY)
        End If

        If _IsDraggingBoulder Then
            Dim oldX As Integer = GetBoulderRect.X \ 16
            Dim oldY As Integer = GetBoulderRect.Y \ 16
            Dim secY As Integer = blockY
            If secY < 0 Then secY = 0
            If secY > 10 Then secY = 10

            Dim secX As Integer = blockX
            If secX < 0 Then secX = 0
            If secX > 15 Then secX = 15

            ' Same pixel encoding, with the four-block Y offset, as the secret and armos
            ' positions.
            Me.ScreenData.BoulderX = CByte((secX * 16) And &HFF)
            Me.ScreenData.BoulderY = CByte(((secY + 4) * 16) And &HFF)

            InvalidateTile(oldX, oldY)
            InvalidateTile(secX, secY)
        End If

        If _IsDraggingGrave Then
            Dim oldX As Integer = GetGraveRect.X \ 16
            Dim oldY As Integer = GetGraveRect.Y \ 16
            Dim secY As Integer = blockY
            If secY < 0 Then secY = 0
            If secY > 10 Then secY = 10

            Dim secX As Integer = blockX
            If secX < 0 Then secX = 0
            If secX > 15 Then secX = 15

            ' Same pixel encoding as the boulder position.
            Me.ScreenData.GraveX = CByte((secX * 16) And &HFF)
            Me.ScreenData.GraveY = CByte(((secY + 4) * 16) And &HFF)

            InvalidateTile(oldX, oldY)
            InvalidateTile(secX, secY)
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the red secret marker is drawn at, and dragged by, the armos position. It
    ''' holds in mode RedRectForArmosItemFF when ArmosItem is not &amp;HFF, and in mode
    ''' RedRectForSecret102 when the secret type is &amp;H66; otherwise it is False.
    ''' </summary>
    Private ReadOnly Property SecretForArmos As Boolean
        Get
            If Host.ArmosEditMode = ArmosEditModes.RedRectForArmosItemFF And ScreenData.ArmosItem <> &HFF Then
                Return True
            End If

            If Host.ArmosEditMode = ArmosEditModes.RedRectForSecret102 And ScreenData.GetSecretType = &H66 Then
                Return True
            End If

            Return False
        End Get
    End Property

    Public Function GetSecretRect() As Rectangle
        ' Stored Y values below 64 are clamped to pixel row 0 rather than placed above the screen.
        Return New Rectangle(ScreenData.GetSecretX, Math.Max(ScreenData.GetSecretY - 64, 0), 16, 16)
    End Function

    Public Function GetArmosRect() As Rectangle
        Return New Rectangle(ScreenData.ArmosX, Math.Max(ScreenData.ArmosY - 64, 0), 16, 16)
    End Function

    Public Function GetBoulderRect() As Rectangle
        Return New Rectangle(ScreenData.BoulderX, Math.Max(ScreenData.BoulderY - 64, 0), 16, 16)
    End Function

    Public Function GetGraveRect() As Rectangle
        Return New Rectangle(ScreenData.GraveX, Math.Max(ScreenData.GraveY - 64, 0), 16, 16)
    End Function

    Public Function GetCaveExitRect() As Rectangle
        ' Block units with one block added to Y, so stored (3, 4) gives the pixel rectangle at
        ' (48, 80).
        Return New Rectangle(ScreenData.GetCaveExitX * 16, ScreenData.GetCaveExitY * 16 + 16, 16, 16)
    End Function

    Public Function GetSecretRevealRect() As Rectangle
        Return GetRevealRect(ScreenData.GetSecretReveal)
    End Function

    Public Function GetArmosRevealRect() As Rectangle
        ' Fixed at pixel (16, 16), the block covering tiles (2..3, 2..3) where the armos reveal
        ' tiles are drawn.
        Return New Rectangle(16, 16, 16, 16)
    End Function

    Public Function GetRevealRect(reveal As SecretRevealData) As Rectangle
        ' Tile coordinates times 8; with Tile1 at the group's top-left, the 16-pixel rectangle
        ' covers the whole 2×2 reveal.
        Return New Rectangle(reveal.Tile1.X * 8, reveal.Tile1.Y * 8, 16, 16)
    End Function

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs, _
            ByVal screenX As Integer, ByVal screenY As Integer)
        MyBase.OnMouseUp(e, screenX, screenY)
        ' Events are raised before the flags are cleared; armos drags and painting raise none.
        If _IsDraggingExit Then Host.RaiseCaveExitDragged()
        If _IsDraggingSecret Then Host.RaiseSecretLocationDragged()
        If _IsDraggingBoulder Then Host.RaiseBoulderCaveDragged()
        If _IsDraggingGrave Then Host.RaiseGraveCaveDragged()
        ' Reveal tiles are part of the name table, so moving them needs a full redraw.
        If _IsDraggingArmosReveal Or _IsDraggingSecretReveal Then Redraw()

        _IsDrawing = False
        _IsDraggingExit = False
        _IsDraggingSecret = False
        _IsDraggingBoulder = False
        _IsDraggingGrave = False
        _IsDraggingArmos = False
        _IsDraggingArmosReveal = False
        _IsDraggingSecretReveal = False
    End Sub

    Protected Overrides Sub OnPaint(g As Graphics, controlClipRect As Rectangle, clippedSourceRect As Rectangle)
        MyBase.OnPaint(g, controlClipRect, clippedSourceRect)

        Dim x, y As Integer
        Dim ax, ay As Integer

        ' Overlays are drawn relative to this screen's origin in the control.
        x = ScreenBounds.X
        y = ScreenBounds.Y

        ' Markers appear on every screen when the host shows all secrets, otherwise only on the
        ' focused one, and never in cave areas.
        If (Host.ShowAllSecrets Or HasFocus) AndAlso _
        Me.ScreenData IsNot Nothing AndAlso Not Me.ScreenData.Area.IsCaveArea Then

            If Host.EditRevealMode Then
                ax = GetSecretRevealRect().X
                ay = GetSecretRevealRect().Y

                If SecretForArmos Then
                    ax = ScreenData.ArmosX
                    ay = Math.Max(ScreenData.ArmosY - 64, 0)
                End If

                ' Three nested outlines form the marker; DrawRectangle covers width + 1 pixels, so
                ' a width of &HF spans the full 16-pixel block.
                g.DrawRectangle(Pens.Black, New Rectangle(x + ax, y + ay, &HF, &HF))
                g.DrawRectangle(Pens.Red, New Rectangle(x + ax + 1, y + ay + 1, &HD, &HD))
                g.DrawRectangle(Pens.Black, New Rectangle(x + ax + 2, y + ay + 2, &HB, &HB))

                ax = GetArmosRevealRect().X
                ay = GetArmosRevealRect().Y

                g.DrawRectangle(Pens.Black, New Rectangle(x + ax, y + ay, &HF, &HF))
                g.DrawRectangle(Pens.Orange, New Rectangle(x + ax + 1, y + ay + 1, &HD, &HD))
                g.DrawRectangle(Pens.Black, New Rectangle(x + ax + 2, y + ay + 2, &HB, &HB))
            Else
                Dim BoulderX, BoulderY As Integer
                Dim GraveX, GraveY As Integer
                Dim CaveDestX, CaveDestY As Integer
                Dim SecretX, SecretY As Integer
                Dim ArmosX, ArmosY As Integer

                If Host.ShowBoulderCaves Then
                    BoulderX = ScreenData.BoulderX
                    BoulderY = Math.Max(ScreenData.BoulderY - 64, 0)

                    g.FillRectangle(System.Drawing.Brushes.Orange, _
                        New Rectangle(x + BoulderX + 3, y + BoulderY + 3, 10, 10))
                    g.DrawRectangle(Pens.Black, _
                        New Rectangle(x + BoulderX + 2, y + BoulderY + 2, &HB, &HB))
                    g.DrawRectangle(Pens.Black, _
                        New Rectangle(x + BoulderX + 4, y + BoulderY + 4, 7, 7))
                End If

                If Host.ShowGraveCaves Then
                    GraveX = ScreenData.GraveX
                    GraveY = Math.Max(ScreenData.GraveY - 64, 0)

                    g.FillRectangle(System.Drawing.Brushes.Green, _
                        New Rectangle(x + GraveX + 3, y + GraveY + 3, 10, 10))
                    g.DrawRectangle(Pens.Black, _
                        New Rectangle(x + GraveX + 2, y + GraveY + 2, &HB, &HB))
                    g.DrawRectangle(Pens.Black, _
                        New Rectangle(x + GraveX + 4, y + GraveY + 4, 7, 7))
                End If

                If Host.ShowArmosSecrets And Host.ArmosEditMode = ArmosEditModes.Normal Then
                    ArmosX = ScreenData.ArmosX
                    ArmosY = Math.Max(ScreenData.ArmosY - 64, 0)

                    g.FillRectangle(System.Drawing.Brushes.HotPink, _
                        New Rectangle(x + ArmosX + 3, y + ArmosY + 3, 10, 10))
                    g.DrawRectangle(Pens.Black, _
                        New Rectangle(x + ArmosX + 2, y + ArmosY + 2, &HB, &HB))
                    g.DrawRectangle(Pens.Black, _
                        New Rectangle(x + ArmosX + 4, y + ArmosY + 4, 7, 7))
                End If

                ' Computed the same way as GetCaveExitRect, so drawing and hit testing agree.
                CaveDestX = ScreenData.GetCaveExitX * 16
                CaveDestY = ScreenData.GetCaveExitY * 16 + 16
                g.DrawRectangle(Pens.Blue, _
                    New Rectangle(x + CaveDestX + 0, y + CaveDestY + 0, &HF, &HF))
                g.DrawRectangle(Pens.LightBlue, _
                    New Rectangle(x + CaveDestX + 1, y + CaveDestY + 1, &HD, &HD))
                g.DrawRectangle(Pens.Blue, _
                    New Rectangle(x + CaveDestX + 2, y + CaveDestY + 2, &HB, &HB))

                SecretX = ScreenData.GetSecretX
                SecretY = Math.Max(ScreenData.GetSecretY - 64, 0)
                ' Same armos substitution as in the reveal branch.
                If SecretForArmos Then
                    SecretX = ScreenData.ArmosX
                    SecretY = Math.Max(ScreenData.ArmosY - 64, 0)
                End If
                g.DrawRectangle(Pens.Black, _
                    New Rectangle(x + SecretX + 2, y + SecretY + 2, &HB, &HB))
                g.DrawRectangle(Pens.Red, _
                    New Rectangle(x + SecretX + 3, y + SecretY + 3, 9, 9))
                g.DrawRectangle(Pens.Black, _
                    New Rectangle(x + SecretX + 4, y + SecretY + 4, 7, 7))
            End If
        End If

        ' Outlines the 256 × 176 screen area; a focused screen also gets red and black inner
        ' outlines.
        g.DrawRectangle(Pens.Black, New Rectangle(x, y, 255, 175))

        If Me.HasFocus Then
            g.DrawRectangle(Pens.Red, New Rectangle(x + 1, y + 1, 253, 173))
            g.DrawRectangle(Pens.Black, New Rectangle(x + 2, y + 2, 251, 171))
        End If
    End Sub
End Class
