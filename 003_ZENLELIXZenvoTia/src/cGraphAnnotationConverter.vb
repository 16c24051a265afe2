Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Shows an annotation collection in the property grid as a count, such as "3 Annotations". Any
''' value that is not a cGraphAnnotationCollection goes to the base converter.
''' </summary>
Public Class cGraphAnnotationConverter
    Inherits TypeConverter

    ' Overrides the CanConvertTo method of TypeConverter.
    ' The ITypeDescriptorContext interface provides the context for the
    ' conversion. Typically, this interface is used at design time to 
    ' provide information about the design-time container.
    Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean


        If (destinationType Is GetType(String)) Then

            Return True

        End If

        Return MyBase.CanConvertTo(context, destinationType)

    End Function 'CanConvertTo

    ' Overrides the ConvertTo method of TypeConverter.
    Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

        Dim Item As cGraphAnnotationCollection = TryCast(value, cGraphAnnotationCollection)

        If Item IsNot Nothing Then

            ' An empty collection shows xApplication.ZenleLixTextNone instead of a count. One
            ' item takes the singular noun.
            If Item.Count = 0 Then

                Return xApplication.ZenleLixTextNone

            ElseIf Item.Count = 1 Then

                Return CStr(Item.Count) & Space(1) & "Annotation"

            Else

                Return CStr(Item.Count) & Space(1) & "Annotations"

            End If

        Else

            Return MyBase.ConvertTo(context, culture, value, destinationType)

        End If

    End Function 'ConvertTo

End Class
