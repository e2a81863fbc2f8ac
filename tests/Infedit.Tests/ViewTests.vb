Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Romulus.Nes

''' <summary>The world view, its screen views and the pickers that feed them.</summary>
Public Class ViewTests
    ''' <summary>
    ''' Tile screens take 704 bytes (32 columns x 22 rows, column-major: y + x * 22). Block screens
    ''' use y + x * 11 within the same slot.
    ''' </summary>
    Private Shared Function Layout(ByVal area As Integer, ByVal screen As Integer) As Integer
        Return &H40010 + area * &H16000 + screen * 704
    End Function

    ''' <summary>
    ''' 192 attribute bytes per screen; block (x,y) uses the byte at y + x * 12.
    ''' </summary>
    Private Shared Function Attr(ByVal area As Integer, ByVal screen As Integer) As Integer
        Return &HA0010 + area * &H6000 + screen * 192
    End Function

    ''' <summary>
    ''' Gives the bit position of a block's 2-bit palette field: +2 for odd x and +4 for odd y. For
    ''' example, Shift(1,1) = (1 + 2) * 2 = 6.
    ''' </summary>
    Private Shared Function Shift(ByVal x As Integer, ByVal y As Integer) As Integer
        Return ((x Mod 2) + (y Mod 2) * 2) * 2
    End Function

    ''' <summary>Press, move and release in control coordinates (cells 256x176).</summary>
    Private Shared Sub Drag(ByVal world As ZeldaWorldView, ByVal button As MouseButtons, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        ' The handlers are protected, so they are called through CallMember. A single move event
        ' carries the drag straight to its end point.
        CallMember(world, "OnMouseDown", New MouseEventArgs(button, 1, x1, y1, 0))
        CallMember(world, "OnMouseMove", New MouseEventArgs(button, 0, x2, y2, 0))
        CallMember(world, "OnMouseUp", New MouseEventArgs(button, 1, x2, y2, 0))
    End Sub

    ''' <summary>Only bytes inside the (start, length) ranges may differ.</summary>
    Private Shared Sub OnlyChanged(ByVal before As Byte(), ByVal after As Byte(), ParamArray ranges() As Integer)
        For i As Integer = 0 To before.Length - 1
            Dim inside As Boolean = False
            ' ranges holds (start, length) pairs. Every byte of before is checked, so after must
            ' be at least as long.
            For r As Integer = 0 To ranges.Length - 1 Step 2
                If i >= ranges(r) AndAlso i < ranges(r) + ranges(r + 1) Then inside = True
            Next
            If Not inside Then Assert.True(before(i) = after(i), "byte " & Hex(i) & " changed")
        Next
    End Sub

    ''' <summary>The colour number (0-3) of an 8bpp pattern image pixel.</summary>
    Private Shared Function PixelIndex(ByVal image As Bitmap, ByVal x As Integer, ByVal y As Integer) As Integer
        ' The whole image is locked for each pixel read, which is slow but keeps each call
        ' self-contained.
        Dim lock As BitmapData = image.LockBits(New Rectangle(0, 0, image.Width, image.Height), ImageLockMode.ReadOnly, PixelFormat.Format8bppIndexed)
        Dim value As Byte = Marshal.ReadByte(lock.Scan0, y * lock.Stride + x)
        image.UnlockBits(lock)
        ' Only the low two bits are the colour number.
        Return value And 3
    End Function

    ''' <summary>A linear pattern image's tile against the 2bpp planar tile at offset.</summary>
    Private Shared Sub AssertTile(ByVal rom As ZeldaRom, ByVal image As Bitmap, ByVal tile As Integer, ByVal offset As Integer)
        For row As Integer = 0 To 7
            For col As Integer = 0 To 7
                Dim bit As Integer = 7 - col
                ' Plane 0 is at offset + row and plane 1 at offset + 8 + row. Column 0 is bit 7,
                ' so the leftmost pixel comes from the high bit.
                Dim expected As Integer = ((rom(offset + row) >> bit) And 1) Or (((rom(offset + 8 + row) >> bit) And 1) << 1)
                ' Tiles sit side by side in one row of 8-pixel cells, so tile n, column c is at x
                ' = n * 8 + c.
                Assert.Equal(expected, PixelIndex(image, tile * 8 + col, row))
            Next
        Next
    End Sub

    Private Shared Function Paint(ByVal view As ZeldaScreenView) As Bitmap
        ' The bitmap is wide enough for screen cells up to x 1024. Drawing goes to control
        ' coordinates, so screen 1's pixels start at x 256.
        Dim image As New Bitmap(1100, 400, PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(image)
            Dim bounds As Rectangle = view.ScreenBounds
            ' This OnPaint overload takes the graphics, the screen bounds and a clip rectangle of
            ' the same size.
            CallMember(view, "OnPaint", g, bounds, New Rectangle(0, 0, bounds.Width, bounds.Height))
        End Using
        Return image
    End Function

    <Fact>
    Public Sub ChoosingAnAreaLoadsFreshViewsOfThatArea()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim world As ZeldaWorldView = Sample.OpenWorld(rom, 3)
        Dim caveViews As List(Of ScreenView) = world.Screens.AllLoadedViews.ToList()
        ' Area 3 loads 16 views. Area 0 below loads 128, none of them reused.
        Assert.Equal(16, caveViews.Count)

        world.AreaData = rom.Areas(0)
        world.ReevaluateEmptyScreens()
        world.RedrawAll()
        Dim views As List(Of ZeldaScreenView) = world.Screens.AllLoadedViews.Cast(Of ZeldaScreenView)().ToList()
        Assert.Equal(128, views.Count)
        Assert.False(views.Any(Function(v) caveViews.Contains(v)))
        ' Each new view is bound to area 0's ScreenData for its own ScreenID.
        Assert.All(views, Sub(v) Assert.Same(rom.Areas(0).Screens(v.ScreenID), v.ScreenData))
        ' Screen 17 (cell 1,1) shows its block (0,0): byte (7*17) And &HFF.
        Dim block As TSA = Program.TSAs.GetTsa(rom(Layout(0, 17)))
        Assert.Equal(CInt(block.tile1), View(world, 17).NameTable(0, 0).Tile)
        ' Tile (3,2) is the right-hand top tile of block (1,1).
        Assert.Equal(View(world, 17).NameTable(3, 2).Tile, CInt(rom.Areas(0).Screens(17).GetTile(3, 2)))
    End Sub

    <Fact>
    Public Sub PaintingBlocksWritesTheScreensLayoutAndAttributes()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim world As ZeldaWorldView = Sample.OpenWorld(rom, 0)
        Dim picker As New TsaSelector()
        world.TsaSelector = picker
        picker.SelectedTsa = &H42
        picker.SelectedPal = 2
        ' This copy is what OnlyChanged compares against at the end.
        Dim before As Byte() = CType(rom.data.Clone(), Byte())

        ' Screen 1 (cell 1,0): press on block (3,4), drag to block (5,4).
        Drag(world, MouseButtons.Left, 256 + 3 * 16 + 5, 4 * 16 + 5, 256 + 5 * 16 + 5, 4 * 16 + 5)
        ' Both ends of the drag are painted. Block (3,4) uses layout byte 4 + 3 * 11 and attribute
        ' byte 4 + 3 * 12, with Shift(3,4) = 2, so the expected byte is 8.
        For Each x As Integer In {3, 5}
            Assert.Equal(&H42, CInt(rom(Layout(0, 1) + 4 + x * 11)))
            Assert.Equal(2 << Shift(x, 4), CInt(rom(Attr(0, 1) + 4 + x * 12)))
        Next
        ' Nametable coordinates are twice block coordinates: block (3,4) starts at tile (6,8).
        Assert.Equal(CInt(Program.TSAs.GetTsa(&H42).tile1), View(world, 1).NameTable(6, 8).Tile)
        Assert.Equal(2, View(world, 1).NameTable(6, 8).Palette)
        ' Palette mode keeps block (7,2) (sample byte 7 + 7*16 + 2) and sets its palette.
        ' The attribute byte's other fields are kept.
        picker.SelectedPal = 3
        ' The byte is preset to &H51, whose bits 2-3 are clear. Setting palette 3 at Shift(7,2) =
        ' 2 should give &H51 Or 12 = &H5D.
        rom(Attr(0, 1) + 2 + 7 * 12) = &H51
        ' Arguments are pixel x and y within the screen, then four flags. This combination is the
        ' palette-only mode described above.
        CallMember(View(world, 1), "PaintLayout", 7 * 16, 2 * 16, False, False, True, False)
        Assert.Equal(7 + 7 * 16 + 2, CInt(rom(Layout(0, 1) + 2 + 7 * 11)))
        Assert.Equal(&H51 Or 3 << Shift(7, 2), CInt(rom(Attr(0, 1) + 2 + 7 * 12)))
        ' Only screen 1's 704 layout bytes and 192 attribute bytes may change.
        OnlyChanged(before, rom.data, Layout(0, 1), 704, Attr(0, 1), 192)

        ' A right click grabs block (9,6) and its palette (1 + 9\4 + 6\3) And 3 = 1 into the picker.
        Drag(world, MouseButtons.Right, 256 + 9 * 16, 6 * 16, 256 + 9 * 16, 6 * 16)
        ' In the sample, block (x,y) holds 7 + x * 16 + y, so (9,6) gives 157.
        Assert.Equal(7 + 9 * 16 + 6, CInt(picker.SelectedTsa))
        Assert.Equal(1, CInt(picker.SelectedPal))
    End Sub

    <Fact>
    Public Sub PaintingTilesWritesOnlyThatScreen()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim world As ZeldaWorldView = Sample.OpenWorld(rom, 1)
        Dim sv As ZeldaScreenView = View(world, 1)
        Dim L As Integer = Layout(1, 1)
        Dim A As Integer = Attr(1, 1)
        Dim before As Byte() = CType(rom.data.Clone(), Byte())

        ' Plain tile at tile (1,9) of screen 1 (cell 1,0), away from its markers.
        world.SelectedTile = &H5A
        world.SelectedPalette = 3
        ' Pixel 265 - 256 = 9 and pixel 73 both fall in tile 1 and tile 9. The layout byte is L +
        ' 9 + 22.
        Drag(world, MouseButtons.Left, 256 + 1 * 8 + 1, 9 * 8 + 1, 256 + 1 * 8 + 1, 9 * 8 + 1)
        Assert.Equal(&H5A, CInt(rom(L + 9 + 1 * 22)))
        ' Tile (1,9) is in block (0,4), and Shift(0,4) = 0, so the attribute byte is just 3.
        Assert.Equal(3 << Shift(0, 4), CInt(rom(A + 4 + 0 * 12)))
        Assert.Equal(&H5A, sv.NameTable(1, 9).Tile)

        ' Palette only: tile (9,3) keeps its sample value 5 + 72 + 9 + 32.
        world.SelectedPalette = 1
        ' Tile (9,3) is in block (4,1), and Shift(4,1) = 4, so palette 1 gives 16 while the layout
        ' byte keeps 118.
        CallMember(sv, "PaintLayout", 9 * 8, 3 * 8, False, False, True, False)
        Assert.Equal(5 + 72 + 9 + 32, CInt(rom(L + 3 + 9 * 22)))
        Assert.Equal(1 << Shift(4, 1), CInt(rom(A + 1 + 4 * 12)))

        ' 2x2 block from the clipboard at tile (11,13), not aligned.
        world.TsaClipboard = New TSA(1, 2, 3, 4)
        ' The clipboard block is placed column by column from tile (11,13): 1 at (11,13), 2 at
        ' (11,14), 3 at (12,13), 4 at (12,14).
        CallMember(sv, "PaintLayout", 11 * 8, 13 * 8, True, False, False, False)
        Assert.Equal(New Byte() {1, 2}, {rom(L + 13 + 11 * 22), rom(L + 14 + 11 * 22)})
        Assert.Equal(New Byte() {3, 4}, {rom(L + 13 + 12 * 22), rom(L + 14 + 12 * 22)})

        ' Ready-made block from tile &H35: &H24, &H25, &H34, &H35, aligned from (21,9) to (20,8).
        world.SelectedTile = &H35
        world.AlignBlocksToGrid = True
        ' The ready-made block is built from &H35 as top-left &H24, top-right &H25, bottom-left
        ' &H34 and bottom-right &H35. AlignBlocksToGrid moves (21,9) down to the even pair (20,8).
        CallMember(sv, "PaintLayout", 21 * 8, 9 * 8, False, False, False, True)
        Assert.Equal(New Byte() {&H24, &H34}, {rom(L + 8 + 20 * 22), rom(L + 9 + 20 * 22)})
        Assert.Equal(New Byte() {&H25, &H35}, {rom(L + 8 + 21 * 22), rom(L + 9 + 21 * 22)})
        ' All four edits stay inside screen 1 of area 1.
        OnlyChanged(before, rom.data, L, 704, A, 192)
    End Sub

    <Fact>
    Public Sub GrabbingTakesTileBlockAndPaletteFromTheScreen()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim world As ZeldaWorldView = Sample.OpenWorld(rom, 1)
        Dim tiles, blocks As Integer
        ' Each handler counts how many times its event is raised.
        AddHandler world.TileGrabbed, Sub() tiles += 1
        AddHandler world.TsaGrabbed, Sub() blocks += 1
        Dim before As Byte() = CType(rom.data.Clone(), Byte())

        ' Right click on tile (2,6) of screen 1: tile 5 + 16 + 18 + 32, palette (1 + 0 + 3\3 + 1) And 3.
        Drag(world, MouseButtons.Right, 256 + 2 * 8, 6 * 8, 256 + 2 * 8, 6 * 8)
        ' In this screen the sample tile at (x,y) is 5 + 8x + 3y + 32, so (2,6) gives 71.
        Assert.Equal(5 + 16 + 18 + 32, CInt(world.SelectedTile))
        Assert.Equal(3, world.SelectedPalette)
        Assert.Equal(1, tiles)

        ' Block grab at tile (4,2): tiles (4,2), (4,3), (5,2), (5,3); palette (1 + 0 + 1\3 + 1) And 3 = 2.
        CallMember(View(world, 1), "PaintLayout", 4 * 8, 2 * 8, True, True, False, False)
        Dim b As TSA = world.TsaClipboard
        Assert.Equal(New Integer() {75, 78, 83, 86}, {CInt(b.tile1), CInt(b.tile2), CInt(b.tile3), CInt(b.tile4)})
        Assert.Equal(2, world.SelectedPalette)
        Assert.Equal(1, blocks)
        ' Grabbing only reads; the ROM must be byte-for-byte unchanged.
        Assert.Equal(before, rom.data)
    End Sub

    <Fact>
    Public Sub DraggingMarkersMovesThemInTheScreensBytes()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim world As ZeldaWorldView = Sample.OpenWorld(rom, 0)
        ' The view is widened so screen 3, at x 768-1023, has a loaded view.
        world.Size = New Size(1100, 400) ' screen 3 is cell (3,0)
        Dim raised As New List(Of String)
        AddHandler world.CaveExitDragged, Sub() raised.Add("exit")
        AddHandler world.SecretLocationDragged, Sub() raised.Add("secret")
        AddHandler world.BoulderCaveDragged, Sub() raised.Add("boulder")
        AddHandler world.GraveCaveDragged, Sub() raised.Add("grave")
        ' Screen 1 (cell 1,0), blocks: exit (5,2), secret (1,1), boulder (3,2), grave (6,4), armos (10,7).
        Dim move = Sub(fromX As Integer, fromY As Integer, toX As Integer, toY As Integer) _
            Drag(world, MouseButtons.Left, 256 + fromX * 16 + 8, fromY * 16 + 8, 256 + toX * 16 + 8, toY * 16 + 8)
        ' Both bytes are saved so the checks below can confirm that the bits outside each field
        ' are kept.
        Dim chute As Byte = rom(&H1C510 + 1)
        Dim sides As Byte = rom(&H1C790 + 1)

        move(5, 2, 9, 6)
        ' The exit's new block x, 9, goes into the high nibble, and the low nibble is kept.
        Assert.Equal((9 << 4) Or (chute And &HF), CInt(rom(&H1C510 + 1)))
        Assert.Equal((sides And &HF8) Or 5, CInt(rom(&H1C790 + 1)))
        move(1, 1, 12, 3)
        ' Positions are stored as pixel x and pixel y + 64. Block (12,3) gives 192 and 48 + 64 =
        ' 112, at bytes 1-2 of screen 1's 4-byte secret record.
        Assert.Equal(New Byte() {192, 112}, {rom(&H1CC90 + 4 + 1), rom(&H1CC90 + 4 + 2)})
        move(3, 2, 0, 10)
        ' The boulder, grave and armos positions use separate x and y tables with the same pixel +
        ' 64 rule: (0,10) gives 0 and 224.
        Assert.Equal(New Byte() {0, 224}, {rom(&H1C890 + 1), rom(&H1C910 + 1)})
        move(6, 4, 14, 0)
        Assert.Equal(New Byte() {224, 64}, {rom(&H1C990 + 1), rom(&H1CA10 + 1)})
        move(10, 7, 2, 9)
        Assert.Equal(New Byte() {32, 208}, {rom(&H1CA90 + 1), rom(&H1CB10 + 1)})
        ' Moving the armos raises no event. Each of the other four is raised once, in drag order.
        Assert.Equal(New String() {"exit", "secret", "boulder", "grave"}, raised.ToArray())

        ' Screen 3 has secret type &H66: in RedRectForSecret102 mode the red marker sits on the
        ' armos block (12,9) and dragging it moves the armos position, not the secret.
        world.ArmosEditMode = ArmosEditModes.RedRectForSecret102
        ' Screen 3's cell starts at x 768. The armos goes to block (4,1): 64 and 16 + 64 = 80, at
        ' entry 3 of each table.
        Drag(world, MouseButtons.Left, 768 + 12 * 16 + 8, 9 * 16 + 8, 768 + 4 * 16 + 8, 1 * 16 + 8)
        Assert.Equal(New Byte() {64, 80}, {rom(&H1CA90 + 3), rom(&H1CB10 + 3)})
        ' Screen 3's secret record is 12 bytes in, since records are 4 bytes per screen.
        Assert.Equal(New Byte() {48, 64 + 3 * 16}, {rom(&H1CC90 + 12 + 1), rom(&H1CC90 + 12 + 2)})
        ' The event raised is still SecretLocationDragged, even though the armos bytes moved.
        Assert.Equal("secret", raised.Last())
    End Sub

    <Fact>
    Public Sub CustomChrReplacesEachScreensPatternsUntilDisabled()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim chr As Integer = rom.ChrOffset.Offset
        Dim world As ZeldaWorldView = Sample.OpenWorld(rom, 0)
        Dim sv As ZeldaScreenView = View(world, 5)

        ' Pages are 1024 bytes and tiles 16. Tiles 0-127 come from page 3 and 128-255 from page 7,
        ' so tile 130 is tile 2 of page 7.
        world.UseCustomChr(3, 7)
        Dim custom As Bitmap = world.GetScreenPatterns(sv)
        ' GetScreenPatterns also stores its result as the view's Patterns.
        Assert.Same(custom, sv.Patterns)
        AssertTile(rom, custom, 1, chr + 3 * 1024 + 16)
        AssertTile(rom, custom, 130, chr + 7 * 1024 + 2 * 16)

        ' Area 0 screen 5: page 12 and the ChrUsage page (5 Mod 12) from table &HE80.
        world.DisableCustomChr()
        Dim own As Bitmap = world.GetScreenPatterns(sv)
        Assert.Same(own, sv.Patterns)
        AssertTile(rom, own, 1, chr + 12 * 1024 + 16)
        AssertTile(rom, own, 130, chr + 5 * 1024 + 2 * 16)

        ' Area 2 screen 70 lies in the second section: TilePage1 16, TilePage2 18.
        world.AreaData = rom.Areas(2)
        world.ReevaluateEmptyScreens()
        world.RedrawAll()
        Dim section As Bitmap = world.GetScreenPatterns(View(world, 70))
        AssertTile(rom, section, 1, chr + 16 * 1024 + 16)
        AssertTile(rom, section, 130, chr + 18 * 1024 + 2 * 16)

        ' On Form1 the block picker and the arrangers keep the custom banks on another screen and
        ' in another area, until Auto.
        Using form As Form1 = Sample.OpenForm(Sample.OpenRom(), 0)
            ' Arrangers is not public, so its getter is called by name. The arranger's patterns
            ' field is read by reflection.
            Dim arranger As TileArranger = CType(CallMember(form, "get_Arrangers"), ArrangerManager).AddNewArranger()
            Dim arrangerPatterns = Function() GetType(TileArranger).GetField("patterns", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(arranger)
            ' Setting a CHR bank on the form turns custom CHR on.
            form.nudChrA.Value = 3
            ' Focusing another screen and changing area must both leave the same custom bitmap
            ' object in the picker and the arranger.
            For Each change As Action In {Sub() form.worldEditor.SetFocus(View(form.worldEditor, 5)), Sub() form.cboArea.SelectedIndex = 1}
                change()
                Assert.Same(form.worldEditor.GetCustomChr, form.tsaPicker.Patterns)
                Assert.Same(form.worldEditor.GetCustomChr, arrangerPatterns())
            Next
            ' The Auto button's handler restores the selected screen's own patterns to the picker.
            CallMember(form, "btnAutoCHR_Click", form.btnAutoCHR, EventArgs.Empty)
            Assert.Same(form.worldEditor.SelectedScreen.ScreenData.GetPatterns, form.tsaPicker.Patterns)
        End Using
    End Sub

    <Fact>
    Public Sub TsaPickerSelectsBlocksCyclesPalettesAndThinsTheGrid()
        Dim picker As New TsaSelector()
        ' Cells are 16 pixels and there are 16 blocks per row: 40\16 = 2 and 20\16 = 1, so 16 + 2
        ' = 18.
        CallMember(picker, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 40, 20, 0))
        Assert.Equal(18, CInt(picker.SelectedTsa))
        ' Each right click moves the palette on by one and wraps from 3 to 0.
        For Each expected As Integer In {1, 2, 3, 0, 1}
            CallMember(picker, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 40, 20, 0))
            Assert.Equal(expected, CInt(picker.SelectedPal))
        Next

        ' Blocks 1-4 sit at tiles (2,0), (4,0), (6,0), (8,0); skipped blocks show tile 36.
        Dim shown = Function(block As Integer) picker.NameTable(block * 2, 0).Tile
        Dim own = Function(block As Integer) CInt(Program.TSAs.GetTsa(block).tile1)
        picker.TsaDisplayMode = TsaSelector.TsaDisplay.All
        Assert.Equal({own(1), own(2), own(3)}, {shown(1), shown(2), shown(3)})
        ' The palette left by the right clicks (1) is the one used for the shown blocks.
        Assert.Equal(1, picker.NameTable(2, 0).Palette)
        picker.TsaDisplayMode = TsaSelector.TsaDisplay.Second
        ' Second shows only even blocks and Fourth only multiples of four. Skipped blocks show
        ' tile 36.
        Assert.Equal({36, own(2), 36}, {shown(1), shown(2), shown(3)})
        picker.TsaDisplayMode = TsaSelector.TsaDisplay.Fourth
        Assert.Equal({36, 36, own(4)}, {shown(2), shown(3), shown(4)})
        ' If 36 were a real tile of these blocks, the filler checks above would pass no matter
        ' what.
        Assert.DoesNotContain(36, {own(1), own(2), own(3), own(4)})

        ' On Form1, scaled to its font, both pickers keep their 256x256 grid and nothing covers the
        ' Normal / Halves / All choices of a block area, nor the world view's first screen column.
        Using form As Form1 = Sample.OpenForm(Sample.OpenRom(), 0)
            Assert.Equal(New Size(256, 256), form.tsaPicker.Size)
            Assert.Equal(New Size(256, 256), form.TilePicker1.Size)
            ' Positions are checked after Show, once the form has been laid out.
            form.Show()
            ' The world view must start right of Panel1, so the panel never covers its first
            ' column.
            Assert.InRange(form.worldEditor.Left, form.Panel1.Right, form.ClientSize.Width)
            For Each radio As RadioButton In {form.radTsaNormal, form.radTsaHalf, form.radTsaAll}
                ' Both a corner point and the centre point of each radio button must hit that
                ' button, so no sibling overlaps it.
                For Each spot As Point In {radio.Location + New Size(1, 1), radio.Location + New Size(radio.Width \ 2, radio.Height \ 2)}
                    Assert.Same(radio, form.Panel1.GetChildAtPoint(spot, GetChildAtPointSkip.Invisible))
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TilePickerAndPaletteControlReachTheWorldView()
        Dim form As New Form1()
        Try
            ' Tile (5,2) of the picker (16-pixel cells) is tile 37.
            CallMember(form.TilePicker1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5 * 16 + 3, 2 * 16 + 3, 0))
            Assert.Equal(37, CInt(form.worldEditor.SelectedTile))
            ' Group 3 at (88,32); the gap at x 80 picks nothing.
            CallMember(form.PaletteControl1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 88 + 40, 32 + 8, 0))
            Assert.Equal(3, form.worldEditor.SelectedPalette)
            ' A click in the gap at x 80 leaves the palette at 3.
            CallMember(form.PaletteControl1, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 80, 12, 0))
            Assert.Equal(3, form.worldEditor.SelectedPalette)
        Finally
            ' The form is disposed even if an assertion fails.
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub DisplayOptionsShowAndHideMarkers()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim world As ZeldaWorldView = Sample.OpenWorld(rom, 0)
        Dim sv As ZeldaScreenView = View(world, 1)
        ' Screen 1 (cell 1,0): boulder at pixel (48,32), grave (96,64), armos (160,112).
        Dim colourAt = Function(x As Integer, y As Integer) Paint(sv).GetPixel(256 + x + 5, y + 5).ToArgb()
        Dim orange As Integer = Color.Orange.ToArgb()
        Dim green As Integer = Color.Green.ToArgb()
        Dim pink As Integer = Color.HotPink.ToArgb()

        ' The boulder marker shows only once the screen has focus, or for all screens when
        ' ShowAllSecrets is on.
        Assert.NotEqual(orange, colourAt(48, 32))
        world.SetFocus(sv)
        Assert.Equal(orange, colourAt(48, 32))
        world.ClearFocus()
        world.ShowAllSecrets = True
        Assert.Equal(orange, colourAt(48, 32))
        Assert.Equal(green, colourAt(96, 64))
        Assert.Equal(pink, colourAt(160, 112))

        ' Each cave kind can be hidden even with ShowAllSecrets on.
        world.ShowBoulderCaves = False
        world.ShowGraveCaves = False
        Assert.NotEqual(orange, colourAt(48, 32))
        Assert.NotEqual(green, colourAt(96, 64))
        world.ArmosEditMode = ArmosEditModes.RedRectForSecret102
        ' RedRectForSecret102 hides the pink armos mark, and so does ShowArmosSecrets False in
        ' Normal mode.
        Assert.NotEqual(pink, colourAt(160, 112))
        world.ArmosEditMode = ArmosEditModes.Normal
        world.ShowArmosSecrets = False
        Assert.NotEqual(pink, colourAt(160, 112))
    End Sub

    <Fact>
    Public Sub ClearingAScreenFillsItsLayoutOnly()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim tiles As ZeldaScreenView = View(Sample.OpenWorld(rom, 1), 1)
        Dim before As Byte() = CType(rom.data.Clone(), Byte())
        ' Filling with a byte writes all 32 x 22 tiles. The check wants each attribute byte to
        ' equal 2 at its block's shift, so the byte's other fields end up zero.
        tiles.ClearScreen(CByte(&H77), CByte(2))
        For x As Integer = 0 To 31
            For y As Integer = 0 To 21
                Assert.Equal(&H77, CInt(rom(Layout(1, 1) + y + x * 22)))
                Assert.Equal(2 << Shift(x \ 2, y \ 2), CInt(rom(Attr(1, 1) + y \ 2 + (x \ 2) * 12)))
            Next
        Next
        ' With a block fill, even x takes tiles 1-2 and odd x tiles 3-4. Even y takes tiles 1 and
        ' 3.
        tiles.ClearScreen(New TSA(1, 2, 3, 4), CByte(1))
        Assert.Equal(New Byte() {1, 2, 3, 4}, {rom(Layout(1, 1) + 20), rom(Layout(1, 1) + 21), rom(Layout(1, 1) + 20 + 31 * 22), rom(Layout(1, 1) + 21 + 31 * 22)})
        ' Block (15,10) has Shift = 2, so palette 1 gives 4.
        Assert.Equal(1 << Shift(15, 10), CInt(rom(Attr(1, 1) + 10 + 15 * 12)))
        OnlyChanged(before, rom.data, Layout(1, 1), 704, Attr(1, 1), 192)

        ' Area 0 uses block screens, and there the TSA fill writes nothing at all.
        Dim blocks As ZeldaScreenView = View(Sample.OpenWorld(rom, 0), 1)
        before = CType(rom.data.Clone(), Byte())
        blocks.ClearScreen(New TSA(1, 2, 3, 4), CByte(1))
        Assert.Equal(before, rom.data)
        ' The byte fill on a block screen covers 16 x 11 layout bytes and every attribute byte.
        blocks.ClearScreen(CByte(&H42), CByte(3))
        For x As Integer = 0 To 15
            For y As Integer = 0 To 10
                Assert.Equal(&H42, CInt(rom(Layout(0, 1) + y + x * 11)))
                Assert.Equal(3 << Shift(x, y), CInt(rom(Attr(0, 1) + y + x * 12)))
            Next
        Next
        ' Only the first 176 layout bytes may change here.
        OnlyChanged(before, rom.data, Layout(0, 1), 176, Attr(0, 1), 192)
    End Sub

    <Fact>
    Public Sub RevealModesEditAndMoveTheRevealMacros()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim world As ZeldaWorldView = Sample.OpenWorld(rom, 1)
        Dim sv As ZeldaScreenView = View(world, 1)
        ' Area 1 screen 1: secret reveal tiles &H79-&H7C at (4,6), (4,7), (5,6), (5,7).
        Dim secret As Integer = &H1CE90 + &H4000 + 21
        Dim armos As Integer = &H1D910 + &H4000 + 21
        Dim layoutByte As Byte = rom(Layout(1, 1) + 7 + 5 * 22)
        world.EditRevealMode = True
        world.SelectedTile = &HAB

        ' In EditRevealMode, painting on a reveal tile's cell writes the reveal record instead of
        ' the layout. Cell (5,7) is the fourth tile, at 3 * 5 + 1.
        CallMember(sv, "PaintLayout", 5 * 8, 7 * 8, False, False, False, False)
        Assert.Equal(&HAB, CInt(rom(secret + 3 * 5 + 1)))
        Assert.Equal(layoutByte, rom(Layout(1, 1) + 7 + 5 * 22))
        ' The view shows the new tile even though the layout byte is unchanged.
        Assert.Equal(&HAB, sv.NameTable(5, 7).Tile)
        ' Armos reveal cell (3,2) is its third tile.
        Dim armosLayout As Byte = rom(Layout(1, 1) + 2 + 3 * 22)
        ' The armos reveal uses the same 5-byte entries, and cell (3,2) is entry 2.
        CallMember(sv, "PaintLayout", 3 * 8, 2 * 8, False, False, False, False)
        Assert.Equal(&HAB, CInt(rom(armos + 2 * 5 + 1)))
        Assert.Equal(armosLayout, rom(Layout(1, 1) + 2 + 3 * 22))

        ' Move mode: drag the reveal marker from block (2,3) to block (7,5) of screen 1.
        world.MoveRevealMode = True
        ' Moving the marker from block (2,3) to block (7,5) places the tiles column by column from
        ' tile (14,10).
        Drag(world, MouseButtons.Left, 256 + 2 * 16 + 8, 3 * 16 + 8, 256 + 7 * 16 + 8, 5 * 16 + 8)
        Dim cells(,) As Integer = {{14, 10}, {14, 11}, {15, 10}, {15, 11}}
        For n As Integer = 0 To 3
            ' The address is &H6530 + y + x * 22. The first tile gives 25904 + 10 + 308 = &H666E.
            Dim address As Integer = &H6530 + cells(n, 1) + cells(n, 0) * 22
            Assert.Equal(address, rom(secret + n * 5 + 3) Or (CInt(rom(secret + n * 5 + 4)) << 8))
        Next
        ' The move changes only the addresses. Tile1 is still &H79, and the view shows it at its
        ' new cell.
        Assert.Equal(&H79, CInt(rom(secret + 1)))
        Assert.Equal(&H79, sv.NameTable(14, 10).Tile)
    End Sub
End Class
