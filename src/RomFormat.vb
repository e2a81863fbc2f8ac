' Parses an XML rom format document into format objects. The constructor loads the text and hands
' the root element to LoadFormat, which dispatches each child by element name. XmlHelper reads
' integers from child elements or attributes, accepts decimal or $, &H and 0x hex forms, and
' reports missing or malformed values as InvalidRomFormatException.
Imports System.Xml

Public Class RomFormat
    Private xmlDoc As New XmlDocument
    Private _CaveData As CaveDataFormat
    Private _Areas As New List(Of AreaFormat)

    Public Sub New(ByVal xml As String)
        xmlDoc.LoadXml(xml)
        LoadFormat(xmlDoc.DocumentElement)
    End Sub

    Public ReadOnly Property CaveData() As CaveDataFormat
        Get
            Return _CaveData
        End Get
    End Property

    Public ReadOnly Property Areas() As IList(Of AreaFormat)
        Get
            Return _Areas
        End Get
    End Property

    Public Sub LoadFormat(ByVal doc As XmlNode)
        For i As Integer = 0 To doc.ChildNodes.Count - 1
            Dim node As XmlNode = doc.ChildNodes(i)
            ' Children with any other name are skipped without error.
            Select Case node.Name
                Case "CaveData" : LoadCaveData(node)
                Case "Area" : LoadArea(node)
            End Select
        Next
    End Sub

    Public Sub LoadCaveData(ByVal data As XmlNode)
        ' Only one CaveData element is allowed once _CaveData holds a value.
        If _CaveData IsNot Nothing Then Throw New InvalidRomFormatException("More than one cave data entry in rom format document")

    End Sub

    Public Sub LoadArea(ByVal data As XmlNode)

    End Sub
End Class

Public Class CaveDataFormat
    Public ReadOnly oDwellerList As Integer
    Public ReadOnly oTextPtr As Integer

    ''' <summary>
    ''' Both values are required; a missing or unparsable one raises InvalidRomFormatException.
    ''' </summary>
    Public Sub New(ByVal format As XmlNode)
        oDwellerList = XmlHelper.GetIntValue(format, "oDweller")
        oTextPtr = XmlHelper.GetIntValue(format, "oTextPtr")
    End Sub
End Class

Public Class AreaFormat

End Class

Public Class InvalidRomFormatException
    Inherits Exception

    Public Sub New()
        MyBase.New("The rom format document is invalid.")
    End Sub

    Public Sub New(ByVal msg As String)
        MyBase.New(msg)
    End Sub
End Class

Friend Class XmlHelper
    Public Shared Function GetIntValue(ByVal node As XmlNode, ByVal name As String) As Integer
        Try
            ' Child elements are searched before attributes, and the first name match wins.
            For i As Integer = 0 To node.ChildNodes.Count - 1
                If node.ChildNodes(i).Name = name Then
                    Return ParseInt(node.ChildNodes(i).InnerText)
                End If
            Next
            For i As Integer = 0 To node.Attributes.Count - 1
                If node.Attributes(i).Name = name Then
                    Return ParseInt(node.Attributes(i).Value)
                End If
            Next
        Catch ex As System.FormatException
            Throw New InvalidRomFormatException("Could not parse the value of " & node.Name & "." & name)
        End Try
        Throw New InvalidRomFormatException("Could not find the value " & node.Name & "." & name)
    End Function

    Public Shared Function ParseInt(ByVal int As String) As Integer
        ' Examples: "$1F", "&H1F" and "0x1F" all give 31, "31" is read as decimal, and an empty
        ' string fails in Integer.Parse with a FormatException.
        If int.Length > 0 AndAlso int(0) = "$"c Then
            Return Integer.Parse(int.Substring(1), Globalization.NumberStyles.HexNumber)
        ElseIf int.StartsWith("&H") OrElse int.StartsWith("0x") Then
            Return Integer.Parse(int.Substring(2), Globalization.NumberStyles.HexNumber)
        Else
            Return Integer.Parse(int)
        End If
    End Function
End Class
