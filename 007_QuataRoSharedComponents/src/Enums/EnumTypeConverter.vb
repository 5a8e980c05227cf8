Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection

Namespace Enums

    ''' <summary>
    ''' Converts an enum value to the text of the DescriptionAttribute (or a subclass such as a
    ''' localized description) on its member, and that text back to the value. A member without
    ''' a description, or with an empty one, is shown by its name.
    ''' </summary>
    Public Class EnumTypeConverter
        Inherits EnumConverter

        Public Sub New(type As Type)
            MyBase.New(type)
        End Sub

        Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
            If destinationType Is GetType(String) AndAlso value IsNot Nothing AndAlso value.GetType() Is EnumType Then
                Return GetDescription(EnumType, value)
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

        Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
            If TypeOf value Is String Then
                For Each fi In EnumType.GetFields(BindingFlags.Public Or BindingFlags.Static)
                    Dim v = fi.GetValue(Nothing)
                    If String.Equals(GetDescription(EnumType, v), CStr(value), StringComparison.Ordinal) Then Return v
                Next
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        ''' <summary>
        ''' The description of one enum value; a value with no member gives its number as text.
        ''' </summary>
        Public Shared Function GetDescription(type As Type, value As Object) As String
            Dim name = [Enum].GetName(type, value)
            If name Is Nothing Then Return Convert.ToString(value, CultureInfo.InvariantCulture)
            Dim fi = type.GetField(name)
            Dim attr = DirectCast(Attribute.GetCustomAttribute(fi, GetType(DescriptionAttribute)), DescriptionAttribute)
            If attr IsNot Nothing AndAlso Not String.IsNullOrEmpty(attr.Description) Then Return attr.Description
            Return name
        End Function

    End Class

End Namespace
