' Wraps a ROM image as an Mmc5 Rom and exposes the parts this editor works with. The constructor
' keeps the format node, builds one AreaData for each node in its "Area" group, and reads the CHR
' usage and the overworld sprite palette from the image. LoadBackgroundPatterns fills a pattern
' table from two 1024-byte CHR banks. The remaining members read or write single bytes at fixed
' offsets in data. The cave text byte packs a 6-bit string index into bits 0-5, an item flag into
' bit 6 and a second flag into bit 7.
Option Strict On
Imports System.Drawing
Imports Romulus.Nes

Public Class ZeldaRom
    Inherits Romulus.Nes.Rom(Of Mmc5)

#Region " Fields "
    Private _Format As RomSpecNode
    ''' <summary>
    ''' Holds one node per area; its count decides how many AreaData objects LoadAreas builds.
    ''' </summary>
    Private _AreaFormats As IList(Of RomSpecNode)
    Private _ChrUsage As Infedit.ChrUsage
    Public Const OverworldBgPatternOffset As Integer = &H101010
    Public Const OverworldPaletteOffset As Integer = &H1C373


    Private _Areas As IList(Of Infedit.AreaData)
    ''' <summary>
    ''' Target of LoadBackgroundPatterns; OverworldPatterns returns its image.
    ''' </summary>
    Private _OverworldPatterns As Romulus.Nes.PatternTable


    Private _OverworldDisplayPatterns As Romulus.Nes.PatternTable
    Private _OverworldSprPalette As Romulus.Nes.CompositePalette
#End Region

#Region " Non-collection properties "
    Public ReadOnly Property ChrUsage() As ChrUsage
        Get
            Return _ChrUsage
        End Get
    End Property

    ''' <summary>
    ''' Bank numbers count 1024-byte steps past the CHR start, so chrA = 2 begins 2048 bytes after
    ''' ChrOffset.Offset. Bank A loads at destination 0 and bank B at 128.
    ''' </summary>
    Public Sub LoadBackgroundPatterns(ByVal chrA As Integer, ByVal chrB As Integer)
        'Determine the various start addresses
        Dim offsetA As Integer = (chrA * 1024) + Me.ChrOffset.Offset
        Dim offsetB As Integer = (chrB * 1024) + Me.ChrOffset.Offset

        _OverworldPatterns.BeginWrite()
        ' A bank whose 1024 bytes would pass the end of Data is skipped, leaving that half of the
        ' table as it was.
        If offsetA + 1024 <= Data.Length Then
            _OverworldPatterns.LoadTiles(Me, offsetA, 0, 128)
        End If
        If offsetB + 1024 <= Data.Length Then
            _OverworldPatterns.LoadTiles(Me, offsetB, 128, 128)
        End If
        ' EndWrite runs even when both banks were skipped, so each BeginWrite is paired with it.
        _OverworldPatterns.EndWrite()
    End Sub

    ''' <summary>
    ''' The areas within the ROM.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Areas() As IList(Of Infedit.AreaData)
        Get
            Return _Areas
        End Get
    End Property

#Region " Cached Graphic data "
    ''' <summary>
    ''' Returns the current pattern table configuration of the overworld.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OverworldPatterns() As System.Drawing.Bitmap
        Get
            Return Me._OverworldPatterns.PatternImage
        End Get
    End Property

    Public ReadOnly Property OverworldDisplayPatterns() As System.Drawing.Bitmap
        Get
            Return Me._OverworldDisplayPatterns.PatternImage
        End Get
    End Property

    ''' <summary>
    ''' A CompositePalette that represents the overworld sprite palettes.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OverworldSprPalette() As Romulus.Nes.CompositePalette
        Get
            Return Me._OverworldSprPalette
        End Get
    End Property
#End Region

#End Region

#Region " Loading methods "
    ''' <summary>
    ''' Reads the areas that the Area groups of the format node describe, in their order.
    ''' </summary>
    Public Sub New(ByVal data As Byte(), ByVal format As RomSpecNode)
        ' The base constructor stores the image first, since everything below reads it through Me.
        MyBase.New(data)
        _Format = format
        _AreaFormats = format.GetGroup("Area")
        _ChrUsage = New ChrUsage(Me)
        _OverworldSprPalette = New Romulus.Nes.CompositePalette(Me, OverworldPaletteOffset)
        ' Runs last, so the fields set above are in place when each AreaData is given Me.
        LoadAreas()
    End Sub

    Private Sub LoadAreas()
        Dim areas As New List(Of AreaData)
        'Construct the Areas, one for each area.
        For i As Integer = 0 To Me._AreaFormats.Count - 1
            ' Each area gets its position in the group as its index along with its own format
            ' node.
            areas.Add(New AreaData(Me, i, _AreaFormats(i)))
        Next
        ' Callers get a read-only view, so they cannot add or remove areas.
        Me._Areas = areas.AsReadOnly()
    End Sub

#End Region

#Region " Constants for offsets "
    ' CaveCount = number of caves/rupee rooms.
    Public Const CaveCount As Integer = 20

    Public Const oCaveDwellerList As Integer = &H6E7F
    Public Const oCaveTextPtrList As Integer = &H45B2


    Public Const oSpawnX As Integer = &H17059
    Public Const oOverworldItemType As Integer = &H1789A
    Public Const oOverworldItemLocation As Integer = &H178AA
    Public Const oOverworldItemX As Integer = &H1789E
    Public Const oOverworldItemY As Integer = &H178A0

    Public Const oArmosItemType As Integer = &H10D05
    Public Const oArmosItemLocation As Integer = &H10CC2
    Public Const oArmosItemX As Integer = &H10CC9
    Public Const oArmosItemY As Integer = &H10CF5

    Public Const oBoulderTables As Integer = &H1EDF0
    Public Const oGraveTables As Integer = &H1F700

#End Region

#Region " Methods for working with the offsets "

#Region " Cave Dweller Lists "
    Public Function GetCaveStringIndex(ByVal Cave As Integer) As Byte
        ' Accepts 0 through CaveCount inclusive; anything else throws before data is read.
        If Cave < 0 OrElse Cave > CaveCount Then
            Throw New ArgumentException("Invalid cave number specified.")
        End If

        ' Masks off the two flag bits: a stored &HC5 gives string index 5.
        Return CByte(Me.data(oCaveTextPtrList + Cave) And &H3F)
    End Function

    Public Sub SetCaveStringIndex(ByVal cave As Integer, ByVal value As Byte)
        ' Keeps the two flag bits and replaces the low six: &HC5 with value 9 becomes &HC9, and a
        ' value above 63 loses its top bits, so 70 stores as 6. cave is used as given, with no
        ' range check.
        Me.data(oCaveTextPtrList + cave) = CByte((Me.data(oCaveTextPtrList + cave) And &HC0) Or (value And &H3F))
    End Sub

    Public Function GetCaveCanGetItem(ByVal Cave As Integer) As Boolean
        If Cave < 0 OrElse Cave > CaveCount Then
            Throw New ArgumentException("Invalid cave number specified.")
        End If

        ' Bit 6 of the same byte the string index lives in.
        Return (Me.data(oCaveTextPtrList + Cave) And &H40) <> 0
    End Function

    Public Sub SetCaveCanGetItem(ByVal cave As Integer, ByVal value As Boolean)
        If value Then
            Me.data(oCaveTextPtrList + cave) = CByte(Me.data(oCaveTextPtrList + cave) Or &H40)
        Else
            ' &HBF clears only bit 6: &H45 becomes &H05.
            Me.data(oCaveTextPtrList + cave) = CByte(Me.data(oCaveTextPtrList + cave) And &HBF)
        End If
    End Sub

    Public Function GetCaveMysteryFlag(ByVal Cave As Integer) As Boolean
        If Cave < 0 OrElse Cave > CaveCount Then
            Throw New ArgumentException("Invalid cave number specified.")
        End If

        ' Bit 7 of the shared cave text byte.
        Return (Me.data(oCaveTextPtrList + Cave) And &H80) <> 0
    End Function

    Public Sub SetCaveMysteryFlag(ByVal cave As Integer, ByVal value As Boolean)
        If value Then
            Me.data(oCaveTextPtrList + cave) = CByte(Me.data(oCaveTextPtrList + cave) Or &H80)
        Else
            ' &H7F clears only bit 7 and leaves the string index and item flag as they were.
            Me.data(oCaveTextPtrList + cave) = CByte(Me.data(oCaveTextPtrList + cave) And &H7F)
        End If
    End Sub

#End Region


    ''' <summary>
    ''' These accessors read or write one raw byte at a fixed offset with no translation or range
    ''' check.
    ''' </summary>
    Public Function GetSpawnXPosition() As Byte
        Return Me.data(ZeldaRom.oSpawnX)
    End Function

    Public Sub SetSpawnXPosition(ByVal x As Byte)
        Me.data(ZeldaRom.oSpawnX) = x
    End Sub

    Public Function GetOverworldItem() As Byte
        Return Me.data(ZeldaRom.oOverworldItemType)
    End Function

    Public Sub SetOverworldItem(ByVal item As Byte)
        Me.data(ZeldaRom.oOverworldItemType) = item
    End Sub

    Public Function GetOverworldItemX() As Byte
        Return data(oOverworldItemX)
    End Function

    Public Sub SetOverworldItemX(ByVal x As Byte)
        data(oOverworldItemX) = x
    End Sub

    Public Function GetOverworldItemY() As Byte
        Return data(oOverworldItemY)
    End Function

    Public Sub SetOverworldItemY(ByVal y As Byte)
        data(oOverworldItemY) = y
    End Sub

    Public Function GetOverworldItemLocation() As Byte
        Return data(oOverworldItemLocation)
    End Function

    Public Sub SetOverworldItemLocation(ByVal screen As Byte)
        data(oOverworldItemLocation) = screen
    End Sub

    Public Function GetArmosItem() As Byte
        Return data(oArmosItemType)
    End Function

    Public Sub SetArmosItem(ByVal item As Byte)
        data(oArmosItemType) = item
    End Sub

    Public Function GetArmosItemX() As Byte
        Return data(oArmosItemX)
    End Function

    Public Sub SetArmosItemX(ByVal x As Byte)
        data(oArmosItemX) = x
    End Sub

    Public Function GetArmosItemY() As Byte
        Return data(oArmosItemY)
    End Function

    Public Sub SetArmosItemY(ByVal y As Byte)
        data(oArmosItemY) = y
    End Sub

    Public Function GetArmosItemLocation() As Byte
        Return data(oArmosItemLocation)
    End Function

    Public Sub SetArmosItemLocation(ByVal screen As Byte)
        data(oArmosItemLocation) = screen
    End Sub

    ''' <summary>
    ''' One byte per cave, starting at oCaveDwellerList; both this getter and its setter throw for
    ''' cave numbers outside 0 through CaveCount.
    ''' </summary>
    Public Function GetCaveDweller(ByVal caveNum As Integer) As Byte
        If caveNum < 0 OrElse caveNum > CaveCount Then
            Throw New ArgumentException("Invalid cave number specified.")
        End If

        Return data(oCaveDwellerList + caveNum)
    End Function

    Public Sub SetCaveDweller(ByVal caveNum As Integer, ByVal dweller As Byte)
        If caveNum < 0 OrElse caveNum > CaveCount Then
            Throw New ArgumentException("Invalid cave number specified.")
        End If

        data(oCaveDwellerList + caveNum) = dweller
    End Sub

#End Region

End Class
