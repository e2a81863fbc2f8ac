' Evaluates integer arithmetic expressions by recursive descent, with named variables supplied
' beforehand through SetValue. Evaluate starts a shared character offset at zero, and every
' parsing method advances it by reference. Eval_Add handles + and -, Eval_Mult handles *, / and %,
' and Eval_Value reads one operand, recursing into Eval_Impl for parentheses. This layering gives
' *, / and % higher precedence, and the loops make each level left-associative, so 10-2-3 yields
' 5. Malformed input raises ExpressionParseException.
Imports System
Imports System.Globalization
Imports System.Collections.Generic

Public Class ExpressionParser

    ''' <summary>
    ''' Variable names are looked up without regard to case, so X and x are the same entry.
    ''' </summary>
    Private values As Dictionary(Of String, Double) = New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)

    Public Sub SetValue(ByVal name As String, ByVal value As Double)
        ' Dictionary.Add throws ArgumentException when the name is already set, so a value must be
        ' cleared before it is replaced.
        values.Add(name, value)
    End Sub

    Public Sub ClearValue(ByVal name As String)
        ' Removing a name that was never set does nothing.
        values.Remove(name)
    End Sub

    Public Function Evaluate(ByVal exp As String) As Double
        Return Eval_Impl(exp, 0, False)
    End Function

    ''' <summary>
    ''' At top level, any text left after the expression is an error; inside parentheses, the offset
    ''' is left on the closing paren so Eval_Value can check and consume it.
    ''' </summary>
    Private Function Eval_Impl(ByVal exp As String, ByRef offset As Integer, ByVal inParens As Boolean) As Double
        Dim value As Double = Eval_Add(exp, offset)
        SkipSpace(exp, offset)
        If offset = exp.Length Then Return value
        If Not inParens Or exp(offset) <> ")"c Then
            Throw New ExpressionParseException("Unexpected text in expression.")
        Else
            Return value
        End If
    End Function

    Private Function Eval_Add(ByVal exp As String, ByRef offset As Integer) As Double
        Dim value As Double = Eval_Mult(exp, offset)
        Dim repeat As Boolean
        ' Each pass consumes one + or - and its right operand; any other character leaves repeat
        ' False, ending the loop and handing that character, such as a closing paren, back to the
        ' caller.
        Do
            repeat = False
            SkipSpace(exp, offset)
            If offset = exp.Length Then Return value
            If exp(offset) = "+"c Then
                offset = offset + 1
                repeat = True
                Dim second As Double = Eval_Mult(exp, offset)
                value = value + second
            Else
                If exp(offset) = "-" Then
                    offset = offset + 1
                    repeat = True
                    Dim second As Double = Eval_Mult(exp, offset)
                    value = value - second
                End If
            End If
        Loop While repeat
        Return value
    End Function

    Private Function Eval_Mult(ByVal exp As String, ByRef offset As Integer) As Double
        Dim value As Double = Eval_Value(exp, offset)
        Dim repeat As Boolean
        Do
            repeat = False
            SkipSpace(exp, offset)
            If offset = exp.Length Then Return value
            If exp(offset) = "*"c Then
                offset = offset + 1
                repeat = True
                Dim second As Double = Eval_Value(exp, offset)
                value = value * second
            ElseIf exp(offset) = "/" Then
                offset = offset + 1
                repeat = True
                Dim second As Double = Eval_Value(exp, offset)
                ' This is floating-point division, so dividing by zero yields infinity or NaN
                ' rather than an error.
                value = value / second
            ElseIf exp(offset) = "%" Then
                offset = offset + 1
                repeat = True
                Dim second As Double = Eval_Value(exp, offset)
                ' Both operands are rounded to Long with banker's rounding before Mod, so 7.5 % 2
                ' becomes 8 Mod 2 = 0; a divisor that rounds to zero throws DivideByZeroException.
                value = CLng(value) Mod CLng(second)
            End If
        Loop While repeat
        Return value
    End Function

    Private Function Eval_Value(ByVal exp As String, ByRef offset As Integer) As Double
        Dim isNegative As Boolean = False
        SkipSpace(exp, offset)
        If offset = exp.Length Then Throw New ExpressionParseException("Invalid expression. Expected a value.")
        ' Only one leading minus is taken; a second one, as in --5, falls through to the Expected
        ' value error.
        If exp(offset) = "-"c Then
            isNegative = True
            offset = offset + 1
            SkipSpace(exp, offset)
            If offset = exp.Length Then Throw New ExpressionParseException("Invalid expression. Expected a value.")

        End If
        If exp(offset) = "(" Then
            offset = offset + 1
            Dim val As Double = Eval_Impl(exp, offset, True)
            ' Eval_Impl returns with the offset either on the closing paren or at the end of the
            ' text; reaching the end means the paren was never closed.
            If offset >= exp.Length OrElse exp(offset) <> ")"c Then Throw New ExpressionParseException("Closing paren missing")
            offset = offset + 1
            If isNegative Then Return -val Else Return val
        ElseIf exp(offset) = "$"c Then
            offset = offset + 1
            Dim val As Double = Eval_Hex(exp, offset)
            If isNegative Then Return -val Else Return val
        ElseIf Char.IsDigit(exp(offset)) Then
            Dim val As Double = Eval_Dec(exp, offset)
            If isNegative Then Return -val Else Return val
        ElseIf Char.IsLetter(exp(offset)) Then
            Dim val As Double = Eval_Var(exp, offset)
            If isNegative Then Return -val Else Return val
        Else
            Throw New ExpressionParseException("Expected value.")
        End If
    End Function

    ''' <summary>
    ''' Hex literals follow a $ prefix, so $1F gives 31; the digits are parsed as an unsigned 64-bit
    ''' value and converted to Double.
    ''' </summary>
    Private Function Eval_Hex(ByVal exp As String, ByRef offset As Integer) As Double
        Dim start As Integer = offset
        If offset >= exp.Length Then Throw New ExpressionParseException("Expected hexadecimal number.")
        Dim c As Char = exp(offset)
        While Char.IsDigit(c) OrElse (c >= "A"c And c <= "F"c) OrElse (c >= "a"c And c <= "f"c)
            offset = offset + 1
            If offset >= exp.Length Then
                ' A sentinel that matches no accepted character ends the scan at the end of the
                ' text.
                c = "@"c
            Else
                c = exp(offset)
            End If
        End While
        If offset = start Then Throw New ExpressionParseException("Expected hexadecimal number.")
        Dim value As Double
        Try
            value = UInt64.Parse(exp.Substring(start, offset - start), NumberStyles.HexNumber)
        Catch ex As FormatException
            Throw New ExpressionParseException("Invalid hexadecimal number. " & ex.Message)
        End Try
        Return value
    End Function

    Private Function Eval_Dec(ByVal exp As String, ByRef offset As Integer) As Double
        Dim start As Integer = offset
        If offset >= exp.Length Then Throw New ExpressionParseException("Expected number.")
        Dim c As Char = exp(offset)
        ' Only digits are read, with no decimal point or exponent, so in 3.5 the parse stops at
        ' the dot and Eval_Impl reports unexpected text.
        While Char.IsDigit(c)
            offset = offset + 1
            If offset >= exp.Length Then
                c = "@"c
            Else
                c = exp(offset)
            End If
        End While
        If offset = start Then Throw New ExpressionParseException("Expected number.")
        Dim value As Double
        Try
            value = UInt64.Parse(exp.Substring(start, offset - start))
        Catch ex As FormatException
            Throw New ExpressionParseException("Invalid number. " & ex.Message)
        End Try
        Return value
    End Function

    Private Function Eval_Var(ByVal exp As String, ByRef offset As Integer) As Double
        Dim start As Integer = offset
        If offset >= exp.Length Then Throw New ExpressionParseException("Expected variable name.")
        Dim c As Char = exp(offset)
        ' Names start with a letter and continue with letters or underscores; a digit ends the
        ' name, so x1 reads x and then fails on the 1.
        While Char.IsLetter(c) Or c = "_"c
            offset = offset + 1
            If offset >= exp.Length Then
                c = "@"c
            Else
                c = exp(offset)
            End If
        End While
        If offset = start Then Throw New ExpressionParseException("Expected number.")
        Dim varName As String = exp.Substring(start, offset - start)
        Dim value As Double
        If Not values.TryGetValue(varName, value) Then Throw New ExpressionParseException("Unknown variable: " & varName)
        Return value
    End Function

    Private Sub SkipSpace(ByVal exp As String, ByRef offset As Integer)
        ' Only the space character is skipped; tabs and other whitespace count as unexpected text.
        While offset < exp.Length AndAlso exp(offset) = " "c
            offset = offset + 1
        End While
    End Sub

End Class

Public Class ExpressionParseException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class
