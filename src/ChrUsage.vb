' Builds and caches pattern-table images for screens. A per-area table in the ROM gives each
' screen a CHR bank number. That bank fills the upper half of a table, and the fixed bank &HC
' fills the lower half.
Imports Romulus
Imports Romulus.Nes

Public Class ChrUsage

    Private _Rom As ZeldaRom
    ''' <summary>
    ''' Indexed by a byte read from the ROM, so bank numbers 0 to 255 all fit; entries stay Nothing
    ''' until first use.
    ''' </summary>
    Private _ChrPages(256) As PatternTable

    Private Const UpperChrBank As Integer = &HC
    ''' <summary>
    ''' One start offset per area, so area must be 0 to 3; each table holds one byte per screen.
    ''' </summary>
    Private tableOffsets() As Integer = {&HE80, &H10C0, &H1300, &H1540}

    Public Sub New(ByVal rom As ZeldaRom)
        _Rom = rom
    End Sub

    Public Function GetChrBanknum(ByVal area As Integer, ByVal screenIndex As Integer) As Integer
        ' Reads one byte at the area's table start plus the screen index, for example area 1
        ' screen 5 reads offset &H10C5.
        Return _Rom(tableOffsets(area) + screenIndex)
    End Function

    Public Function GetChrImage(ByVal area As Integer, ByVal screenIndex As Integer) As System.Drawing.Bitmap
        Return GetChrImage(GetChrBanknum(area, screenIndex))
    End Function

    Private Function GetChrImage(ByVal lowerBank As Integer) As Bitmap
        ' Each lower bank's table is built once and reused, since the fixed upper bank is the same
        ' in every table.
        If _ChrPages(lowerBank) Is Nothing Then
            ' Load a pattern table from the CHR rom
            Dim table As New Nes.PatternTable(True)
            _ChrPages(lowerBank) = table

            Dim bank1 As Integer = UpperChrBank * &H400 + _Rom.ChrOffset.Offset
            ' Banks are 1 KB each past the CHR start, for example bank 5 begins at &H1400 +
            ' ChrOffset.
            Dim bank0 As Integer = lowerBank * &H400 + _Rom.ChrOffset.Offset

            table.BeginWrite()
            ' A bank whose 1 KB would run past the end of the ROM data is not loaded, so that half
            ' stays unfilled.
            If bank1 + &H400 <= _Rom.data.Length Then
                table.LoadTiles(_Rom, bank1, 0, 128)
            End If
            If bank0 + &H400 <= _Rom.data.Length Then
                table.LoadTiles(_Rom, bank0, 128, 128)
            End If
            table.EndWrite()
        End If
        Return _ChrPages(lowerBank).PatternImage
    End Function
End Class
