' Stand-in: the real ROM cannot be had here, so this writes a sample ROM laid out as
' Infedit's default format describes, filled with plain made-up data.

Imports System.IO

Public Module SampleRomWriter
    Private Const PrgBanks As Integer = 64
    Private Const ChrBanks As Integer = 32
    Private Const ChrOffset As Integer = &H100010
    Private Const RomSize As Integer = 16 + PrgBanks * 16384 + ChrBanks * 8192

    ' Screens per area, and whether an area's layouts are block (TSA) lists or tile lists.
    Private ReadOnly ScreenCounts As Integer() = {128, 128, 128, 16}
    Private ReadOnly TsaAreas As Boolean() = {True, False, False, True}
    ' Palettes: areas 0, 1, 2 (screens 0-63), 2 (screens 64-127), 3, then the sprite palette.
    Private ReadOnly PaletteOffsets As Integer() = {&H1C393, &H20393, &H24393, &H243A3, &H28393, &H1C373}
    Private ReadOnly ChrUsageOffsets As Integer() = {&HE80, &H10C0, &H1300, &H1540}
    Private ReadOnly RespawnScreens As Integer() = {&H77, &H45, &H22, &HA}

    Sub Main(ByVal args As String())
        Dim path As String = If(args.Length > 0, args(0), "sample.nes")
        File.WriteAllBytes(path, Create())
        Console.WriteLine(path)
    End Sub

    Public Function Create() As Byte()
        Dim rom(RomSize - 1) As Byte

        ' iNES header: 64 PRG banks of 16 KB, 32 CHR banks of 8 KB, mapper 5.
        rom(0) = &H4E : rom(1) = &H45 : rom(2) = &H53 : rom(3) = &H1A
        rom(4) = PrgBanks
        rom(5) = ChrBanks
        rom(6) = &H50
        rom(7) = &H0

        WriteChr(rom)

        For area As Integer = 0 To 3
            For screen As Integer = 0 To ScreenCounts(area) - 1
                WriteLayout(rom, area, screen)
                WriteScreenTables(rom, area, screen)
            Next
            WriteAreaTables(rom, area)
            For i As Integer = 0 To 127
                Put(rom, ChrUsageOffsets(area) + i, (i + area) Mod 12)
            Next
        Next

        For p As Integer = 0 To PaletteOffsets.Length - 1
            For i As Integer = 0 To 15
                Put(rom, PaletteOffsets(p) + i, (p * 5 + i * 4) And &H3F)
            Next
        Next

        ' Cave dwellers and cave texts (even string indexes, flag bits on a few).
        For i As Integer = 0 To 20
            Put(rom, &H6E7F + i, &H58 + i Mod 4)
            Dim text As Integer = i * 2
            If i Mod 5 = 1 Then text = text Or &H40
            If i Mod 7 = 3 Then text = text Or &H80
            Put(rom, &H45B2 + i, text)
        Next

        ' Global item bytes.
        Put(rom, &H17059, &H78)
        Put(rom, &H1789A, &HF)
        Put(rom, &H1789E, &H80)
        Put(rom, &H178A0, &H70)
        Put(rom, &H178AA, &H5F)
        Put(rom, &H10D05, &HA)
        Put(rom, &H10CC9, &H60)
        Put(rom, &H10CF5, &HA0)
        Put(rom, &H10CC2, &H24)

        Return rom
    End Function

    Private Sub Put(ByVal rom As Byte(), ByVal offset As Integer, ByVal value As Integer)
        rom(offset) = CByte(value And &HFF)
    End Sub

    ' Tiles of 16 bytes (plane 0 rows, then plane 1 rows). Rows 0-6 vary with the tile number;
    ' row 7 is the same in every tile and holds colours 0, 1, 2 and 3.
    Private Sub WriteChr(ByVal rom As Byte())
        Dim tileCount As Integer = ChrBanks * 8192 \ 16
        For n As Integer = 0 To tileCount - 1
            Dim t As Integer = ChrOffset + n * 16
            For r As Integer = 0 To 6
                Put(rom, t + r, n + r * 37)
                Put(rom, t + 8 + r, (n >> 8) + (n And 7) * 16 + r * 29)
            Next
            Put(rom, t + 7, &H33)
            Put(rom, t + 15, &HF)
        Next
    End Sub

    Private Sub WriteLayout(ByVal rom As Byte(), ByVal area As Integer, ByVal screen As Integer)
        Dim layout As Integer = &H40010 + area * &H16000 + screen * 704
        If TsaAreas(area) Then
            For x As Integer = 0 To 15
                For y As Integer = 0 To 10
                    Put(rom, layout + y + x * 11, screen * 7 + x * 16 + y + area * 64)
                Next
            Next
        Else
            For x As Integer = 0 To 31
                For y As Integer = 0 To 21
                    Put(rom, layout + y + x * 22, screen * 5 + x * 8 + y * 3 + area * 32)
                Next
            Next
        End If

        Dim attributes As Integer = &HA0010 + area * &H6000 + screen * 192
        For x As Integer = 0 To 15
            For y As Integer = 0 To 11
                Dim p As Integer = (screen + x \ 4 + y \ 3 + area) And 3
                Dim shift As Integer = ((x Mod 2) + (y Mod 2) * 2) * 2
                Put(rom, attributes + y + x * 12, p << shift)
            Next
        Next
    End Sub

    Private Sub WriteScreenTables(ByVal rom As Byte(), ByVal area As Integer, ByVal screen As Integer)
        Dim s As Integer = area * &H4000 + screen
        Dim v As Integer = screen + area

        ' Cave exit: X in the chute byte's high nibble, Y in the sides byte's low three bits.
        Dim chute As Integer = ((v + 4) Mod 16) << 4
        If screen Mod 6 = 0 Then chute = chute Or 8
        Put(rom, &H1C510 + s, chute)
        Put(rom, &H1C590 + s, ((screen * 3 + area) Mod 64) << 2)
        Put(rom, &H1C610 + s, (v Mod 48) Or ((screen Mod 4) << 6))
        Put(rom, &H1C690 + s, (screen * 2 + area) And &H7F)
        Put(rom, &H1C710 + s, v Mod 4)
        Dim sides As Integer = v Mod 8
        If screen Mod 5 = 0 Then sides = sides Or 8
        Put(rom, &H1C790 + s, sides)
        Put(rom, &H1C810 + s, v Mod 8)

        ' Positions in pixels: X 0-240, Y 64-224, multiples of 16.
        Dim boulderX As Integer = ((v + 2) Mod 16) * 16
        Dim boulderY As Integer = 64 + ((v + 1) Mod 11) * 16
        Dim graveX As Integer = ((v + 5) Mod 16) * 16
        Dim graveY As Integer = 64 + ((v + 3) Mod 11) * 16
        Dim armosX As Integer = ((v + 9) Mod 16) * 16
        Dim armosY As Integer = 64 + ((v + 6) Mod 11) * 16
        Put(rom, &H1C890 + s, boulderX)
        Put(rom, &H1C910 + s, boulderY)
        Put(rom, &H1C990 + s, graveX)
        Put(rom, &H1CA10 + s, graveY)
        Put(rom, &H1CA90 + s, armosX)
        Put(rom, &H1CB10 + s, armosY)
        Put(rom, &H1CB90 + s, If(area = 0 And screen = 3, &H10, &HFF))
        Put(rom, &H1CC10 + s, v Mod 4)

        ' Secret: type, X, Y, &HFF. Only area 0 screens 1-8 have a secret type (&H62-&H67).
        Dim secretX As Integer = (v Mod 16) * 16
        Dim secretY As Integer = 64 + ((screen + 2 * area) Mod 11) * 16
        Dim secretType As Integer = 0
        If area = 0 And screen >= 1 And screen <= 8 Then secretType = &H62 + (screen + 1) Mod 6
        Dim secret As Integer = &H1CC90 + area * &H4000 + screen * 4
        Put(rom, secret, secretType)
        Put(rom, secret + 1, secretX)
        Put(rom, secret + 2, secretY)
        Put(rom, secret + 3, &HFF)

        ' Reveal macros at the secret and armos positions (tile coordinates).
        If Not (area = 0 And screen = 5) Then
            WriteReveal(rom, &H1CE90 + area * &H4000 + screen * 21, secretX \ 8, secretY \ 8 - 8, &H70 + screen + area * 8)
        End If
        WriteReveal(rom, &H1D910 + area * &H4000 + screen * 21, armosX \ 8, armosY \ 8 - 8, &HC0 + screen + area * 8)
    End Sub

    ' A9 t 8D lo hi for the tiles at (x, y), (x, y + 1), (x + 1, y), (x + 1, y + 1), then 60.
    Private Sub WriteReveal(ByVal rom As Byte(), ByVal offset As Integer, ByVal x As Integer, ByVal y As Integer, ByVal firstTile As Integer)
        For k As Integer = 0 To 3
            Dim address As Integer = &H6530 + (y + k Mod 2) + (x + k \ 2) * 22
            Dim p As Integer = offset + k * 5
            Put(rom, p, &HA9)
            Put(rom, p + 1, firstTile + k)
            Put(rom, p + 2, &H8D)
            Put(rom, p + 3, address)
            Put(rom, p + 4, address >> 8)
        Next
        Put(rom, offset + 20, &H60)
    End Sub

    Private Sub WriteAreaTables(ByVal rom As Byte(), ByVal area As Integer)
        Dim bank As Integer = 16 + (7 + area) * &H4000
        Put(rom, bank + &H400, RespawnScreens(area))
        Put(rom, bank + &H401, &H8D + area * 16)
        For k As Integer = 0 To 3
            Put(rom, bank + &H402 + k, k * 3 + area + 1)
            Put(rom, bank + &H406 + k, k + area + 1)
        Next
        For cave As Integer = 0 To 19
            For j As Integer = 0 To 2
                Dim item As Integer = (cave * 3 + j + area) And &H3F
                If cave Mod 3 = 0 Then item = item Or (((cave + j) Mod 4) << 6)
                Put(rom, bank + &H410 + cave * 3 + j, item)
                Put(rom, bank + &H450 + cave * 3 + j, 10 + cave * 5 + j + area)
            Next
        Next
    End Sub
End Module
