''' <summary>
''' A 2x2 block of four tile indices; the one-byte constructor fills them with four consecutive
''' indices that wrap past 255 (254 gives 254, 255, 0, 1), the other stores its four arguments as
''' given.
''' </summary>
Public Structure TSA
    ''"TSA" = 4 tiles that are stacked in a 2x2 style.
    Public tile1 As Byte
    Public tile2 As Byte
    Public tile3 As Byte
    Public tile4 As Byte

    Public Sub New(ByVal firstTile As Byte)
        tile1 = firstTile
        tile2 = CByte((firstTile + 1) And &HFF)
        tile3 = CByte((firstTile + 2) And &HFF)
        tile4 = CByte((firstTile + 3) And &HFF)
    End Sub

    Public Sub New(ByVal tile1 As Byte, ByVal tile2 As Byte, ByVal tile3 As Byte, ByVal tile4 As Byte)
        Me.tile1 = tile1
        Me.tile2 = tile2
        Me.tile3 = tile3
        Me.tile4 = tile4
    End Sub

End Structure
