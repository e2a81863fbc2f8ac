''' <summary>
''' Parses an indentation-structured text spec into a tree of RomSpecGroup and RomSpecNode objects,
''' then reads typed values from it by dotted path. The constructor runs the nested Parser once over
''' a TextReader. The parser keeps two parallel stacks, one of open groups and one of their indent
''' levels, and attaches each line to the group on top. GetNode walks the tree one path segment at a
''' time. GetInteger, GetString and GetPoint turn a found Value into a typed result, and throw
''' RomSpecValueMissingException when the path is absent.
''' </summary>
Public Class RomSpec
    ''' <summary>
    ''' RomSpec Document parser.
    ''' </summary>
    Private Class Parser
        ''' <summary>
        ''' Indent level of each open group, kept in step with _nodeStack so that every pop here is
        ''' paired with a pop there.
        ''' </summary>
        Private _indentStack As New Stack(Of Integer)
        Private _nodeStack As New Stack(Of RomSpecGroup)
        Private _rootNode As RomSpecGroup

        Public Function ParseText(ByVal r As System.IO.TextReader) As RomSpecGroup
            _rootNode = New RomSpecGroup
            _indentStack.Clear()
            ' The -1 sentinel is below any indent GetIndentLevel can return, so ProcessIndent
            ' never pops the root and top-level lines land in it.
            _indentStack.Push(-1)
            _nodeStack.Clear()
            _nodeStack.Push(_rootNode)
            Dim line As String = r.ReadLine
            While (line IsNot Nothing)
                ParseLine(line)
                line = r.ReadLine
            End While
            Return _rootNode
        End Function

        Private Sub ParseLine(ByVal line As String)
            Dim l As String = line.Trim
            ' Blank lines and lines whose trimmed text starts with // return before ProcessIndent,
            ' so they never close a group, whatever their indentation.
            If l.Length = 0 OrElse l.StartsWith("//") Then Return

            ProcessIndent(line)
            Dim ci As Integer = l.IndexOf(":"c)
            Dim ei As Integer = l.IndexOf("="c)
            ' With no colon and no equals sign, the whole line becomes a value node with an empty
            ' value. An equals sign after the first character gives a name/value pair even if a
            ' colon also appears. "name:" with nothing after it opens a group. For example, "width
            ' = 16" gives node width with value "16".
            If ci < 0 And ei < 0 Then
                AddValue(l, String.Empty)
            ElseIf ei > 0 Then
                Dim n, v As String
                n = l.Substring(0, ei).Trim
                v = l.Substring(ei + 1).Trim
                AddValue(n, v)
            ElseIf ci < 0 Then
                Throw New RomSpecException("Name missing before equals sign (" & l & ").")
            Else
                Dim n, after As String
                n = l.Substring(0, ci).Trim
                after = l.Substring(ci + 1).Trim
                If after.Length > 0 Then Throw New RomSpecException("Text after colon is not valid (" & l & ").")
                ' The group records this line's own indent, so later lines must be indented deeper
                ' to stay inside it.
                OpenGroup(n, GetIndentLevel(line))
            End If
        End Sub

        Private Sub AddValue(ByVal name As String, ByVal value As String)
            Dim v As New RomSpecNode
            v.Name = name
            v.Value = value
            ' Values attach to whatever group ProcessIndent left on top. Duplicate names are kept,
            ' and path lookups return the first one.
            _nodeStack.Peek().Children.Add(v)
        End Sub

        Private Sub OpenGroup(ByVal name As String, ByVal indent As Integer)
            Dim g As New RomSpecGroup
            g.Name = name
            _nodeStack.Peek().Children.Add(g)
            _nodeStack.Push(g)
            _indentStack.Push(indent)
        End Sub

        ''' <summary>
        ''' Pops any necessary groups such that the new line is in the proper
        ''' scope.
        ''' </summary>
        Private Sub ProcessIndent(ByVal line As String)
            Dim i As Integer = GetIndentLevel(line)
            ' Closes every group whose indent is at least this line's. For example, after "map:"
            ' at indent 0 and "  w = 1" at indent 2, a line "h = 2" at indent 0 pops map and lands
            ' in the root.
            While i <= _indentStack.Peek
                _indentStack.Pop()
                _nodeStack.Pop()
            End While
        End Sub

        ''' <summary>
        ''' Gets the indent numer of spaces for a line.
        ''' </summary>
        ''' <remarks>
        ''' Spaces and tabs will count the same unless a tab follows a series
        ''' of spaces.
        ''' </remarks>
        Private Function GetIndentLevel(ByVal line As String) As Integer
            Dim s As Integer = 0    ' spaces followed on current column
            Dim t As Integer = 0    ' total indent
            ' Counts leading spaces and tabs, returning at the first other character. A tab adds 4
            ' and discards any pending spaces short of a full group of 4. For example, two spaces
            ' then a tab give 4, while a tab then two spaces give 6.
            For i As Integer = 0 To line.Length
                If line.Chars(i) = " "c Then
                    s += 1
                    If s = 4 Then
                        t += s
                        s = 0
                    End If
                ElseIf line.Chars(i) = vbTab Then
                    s = 0
                    t += 4
                Else
                    Return t + s
                End If
            Next
            Return t + s
        End Function

    End Class


    Private _Document As RomSpecGroup

    ''' <summary>
    ''' The whole reader is consumed here. A malformed line throws RomSpecException, and no instance
    ''' is created.
    ''' </summary>
    Public Sub New(ByVal spec As System.IO.TextReader)
        Dim p As New Parser()
        _Document = p.ParseText(spec)
    End Sub

    Public Function GetInteger(ByVal path As String) As Integer
        Dim n As RomSpecNode = GetNode(path)
        If n Is Nothing Then Throw New RomSpecValueMissingException
        ' Only FormatException is wrapped as RomSpecValueException; other exceptions from parsing
        ' pass through unchanged.
        Try
            Return ParseInt(n.Value)
        Catch ex As System.FormatException
            Throw New RomSpecValueException("The specified value was not a valid integer.", ex)
        End Try
    End Function

    Public Function GetString(ByVal path As String) As String
        Dim n As RomSpecNode = GetNode(path)
        If n Is Nothing Then Throw New RomSpecValueMissingException
        ' A path naming a group returns Nothing, since the parser never sets a group's Value.
        Return n.Value
    End Function

    Public Function GetPoint(ByVal path As String) As Drawing.Point
        Dim n As RomSpecNode = GetNode(path)
        If n Is Nothing Then Throw New RomSpecValueMissingException
        ' Exactly two comma-separated parts are required, and they are not trimmed. In "3, 4" the
        ' second part is " 4", which decimal parsing accepts. In "3, $10" the space hides the $
        ' prefix, so that point is rejected.
        Dim ps() As String = n.Value.Split(New Char() {","c})
        If ps.Length < 2 Or ps.Length > 2 Then
            Throw New RomSpecValueException("The specified value was not a valid point.")
        End If
        Try
            Dim x, y As Integer
            x = ParseInt(ps(0))
            y = ParseInt(ps(1))
            Return New Point(x, y)
        Catch ex As System.FormatException
            Throw New RomSpecValueException("The specified value was not a valid point.", ex)
        End Try
    End Function

    Default Public ReadOnly Property Node(ByVal name As String) As RomSpecNode
        Get
            Return Node(name, 0)
        End Get
    End Property

    Default Public ReadOnly Property Node(ByVal name As String, ByVal index As Integer) As RomSpecNode
        Get
            ' The index counts same-named children of the root from zero, compared ordinally, and
            ' the result is Nothing when fewer children match.
            Return _Document(name, index)
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the node with a matching path.
    ''' </summary>
    ''' <returns>The matching node, or Nothing if no such path exists.</returns>
    Public Function GetNode(ByVal path As String) As RomSpecNode
        ' Each dot-separated segment selects the first child with exactly that name, so
        ' "map.width" finds width inside the first map group. Stepping through a value node throws
        ' RomSpecException from its Children instead of returning Nothing.
        Dim pe() As String = path.Split(New Char() {"."c})
        Dim n As RomSpecNode = _Document
        For i As Integer = 0 To pe.Length - 1
            n = GetNodeChild(n, pe(i))
            If n Is Nothing Then Return Nothing
        Next
        Return n
    End Function

    Private Function GetNodeChild(ByVal node As RomSpecNode, ByVal name As String) As RomSpecNode
        For i As Integer = 0 To node.Children.Count - 1
            If node.Children(i).Name.Equals(name, StringComparison.Ordinal) Then Return node.Children(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A leading $, &amp;H or 0x selects hex, so "$1F" and "0x1F" both give 31. Hex text with the
    ''' top bit set wraps, so "FFFFFFFF" gives -1. The prefixes are case-sensitive, and an empty
    ''' string fails with FormatException.
    ''' </summary>
    Private Shared Function ParseInt(ByVal int As String) As Integer
        If int.Length > 0 AndAlso int.Chars(0) = "$"c Then
            Return Integer.Parse(int.Substring(1), Globalization.NumberStyles.HexNumber)
        ElseIf int.StartsWith("&H") OrElse int.StartsWith("0x") Then
            Return Integer.Parse(int.Substring(2), Globalization.NumberStyles.HexNumber)
        Else
            Return Integer.Parse(int)
        End If
    End Function

End Class

''' <summary>
''' Raised for malformed spec lines and for reading Children of a leaf; value lookups raise the
''' derived types.
''' </summary>
Public Class RomSpecException
    Inherits Exception

    Public Sub New()
        MyBase.New("Error accessing a rom spec document.")
    End Sub
    Public Sub New(ByVal msg As String)
        MyBase.New(msg)
    End Sub
    Public Sub New(ByVal msg As String, ByVal inner As Exception)
        MyBase.New(msg, inner)
    End Sub
End Class
''' <summary>
''' Derives from RomSpecValueException, so a handler for that type also catches missing values.
''' </summary>
Public Class RomSpecValueMissingException
    Inherits RomSpecValueException
    Public Sub New()
        MyBase.New("The specified value was not found.")
    End Sub
    Public Sub New(ByVal msg As String)
        MyBase.New(msg)
    End Sub
    Public Sub New(ByVal msg As String, ByVal inner As Exception)
        MyBase.New(msg, inner)
    End Sub
End Class
Public Class RomSpecValueException
    Inherits RomSpecException
    Public Sub New()
        MyBase.New("The specified value was not found.")
    End Sub
    Public Sub New(ByVal msg As String)
        MyBase.New(msg)
    End Sub
    Public Sub New(ByVal msg As String, ByVal inner As Exception)
        MyBase.New(msg, inner)
    End Sub
End Class

''' <summary>
''' A plain node is a leaf holding Name and Value, and only RomSpecGroup supplies Children. Because
''' Children throws on a leaf, code walking the tree must test IsGroup before descending.
''' </summary>
Public Class RomSpecNode
    Public Name As String
    Public Value As String

    Public Overridable ReadOnly Property IsGroup() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property Children() As IList(Of RomSpecNode)
        Get
            Throw New RomSpecException("Can not access children of non-group RomSpecNode.")
        End Get
    End Property

    ''' <summary>
    ''' Same lookups as RomSpec's, but paths start at this node, so a group can read its own entries
    ''' by relative names.
    ''' </summary>
    Public Function GetInteger(ByVal path As String) As Integer
        Dim n As RomSpecNode = GetNode(path)
        If n Is Nothing Then Throw New RomSpecValueMissingException
        Try
            Return ParseInt(n.Value)
        Catch ex As FormatException
            Throw New RomSpecValueException("The specified value was not a valid integer.", ex)
        End Try
    End Function

    Public Function GetString(ByVal path As String) As String
        Dim n As RomSpecNode = GetNode(path)
        If n Is Nothing Then Throw New RomSpecValueMissingException
        Return n.Value
    End Function

    Public Function GetPoint(ByVal path As String) As Drawing.Point
        Dim n As RomSpecNode = GetNode(path)
        If n Is Nothing Then Throw New RomSpecValueMissingException
        Dim ps() As String = n.Value.Split(New Char() {","c})
        If ps.Length < 2 Or ps.Length > 2 Then
            Throw New RomSpecValueException("The specified value was not a valid point.")
        End If
        Try
            Dim x, y As Integer
            x = ParseInt(ps(0))
            y = ParseInt(ps(1))
            Return New Point(x, y)
        Catch ex As FormatException
            Throw New RomSpecValueException("The specified value was not a valid point.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Retrieves the node with a matching path.
    ''' </summary>
    ''' <returns>The matching node, or Nothing if no such path exists.</returns>
    Public Function GetNode(ByVal path As String) As RomSpecNode
        Dim pe() As String = path.Split(New Char() {"."c})
        Dim n As RomSpecNode = Me
        For i As Integer = 0 To pe.Length - 1
            n = n.GetNodeChild(pe(i))
            If n Is Nothing Then Return Nothing
        Next
        Return n
    End Function

    Default Public ReadOnly Property Child(ByVal name As String) As RomSpecNode
        Get
            Return Child(name, 0)
        End Get
    End Property

    Default Public ReadOnly Property Child(ByVal name As String, ByVal index As Integer) As RomSpecNode
        Get
            Return GetNodeChild(name, index)
        End Get
    End Property

    Private Function GetNodeChild(ByVal name As String) As RomSpecNode
        Return GetNodeChild(name, 0)
    End Function

    ''' <summary>
    ''' Returns the (index+1)th ordinal match. With children a, b, a, index 1 returns the third
    ''' child and index 2 returns Nothing.
    ''' </summary>
    Private Function GetNodeChild(ByVal name As String, ByVal index As Integer) As RomSpecNode
        Dim count As Integer = 0
        For i As Integer = 0 To Children.Count - 1
            If Children(i).Name.Equals(name, StringComparison.Ordinal) Then
                count += 1
                If count > index Then Return Children(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike the path and Child lookups, counting and GetGroup ignore case. "Screen" and "screen"
    ''' are counted together, while Child finds only the exact spelling.
    ''' </summary>
    Public Function GetGroupCount(ByVal name As String) As Integer
        Dim count As Integer = 0
        For i As Integer = 0 To Children.Count - 1
            If Children(i).Name.Equals(name, StringComparison.OrdinalIgnoreCase) Then
                count += 1
            End If
        Next
        Return count
    End Function
    Public Function GetGroup(ByVal name As String) As IList(Of RomSpecNode)
        Dim r As New List(Of RomSpecNode)
        For i As Integer = 0 To Children.Count - 1
            If Children(i).Name.Equals(name, StringComparison.OrdinalIgnoreCase) Then
                r.Add(Children(i))
            End If
        Next
        ' The read-only view wraps a new list, so children added later do not appear in it.
        Return r.AsReadOnly
    End Function

    ''' <summary>
    ''' Same prefix rules as RomSpec.ParseInt.
    ''' </summary>
    Protected Shared Function ParseInt(ByVal int As String) As Integer
        If int.Length > 0 AndAlso int.Chars(0) = "$"c Then
            Return Integer.Parse(int.Substring(1), Globalization.NumberStyles.HexNumber)
        ElseIf int.StartsWith("&H") OrElse int.StartsWith("0x") Then
            Return Integer.Parse(int.Substring(2), Globalization.NumberStyles.HexNumber)
        Else
            Return Integer.Parse(int)
        End If
    End Function

End Class
Public Class RomSpecGroup
    Inherits RomSpecNode


    ''' <summary>
    ''' This is the live list the parser appends to. Children returns it directly, so callers can
    ''' also change the tree through it.
    ''' </summary>
    Private _Children As New List(Of RomSpecNode)

    Public Overrides ReadOnly Property IsGroup As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Children() As IList(Of RomSpecNode)
        Get
            Return _Children
        End Get
    End Property
End Class
