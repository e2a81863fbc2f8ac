' An enum type converter that shows members by their DescriptionAttribute text and maps such text
' back to members, falling back to member names where no attribute exists. ConvertTo and
' ConvertFrom route through three shared reflection helpers that read the first
' DescriptionAttribute on an enum field. Any case those paths do not handle goes to the base
' EnumConverter.
Imports System.ComponentModel
Imports System.Reflection

Namespace Welvovex.Util
Public Class EnumDescConverter
    Inherits System.ComponentModel.EnumConverter

    Public Sub New(ByVal type As Type)
        MyBase.New(type)
    End Sub

    ''' <summary>
    ''' Accepts strings, plus any source type the converter for System.Enum accepts.
    ''' </summary>
    Public Overloads Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        If sourceType IsNot GetType(String) AndAlso Not TypeDescriptor.GetConverter(GetType(System.Enum)).CanConvertFrom(context, sourceType) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' A string is resolved to a member by description or name, but an enum value is turned into
    ''' its description, so this direction can return a string too.
    ''' </summary>
    Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

        If TypeOf (value) Is String Then
            Return GetEnumValue(MyBase.EnumType, CStr(value))
        End If

        If TypeOf (value) Is [Enum] Then
            Return GetEnumDescription(CType(value, [Enum]))
        End If

        Return MyBase.ConvertFrom(context, culture, value)

    End Function

    Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, _
    ByVal culture As System.Globalization.CultureInfo, _
    ByVal value As Object, _
    ByVal destinationType As System.Type) As Object

        If TypeOf (value) Is [Enum] AndAlso destinationType Is GetType(String) Then

            Return GetEnumDescription(CType(value, [Enum]))

        Else

            ' The string is treated as a member name, and that member's description is returned.
            If TypeOf (value) Is String AndAlso destinationType Is GetType(String) Then
                Return GetEnumDescription(MyBase.EnumType, CStr(value))
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)

        End If

    End Function

    Public Shared Function GetEnumDescription(ByVal value As [Enum]) As String
        ' ToString of a combined flags value such as "A, B", or of an undefined value such as 5,
        ' names no field, so that text is returned unchanged.
        Dim fi As FieldInfo = value.GetType().GetField(value.ToString())
        If fi Is Nothing Then Return value.ToString()
        Dim attributes As DescriptionAttribute() = DirectCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
        Return If(attributes.Length > 0, attributes(0).Description, value.ToString())
    End Function

    Public Shared Function GetEnumDescription(ByVal value As Type, ByVal name As String) As String
        Dim fi As FieldInfo = value.GetField(name)
        ' When no field has that name, the Type's own name is returned, not the input.
        If fi Is Nothing Then Return value.ToString
        Dim attributes As DescriptionAttribute() = DirectCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
        Return If(attributes.Length > 0, attributes(0).Description, name)
    End Function

    'Uses the Description attribute to compare the given Description
    'with the Description attribute of the enumerated types and return its value.
    Public Shared Function GetEnumValue(ByVal value As Type, ByVal description As String) As Object
        ' Enum members are static fields, so the object passed to GetValue is ignored. A
        ' description is checked before the field name.
        For Each fi As FieldInfo In value.GetFields()
            Dim attributes As DescriptionAttribute() = DirectCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
            If attributes.Length > 0 Then
                If attributes(0).Description = description Then Return fi.GetValue(fi.Name)
            End If
            If fi.Name = description Then Return fi.GetValue(fi.Name)
        Next
        Return description
    End Function

End Class
End Namespace
