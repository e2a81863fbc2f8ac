' Converts between enum values and display text taken from DescriptionAttribute on enum fields,
' falling back to the member name when a field has no such attribute. ConvertFrom and ConvertTo
' route strings and enum values to the three shared reflection helpers, which can also be called
' on their own; any other input goes to the EnumConverter base.
Imports System
Imports System.ComponentModel
Imports System.Globalization

Namespace Dalritia.Core.TypeConverters
	''' <summary>
	''' Uses the <see cref="DescriptionAttribute"/> from a value/type
	''' to convert.
	''' </summary>
	Public Class EnumDescriptionTypeConverter
		Inherits EnumConverter
		Public Sub New(ByVal type As Type)
			MyBase.New(type)
		End Sub
		Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
			' Accepts strings, plus any source type that the converter registered for Enum itself
			' accepts.
			If sourceType IsNot GetType(String) AndAlso Not TypeDescriptor.GetConverter(GetType([Enum])).CanConvertFrom(context, sourceType) Then
				Return False
			End If
			Return True
		End Function
		''' <summary>
		''' Strings are mapped back to a member of EnumType by description or name, while an enum
		''' value comes back as its description string rather than as an enum.
		''' </summary>
		Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
			If TypeOf value Is String Then
				Return GetEnumValue(EnumType, CStr(value))
			ElseIf TypeOf value Is [Enum] Then
				Return GetEnumDescription(DirectCast(value, [Enum]))
			Else
				Return MyBase.ConvertFrom(context, culture, value)
			End If
		End Function
		Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
			If TypeOf value Is [Enum] AndAlso destinationType Is GetType(String) Then
				Return GetEnumDescription(DirectCast(value, [Enum]))
			ElseIf TypeOf value Is String AndAlso destinationType Is GetType(String) Then
				' A string value is taken as a member name of EnumType; other text comes back as it is.
				Return GetEnumDescription(EnumType, CStr(value))
			Else
				Return MyBase.ConvertTo(context, culture, value, destinationType)
			End If
		End Function
		''' <summary>
		''' Combined flag values or undefined numbers stringify to text such as a comma-separated
		''' list or plain digits, which matches no field, so the ToString text is returned as is.
		''' </summary>
		Public Shared Function GetEnumDescription(ByVal value As [Enum]) As String
			Dim fieldInfo As System.Reflection.FieldInfo = value.[GetType]().GetField(value.ToString())
			If fieldInfo Is Nothing Then
				Return value.ToString()
			End If
			Dim attributes As DescriptionAttribute() = DirectCast(fieldInfo.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
			If attributes.Length > 0 Then
				Return attributes(0).Description
			Else
				Return value.ToString()
			End If
		End Function
		Public Shared Function GetEnumDescription(ByVal value As Type, ByVal name As String) As String
			Dim fieldInfo As System.Reflection.FieldInfo = value.GetField(name)
			If fieldInfo Is Nothing Then Return name
			Dim attributes As DescriptionAttribute() = DirectCast(fieldInfo.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
			If attributes.Length > 0 Then
				Return attributes(0).Description
			Else
				Return name
			End If
		End Function
		''' <summary>
		''' Each field is checked for a matching description first, then for a matching member name;
		''' text that matches neither is returned unchanged as a string, so callers may get a string
		''' instead of an enum value.
		''' </summary>
		Public Shared Function GetEnumValue(ByVal value As Type, ByVal description As String) As Object
			Dim fields As System.Reflection.FieldInfo() = value.GetFields()
            For Each info As System.Reflection.FieldInfo In fields
                Dim attributes As DescriptionAttribute() = DirectCast(info.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
                If attributes.Length > 0 AndAlso attributes(0).Description = description Then
                    ' Enum members are static fields, so GetValue ignores the object passed and
                    ' returns the member's boxed value.
                    Return info.GetValue(info.Name)
                End If
                If info.Name = description Then
                    Return info.GetValue(info.Name)
                End If
            Next
            Return description
		End Function
	End Class
End Namespace
