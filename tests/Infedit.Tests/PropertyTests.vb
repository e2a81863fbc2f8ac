''' <summary>
''' The property grid's proxies: each edit must land on the bytes the format gives for it, in the
''' array that Save writes (ZeldaRom.data).
''' </summary>
Public Class PropertyTests
    ' Per-screen table offset for area 1 (tables are base + area * $4000 + screen).
    Private Const A1 As Integer = &H4000

    ''' <summary>Selects the grid's row of that label; categories hold the rows.</summary>
    Private Shared Sub SelectRow(ByVal grid As PropertyGrid, ByVal label As String)
        ' SelectedGridItem may be any row, so the walk climbs to the root. The root's children are
        ' categories whose children are rows, and Single fails if the label is missing or appears
        ' twice.
        Dim root As GridItem = grid.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        root.GridItems.Cast(Of GridItem)().SelectMany(Function(c) c.GridItems.Cast(Of GridItem)()).Single(Function(r) r.Label = label).Select()
    End Sub

    ''' <summary>The grid's value box must show the selected row's value as it is now.</summary>
    Private Shared Sub AssertGridShowsCurrentValue(ByVal grid As PropertyGrid)
        Dim row As GridItem = grid.SelectedGridItem
        Dim box As Control = grid
        ' Descends through the grid's controls, taking the first TextBox or the first control with
        ' children, until it reaches the edit box.
        While Not TypeOf box Is TextBox
            box = box.Controls.Cast(Of Control)().First(Function(c) TypeOf c Is TextBox OrElse c.Controls.Count > 0)
        End While
        ' Converting the row's current value with its own converter catches a box that still shows
        ' text from before the selection changed.
        Assert.Equal(row.PropertyDescriptor.Converter.ConvertToString(row.Value), box.Text)
    End Sub

    <Fact>
    Public Sub ScreenPositionsAreTilesBelowTheStatusBarAndRedraw()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim p As New ScreenDataProxy With {.Data = rom.Areas(1).Screens(25)}
        Dim redraws As Integer = 0
        AddHandler p.VisualChange, Sub(sender, e) redraws += 1
        ' s indexes area 1's per-screen tables; the secret table has four bytes per screen.
        Dim s As Integer = A1 + 25, secret As Integer = &H1CC90 + A1 + 25 * 4
        ' Sample (v = 26): boulder (192, 144), grave Y 176, armos Y 224, secret (160, 144).
        Assert.Equal(12, p.BoulderX)
        Assert.Equal(5, p.BoulderY)
        Assert.Equal(7, p.GraveY)
        Assert.Equal(CByte(10), p.ArmosY)
        Assert.Equal(CByte(10), p.SecretX)
        Assert.Equal(CByte(5), p.SecretY)

        p.BoulderX = 3 : p.BoulderY = 2 : p.GraveX = 4 : p.GraveY = 0
        p.ArmosX = 15 : p.ArmosY = 11 : p.SecretX = 1 : p.SecretY = 3
        p.SecretType = &H63 : p.ChestItem = ItemNames.White_Sword : p.ArmosItem = &HFE
        ' Each of the eleven setters above raises VisualChange once.
        Assert.Equal(11, redraws)

        ' Writing reverses the read: X 3 becomes 48, Y 2 becomes 64 + 2 * 16 = 96, and armos Y 11
        ' becomes 240; the secret entry keeps its trailing &HFF.
        Assert.Equal(48, rom.data(&H1C890 + s))
        Assert.Equal(96, rom.data(&H1C910 + s))
        Assert.Equal(64, rom.data(&H1C990 + s))
        Assert.Equal(64, rom.data(&H1CA10 + s))
        Assert.Equal(240, rom.data(&H1CA90 + s))
        Assert.Equal(240, rom.data(&H1CB10 + s))
        Assert.Equal(New Byte() {&H63, 16, 112, &HFF}, rom.data.Skip(secret).Take(4).ToArray())
        Assert.Equal(2, rom.data(&H1C810 + s))
        Assert.Equal(&HFE, rom.data(&H1CB90 + s))
        ' The next screen's bytes are its own: boulder X ((27 + 2) Mod 16) * 16.
        Assert.Equal(208, rom.data(&H1C890 + s + 1))

        ' On Form1 the grid shows the newly selected screen's values, not the last screen's.
        Using form As Form1 = Sample.OpenForm(Sample.OpenRom(), 0)
            SelectRow(form.PropertyGrid1, "Boulder Stairway X")
            ' Moving focus to screen 2 while a row is selected must refresh both the screen label
            ' and the grid's value box.
            form.worldEditor.SetFocus(View(form.worldEditor, 2))
            Assert.Equal("Screen 02", form.lblScreen.Text)
            AssertGridShowsCurrentValue(form.PropertyGrid1)
        End Using
    End Sub

    <Fact>
    Public Sub ScreenBitFieldsKeepTheirNeighbours()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim p As New ScreenDataProxy With {.Data = rom.Areas(0).Screens(30)}
        Dim redraws As Integer = 0
        AddHandler p.VisualChange, Sub(sender, e) redraws += 1
        ' Sample screen 30: chute &H28, type &H68, enemy_type &H9E, mixed &H3C, sides &H0E.
        Assert.Equal(2, p.CaveExitX)
        Assert.Equal(7, p.CaveExitY)
        ' CaveType is the type byte's high six bits, &H68 >> 2 = 26; the enemy byte &H9E gives
        ' MonsterType from its low six bits and EnemyQty from its top two (2 for Count5).
        Assert.Equal(26, CInt(p.CaveType))
        Assert.Equal(YupNopeOptions.Yup, p.Zora)
        Assert.Equal(YupNopeOptions.Nope, p.WaveSfx)
        Assert.Equal(CByte(30), p.MonsterType)
        Assert.Equal(ScreenDataProxy.EnemyCountOptions.Count5, p.EnemyQty)
        Assert.Equal(YupNopeOptions.Yup, p.FromSides)

        ' The type byte's low two bits are set directly, so the CaveType write must keep them: 5
        ' << 2 Or 3 = &H17.
        rom.data(&H1C590 + 30) = &H6B
        p.CaveType = CType(5, CaveContents)
        p.Zora = YupNopeOptions.Nope : p.WaveSfx = YupNopeOptions.Yup
        p.MonsterType = 5 : p.EnemyQty = ScreenDataProxy.EnemyCountOptions.Count6
        p.FromSides = YupNopeOptions.Nope : p.MixedEnemies = YupNopeOptions.Yup
        ' Among these edits, only the cave exit setters raise VisualChange.
        Assert.Equal(0, redraws)
        p.CaveExitX = 5 : p.CaveExitY = 3
        Assert.Equal(2, redraws)

        Assert.Equal(&H17, rom.data(&H1C590 + 30))
        ' Chute becomes 5 << 4 with bit 3 cleared and bit 2 set, giving &H54. The enemy byte
        ' becomes 3 << 6 Or 5 = &HC5, and the mixed byte gains bit 7. Sides drops bit 3 and stores
        ' Y 3 as 2.
        Assert.Equal(&H54, rom.data(&H1C510 + 30))
        Assert.Equal(&HC5, rom.data(&H1C610 + 30))
        Assert.Equal(&HBC, rom.data(&H1C690 + 30))
        Assert.Equal(&H2, rom.data(&H1C790 + 30))
        ' Screen 31's byte still matches a fresh copy, so the edits stayed within screen 30.
        Assert.Equal(Sample.OpenRom().data(&H1C510 + 31), rom.data(&H1C510 + 31))
    End Sub

    <Fact>
    Public Sub GlobalItemsAreEditedAsHexText()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim g As New GlobalOptionsProxy With {.Rom = rom}
        Assert.Equal(ItemType.FiveRupees, g.OverworldItemType)
        ' Values show as $ and lowercase hex; on input, text with $ is read as hex and plain
        ' digits such as "32" as decimal.
        Assert.Equal("$80", g.OverworldItemX)
        Assert.Equal("$a0", g.ArmosItemY)

        g.OverworldItemType = ItemType.Raft : g.OverworldItemX = "$1a" : g.OverworldItemY = "32" : g.OverworldItemLocation = "$7f"
        g.ArmosItemType = ItemType.Ladder : g.ArmosItemX = "$30" : g.ArmosItemY = "$b0" : g.ArmosItemLocation = "12"
        Assert.Equal(&HC, rom.data(ZeldaRom.oOverworldItemType))
        Assert.Equal(&H1A, rom.data(ZeldaRom.oOverworldItemX))
        Assert.Equal(32, rom.data(ZeldaRom.oOverworldItemY))
        Assert.Equal(&H7F, rom.data(ZeldaRom.oOverworldItemLocation))
        Assert.Equal(&HD, rom.data(ZeldaRom.oArmosItemType))
        Assert.Equal(&H30, rom.data(ZeldaRom.oArmosItemX))
        Assert.Equal(&HB0, rom.data(ZeldaRom.oArmosItemY))
        Assert.Equal(12, rom.data(ZeldaRom.oArmosItemLocation))
    End Sub

    <Fact>
    Public Sub AreaOptionsUseTheAreasOwnTable()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim p As New AreaOptionsProxy With {.Area = rom.Areas(1)}
        ' Area 1's table is at its bank start plus &H400, &H20410. The sample gives respawn Y &H8D
        ' + 16 = &H9D and warp cave 4 as 3 * 3 + 1 + 1 = 11.
        Assert.Equal("$45", p.RespawnScreen)
        Assert.Equal("$9d", p.RespawnY)
        Assert.Equal("$0b", p.WarpCave4)
        ' Respawn X is not in the area's table; it is the single byte at &H17059.
        Assert.Equal("$78", p.RespawnX)

        p.RespawnScreen = "$12" : p.RespawnY = "$5d" : p.RespawnX = "$40"
        p.WarpCave1 = "1" : p.WarpCave2 = "2" : p.WarpCave3 = "3" : p.WarpCave4 = "4"
        p.EnemyCount1 = "5" : p.EnemyCount2 = "6" : p.EnemyCount3 = "7" : p.EnemyCount4 = "8"
        Assert.Equal(New Byte() {&H12, &H5D, 1, 2, 3, 4, 5, 6, 7, 8}, rom.data.Skip(&H20410).Take(10).ToArray())
        Assert.Equal(&H40, rom.data(&H17059))
        ' Area 0's table is untouched.
        Assert.Equal(New Byte() {&H77, &H8D, 1, 4, 7, 10, 1, 2, 3, 4}, rom.data.Skip(&H1C410).Take(10).ToArray())
    End Sub

    <Fact>
    Public Sub CaveEditsKeepFlagBitsAndShareGlobals()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim c As New CaveDataProxy With {.Area = rom.Areas(2), .CaveIndex = 3}
        ' Area 2's cave table starts at &H24010 + &H410 with three item bytes per cave, so cave
        ' 3's items begin 9 bytes in.
        Const items As Integer = &H24010 + &H410 + 9, text As Integer = &H45B2 + 3
        ' Sample cave 3 of area 2: items &HCB &H0C &H4D, prices 27 28 29, dweller &H5B, text &H86.
        Assert.Equal(ItemType.MagicKey, c.Item1)
        Assert.Equal(YupNopeOptions.Yup, c.NegativePrices)
        Assert.Equal(YupNopeOptions.Nope, c.PayMeToTalk)
        Assert.Equal(YupNopeOptions.Yup, c.ShowItems)
        Assert.Equal(CByte(28), c.Price2)
        Assert.Equal(CaveDataProxy.CaveStrings.str3, c.CaveString)
        Assert.True(c.WhiteMystery)

        c.Item1 = ItemType.Raft : c.SpecialSword = YupNopeOptions.Nope
        c.Item2 = ItemType.NothingAtAll : c.PayMeToTalk = YupNopeOptions.Yup : c.GivesMoney = YupNopeOptions.Yup
        c.Item3 = ItemType.Sword : c.ShowPrices = YupNopeOptions.Yup : c.ShowItems = YupNopeOptions.Nope
        c.Price2 = 200
        ' Each setter replaces only its own part of a byte: Raft &HC keeps bit 7 but loses bit 6,
        ' and Sword gives &H81 because ShowPrices sets bit 7 and ShowItems clears bit 6.
        Assert.Equal(New Byte() {&H8C, &HFF, &H81}, rom.data.Skip(items).Take(3).ToArray())
        Assert.Equal(New Byte() {27, 200, 29}, rom.data.Skip(&H24010 + &H450 + 9).Take(3).ToArray())

        c.CaveDweller = "$59" : c.CanGetItems = YupNopeOptions.Yup
        c.CaveString = CaveDataProxy.CaveStrings.str10 : c.WhiteMystery = False
        Assert.Equal(&H59, rom.data(ZeldaRom.oCaveDwellerList + 3))
        Assert.Equal(&H60, rom.data(text))
        ' The dweller and text lists are indexed by cave alone, so area 0's cave 3 reads the edit
        ' made through area 2.
        Dim other As New CaveDataProxy With {.Area = rom.Areas(0), .CaveIndex = 3}
        Assert.Equal("$59", other.CaveDweller)
        Assert.Equal(CaveDataProxy.CaveStrings.str10, other.CaveString)
        ' Area 0's own cave 3 items are untouched: (9 + j) And &H3F Or ((3 + j) Mod 4) << 6.
        Assert.Equal(&HC9, rom.data(&H1C010 + &H410 + 9))

        ' On Form1 the grid shows the chosen cave's values, not cave 0's.
        Using form As Form1 = Sample.OpenForm(Sample.OpenRom(), 0)
            form.mnuEditCaves.PerformClick()
            SelectRow(form.PropertyGrid1, "Item 1")
            ' Choosing cave 5 with the Item 1 row selected must refresh the grid rather than leave
            ' cave 0's value.
            form.cboCaves.SelectedIndex = 5
            AssertGridShowsCurrentValue(form.PropertyGrid1)
        End Using
    End Sub

    <Fact>
    Public Sub SavedDataHoldsExactlyTheEdits()
        ' Save writes ZeldaRom.data as it is, so every edit must be in it and nothing else.
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim screen As New ScreenDataProxy With {.Data = rom.Areas(2).Screens(70)}
        screen.BoulderX = 1
        screen.CaveExitY = 8
        Dim area As New AreaOptionsProxy With {.Area = rom.Areas(3)}
        area.WarpCave2 = "$ee"
        Dim cave As New CaveDataProxy With {.Area = rom.Areas(3), .CaveIndex = 19}
        cave.Price3 = 1
        Dim g As New GlobalOptionsProxy With {.Rom = rom}
        g.ArmosItemX = "$00"

        Dim fresh As Byte() = Sample.OpenRom().data
        ' The sorted comparison fails on any extra or missing write.
        Dim changed As Integer() = Enumerable.Range(0, fresh.Length).Where(Function(i) rom.data(i) <> fresh(i)).ToArray()
        Dim s As Integer = 2 * &H4000 + 70
        ' Boulder X 1 is 16 pixels, and cave exit Y 8 is stored as 7. Area 3's table is at &H1C010
        ' + 3 * &H4000, with warp cave 2 at &H403 and cave 19's third price at &H450 + 19 * 3 + 2.
        Dim expected As Integer() = {ZeldaRom.oArmosItemX, &H1C790 + s, &H1C890 + s,
                                     &H1C010 + 3 * &H4000 + &H403, &H1C010 + 3 * &H4000 + &H450 + 59}
        Assert.Equal(expected.OrderBy(Function(i) i), changed)
        Assert.Equal(16, rom.data(&H1C890 + s))
        ' Only the low three bits are checked, since the sides byte's other bits keep their sample
        ' values.
        Assert.Equal(7, rom.data(&H1C790 + s) And 7)
    End Sub
End Class
