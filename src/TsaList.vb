Option Strict On
''' <summary>
''' Holds exactly 256 blocks. By default block i uses tiles i to i+3.
''' </summary>
Public Class TsaList
    'Data about the 256 TSAs (2x2 groups of tiles).

    Private items As New List(Of TSA)(256)

    Public Sub New()
        For i As Integer = 0 To 255

            items.Add(New TSA(CByte(i)))

        Next
    End Sub

    ''' <summary>
    ''' Sets the TSA at the specified location.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetTsa(ByVal i As Integer, ByVal tsa As TSA)
        ' TSA is a structure, so a copy is stored. The index must be 0-255.
        items(i) = tsa
    End Sub

    ''' <summary>
    ''' Returns the TSA at the specified index.
    ''' </summary>
    ''' <param name="i">The index of the tsa.</param>
    ''' <returns>A TSA</returns>
    ''' <remarks></remarks>
    Public Function GetTsa(ByVal i As Integer) As Infedit.TSA
        Return items(i)
    End Function

End Class
