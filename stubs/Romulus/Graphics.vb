' Stand-in for the Romulus library (not in the repository, served by no registry): NES tiles,
' palettes and name tables drawn into 8bpp indexed bitmaps, with only the members Infedit calls.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace Graphic
    Public Enum ColorFilters
        None
        ''' <summary>Halves each colour's red, green and blue.</summary>
        Darken
    End Enum
End Namespace

Namespace Nes

    ''' <summary>
    ''' 256 8x8 tiles in an 8bpp indexed bitmap whose pixels are colour numbers 0-3: one row of 256
    ''' tiles (2048x8) when linear, else 16 rows of 16 (128x128).
    ''' </summary>
    Public Class PatternTable
        Private ReadOnly _PatternImage As Bitmap
        Private _Lock As BitmapData
        Private _Pixels As Byte()

        Public Sub New(ByVal linear As Boolean)
            If linear Then
                _PatternImage = New Bitmap(2048, 8, PixelFormat.Format8bppIndexed)
            Else
                _PatternImage = New Bitmap(128, 128, PixelFormat.Format8bppIndexed)
            End If
        End Sub

        Public ReadOnly Property PatternImage() As Bitmap
            Get
                Return _PatternImage
            End Get
        End Property

        Public Sub BeginWrite()
            _Lock = _PatternImage.LockBits(New Rectangle(Point.Empty, _PatternImage.Size), ImageLockMode.ReadWrite, PixelFormat.Format8bppIndexed)
            _Pixels = New Byte(_Lock.Stride * _PatternImage.Height - 1) {}
            Marshal.Copy(_Lock.Scan0, _Pixels, 0, _Pixels.Length)
        End Sub

        Public Sub EndWrite()
            Marshal.Copy(_Pixels, 0, _Lock.Scan0, _Pixels.Length)
            _PatternImage.UnlockBits(_Lock)
            _Lock = Nothing
            _Pixels = Nothing
        End Sub

        Public Sub LoadTiles(ByVal rom As Rom, ByVal offset As pHRom, ByVal firstTile As Integer, ByVal count As Integer)
            LoadTiles(rom, offset.Offset, firstTile, count)
        End Sub

        ''' <summary>
        ''' Decodes 2-bit planar tiles, 16 bytes each (plane 0 rows, then plane 1 rows), between
        ''' BeginWrite and EndWrite. Tiles that would run past the end of the ROM are not loaded.
        ''' </summary>
        Public Sub LoadTiles(ByVal rom As Rom, ByVal offset As Integer, ByVal firstTile As Integer, ByVal count As Integer)
            Dim data As Byte() = rom.Data
            Dim tilesPerRow As Integer = _PatternImage.Width \ 8
            For i As Integer = 0 To count - 1
                Dim source As Integer = offset + i * 16
                Dim tile As Integer = firstTile + i
                If source < 0 OrElse source + 16 > data.Length OrElse tile > 255 Then Exit For
                Dim left As Integer = (tile Mod tilesPerRow) * 8
                Dim top As Integer = (tile \ tilesPerRow) * 8
                For row As Integer = 0 To 7
                    Dim plane0 As Integer = data(source + row)
                    Dim plane1 As Integer = data(source + 8 + row)
                    For col As Integer = 0 To 7
                        Dim bit As Integer = 7 - col
                        _Pixels((top + row) * _Lock.Stride + left + col) = CByte(((plane0 >> bit) And 1) Or (((plane1 >> bit) And 1) << 1))
                    Next
                Next
            Next
        End Sub
    End Class

    Public NotInheritable Class NesPalette
        ''' <summary>The 64 colours of the NES palette.</summary>
        Public Shared ReadOnly NesColors As Color() = CreateColors()

        ''' <summary>
        ''' Approximates the composite video output: bits 4-5 pick a brightness level and bits 0-3
        ''' a hue (0 grey, 1-12 a phase on the colour wheel, 13 the dark grey, 14-15 black).
        ''' </summary>
        Private Shared Function CreateColors() As Color()
            Dim low() As Double = {-0.12, 0.0, 0.31, 0.72}
            Dim high() As Double = {0.4, 0.68, 1.0, 1.0}
            Dim colors(63) As Color
            For i As Integer = 0 To 63
                Dim hue As Integer = i And 15
                Dim level As Integer = i >> 4
                Dim y As Double = 0
                Dim saturation As Double = 0
                Select Case hue
                    Case 0 : y = high(level)
                    Case 13 : y = low(level)
                    Case 14, 15 : y = 0
                    Case Else
                        y = (low(level) + high(level)) / 2
                        saturation = (high(level) - low(level)) / 2
                End Select
                Dim angle As Double = Math.PI * (hue - 8) / 6
                Dim ci As Double = saturation * Math.Cos(angle)
                Dim cq As Double = saturation * Math.Sin(angle)
                colors(i) = Color.FromArgb(ToChannel(y + 0.956 * ci + 0.621 * cq), ToChannel(y - 0.272 * ci - 0.647 * cq), ToChannel(y - 1.106 * ci + 1.703 * cq))
            Next
            Return colors
        End Function

        Private Shared Function ToChannel(ByVal value As Double) As Integer
            Return CInt(Math.Max(0, Math.Min(255, value * 255)))
        End Function

        Friend Shared Sub WriteEntries(ByVal bitmap As Bitmap, ByVal firstEntry As Integer, ByVal colors As Byte(), ByVal filter As Graphic.ColorFilters)
            Dim table As ColorPalette = bitmap.Palette
            For i As Integer = 0 To colors.Length - 1
                Dim c As Color = NesColors(colors(i) And &H3F)
                If filter = Graphic.ColorFilters.Darken Then c = Color.FromArgb(c.R \ 2, c.G \ 2, c.B \ 2)
                table.Entries(firstEntry + i) = c
            Next
            bitmap.Palette = table
        End Sub
    End Class

    ''' <summary>Four colour numbers.</summary>
    Public Structure SinglePalette
        Private ReadOnly _Colors As Byte()

        Friend Sub New(ByVal colors As Byte())
            _Colors = colors
        End Sub

        ''' <summary>Writes the four colours into an indexed bitmap's table from firstEntry on.</summary>
        Public Sub ApplyToBitmap(ByVal bitmap As Bitmap, ByVal firstEntry As Integer)
            NesPalette.WriteEntries(bitmap, firstEntry, _Colors, Graphic.ColorFilters.None)
        End Sub
    End Structure

    ''' <summary>Four 4-colour palettes: 16 NES colour numbers. The default value is empty.</summary>
    Public Structure CompositePalette
        Private _Colors As Byte()

        Public Sub New(ByVal rom As Rom, ByVal offset As Integer)
            _Colors = New Byte(15) {}
            Array.Copy(rom.Data, offset, _Colors, 0, 16)
        End Sub

        Public Shared Function CreateNewPalette() As CompositePalette
            Dim palette As CompositePalette
            palette._Colors = New Byte() {&HF, &H0, &H10, &H30, &HF, &H1, &H21, &H31, &HF, &H6, &H16, &H26, &HF, &H9, &H19, &H29}
            Return palette
        End Function

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return _Colors Is Nothing
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Byte
            Get
                Return _Colors(index)
            End Get
        End Property

        Public Function GetPalette(ByVal index As Integer) As SinglePalette
            Dim colors(3) As Byte
            Array.Copy(_Colors, index * 4, colors, 0, 4)
            Return New SinglePalette(colors)
        End Function

        Public Sub ApplyToBitmap(ByVal bitmap As Bitmap, ByVal firstEntry As Integer)
            ApplyToBitmap(bitmap, firstEntry, Graphic.ColorFilters.None)
        End Sub

        ''' <summary>Writes the 16 colours into an indexed bitmap's table from firstEntry on.</summary>
        Public Sub ApplyToBitmap(ByVal bitmap As Bitmap, ByVal firstEntry As Integer, ByVal filter As Graphic.ColorFilters)
            NesPalette.WriteEntries(bitmap, firstEntry, _Colors, filter)
        End Sub
    End Structure

    Public Structure TileEntry
        Public Tile As Integer
        Public Palette As Integer

        Public Sub New(ByVal tile As Integer, ByVal palette As Integer)
            Me.Tile = tile
            Me.Palette = palette
        End Sub
    End Structure

    ''' <summary>A 32x32 grid of tiles, each with a palette number.</summary>
    Public Class SmallNameTable
        Private ReadOnly _Entries(31, 31) As TileEntry

        Default Public Property Item(ByVal x As Integer, ByVal y As Integer) As TileEntry
            Get
                Return _Entries(x, y)
            End Get
            Set(ByVal value As TileEntry)
                _Entries(x, y) = value
            End Set
        End Property

        Public Sub SetTile(ByVal x As Integer, ByVal y As Integer, ByVal tile As Integer)
            _Entries(x, y).Tile = tile
        End Sub

        Public Function GetTile(ByVal x As Integer, ByVal y As Integer) As Integer
            Return _Entries(x, y).Tile
        End Function

        Public Sub SetPalette(ByVal x As Integer, ByVal y As Integer, ByVal palette As Integer)
            _Entries(x, y).Palette = palette
        End Sub

        Public Function GetPalette(ByVal x As Integer, ByVal y As Integer) As Integer
            Return _Entries(x, y).Palette
        End Function
    End Class

    ''' <summary>
    ''' Draws a name table with a pattern image into a 256x256 8bpp indexed bitmap: each pixel is the
    ''' tile's colour number plus 4 times the entry's palette number.
    ''' </summary>
    Public Class NameTableRenderer
        Private ReadOnly _NameTable As New SmallNameTable
        Private ReadOnly _OutputBitmap As New Bitmap(256, 256, PixelFormat.Format8bppIndexed)

        Public Property BgPatterns As Bitmap

        Public ReadOnly Property NameTable() As SmallNameTable
            Get
                Return _NameTable
            End Get
        End Property

        Public ReadOnly Property OutputBitmap() As Bitmap
            Get
                Return _OutputBitmap
            End Get
        End Property

        ''' <summary>With no patterns the image is left blank (colour 0).</summary>
        Public Sub Render()
            Dim output As BitmapData = _OutputBitmap.LockBits(New Rectangle(0, 0, 256, 256), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed)
            Dim pixels(output.Stride * 256 - 1) As Byte
            If BgPatterns IsNot Nothing Then
                Dim source As BitmapData = BgPatterns.LockBits(New Rectangle(Point.Empty, BgPatterns.Size), ImageLockMode.ReadOnly, PixelFormat.Format8bppIndexed)
                Dim tiles(source.Stride * BgPatterns.Height - 1) As Byte
                Marshal.Copy(source.Scan0, tiles, 0, tiles.Length)
                BgPatterns.UnlockBits(source)
                Dim tilesPerRow As Integer = BgPatterns.Width \ 8
                For ty As Integer = 0 To 31
                    For tx As Integer = 0 To 31
                        Dim entry As TileEntry = _NameTable(tx, ty)
                        Dim tile As Integer = entry.Tile And &HFF
                        Dim left As Integer = (tile Mod tilesPerRow) * 8
                        Dim top As Integer = (tile \ tilesPerRow) * 8
                        If top + 8 > BgPatterns.Height Then Continue For
                        For row As Integer = 0 To 7
                            Dim from As Integer = (top + row) * source.Stride + left
                            Dim [to] As Integer = (ty * 8 + row) * output.Stride + tx * 8
                            For col As Integer = 0 To 7
                                pixels([to] + col) = CByte(((tiles(from + col) And 3) + 4 * entry.Palette) And &HFF)
                            Next
                        Next
                    Next
                Next
            End If
            Marshal.Copy(pixels, 0, output.Scan0, pixels.Length)
            _OutputBitmap.UnlockBits(output)
        End Sub
    End Class
End Namespace
