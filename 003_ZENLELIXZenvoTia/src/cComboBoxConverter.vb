' Provides a type converter that lets a property grid edit a model property as text, plus a helper
' that lists an enum's Description attribute texts. When the edited object is a cModelBase,
' conversion in both directions goes to that model, passing the property's name and the Length
' unit type. Otherwise the EnumConverter base handles it. The shared helper does not depend on the
' converter and works on any enum type.
Option Strict On
Option Explicit On

Public Class cComboBoxConverter
  Inherits ComponentModel.EnumConverter

  Public Sub New()
    ' The base is given this converter's own type, not an enum type, and is reached only when the
    ' edited object is not a cModelBase.
    MyBase.New(GetType(cComboBoxConverter))
  End Sub

  Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
    If sourceType Is GetType(String) Then
      Return True
    End If
    Return MyBase.CanConvertFrom(context, sourceType)
  End Function

  Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
    If Not context Is Nothing Then
      If Not context.Instance Is Nothing Then
        Dim model As cModelBase = TryCast(context.Instance, cModelBase)
        If Not model Is Nothing Then
          ' The property name picks which value the model converts. The culture argument is not
          ' passed on.
          Return model.ConvertFrom(context.PropertyDescriptor.Name, value, True, cDisplayUnit.eType.Length, Nothing)
        End If
      End If
    End If
    Return MyBase.ConvertFrom(context, culture, value)
  End Function

  Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
    If Not context Is Nothing Then
      If Not context.Instance Is Nothing Then
        Dim model As cModelBase = TryCast(context.Instance, cModelBase)
        If Not model Is Nothing Then
          Return model.ConvertTo(context.PropertyDescriptor.Name, value, True, True, cDisplayUnit.eType.Length)
        End If
      End If
    End If
    Return MyBase.ConvertTo(context, culture, value, destinationType)
  End Function

  Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
    ' String and Integer targets are always accepted; other types follow the base's rules.
    If destinationType Is GetType(String) Or destinationType Is GetType(Integer) Then
      Return True
    End If
    Return MyBase.CanConvertTo(context, destinationType)
  End Function

  ''' <summary>
  ''' Fills DescriptionList with the DescriptionAttribute text of each enum field, in the order
  ''' GetNames returns them. It leaves out fields without the attribute, and texts that match any
  ''' skip entry ignoring case. A Nothing skip list skips nothing.
  ''' </summary>
  Public Shared Sub FillDescriptionListFromEnum(ByVal MyEnumType As Type, _
                                                ByRef TranslatedDescriptionStringsToSkip() As String, _
                                                ByRef DescriptionList() As String)

    Dim Names() As String
    Names = System.Enum.GetNames(MyEnumType)
    ReDim DescriptionList(Names.Length - 1)
    Dim DescriptionListIndex As Integer = -1

    For Each name As String In Names
      Dim field As System.Reflection.FieldInfo = MyEnumType.GetField(name)
      Dim attr As ComponentModel.DescriptionAttribute() = _
        CType(field.GetCustomAttributes(GetType(ComponentModel.DescriptionAttribute), False),  _
        ComponentModel.DescriptionAttribute())
      If Not attr.Length = 0 Then
        Dim description As ComponentModel.DescriptionAttribute = attr(0)

        If Not description Is Nothing Then
          DescriptionListIndex += 1
          DescriptionList(DescriptionListIndex) = description.Description
          If Not TranslatedDescriptionStringsToSkip Is Nothing Then
            For j As Integer = 0 To TranslatedDescriptionStringsToSkip.Length - 1
              If StrComp(TranslatedDescriptionStringsToSkip(j), DescriptionList(DescriptionListIndex), CompareMethod.Text) = 0 Then
                ' Stepping back lets the next kept description overwrite this slot, so a skipped
                ' text drops out without shifting.
                DescriptionListIndex -= 1
                Exit For
              End If
            Next j
          End If
        End If
      End If
    Next
    ' Example: with four names, three with descriptions and one skipped, the index ends at 1 and
    ' the array shrinks to two entries. If nothing is kept, the index is -1 and the result is an
    ' empty array.
    If DescriptionListIndex <> Names.Length - 1 Then
      ReDim Preserve DescriptionList(DescriptionListIndex)
    End If
  End Sub
End Class
