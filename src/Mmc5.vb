' Maps between ROM offsets and CPU addresses for the MMC5 in its four 8 KB window mode. Mmc5
' builds Mmc5Bank objects, choosing which 8 KB ROM bank sits behind each window at $8000, $A000,
' $C000 and $E000. Mmc5Bank turns those bank numbers into base offsets and converts addresses in
' both directions. A 16 KB request puts an even and odd bank pair in the lower two windows and
' repeats it in the upper two.
Imports Romulus.Nes

''' <summary>
''' Represents the address mapper for the MMC5.
''' </summary>
''' <remarks>
''' This mapper class currently only supports the 4 8kb banks mode.
''' </remarks>
Public Class Mmc5
    Inherits MapperController(Of Mmc5Bank)

    Public Const BankSize As Integer = &H2000

    ''' <summary>
    ''' Gets or sets the mode.
    ''' </summary>
    ''' <remarks>Currently only mode 3 is supported</remarks>
    Public Property Mode() As Integer
        Get
            ' Always 3, because the setter throws and nothing else assigns _Mode.
            Return _Mode
        End Get
        Set(ByVal value As Integer)
            Throw New NotImplementedException("Mmc5 class currently only supports mode 3.")
        End Set
    End Property

    Private _Mode As Integer = 3

    Public Sub New(ByVal Rom As Rom)
        MyBase.New(Rom)
    End Sub

    Public Overrides Function GetMapper() As Mmc5Bank
        Throw New NotImplementedException("MMC5 does not have a default or fixed bank.")
    End Function

    Default Public Overrides ReadOnly Property Item(ByVal bank As Integer) As Mmc5Bank
        Get
            ' A single bank number maps the same 8 KB bank into all four windows.
            If _Mode = 3 Then Return Get8KBank(bank)
            Throw New NotImplementedException("Mmc5 class does not support the specified mode.")
        End Get
    End Property

    Public Function Get8KBank(ByVal bank8000 As Integer, ByVal bankA000 As Integer, ByVal bankC000 As Integer, ByVal bankE000 As Integer) As Mmc5Bank
        Return New Mmc5Bank(Me.Rom, bank8000, bankA000, bankC000, bankE000)
    End Function
    Public Function Get8KBank(ByVal allBanks As Integer) As Mmc5Bank
        Return New Mmc5Bank(Me.Rom, allBanks, allBanks, allBanks, allBanks)
    End Function
    Public Function Get16KBank(ByVal bank8000 As Integer, ByVal bankC000 As Integer) As Mmc5Bank
        ' Each 16 KB bank n is 8 KB banks 2n and 2n+1, for example 16 KB bank 13 is banks 26 and
        ' 27.
        Return Get8KBank(bank8000 * 2, bank8000 * 2 + 1, bankC000 * 2, bankC000 * 2 + 1)
    End Function
    Public Function Get16KBank(ByVal allBanks As Integer) As Mmc5Bank
        Dim firstBank As Integer = allBanks * 2
        ' The same pair fills both halves, for example allBanks 13 gives base offsets &H34000 and
        ' &H36000 twice.
        Return New Mmc5Bank(Me.Rom, firstBank, firstBank + 1, firstBank, firstBank + 1)
    End Function
End Class


''' <summary>
''' Represents an 8Kb bank rom mapper.
''' </summary>
Public Class Mmc5Bank
    Inherits Mapper

    Protected _BaseOffset8000 As Integer
    Protected _BaseOffsetA000 As Integer
    Protected _BaseOffsetC000 As Integer
    Protected _BaseOffsetE000 As Integer

    Public Sub New(ByVal Rom As Rom, ByVal Bank8000 As Integer, ByVal BankA000 As Integer, ByVal BankC000 As Integer, ByVal BankE000 As Integer)
        MyBase.New(Rom)
        ' Base offsets are bank number times 8 KB, measured in the offsets getAddress and
        ' resolveAddress use.
        _BaseOffset8000 = Bank8000 * Mmc5.BankSize
        _BaseOffsetA000 = BankA000 * Mmc5.BankSize
        _BaseOffsetC000 = BankC000 * Mmc5.BankSize
        _BaseOffsetE000 = BankE000 * Mmc5.BankSize
    End Sub

    Public ReadOnly Property BaseOffset8000() As Integer
        Get
            Return _BaseOffset8000
        End Get
    End Property
    Public ReadOnly Property BaseOffsetA000() As Integer
        Get
            Return _BaseOffsetA000
        End Get
    End Property
    Public ReadOnly Property BaseOffsetC000() As Integer
        Get
            Return _BaseOffsetC000
        End Get
    End Property
    Public ReadOnly Property BaseOffsetE000() As Integer
        Get
            Return _BaseOffsetE000
        End Get
    End Property

    ''' <summary>
    ''' Windows are tested in order and the first one containing the offset wins, so with a repeated
    ''' 16 KB pair an offset always maps into $8000 or $A000; for example base &amp;H34000 and
    ''' offset &amp;H34010 give $8010, and an offset in no window gives NullPointer.
    ''' </summary>
    Protected Overrides Function getAddress(ByVal unheaderedOffset As Integer) As pCpu
        Dim windowOffset As Integer
        windowOffset = unheaderedOffset - _BaseOffset8000
        ' windowOffset is below &H2000, so Or-ing in the window base is the same as adding it.
        If windowOffset >= 0 AndAlso windowOffset <= &H1FFF Then Return cpCpu(windowOffset Or &H8000)
        windowOffset = unheaderedOffset - _BaseOffsetA000
        If windowOffset >= 0 AndAlso windowOffset <= &H1FFF Then Return cpCpu(windowOffset Or &HA000)
        windowOffset = unheaderedOffset - _BaseOffsetC000
        If windowOffset >= 0 AndAlso windowOffset <= &H1FFF Then Return cpCpu(windowOffset Or &HC000)
        windowOffset = unheaderedOffset - _BaseOffsetE000
        If windowOffset >= 0 AndAlso windowOffset <= &H1FFF Then Return cpCpu(windowOffset Or &HE000)
        Return pCpu.NullPointer
    End Function

    Protected Overrides Function resolveAddress(ByVal pointer As pCpu) As Integer
        If Not pointer.IsRomAddress Then Return -1
        ' The low 13 bits are the position inside a window, and the address range picks the
        ' window, for example $C123 gives the $C000 base plus &H123.
        Dim offset As Integer = pointer.Address And &H1FFF
        If pointer.Address < &HA000 Then Return _BaseOffset8000 + offset
        If pointer.Address < &HC000 Then Return _BaseOffsetA000 + offset
        If pointer.Address < &HE000 Then Return _BaseOffsetC000 + offset
        Return _BaseOffsetE000 + offset
    End Function
End Class
