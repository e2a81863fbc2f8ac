Imports System.IO
Imports Infedit.Dalritia.Core.TypeConverters
Imports Infedit.Welvovex.Util

''' <summary>The rules the editor rests on: the format text, its expressions and conversions.</summary>
Public Class RuleTests
    <Fact>
    Public Sub RomSpecGroupsByIndentAndReadsIntegers()
        ' The text mixes tab and space indents and has a comment line, a blank line, a bare name
        ' and a second block spelled "area:". The asserts below show how each of these is grouped.
        Dim text As String = String.Join(vbLf, {
            "// comment",
            "Rom:",
            "    Area:",
            vbTab & vbTab & "Index = $10",
            "",
            "    " & vbTab & "Flag",
            "    area:",
            "        Hex = &H1F",
            "        C = 0x1F",
            "        Bad = x1",
            "Top = 5"})
        Dim spec As New RomSpec(New StringReader(text))
        ' A "$" prefix reads as hex, so "$10" gives 16.
        Assert.Equal(16, spec.GetInteger("Rom.Area.Index"))
        ' A line with a name and no "=" still makes a node, and its Value is empty.
        Assert.Equal(String.Empty, spec.GetNode("Rom.Area.Flag").Value)
        ' "Top" has no indent, so it closes the Rom group and becomes a top-level key rather than
        ' a child of Rom.
        Assert.Equal(5, spec.GetInteger("Top"))
        ' Path lookup does not match "rom" to "Rom" and returns Nothing instead of throwing.
        Assert.Null(spec.GetNode("rom"))
        ' GetGroup does match across case, so it gathers both "Area" and "area" in file order.
        ' areas(1) is the lower-case block that holds Hex and C.
        Dim areas As IList(Of RomSpecNode) = spec.GetNode("Rom").GetGroup("AREA")
        Assert.Equal(2, areas.Count)
        ' The VB form "&H1F" and the C form "0x1F" both read as 31.
        Assert.Equal(31, areas(1).GetInteger("Hex"))
        Assert.Equal(31, areas(1).GetInteger("C"))
        ' "x1" fits no integer form, so the key exists but its value is rejected.
        Assert.Throws(Of RomSpecValueException)(Function() areas(1).GetInteger("Bad"))
        ' The dotted path stops at the first Area block, which has no Hex. It does not go on to
        ' the second block where Hex is.
        Assert.Throws(Of RomSpecValueMissingException)(Function() spec.GetInteger("Rom.Area.Hex"))
        ' A value after a group's colon on the same line fails when the text is parsed, not later
        ' when it is read.
        Assert.Throws(Of RomSpecException)(Function() New RomSpec(New StringReader("Rom: x")))
    End Sub

    <Fact>
    Public Sub ExpressionsFollowPrecedenceAndVariables()
        Dim p As New ExpressionParser()
        p.SetValue("screen", 3)
        ' "*" binds tighter than "+": 2 + 12 = 14.
        Assert.Equal(14.0, p.Evaluate("2 + 3 * 4"))
        ' Subtraction runs left to right: (8 - 3) - 2 = 3, not 8 - 1 = 7.
        Assert.Equal(3.0, p.Evaluate("8-3-2"))
        ' Expressions take the same "$" hex prefix as the format text: 31 + 1.
        Assert.Equal(32.0, p.Evaluate("$1F + 1"))
        Assert.Equal(20.0, p.Evaluate("(2 + 3) * 4"))
        Assert.Equal(0.0, p.Evaluate("7 / 2 % 2"))
        ' Unary minus applies to single operands, and "SCREEN" finds the value stored as "screen".
        ' So -2 * -3 + 10 = 16.
        Assert.Equal(16.0, p.Evaluate("-2 * -SCREEN + 10"))
        ' Each of these throws ExpressionParseException instead of returning a value: an unset
        ' variable, a trailing operator, an unbalanced parenthesis on either side, a fraction, and
        ' a stray symbol.
        For Each bad As String In {"area + 1", "1 +", "2)", "(1", "1.5", "#"}
            Assert.Throws(Of ExpressionParseException)(Function() p.Evaluate(bad))
        Next
    End Sub

    ''' <summary>
    ''' Builds an Area node with two Sections, each with ScreenCount 0. The first starts at
    ''' FirstIndex 0 and the second at secondFirst. The Type line is left out when type is Nothing.
    ''' </summary>
    Private Shared Function AreaFormat(ByVal index As Integer, ByVal type As String, ByVal secondFirst As Integer) As RomSpecNode
        Dim lines As New List(Of String) From {"Area:", "    Name = Test", "    Index = " & index, "    LayoutFormat = TileList"}
        If type IsNot Nothing Then lines.Add("    Type = " & type)
        For Each first As Integer In {0, secondFirst}
            lines.AddRange({"    Section:", "        FirstIndex = " & first, "        ScreenCount = 0", "        oPalette = $1C393"})
        Next
        Return New RomSpec(New StringReader(String.Join(vbLf, lines))).GetNode("Area")
    End Function

    <Fact>
    Public Sub AreaFormatIsChecked()
        Dim rom As ZeldaRom = Sample.OpenRom()
        ' With no Type line the area is Overworld. "cave" in lower case still maps to Cave.
        Assert.Equal(AreaType.Overworld, New AreaData(rom, 1, AreaFormat(1, Nothing, 0)).AreaType)
        Assert.Equal(AreaType.Cave, New AreaData(rom, 1, AreaFormat(1, "cave", 0)).AreaType)
        ' The index given to AreaData (2) must match the format's Index (1).
        Assert.Throws(Of RomSpecException)(Function() New AreaData(rom, 2, AreaFormat(1, Nothing, 0)))
        ' A second section that starts at 1 is rejected, while one that starts at 0, as in the
        ' lines above, is accepted.
        Assert.Throws(Of RomSpecException)(Function() New AreaData(rom, 1, AreaFormat(1, Nothing, 1)))
        ' This format accepts "cave" but rejects "Dungeon" as its Type.
        Assert.Throws(Of RomSpecException)(Function() New AreaData(rom, 1, AreaFormat(1, "Dungeon", 0)))
    End Sub

    <Fact>
    Public Sub HexAndByteTextConvert()
        ' Spaces and tabs anywhere are skipped, and hex digits of either case pair up into bytes:
        ' "1A" and "2b".
        Assert.Equal(New Byte() {&H1A, &H2B}, ParseHex(" 1 A" & vbTab & "2b "))
        ' An odd number of digits or a non-hex character gives Nothing. Empty text gives an empty
        ' array, not Nothing.
        Assert.Null(ParseHex("1A2"))
        Assert.Null(ParseHex("1G2"))
        Assert.Empty(ParseHex(""))
        ' A "$" prefix reads hex and anything else reads decimal. Results must fit 0-255.
        Assert.Equal(CByte(255), ParseByte("$ff"))
        Assert.Equal(CByte(10), ParseByte("$a"))
        Assert.Equal(CByte(255), ParseByte("255"))
        ' Each case throws: out of range either way, a bare or oversized "$" value, empty text,
        ' and non-numeric text.
        For Each bad As String In {"256", "-1", "$", "$100", "", "x"}
            Assert.Throws(Of Exception)(Function() ParseByte(bad))
        Next
        ' Output uses "$" and two lower-case hex digits, padded with a leading zero.
        Assert.Equal("$0a", FormatByte(10))
    End Sub

    <Fact>
    Public Sub SecretRevealMacroReadsAndWritesTilesAndAddresses()
        Dim rom As ZeldaRom = Sample.OpenRom()
        Dim screen As ScreenData = rom.Areas(1).Screens(25)
        ' Reveal records are 21 bytes per screen, so screen 25's record starts 25 * 21 = 525 bytes
        ' past the table base.
        Dim offset As Integer = &H1CE90 + &H4000 + 25 * 21
        ' Sample: secret at pixel (160, 144), so tile (20, 10); tiles &H91.. at (x, y), (x, y+1), (x+1, y), (x+1, y+1).
        Dim d As SecretRevealData = screen.GetSecretReveal()
        Assert.True(d.Valid)
        ' Tile numbers rise by one from Tile1 to Tile4: &H91 at (20,10) up to &H94 at (21,11).
        Assert.Equal(New Byte() {&H91, 20, 10}, {d.Tile1.Tile, d.Tile1.X, d.Tile1.Y})
        Assert.Equal(New Byte() {&H94, 21, 11}, {d.Tile4.Tile, d.Tile4.X, d.Tile4.Y})

        ' Only Tile3 is replaced, so the write below must change just that tile's bytes.
        d.Tile3 = New SecretRevealTile With {.Tile = &H11, .X = 3, .Y = 4}
        screen.SetSecretReveal(d)
        ' A9 11 8D lo hi at +10, address &H6530 + 4 + 3 * 22 = &H6576.
        Assert.Equal(New Byte() {&HA9, &H11, &H8D, &H76, &H65}, rom.data.Skip(offset + 10).Take(5).ToArray())
        ' Reading the record back gives the same Tile3, so writing and reading agree.
        Assert.Equal(d.Tile3, screen.GetSecretReveal().Tile3)

        Dim armosOffset As Integer = &H1D910 + &H4000 + 25 * 21
        ' The 21-byte armos record is copied first so bytes past the edited tile can be compared
        ' afterwards.
        Dim before As Byte() = rom.data.Skip(armosOffset).Take(21).ToArray()
        Dim a As SecretRevealData = screen.GetArmosReveal()
        a.Tile1 = New SecretRevealTile With {.Tile = &H22, .X = 0, .Y = 0}
        screen.SetArmosReveal(a)
        ' Tile1's number lands at byte 1 of the record. Bytes 2-20 must keep their earlier values.
        Assert.Equal(&H22, rom.data(armosOffset + 1))
        Assert.Equal(before.Skip(2).ToArray(), rom.data.Skip(armosOffset + 2).Take(19).ToArray())

        ' Area 0 screen 5 has no reveal macro in the sample, so Valid is False rather than an
        ' exception being thrown.
        Assert.False(rom.Areas(0).Screens(5).GetSecretReveal().Valid)
    End Sub

    <Fact>
    Public Sub EnumDescriptionTypeConverterMapsBothWays()
        Dim c As New EnumDescriptionTypeConverter(GetType(ItemNames))
        ' Both the spaced text and the underscore member name convert to the member.
        Assert.Equal(ItemNames.White_Sword, c.ConvertFrom("White Sword"))
        Assert.Equal(ItemNames.White_Sword, c.ConvertFrom("White_Sword"))
        ' Text that names no member comes back unchanged as a String.
        Assert.Equal("Sword of none", c.ConvertFrom("Sword of none"))
        Assert.Equal("White Sword", c.ConvertTo(ItemNames.White_Sword, GetType(String)))
        ' ConvertTo also accepts a member name as a string and gives its spaced form.
        Assert.Equal("White Sword", c.ConvertTo("White_Sword", GetType(String)))
        Assert.Equal("Sword of none", c.ConvertTo("Sword of none", GetType(String)))
        ' A value with no member converts to its plain number.
        Assert.Equal("9", c.ConvertTo(CType(9, ItemNames), GetType(String)))
    End Sub

    <Fact>
    Public Sub EnumDescConverterMapsBothWays()
        Dim c As New EnumDescConverter(GetType(ItemType))
        ' The "code - words" text and the bare member name both convert to the member. Unmatched
        ' text passes through unchanged.
        Assert.Equal(ItemType.ContainerHeart, c.ConvertFrom("1A - Container Heart"))
        Assert.Equal(ItemType.ContainerHeart, c.ConvertFrom("ContainerHeart"))
        Assert.Equal("1A - Heart", c.ConvertFrom("1A - Heart"))
        Assert.Equal("1A - Container Heart", c.ConvertTo(ItemType.ContainerHeart, GetType(String)))
        Assert.Equal("1A - Container Heart", c.ConvertTo("ContainerHeart", GetType(String)))
        ' For a name the enum lacks, GetEnumDescription returns the enum type's ToString text.
        Assert.Equal(GetType(YupNopeOptions).ToString(), EnumDescConverter.GetEnumDescription(GetType(YupNopeOptions), "Maybe"))
    End Sub

    <Fact>
    Public Sub RomFormatValuesAreReadFromAttributesOrChildElements()
        Dim doc As New Xml.XmlDocument()
        ' oDweller comes from an attribute with a "$" prefix, and oTextPtr from a child element
        ' with an "&H" prefix ("&amp;" is the XML escape for "&").
        doc.LoadXml("<CaveData oDweller=""$6E7F""><oTextPtr>&amp;H45B2</oTextPtr></CaveData>")
        Dim format As New CaveDataFormat(doc.DocumentElement)
        ' The attribute named oDweller fills the property named oDwellerList.
        Assert.Equal(&H6E7F, format.oDwellerList)
        Assert.Equal(&H45B2, format.oTextPtr)
    End Sub
End Class
