Imports Romulus.Nes

''' <summary>
''' Reads and writes one overworld screen directly in the ROM. Every offset comes from an expression
''' in the screen's section of the spec, evaluated with this screen's numbers.
''' </summary>
Public Class ScreenData
    Private _Format As RomSpecNode
    Private _Parser As ExpressionParser
    Private _ScreenType As ScreenLayoutType

    ''' <summary>
    ''' Prepares parser to evaluate expressions for this screen.
    ''' </summary>
    ''' <remarks>
    ''' Parser needs to be re-initialized for each screen since expressions
    ''' use information about the current area/screen/section for expression
    ''' values.
    ''' </remarks>
    Public Sub InitParser()
        ' Screen 147 gives group 2, half 1, x 3 and y 9; the grid is 16 screens wide.
        _Parser.SetValue("screen", Index)
        _Parser.SetValue("area", Area.Index)
        _Parser.SetValue("group", Index \ 64)
        _Parser.SetValue("half", Index \ 128)
        _Parser.SetValue("x", Index Mod 16)
        _Parser.SetValue("y", Index \ 16)
    End Sub

    ''' <summary>
    ''' Gets the values from the format for declaring rom sections/hrom pointers.
    ''' </summary>
    Private Function ParseFormatExpression(ByVal name As String) As Double
        Dim exp As String = _Format.GetString(name)
        Return _Parser.Evaluate(exp)
    End Function

    Private Function ParseFormatOffsetExpression(ByVal name As String) As pHRom
        Dim exp As String = _Format.GetString(name)
        ' CInt rounds to the nearest integer, with halves going to even, so 2.5 becomes 2.
        Return New pHRom(CInt(_Parser.Evaluate(exp)))
    End Function


    Private _area As AreaData

    Private _index As Integer

    ''' <summary>
    ''' Indicates whether this screen data is built from tile arrays or
    ''' from TSA arrays.  Tile arrays give the screen layout directly while
    ''' TSA arrays describe the screen's layout in terms of a set of
    ''' 2x2 tile super tiles which themselves describe the screen layout.
    ''' </summary>
    ''' <remarks>
    ''' The index of TSA values is converted into a section/palette/tile
    ''' offset.  This also defines the format of TSA entries.  This is
    ''' essentially just a color set offset and the first 3 digits of a
    ''' 4-digit tile offset designating the section.
    ''' </remarks>
    Public ReadOnly Property ScreenType() As ScreenLayoutType
        Get
            Return _ScreenType
        End Get
    End Property


    ''' <summary>
    ''' Gets the layout tile at specified position.
    ''' </summary>
    ''' <remarks>Only works if the screen layout is comprised of tiles directly.</remarks>
    Public Function GetTile(ByVal x As Integer, ByVal y As Integer) As Byte
        If _ScreenType = Infedit.ScreenLayoutType.TileArray Then
            ' x steps 22 bytes and y one byte, so (2, 5) is byte 49 of the layout.
            Return Rom(_pLayout + y + x * 22)
        ElseIf _ScreenType = Infedit.ScreenLayoutType.TsaArray Then
            Dim tsax, tsay As Integer
            Dim tsaxl, tsayl As Integer
            tsax = x \ 2
            tsay = y \ 2
            tsaxl = x And 1
            tsayl = y And 1
            Dim tsao As Integer
            tsao = Rom(_pLayout + tsay + tsax * 11)
            Dim t As TSA
            t = Program.TSAs.GetTsa(tsao)
            ' Parity picks the quarter: even x and y give tile1, odd y tile2, odd x tile3, both
            ' odd tile4. For example, (3, 4) gives tile3. Any other layout type falls through and
            ' returns 0.
            Select Case tsaxl + 2 * tsayl
                Case 0 : Return t.tile1
                Case 1 : Return t.tile3
                Case 2 : Return t.tile2
                Case 3 : Return t.tile4
            End Select
        End If
    End Function

    ''' <summary>
    ''' Sets the layout tile at specified position.
    ''' </summary>
    ''' <remarks>Only works for screen layouts comprised of tiles directly.</remarks>
    Public Sub SetTile(ByVal x As Integer, ByVal y As Integer, ByVal tile As Byte)
        If _ScreenType <> Infedit.ScreenLayoutType.TileArray Then
            Throw New InvalidOperationException("Can not set individual tiles on a TSA constructed screen.")
        Else
            Rom(_pLayout + y + x * 22) = tile
        End If
    End Sub

    Public Function GetTsa(ByVal x As Integer, ByVal Y As Integer) As Byte
        If _ScreenType <> Infedit.ScreenLayoutType.TsaArray Then
            Throw New InvalidOperationException("Can not access TSA data on a non-TSA constructed screen.")
        Else
            ' x steps 11 bytes here, half the tile stride, because each entry covers 2x2 tiles:
            ' (2, 5) is byte 27.
            Return Rom(_pLayout + Y + x * 11)
        End If
    End Function

    Public Function SetTsa(ByVal x As Integer, ByVal Y As Integer, ByVal tsa As Byte) As Byte
        If _ScreenType <> Infedit.ScreenLayoutType.TsaArray Then
            Throw New InvalidOperationException("Can not access TSA data on a non-TSA constructed screen.")
        Else
            Rom(_pLayout + Y + x * 11) = tsa
        End If
    End Function

    Public Function GetSecretType() As Byte
        ' Secret data is four consecutive bytes: type at +0, X at +1, Y at +2, and the byte read
        ' by GetSecretFF at +3.
        Return Rom(_pSecretData)
    End Function

    Public Sub SetSecretType(ByVal value As Byte)
        Rom(_pSecretData) = value
    End Sub

    Public Function GetArmosSecretType() As Byte
        Return Rom(_pArmosSecret)
    End Function
    Public Sub SetArmosSecretType(ByVal value As Byte)
        Rom(_pArmosSecret) = value
    End Sub

    Public Function GetSecretX() As Byte
        Return Rom(_pSecretData + 1)
    End Function

    Public Sub SetSecretX(ByVal value As Byte)
        Rom(_pSecretData + 1) = value
    End Sub

    Public Function GetSecretY() As Byte
        Return Rom(_pSecretData + 2)
    End Function

    Public Sub SetSecretY(ByVal value As Byte)
        Rom(_pSecretData + 2) = value
    End Sub

    Public Function GetSecretFF() As Byte
        Return Rom(_pSecretData + 3)
    End Function

    Public Sub SetSecretFF(ByVal value As Byte)
        Rom(_pSecretData + 3) = value
    End Sub

    ''' <summary>
    ''' Gets macro used to reveal secrets.
    ''' </summary>
    ''' <remarks>
    ''' This reverses the code's algorithm for generating screen position
    ''' since the rom appears to not contain data for this purpose.
    ''' </remarks>
    Public Function GetSecretReveal() As SecretRevealData
        Dim d As SecretRevealData
        ' d is a local structure variable, so ReadFromRom fills it in place before a copy is
        ' returned.
        d.ReadFromRom(Rom, _pSecretReveal.Offset)
        Return d
    End Function

    ''' <summary>
    ''' Sets macro used to reveal secrets.
    ''' </summary>
    ''' <remarks>This appears to only be used for the hidden passages room.</remarks>
    Public Sub SetSecretReveal(ByVal data As SecretRevealData)
        data.WriteToRom(Rom, _pSecretReveal.Offset)
    End Sub

    Public Function GetArmosReveal() As SecretRevealData
        Dim d As SecretRevealData
        d.ReadFromRom(Rom, _pArmosReveal.Offset)
        Return d
    End Function

    Public Function SetArmosReveal(ByVal data As SecretRevealData) As SecretRevealData
        ' Only tile bytes are rewritten; the stored screen addresses keep their ROM values.
        data.WriteToRom_TilesOnly(Rom, _pArmosReveal.Offset)
    End Function


    Public Function GetTileAttribute(ByVal x As Integer, ByVal y As Integer) As Byte
        Dim att As Integer
        ' The byte is read as four 2-bit fields chosen by parity, with shift ((x Mod 2) + (y Mod
        ' 2) * 2) * 2. So (1, 1) shifts by 6 and (0, 1) by 4. The palette for the position is in
        ' the low two bits of the result.
        att = Rom(_pAttributes + y + x * 12)
        Dim xy As Integer
        xy = (x Mod 2) + (y Mod 2) * 2
        Dim shift As Integer
        shift = xy * 2
        Return CType(att >> (shift), Byte)
    End Function

    Public Sub SetTileAttribute(ByVal x As Integer, ByVal y As Integer, ByVal pal As Integer)
        Dim xy As Integer
        xy = (x Mod 2) + (y Mod 2) * 2
        Dim shift As Integer
        shift = xy * 2
        Rom(_pAttributes + y + x * 12) = CType(Rom(_pAttributes + y + x * 12) And Not (3 << shift) Or (pal And 3) << (shift), Byte)
    End Sub


    Public Function GetCaveType() As Byte
        ' Cave type is the upper six bits (0 to 63). SetCaveType keeps the low two bits.
        Return CType(Rom(_pScreenProp1) >> 2, Byte)
    End Function

    Public Sub SetCaveType(ByVal type As Byte)
        Rom(_pScreenProp1) = CType(Rom(_pScreenProp1) And &H3 Or (type << 2), Byte)
    End Sub

    Public Function GetZora() As Boolean
        ' In this byte, bit 3 is the Zora flag, bit 2 the wave sound and the high nibble the cave
        ' exit X.
        Return (Rom(_pScreenProp0) And 8) <> 0
    End Function

    Public Sub SetZora(ByVal zora As Boolean)
        If zora Then
            Rom(_pScreenProp0) = CType(Rom(_pScreenProp0) Or 8, Byte)
        Else
            Rom(_pScreenProp0) = CType(Rom(_pScreenProp0) And &HF7, Byte)
        End If
    End Sub

    Public Function GetWaveSfx() As Boolean
        Return (Rom(_pScreenProp0) And 4) <> 0
    End Function

    Public Sub SetWaveSfx(ByVal value As Boolean)
        If value Then
            Rom(_pScreenProp0) = CType(Rom(_pScreenProp0) Or 4, Byte)
        Else
            Rom(_pScreenProp0) = CType(Rom(_pScreenProp0) And &HFB, Byte)
        End If
    End Sub

    Public Function GetCaveExitX() As Integer
        Return CType(Rom(_pScreenProp0) >> 4, Byte)
    End Function

    Public Sub SetCaveExitX(ByVal x As Integer)
        ' Keeps the low nibble, which holds the Zora and wave bits. x is taken modulo 16, so both
        ' 5 and 21 store &H50.
        Rom(_pScreenProp0) = CType((Rom(_pScreenProp0) And &HF) Or ((x << 4) And &HFF), Byte)
    End Sub

    Public Function GetCaveExitY() As Integer
        ' Cave exit Y is the low three bits (0 to 7). Bit 3 is the enemies-from-sides flag, and
        ' bits 6 and 7 are the quest flags.
        Return Rom(_pScreenProp5) And 7
    End Function

    Public Sub SetCaveExitY(ByVal y As Integer)
        Rom(_pScreenProp5) = CType((Rom(_pScreenProp5) And &HF8) Or (y And 7), Byte)
    End Sub

    Public Function GetEnemyType() As Byte
        ' Enemy type is the low six bits (0 to 63); the top two bits hold the quantity code.
        Return CType(Rom(_pScreenProp2) And &H3F, Byte)
    End Function

    Public Sub SetEnemyType(ByVal type As Byte)
        Rom(_pScreenProp2) = CType((Rom(_pScreenProp2) And &HC0) Or (type And &H3F), Byte)
    End Sub

    Public Function GetEnemyQuantity() As Integer
        Return CType(Rom(_pScreenProp2) >> 6, Byte)
    End Function

    Public Sub SetEnemyQuantity(ByVal qty As Integer)
        ' Quantity is a 2-bit code from 0 to 3. Larger values keep only their low two bits, so 5
        ' stores 1.
        Rom(_pScreenProp2) = CType((Rom(_pScreenProp2) And &H3F) Or ((qty And &H3) << 6), Byte)
    End Sub

    Public Function GetEnemiesFromSides() As Boolean
        Return (Rom(_pScreenProp5) And 8) <> 0
    End Function

    Public Sub SetEnemiesFromSides(ByVal value As Boolean)
        If value Then
            Rom(_pScreenProp5) = CType(Rom(_pScreenProp5) Or 8, Byte)
        Else
            Rom(_pScreenProp5) = CType(Rom(_pScreenProp5) And &HF7, Byte)
        End If
    End Sub

    Public Function GetQuest1Secret() As Boolean
        ' Inverted sense: this returns True when bit 7 is clear, and the setter sets the bit for
        ' False.
        Return (Rom(_pScreenProp5) And &H80) = 0
    End Function
    Public Sub SetQuest1Secret(ByVal value As Boolean)
        If Not value Then
            Rom(_pScreenProp5) = CType(Rom(_pScreenProp5) Or &H80, Byte)
        Else
            Rom(_pScreenProp5) = CType(Rom(_pScreenProp5) And &H7F, Byte)
        End If
    End Sub

    Public Function GetQuest2Secret() As Boolean
        ' Same inverted sense as quest 1, using bit 6.
        Return (Rom(_pScreenProp5) And &H40) = 0
    End Function
    Public Sub SetQuest2Secret(ByVal value As Boolean)
        If Not value Then
            Rom(_pScreenProp5) = CType(Rom(_pScreenProp5) Or &H40, Byte)
        Else
            Rom(_pScreenProp5) = CType(Rom(_pScreenProp5) And &HBF, Byte)
        End If
    End Sub

    Public Function GetMixedEnemies() As Boolean
        ' Bit 7 is the mixed-enemies flag; the setter leaves the other seven bits unchanged.
        Return (Rom(_pScreenProp3) And &H80) <> 0
    End Function

    Public Sub SetMixedEnemies(ByVal value As Boolean)
        If value Then
            Rom(_pScreenProp3) = CType(Rom(_pScreenProp3) Or &H80, Byte)
        Else
            Rom(_pScreenProp3) = CType(Rom(_pScreenProp3) And &H7F, Byte)
        End If
    End Sub

    Public ReadOnly Property Rom() As ZeldaRom
        Get
            Return Area.Rom
        End Get
    End Property

    Public ReadOnly Property Area() As AreaData
        Get
            Return _area
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            Return _index
        End Get
    End Property

    Private _BankIndex As Integer
    Private _pSecretReveal As pHRom
    Private _pSecretData As pHRom
    Private _pChestValue As pHRom
    Private _pLayout As pHRom
    Private _pAttributes As pHRom
    Private _pScreenProp0 As pHRom
    Private _pScreenProp1 As pHRom
    Private _pScreenProp2 As pHRom
    Private _pScreenProp3 As pHRom
    Private _pScreenProp4 As pHRom
    Private _pScreenProp5 As pHRom
    Private _pBoulderStairX As pHRom
    Private _pBoulderStairY As pHRom
    Private _pGraveStairX As pHRom
    Private _pGraveStairY As pHRom
    Private _pArmosX As pHRom
    Private _pArmosY As pHRom
    Private _pArmosItem As pHRom
    Private _pArmosReveal As pHRom
    Private _pArmosSecret As pHRom

    Public Sub New(ByVal area As AreaData, ByVal index As Integer, ByVal section As RomSpecNode)
        ' _area and _index must be set before InitParser, and InitParser must run before any
        ' offset expression, since expressions read screen, area, x and y.
        _area = area
        _index = index

        _Format = section

        _Parser = New ExpressionParser
        InitParser()

        ' Taken from the area's layout format; GetTsa and SetTsa require TsaArray, and SetTile
        ' requires TileArray.
        _ScreenType = area.ScreenType

        _BankIndex = 0
        ' Each key must exist in the section, matched case-sensitively. A missing key throws
        ' RomSpecValueMissingException and the screen cannot be constructed.
        _pSecretReveal = ParseFormatOffsetExpression("secret_revel")

        _pSecretData = ParseFormatOffsetExpression("secret_data")

        _pChestValue = ParseFormatOffsetExpression("chest_data")

        _pLayout = ParseFormatOffsetExpression("layout")

        _pAttributes = ParseFormatOffsetExpression("attributes")

        _pScreenProp0 = ParseFormatOffsetExpression("chute")

        _pScreenProp1 = ParseFormatOffsetExpression("type")

        _pScreenProp2 = ParseFormatOffsetExpression("enemy_type")

        _pScreenProp3 = ParseFormatOffsetExpression("mixed_enemy")

        _pScreenProp4 = ParseFormatOffsetExpression("transition_flags")

        _pScreenProp5 = ParseFormatOffsetExpression("sides")

        _pBoulderStairX = ParseFormatOffsetExpression("boulder_x")

        _pBoulderStairY = ParseFormatOffsetExpression("boulder_y")

        _pGraveStairX = ParseFormatOffsetExpression("grave_stair_x")

        _pGraveStairY = ParseFormatOffsetExpression("grave_stair_y")

        _pArmosX = ParseFormatOffsetExpression("armos_x")

        _pArmosY = ParseFormatOffsetExpression("armos_y")

        _pArmosItem = ParseFormatOffsetExpression("armos")

        _pArmosReveal = ParseFormatOffsetExpression("armos_revel")

        _pArmosSecret = ParseFormatOffsetExpression("armos_secret")
    End Sub

    Public Property BoulderX() As Byte
        Get
            Return Rom(_pBoulderStairX)
        End Get
        Set(ByVal value As Byte)
            Rom(_pBoulderStairX) = value
        End Set
    End Property

    Public Property BoulderY() As Byte
        Get
            Return Rom(_pBoulderStairY)
        End Get
        Set(ByVal value As Byte)
            Rom(_pBoulderStairY) = value
        End Set
    End Property


    Public Property GraveX() As Byte
        Get
            Return Rom(_pGraveStairX)
        End Get
        Set(ByVal value As Byte)
            Rom(_pGraveStairX) = value
        End Set
    End Property

    Public Property GraveY() As Byte
        Get
            Return Rom(_pGraveStairY)
        End Get
        Set(ByVal value As Byte)
            Rom(_pGraveStairY) = value
        End Set
    End Property

    Public Property ArmosX() As Byte
        Get
            Return Rom(_pArmosX)
        End Get
        Set(ByVal value As Byte)
            Rom(_pArmosX) = value
        End Set
    End Property

    Public Property ArmosY() As Byte
        Get
            Return Rom(_pArmosY)
        End Get
        Set(ByVal value As Byte)
            Rom(_pArmosY) = value
        End Set
    End Property

    Public Property ArmosItem() As Byte
        Get
            Return Rom(_pArmosItem)
        End Get
        Set(ByVal value As Byte)
            Rom(_pArmosItem) = value
        End Set
    End Property

    Public Property ChestValue() As Byte
        Get
            Return Rom(_pChestValue)
        End Get
        Set(ByVal value As Byte)
            Rom(_pChestValue) = value
        End Set
    End Property

    Public Function GetPatterns() As Bitmap
        Return Area.GetSectionPatterns(_Format)
    End Function

    Public Function GetDisplayPatterns() As Bitmap
        Return Area.GetSectionDisplayPatterns(_Format)
    End Function

    Public Function GetBgPalette() As Romulus.Nes.CompositePalette
        Return Area.GetSectionPalette(_Format)
    End Function

End Class

''' <summary>
''' Represents a 4x9 grid of tiles from the special background table used
''' to declare tiles that change upon death.
''' </summary>
''' <remarks>
''' This value does not mesh very well with the rest of the code.
''' </remarks>
Public Structure SecretRevealData

    Public Tile1 As SecretRevealTile
    Public Tile2 As SecretRevealTile
    Public Tile3 As SecretRevealTile
    Public Tile4 As SecretRevealTile

    Private Const MacroLength As Integer = 21
    Private Const MacroTileID As Byte = &HFE
    Private Const MacroTileAddress As Byte = &HFF
    Private Const ScreenBufferAddress As Integer = &H6530
    ''' <summary>
    ''' &amp;HFE marks a one-byte tile slot and &amp;HFF a two-byte little-endian address; every
    ''' other byte must match the ROM exactly. The 17 entries span 21 ROM bytes because each of the
    ''' four address slots takes two.
    ''' </summary>
    Private Shared MacroFormat() As Byte = ParseHex("A9 FE 8D FF A9 FE 8D FF A9 FE 8D FF A9 FE 8D FF 60")
    ''' <summary>
    ''' The selected tiles match the required macro format.
    ''' </summary>
    Public Valid As Boolean

    ''' <summary>
    ''' Loads secret reveal data from its place in the rom, at an address given as an offset from the start of the rom.
    ''' </summary>
    Public Sub ReadFromRom(ByVal data() As Byte, ByVal offset As Integer)
        Dim t As SecretRevealTile
        Dim tIndex As Integer = 0
        Dim roffset As Integer = 0
        Valid = True
        ' A tile is finished at its address slot, so each tile byte must come before its address.
        ' More than four slots throws.
        For i As Integer = 0 To MacroFormat.Length - 1
            If MacroFormat(i) = MacroTileID Then
                If tIndex = 4 Then Throw New InvalidOperationException("ScreenData.MacroFormat contained too many tile entries.")
                t.Tile = data(offset + roffset)
                roffset += 1
            ElseIf MacroFormat(i) = MacroTileAddress Then
                If tIndex = 4 Then Throw New InvalidOperationException("ScreenData.MacroFormat contained too many tile entries.")
                Dim a As Integer = data(offset + roffset) Or (CInt(data(offset + roffset + 1)) << 8)
                ' The address is an offset into a buffer at &H6530 with 22 rows per column. &H6562
                ' is offset 50, which gives Y 6 and X 2. Addresses at or below the buffer start,
                ' including 0, read as (0, 0).
                Dim sa As Integer = a - ScreenBufferAddress
                If sa <= 0 Then sa = 0
                t.Y = CType(sa Mod 22, Byte)
                t.X = CType((sa \ 22) And &HFF, Byte)
                roffset += 2
                Me(tIndex) = t
                tIndex += 1
                ' Resets t so the next entry does not inherit this one's tile.
                t = New SecretRevealTile
            Else
                If data(offset + roffset) <> MacroFormat(i) Then Valid = False
                roffset += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Saves this secret reveal data into its place in the rom at an address given as an offset from the start of the rom.
    ''' </summary>
    Public Sub WriteToRom(ByVal data() As Byte, ByVal offset As Integer)
        ' tIndex is the index of the next tile to load, because t already holds Tile1.
        Dim tIndex As Integer = 1
        Dim t As SecretRevealTile = Me.Tile1
        Dim roffset As Integer = 0
        Valid = True
        For i As Integer = 0 To MacroFormat.Length - 1
            If MacroFormat(i) = MacroTileID Then
                If tIndex = 5 Then Throw New InvalidOperationException("ScreenData.MacroFormat contained too many tile entries.")
                data(offset + roffset) = t.Tile
                roffset += 1
            ElseIf MacroFormat(i) = MacroTileAddress Then
                If tIndex = 5 Then Throw New InvalidOperationException("ScreenData.MacroFormat contained too many tile entries.")
                ' Inverse of ReadFromRom: X 2, Y 6 gives &H6562, which is written low byte first
                ' as 62 65.
                Dim a As Integer = ScreenBufferAddress + t.Y + t.X * 22
                data(offset + roffset) = CType(a And &HFF, Byte)
                roffset += 1
                data(offset + roffset) = CType((a >> 8) And &HFF, Byte)
                roffset += 1
                ' Loads the next tile once its predecessor's address is written; after the fourth,
                ' nothing further is loaded.
                If tIndex < 4 Then t = Me(tIndex)
                tIndex += 1
            Else
                ' Literal bytes are only compared, never written. A mismatched macro still gets
                ' its slots overwritten while Valid reports False.
                If data(offset + roffset) <> MacroFormat(i) Then Valid = False
                roffset += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Saves this secret reveal data's tile list into its place in the rom at an address given as an offset from the start of the rom.
    ''' </summary>
    Public Sub WriteToRom_TilesOnly(ByVal data() As Byte, ByVal offset As Integer)
        Dim tIndex As Integer = 1
        Dim t As SecretRevealTile = Me.Tile1
        Dim roffset As Integer = 0
        Valid = True
        For i As Integer = 0 To MacroFormat.Length - 1
            If MacroFormat(i) = MacroTileID Then
                If tIndex = 5 Then Throw New InvalidOperationException("ScreenData.MacroFormat contained too many tile entries.")
                data(offset + roffset) = t.Tile
                roffset += 1
            ElseIf MacroFormat(i) = MacroTileAddress Then
                ' Address bytes are skipped, leaving the stored positions unchanged.
                roffset += 2
                If tIndex < 4 Then t = Me(tIndex)
                tIndex += 1
            Else
                If data(offset + roffset) <> MacroFormat(i) Then Valid = False
                roffset += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Provides access to this data as an array of 4 secret reveal tiles.
    ''' </summary>
    Default Public Property Entry(ByVal index As Integer) As SecretRevealTile
        Get
            ' Indexes 0 to 3 map to Tile1 to Tile4; any other index throws
            ' IndexOutOfRangeException.
            Select Case index
                Case 0 : Return Me.Tile1
                Case 1 : Return Me.Tile2
                Case 2 : Return Me.Tile3
                Case 3 : Return Me.Tile4
                Case Else : Throw New IndexOutOfRangeException("The specified tile index was invalid.")
            End Select
        End Get
        Set(ByVal value As SecretRevealTile)
            Select Case index
                Case 0 : Me.Tile1 = value
                Case 1 : Me.Tile2 = value
                Case 2 : Me.Tile3 = value
                Case 3 : Me.Tile4 = value
                Case Else : Throw New IndexOutOfRangeException("The specified tile index was invalid.")
            End Select
        End Set
    End Property

End Structure
