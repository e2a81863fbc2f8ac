' Stand-in for the Romulus library (not in the repository, served by no registry): the ROM image,
' its pointers and the mapper base classes, with only the members Infedit calls.
Namespace Nes

    ''' <summary>An offset into the whole ROM file, the 16-byte header included.</summary>
    Public Structure pHRom
        Private ReadOnly _Offset As Integer

        Public Sub New(ByVal offset As Integer)
            _Offset = offset
        End Sub

        Public ReadOnly Property Offset() As Integer
            Get
                Return _Offset
            End Get
        End Property

        Public Shared Operator +(ByVal pointer As pHRom, ByVal amount As Integer) As pHRom
            Return New pHRom(pointer._Offset + amount)
        End Operator
    End Structure

    ''' <summary>An address in the CPU's address space.</summary>
    Public Structure pCpu
        Private ReadOnly _Address As Integer

        Public Shared ReadOnly NullPointer As New pCpu(-1)

        Public Sub New(ByVal address As Integer)
            _Address = address
        End Sub

        Public ReadOnly Property Address() As Integer
            Get
                Return _Address
            End Get
        End Property

        ''' <summary>True for $8000-$FFFF, where the mapper pages in PRG ROM.</summary>
        Public ReadOnly Property IsRomAddress() As Boolean
            Get
                Return _Address >= &H8000 AndAlso _Address <= &HFFFF
            End Get
        End Property
    End Structure

    ''' <summary>The bytes of an iNES file.</summary>
    Public Class Rom
        Friend Const HeaderSize As Integer = 16
        Private ReadOnly _Data As Byte()

        Public Sub New(ByVal data As Byte())
            _Data = data
        End Sub

        Public ReadOnly Property Data() As Byte()
            Get
                Return _Data
            End Get
        End Property

        Default Public Property Item(ByVal offset As Integer) As Byte
            Get
                Return _Data(offset)
            End Get
            Set(ByVal value As Byte)
                _Data(offset) = value
            End Set
        End Property

        Default Public Property Item(ByVal pointer As pHRom) As Byte
            Get
                Return _Data(pointer.Offset)
            End Get
            Set(ByVal value As Byte)
                _Data(pointer.Offset) = value
            End Set
        End Property

        ''' <summary>Where CHR data starts: after the header and the 16 KB PRG banks it counts.</summary>
        Public ReadOnly Property ChrOffset() As pHRom
            Get
                Return New pHRom(HeaderSize + _Data(4) * &H4000)
            End Get
        End Property

        Public Shared Widening Operator CType(ByVal rom As Rom) As Byte()
            Return rom._Data
        End Operator
    End Class

    ''' <summary>A ROM whose mapper controller, TMapper, is made from the ROM itself.</summary>
    Public Class Rom(Of TMapper)
        Inherits Rom

        Private ReadOnly _Mappers As TMapper

        Public Sub New(ByVal data As Byte())
            MyBase.New(data)
            _Mappers = CType(Activator.CreateInstance(GetType(TMapper), New Object() {Me}), TMapper)
        End Sub

        Public ReadOnly Property Mappers() As TMapper
            Get
                Return _Mappers
            End Get
        End Property
    End Class

    ''' <summary>Hands out the bank mappings of one ROM.</summary>
    Public MustInherit Class MapperController(Of TBank As Mapper)
        Private ReadOnly _Rom As Rom

        Public Sub New(ByVal rom As Rom)
            _Rom = rom
        End Sub

        Public ReadOnly Property Rom() As Rom
            Get
                Return _Rom
            End Get
        End Property

        Public MustOverride Function GetMapper() As TBank
        Default Public MustOverride ReadOnly Property Item(ByVal bank As Integer) As TBank
    End Class

    ''' <summary>One bank mapping: converts between file offsets and CPU addresses.</summary>
    Public MustInherit Class Mapper
        Public Sub New(ByVal rom As Rom)
        End Sub

        Protected MustOverride Function getAddress(ByVal unheaderedOffset As Integer) As pCpu
        Protected MustOverride Function resolveAddress(ByVal pointer As pCpu) As Integer

        Public Function GetCpuPointer(ByVal pointer As pHRom) As pCpu
            Return getAddress(pointer.Offset - Rom.HeaderSize)
        End Function

        Public Function GetHRomPointer(ByVal pointer As pCpu) As pHRom
            Dim offset As Integer = resolveAddress(pointer)
            If offset < 0 Then Throw New ArgumentException("The address is not mapped to ROM.")
            Return New pHRom(offset + Rom.HeaderSize)
        End Function
    End Class
End Namespace

''' <summary>Lets an overridable method hand a value back to its caller.</summary>
Public Class ReturnEventArgs(Of T)
    Inherits EventArgs

    Public Property ReturnValue As T
End Class
