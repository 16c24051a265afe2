' Acts as a PropertyGrid type converter base that lets a model object expand into its properties,
' shown in the order set by SortOrder, and accepts string input. Derived converters call the
' protected helpers from their own conversion overrides. The ConvertTo helpers turn an object into
' display text: default or user-specified, blank, or one property's value. The ConvertFrom helpers
' read the edited object from the context's Value property by reflection and reset it when the
' typed text equals xApplication.ZenleLixTextDefault, ignoring case.
Imports System.ComponentModel
Imports System.Linq.Expressions

Public Class cPropertyNameSorterBase : Inherits ExpandableObjectConverter

	''' <summary>
	''' Names listed here come first in the grid, in this order; PropertyDescriptorCollection.Sort
	''' places the remaining properties after them alphabetically.
	''' </summary>
	Public SortOrder() As String

	Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
		Return True
	End Function

	Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
		Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(value, attributes)
		Return pdc.Sort(SortOrder)
	End Function

	Protected Function GetPropertyName(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As String
		Return cReflectionHelper.GetPropertyName(Of TObject, T)(p)
	End Function

	Protected Function ConvertFromCurrentType(Of T As cModelBase)(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal propertyName As String) As Object
		' Value is fetched by reflection from the context's runtime type, so that type needs a
		' public Value property. An edited object that is not a T gives Nothing.
		Dim obj As T = TryCast(context.GetType().GetProperty("Value").GetValue(context, Nothing), T)
		If obj IsNot Nothing Then
			Dim sValue As String = CStr(value)
			If StrComp(sValue, xApplication.ZenleLixTextDefault, CompareMethod.Text) = 0 Then
				' Only the default text triggers a change: the named property is set to the
				' default type string from cTypeChangerBase. Any other text returns the same
				' object untouched.
				sValue = cTypeChangerBase(Of T).GetDefaultType(Of T)()
				obj.GetType().GetProperty(propertyName).SetValue(obj, sValue, Nothing)
			End If
			Return obj
		End If
		Return Nothing
	End Function

	Protected Function ConvertFromResetToDefaults(ByVal context As ITypeDescriptorContext, ByVal value As Object) As Object
		Dim obj As cModelBase = TryCast(context.GetType().GetProperty("Value").GetValue(context, Nothing), cModelBase)
		If obj IsNot Nothing Then
			If StrComp(CStr(value), xApplication.ZenleLixTextDefault, CompareMethod.Text) = 0 Then
				obj.ResetToDefaults()
			End If
			Return obj
		End If
		Return Nothing
	End Function

	Protected Function ConvertToDefaultOrUserSpecified(Of T As cModelBase)(ByVal value As Object) As Object
		Dim obj As T = TryCast(value, T)
		If obj IsNot Nothing Then
			' Returns the default label when IsDefault is True, otherwise the user-specified
			' label; a value that is not a T gives Nothing.
			If obj.IsDefault() Then
				Return xApplication.ZenleLixTextDefault
			End If
			Return xApplication.ZenleLixTextUserSpecified
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Ignores value and always shows an empty string.
	''' </summary>
	Protected Function ConvertToBlank(ByVal value As Object) As Object
		Return ""
	End Function

	Protected Function ConvertToCurrentType(Of T As cModelBase)(ByVal value As Object, ByVal propertyName As String) As Object
		Dim obj As T = TryCast(value, T)
		If obj IsNot Nothing Then
			' propertyName must name a public property of the object's runtime type, or
			' GetProperty returns Nothing and the call fails.
			Return obj.GetType().GetProperty(propertyName).GetValue(obj, Nothing)
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Returning True for String lets the grid pass edited text on to ConvertFrom.
	''' </summary>
	Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
		If sourceType Is GetType(String) Then
			Return True
		End If
		Return MyBase.CanConvertFrom(context, sourceType)
	End Function
End Class
