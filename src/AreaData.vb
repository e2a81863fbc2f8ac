' Loads one game area from a ROM spec node and exposes its memory banks, screens, section graphics
' and the ROM-stored settings tied to it. The constructor reads the node's name, layout format,
' index and type, picks 16 KB banks for screen data, layouts and attributes, then builds
' ScreenData objects section by section and calls LoadOffsets last. Each section's pattern tables
' are built on first request and cached, while its palette is built up front. The remaining
' accessors read and write single bytes or bit fields through the ZeldaRom indexer using the
' pointer fields.
Imports System.Drawing
Imports System.Collections.Generic
Imports Romulus
Imports Romulus.Nes

Partial Public Class AreaData
    ''' <summary>
    ''' Bank numbers here are in 16 KB units and go to Get16KBank, which doubles them into 8 KB bank
    ''' numbers.
    ''' </summary>
    Public Const FirstAreaLayoutBank = 13
    Public Const FirstCaveLayoutBank = 49
    Public Const FirstAreaAttributeBank = 31
    Public Const FirstCaveAttributeBank = 51
    Public Const FirstScreenDataBank = 7

    ''' <summary>
    ''' Starts as Overworld in the constructor and becomes Cave only when the Type node says so.
    ''' </summary>
    Private _areaType As AreaType

    Private _Name As String
    Private _Rom As ZeldaRom
    Private _Format As RomSpecNode
    Private _SectionFormats As IList(Of RomSpecNode)
    ''' <summary>
    ''' These three lists run parallel to _SectionFormats, one entry per section at the same
    ''' position; pattern entries stay Nothing until LoadPatternsForSection fills them.
    ''' </summary>
    Private _SectionPatternTables As New List(Of PatternTable)
    Private _SectionPatternDisplay As New List(Of PatternTable)
    Private _SectionPalettes As New List(Of CompositePalette)

    Private _LayoutBank1 As Mmc5Bank
    Private _LayoutBank2 As Mmc5Bank
    Private _AttributeBank1 As Mmc5Bank
    Private _AttributeBank2 As Mmc5Bank
    Private _ScreenDataBank As Mmc5Bank
    ''' <summary>
    ''' Holds the screens of all sections in one sequence, so a screen's position here equals the
    ''' index passed to its ScreenData.
    ''' </summary>
    Private _Screens As IList(Of ScreenData)
    Private _Index As Integer

    Private _ScreenType As ScreenLayoutType

    Private Shared ReadOnly pRespawnLocation As pCpu
    Private Shared ReadOnly pRespawnY As pCpu
    Private Shared ReadOnly pWarpCaves As pCpu
    Private Shared ReadOnly pMonsterQty As pCpu
    Private Shared ReadOnly pCaveItems As pCpu
    Private Shared ReadOnly pCavePrices As pCpu

    ''' <summary>
    ''' Pointers into the ROM image that the get and set accessors below index with.
    ''' </summary>
    Dim _pRespawnLocation As pHRom
    Dim _pRespawnY As pHRom
    Dim _pWarpCaves As pHRom
    Dim _pMonsterQty As pHRom

    Dim _pCaveItems As pHRom
    Dim _pCavePrices As pHRom

    Dim _oBoulderXTable As pHRom
    Dim _oBoulderYTable As pHRom
    Dim _oGraveXTable As pHRom
    Dim _oGraveYTable As pHRom

    ''' <summary>
    ''' Order matters: the banks are assigned before the screen loop, so they are already set when
    ''' each ScreenData receives this instance.
    ''' </summary>
    Public Sub New(ByVal Rom As ZeldaRom, ByVal Index As Integer, ByVal format As RomSpecNode)
        _Rom = Rom
        _Index = Index
        _Format = format

        _Name = _Format.GetString("Name")

        Dim s As String
        ' A LayoutFormat other than TileList or TsaList leaves _ScreenType at its default value.
        s = _Format.GetString("LayoutFormat")
        If s.Equals("TileList", StringComparison.OrdinalIgnoreCase) Then
            _ScreenType = ScreenLayoutType.TileArray
        ElseIf s.Equals("TsaList", StringComparison.OrdinalIgnoreCase) Then
            _ScreenType = ScreenLayoutType.TsaArray
        End If

        ' The spec's own Index must match the position the caller passes, so areas must be listed
        ' in sequence.
        If Index <> format.GetInteger("Index") Then
            Throw New RomSpecException("RomSpec specifies an invalid area index (indecies must be unique and in sequential order).")
        End If

        ' Each area has its own screen data bank, for example Index 2 gives 16 KB bank 9, which is
        ' 8 KB banks 18 and 19.
        _ScreenDataBank = Rom.Mappers.Get16KBank(FirstScreenDataBank + Index)

        _areaType = AreaType.Overworld
        ' The Type node is optional; without it the area is an overworld, and values compare
        ' case-insensitively.
        Dim discriminator As RomSpecNode = _Format.GetNode("Type")
        If (discriminator IsNot Nothing) Then
            If "Cave".Equals(discriminator.Value, StringComparison.OrdinalIgnoreCase) Then
                _areaType = AreaType.Cave
            ElseIf Not "Overworld".Equals(discriminator.Value, StringComparison.OrdinalIgnoreCase) Then
                Throw New RomSpecException("Invalid area type: " & discriminator.Value)
            End If
        End If
        ' A cave area takes the cave layout and attribute bank pairs instead.
        Dim layoutBank As Integer = FirstAreaLayoutBank + Index * 2
        ' Overworld areas use consecutive pairs, for example Index 1 gives layout banks 15 and 16
        ' and attribute banks 33 and 34; every cave area shares 49, 50 and 51, 52.
        Dim attributeBank As Integer = FirstAreaAttributeBank + Index * 2
        If _areaType = AreaType.Cave Then
            layoutBank = FirstCaveLayoutBank
            attributeBank = FirstCaveAttributeBank
        End If
        _LayoutBank1 = Rom.Mappers.Get16KBank(layoutBank)
        _LayoutBank2 = Rom.Mappers.Get16KBank(layoutBank + 1)
        _AttributeBank1 = Rom.Mappers.Get16KBank(attributeBank)
        _AttributeBank2 = Rom.Mappers.Get16KBank(attributeBank + 1)

        ' Load screen data
        Dim screens As New List(Of ScreenData)

        ' A vector of formats for each section
        _SectionFormats = _Format.GetGroup("Section")

        ' Load screens
        For secidx As Integer = 0 To _SectionFormats.Count - 1
            ' Placeholders keep the pattern lists aligned with the section index until the tables
            ' are loaded on demand.
            _SectionPatternTables.Add(Nothing)
            _SectionPatternDisplay.Add(Nothing)
            _SectionPalettes.Add(New CompositePalette(Rom, _SectionFormats(secidx).GetInteger("oPalette")))

            ' Parse the relevant information about the secton and its screens
            Dim section As RomSpecNode = _SectionFormats(secidx)
            Dim secsize As Integer = section.GetInteger("ScreenCount")
            Dim secindex As Integer = section.GetInteger("FirstIndex")

            ' Validate the index is correct
            If secindex <> screens.Count Then
                Throw New RomSpecException("Rom.Area.Section.FirstIndex is not valid for section " & secidx.ToString & " of area " & Index.ToString)
            End If

            ' The loop bounds are evaluated once on entry, so adding screens inside the loop does
            ' not move the end; a ScreenCount of 0 adds nothing.
            For screenidx As Integer = screens.Count To screens.Count + secsize - 1
                screens.Add(New ScreenData(Me, screenidx, section))
            Next
        Next

        ' Store the screens in a r/o collection
        _Screens = screens.AsReadOnly()

        ' Runs only after all screens exist.
        LoadOffsets()
    End Sub

    Public ReadOnly Property AreaType() As AreaType
        Get
            Return _areaType
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property
    ''' <summary>
    ''' The section must be one of this area's Section nodes as found by IndexOf; the tables are
    ''' loaded on the first call and reused afterwards.
    ''' </summary>
    Public Function GetSectionPatterns(ByVal Section As RomSpecNode) As Bitmap
        Dim sidx As Integer = _SectionFormats.IndexOf(Section)
        If sidx < 0 Then
            Throw New ArgumentException("Specified section is not part of this area.")
        End If

        LoadPatternsForSection(sidx)

        Return _SectionPatternTables(sidx).PatternImage
    End Function
    Public Function GetSectionDisplayPatterns(ByVal section As RomSpecNode) As Bitmap
        Dim sidx As Integer = _SectionFormats.IndexOf(section)
        If sidx < 0 Then
            Throw New ArgumentException("Specified section is not part of this area.")
        End If

        LoadPatternsForSection(sidx)

        Return _SectionPatternDisplay(sidx).PatternImage
    End Function
    ''' <summary>
    ''' Palettes were created in the constructor, so no lazy loading is needed here.
    ''' </summary>
    Public Function GetSectionPalette(ByVal section As RomSpecNode) As CompositePalette
        Dim sidx As Integer = _SectionFormats.IndexOf(section)
        If sidx < 0 Then
            Throw New ArgumentException("Specified section is not part of this area.")
        End If
        Return _SectionPalettes(sidx)
    End Function
    ''' <summary>
    ''' Both tables are built together, so checking only the first list is enough to know whether
    ''' this section is cached.
    ''' </summary>
    Private Sub LoadPatternsForSection(ByVal index As Integer)
        If _SectionPatternTables(index) Is Nothing Then
            ' Load pattern tables from schema
            Dim pt0 As New Nes.PatternTable(True)
            ' The two tables differ only in the flag passed to the constructor and are otherwise
            ' filled with the same pages.
            Dim pt1 As New Nes.PatternTable(False)
            Dim chr0 As Integer = _SectionFormats(index).GetInteger("TilePage1")
            Dim chr1 As Integer = _SectionFormats(index).GetInteger("TilePage2")
            ' TilePage1 fills tiles 0 to 127 and TilePage2 fills tiles 128 to 255 in each table.
            LoadPatternTable(pt0, chr0, chr1)
            LoadPatternTable(pt1, chr0, chr1)
            _SectionPatternTables(index) = pt0
            _SectionPatternDisplay(index) = pt1
        End If
    End Sub

    Private Sub LoadPatternTable(ByVal table As PatternTable, ByVal chrA As Integer, ByVal chrB As Integer)
        ' Tile pages are 1 KB each past the CHR start, for example page 4 begins at 4096 +
        ' ChrOffset.
        Dim baseChrA As Integer = chrA * 1024 + Rom.ChrOffset.Offset
        Dim baseChrB As Integer = chrB * 1024 + Rom.ChrOffset.Offset
        table.BeginWrite()

        ' A page whose 1 KB would run past the end of the ROM data is not loaded, and that half of
        ' the table is left unfilled.
        If baseChrA + 1024 <= Rom.data.Length Then
            table.LoadTiles(Rom, baseChrA, 0, 128)
        End If
        If baseChrB + 1024 <= Rom.data.Length Then
            table.LoadTiles(Rom, baseChrB, 128, 128)
        End If

        table.EndWrite()
    End Sub

    ''' <summary>
    ''' Setting Index changes only the stored number; the banks and screens chosen from the
    ''' constructor's index stay as they were.
    ''' </summary>
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal Value As Integer)
            _Index = Value
        End Set
    End Property
    Public ReadOnly Property ScreenType() As ScreenLayoutType
        Get
            Return _ScreenType
        End Get
    End Property
    Public ReadOnly Property ScreenDataBank() As Infedit.Mmc5Bank
        Get
            Return _ScreenDataBank
        End Get
    End Property
    Public ReadOnly Property IsCaveArea() As Boolean
        Get
            Return (AreaType = Infedit.AreaType.Cave)
        End Get
    End Property
    Public ReadOnly Property LayoutBank1() As Mmc5Bank
        Get
            Return _LayoutBank1
        End Get
    End Property
    Public ReadOnly Property AttributeBank1() As Mmc5Bank
        Get
            Return _AttributeBank1
        End Get
    End Property
    Public ReadOnly Property LayoutBank2() As Mmc5Bank
        Get
            Return _LayoutBank2
        End Get
    End Property
    Public ReadOnly Property AttributeBank2() As Mmc5Bank
        Get
            Return _AttributeBank2
        End Get
    End Property
    Public ReadOnly Property Rom() As ZeldaRom
        Get
            Return _Rom
        End Get
    End Property
    Public ReadOnly Property Screens() As System.Collections.Generic.IList(Of ScreenData)
        Get
            Return _Screens
        End Get
    End Property
    Public Function GetRespawnLocation() As Byte
        ' Reads a single byte straight from the ROM at the respawn pointer; the setter writes it
        ' back the same way.
        Return _Rom(_pRespawnLocation)
    End Function
    Public Sub SetRespawnLocation(ByVal value As Byte)
        _Rom(_pRespawnLocation) = value
    End Sub
    Public Function GetRespawnY() As Byte
        Return _Rom(_pRespawnY)
    End Function
    Public Sub SetRespawnY(ByVal value As Byte)
        _Rom(_pRespawnY) = value
    End Sub

    Public Function GetWarpCave(ByVal index As Integer) As Byte
        ' The warp cave table has four one-byte entries, so only indices 0 to 3 are accepted.
        If index < 0 Or index > 3 Then Throw New ArgumentException("Index out of range.")
        Return Rom(_pWarpCaves + index)
    End Function
    Public Sub SetWarpCave(ByVal index As Integer, ByVal value As Byte)
        If index < 0 Or index > 3 Then Throw New ArgumentException("Index out of range.")
        Rom(_pWarpCaves + index) = value
    End Sub

    Public Function GetMonsterQty(ByVal index As Integer) As Byte
        If index < 0 Or index > 3 Then Throw New ArgumentException("Index out of range.")
        Return Rom(_pMonsterQty + index)
    End Function
    Public Sub SetMonsterQty(ByVal index As Integer, ByVal value As Byte)
        If index < 0 Or index > 3 Then Throw New ArgumentException("Index out of range.")
        Rom(_pMonsterQty + index) = value
    End Sub

    ''' <summary>
    ''' Each cave owns three consecutive bytes, so cave 2 item 1 is at _pCaveItems + 6; the low six
    ''' bits hold the item and the top two bits hold flags.
    ''' </summary>
    Public Function GetCaveItem1(ByVal cave As Integer) As Byte
        Return Rom(_pCaveItems + cave * 3) And &H3F
    End Function
    Public Sub SetCaveItem1(ByVal cave As Integer, ByVal value As Byte)
        ' And binds tighter than Or, so the flag bits are kept and only the item bits change, for
        ' example old &HC5 with value &H12 gives &HD2.
        Rom(_pCaveItems + cave * 3) = Rom(_pCaveItems + cave * 3) And &HC0 Or value And &H3F
    End Sub

    Public Function GetCaveItem2(ByVal cave As Integer) As Byte
        Return Rom(_pCaveItems + cave * 3 + 1) And &H3F
    End Function
    Public Sub SetCaveItem2(ByVal cave As Integer, ByVal value As Byte)
        Rom(_pCaveItems + cave * 3 + 1) = Rom(_pCaveItems + cave * 3 + 1) And &HC0 Or value And &H3F
    End Sub

    Public Function GetCaveItem3(ByVal cave As Integer) As Byte
        Return Rom(_pCaveItems + cave * 3 + 2) And &H3F
    End Function
    Public Sub SetCaveItem3(ByVal cave As Integer, ByVal value As Byte)
        Rom(_pCaveItems + cave * 3 + 2) = Rom(_pCaveItems + cave * 3 + 2) And &HC0 Or value And &H3F
    End Sub

    ''' <summary>
    ''' Prices use the same three-bytes-per-cave layout as items but all eight bits are the price.
    ''' </summary>
    Public Function GetCavePrice1(ByVal cave As Integer) As Byte
        Return Rom(_pCavePrices + cave * 3)
    End Function
    Public Sub SetCavePrice1(ByVal cave As Integer, ByVal value As Byte)
        Rom(_pCavePrices + cave * 3) = value
    End Sub

    Public Function GetCavePrice2(ByVal cave As Integer) As Byte
        Return Rom(_pCavePrices + cave * 3 + 1)
    End Function
    Public Sub SetCavePrice2(ByVal cave As Integer, ByVal value As Byte)
        Rom(_pCavePrices + cave * 3 + 1) = value
    End Sub

    Public Function GetCavePrice3(ByVal cave As Integer) As Byte
        Return Rom(_pCavePrices + cave * 3 + 2)
    End Function
    Public Sub SetCavePrice3(ByVal cave As Integer, ByVal value As Byte)
        Rom(_pCavePrices + cave * 3 + 2) = value
    End Sub

    Public Function GetCaveItemsVisible(ByVal cave As Integer) As Boolean
        ' The masked byte is nonzero exactly when bit 6 of the third item byte is set, and that
        ' converts to True.
        Return Rom(_pCaveItems + cave * 3 + 2) And &H40
    End Function
    Public Sub SetCaveItemsVisible(ByVal cave As Integer, ByVal value As Boolean)
        If value Then
            Rom(_pCaveItems + cave * 3 + 2) = Rom(_pCaveItems + cave * 3 + 2) Or &H40
        Else
            ' Subtraction binds tighter than And, so the mask is &HBF and only bit 6 is cleared.
            Rom(_pCaveItems + cave * 3 + 2) = Rom(_pCaveItems + cave * 3 + 2) And &HFF - &H40
        End If
    End Sub

    ''' <summary>
    ''' Bit 7 of the third item byte, the same byte whose bit 6 holds item visibility.
    ''' </summary>
    Public Function GetCavePricesVisible(ByVal cave As Integer) As Boolean
        Return Rom(_pCaveItems + cave * 3 + 2) And &H80
    End Function
    Public Sub SetCavePricesVisible(ByVal cave As Integer, ByVal value As Boolean)
        If (value) Then
            Rom(_pCaveItems + cave * 3 + 2) = Rom(_pCaveItems + cave * 3 + 2) Or &H80
        Else
            Rom(_pCaveItems + cave * 3 + 2) = Rom(_pCaveItems + cave * 3 + 2) And &HFF - &H80
        End If
    End Sub

    ''' <summary>
    ''' Bit 6 of the second item byte; bit 7 of that byte is the money flag below.
    ''' </summary>
    Public Function GetCavePayMeToTalk(ByVal cave As Integer) As Boolean
        Return Rom(_pCaveItems + cave * 3 + 1) And &H40
    End Function
    Public Sub SetCavePayMeToTalk(ByVal cave As Integer, ByVal value As Boolean)
        If value Then
            Rom(_pCaveItems + cave * 3 + 1) = Rom(_pCaveItems + cave * 3 + 1) Or &H40
        Else
            Rom(_pCaveItems + cave * 3 + 1) = Rom(_pCaveItems + cave * 3 + 1) And &HFF - &H40
        End If
    End Sub

    Public Function GetCaveMoneyFlag(ByVal cave As Integer) As Boolean
        Return Rom(_pCaveItems + cave * 3 + 1) And &H80
    End Function
    Public Sub SetCaveMoneyFlag(ByVal cave As Integer, ByVal value As Boolean)
        If value Then
            Rom(_pCaveItems + cave * 3 + 1) = Rom(_pCaveItems + cave * 3 + 1) Or &H80
        Else
            Rom(_pCaveItems + cave * 3 + 1) = Rom(_pCaveItems + cave * 3 + 1) And &HFF - &H80
        End If
    End Sub

    ''' <summary>
    ''' Bit 7 of the first item byte; bit 6 of that byte is the special sword flag below.
    ''' </summary>
    Public Function GetCaveNegativePrices(ByVal cave As Integer) As Boolean
        Return Rom(_pCaveItems + cave * 3) And &H80
    End Function
    Public Sub SetCaveNegativePrices(ByVal cave As Integer, ByVal value As Boolean)
        If value Then
            Rom(_pCaveItems + cave * 3) = Rom(_pCaveItems + cave * 3) Or &H80
        Else
            Rom(_pCaveItems + cave * 3) = Rom(_pCaveItems + cave * 3) And &HFF - &H80
        End If
    End Sub

    Public Function GetCaveSpecialSword(ByVal cave As Integer) As Boolean
        Return Rom(_pCaveItems + cave * 3) And &H40
    End Function
    Public Sub SetCaveSpecialSword(ByVal cave As Integer, ByVal value As Boolean)
        If value Then
            Rom(_pCaveItems + cave * 3) = Rom(_pCaveItems + cave * 3) Or &H40
        Else
            Rom(_pCaveItems + cave * 3) = Rom(_pCaveItems + cave * 3) And &HFF - &H40
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored pointer without reading the table, so callers index the ROM themselves.
    ''' </summary>
    Public ReadOnly Property BoulderXTable_Offset() As Nes.pHRom
        Get
            Return _oBoulderXTable
        End Get
    End Property

    Public ReadOnly Property BoulderYTable_Offset() As Nes.pHRom
        Get
            Return _oBoulderYTable
        End Get
    End Property

    Public ReadOnly Property GraveXTable_Offset() As Nes.pHRom
        Get
            Return _oGraveXTable
        End Get
    End Property

    Public ReadOnly Property GraveYTable_Offset() As Nes.pHRom
        Get
            Return _oGraveYTable
        End Get
    End Property
End Class
