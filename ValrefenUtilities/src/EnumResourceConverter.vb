Imports System.ComponentModel
Imports System.Globalization
Imports System.Resources

''' <summary>
''' An enum converter that shows each member under the resource string named "EnumType_Member",
''' and falls back to the member name where no such string exists.
''' </summary>
Public Class EnumResourceConverter
    Inherits EnumConverter

    Private ReadOnly _resourceManager As ResourceManager

    Public Sub New(ByVal type As Type, ByVal resourceManager As ResourceManager)
        MyBase.New(type)
        _resourceManager = resourceManager
    End Sub

    ''' <summary>
    ''' Enum.GetName returns Nothing for a value with no named member, such as an integer cast to
    ''' the enum, and ToString is used for it instead.
    ''' </summary>
    Private Function GetDisplayName(ByVal value As Object, ByVal culture As CultureInfo) As String
        Dim name = [Enum].GetName(EnumType, value)
        If name Is Nothing Then Return value.ToString()
        ' EnumType.Name carries no namespace. A member Circle of an enum Shape looks up
        ' Shape_Circle, and a missing string gives Nothing, so If falls back to the member name.
        Return If(_resourceManager.GetString(EnumType.Name & "_" & name, culture), name)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        ' Only values whose type is exactly EnumType get the display name; everything else goes to
        ' EnumConverter.
        If destinationType Is GetType(String) AndAlso value IsNot Nothing AndAlso value.GetType() Is EnumType Then Return GetDisplayName(value, culture)
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
        Dim text = TryCast(value, String)
        If text IsNot Nothing Then
            ' Each member's display name in the same culture is compared to the text, and the
            ' first match in GetValues order wins. Text that matches none goes to the base
            ' converter.
            For Each member In [Enum].GetValues(EnumType)
                If GetDisplayName(member, culture) = text Then Return member
            Next
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function
End Class
