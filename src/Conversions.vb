' Text conversions for byte values in hex and decimal notation, plus a shortcut that wraps an
' integer address in a new pCpu.
Imports Romulus.Nes

Module Conversions

    Public Function cpCpu(ByVal address As Integer) As pCpu
        Return New pCpu(address)
    End Function
    ''' <summary>
    ''' Reads hex digit pairs into bytes: the first digit of a pair becomes the high nibble and the
    ''' second is ORed into it. Whitespace is skipped anywhere, so "1F a 0" gives &amp;H1F,
    ''' &amp;HA0. Any other character, or an odd digit count such as "ABC", returns Nothing, while
    ''' empty input gives an empty array.
    ''' </summary>
    Public Function ParseHex(ByVal hex As String) As Byte()

        If hex Is Nothing Then Return Nothing

        Dim bytes As New List(Of Byte)

        Dim value, temp As Integer
        Dim even As Boolean = False
        value = 0

        For i As Integer = 0 To hex.Length - 1

            temp = -1
            If Char.IsWhiteSpace(hex(i)) Then
                'Nada
            ElseIf Char.IsDigit(hex(i)) Then
                temp = Asc(hex(i)) - Asc("0")
            ElseIf (hex(i) >= "a"c And hex(i) <= "f"c) Then
                temp = Asc(hex(i)) - Asc("a") + 10
            ElseIf (hex(i) >= "A"c And hex(i) <= "F"c) Then
                temp = Asc(hex(i)) - Asc("A") + 10
            Else
                'Invalid char!
                Return Nothing
            End If

            If temp >= 0 Then
                If even Then
                    value = temp Or value
                    bytes.Add(CByte(value))
                Else
                    value = temp << 4
                End If
                even = Not even
            End If

        Next

        If even Then Return Nothing
        Return bytes.ToArray

    End Function

    Public Function FormatByte(ByVal value As Byte) As String
        ' 255 gives "$ff", lowercase and always two digits.
        Return "$" & value.ToString("x2")
    End Function

    ''' <summary>
    ''' Accepts "$" with at most two hex digits, or decimal 0 to 255, and otherwise throws with a
    ''' user-facing message. "$1A" gives 26, while "$", "$100" and "256" are rejected.
    ''' </summary>
    Public Function ParseByte(ByVal value As String) As Byte

        If String.IsNullOrEmpty(value) Then Throw New Exception("Please enter a number")
        Dim success As Boolean

        If value(0) = "$"c Then
            If value.Length > 3 Then Throw New Exception("Invalid number.")
            value = value.Substring(1)
            Dim hexValue As Byte = 0
            success = Byte.TryParse(value, Globalization.NumberStyles.HexNumber, Nothing, hexValue)
            If Not success Then Throw New Exception("Invalid number.")
            Return hexValue
        End If
        Dim decimalValue As Integer = 0
        success = Integer.TryParse(value, decimalValue)
        If Not success OrElse decimalValue < 0 OrElse decimalValue > &HFF Then Throw New Exception("Invalid number.")
        Return CByte(decimalValue)

    End Function

End Module
