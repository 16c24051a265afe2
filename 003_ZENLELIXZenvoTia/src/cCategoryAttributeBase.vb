Option Strict On
Option Explicit On
Imports System.ComponentModel

''' <summary>
''' Base class for a Category Name translated into the selected language.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class cCategoryAttributeBase : Inherits CategoryAttribute
	' Items of the derived attribute type are used to provide debugging information (and compiler checking of spelling)
	' for the translator who translates to local languages.
	Private m_Category As String
	Private m_SortLevel As Integer

	Public Sub New(ByVal CategoryData As String)
		MyBase.New(CategoryData)
		' InStr is 1-based, so for "General\0" iTab is 8. The name is Substring(0, 7) and the
		' level text is Substring(8, 1).
		Dim iTab As Integer = InStr(1, CategoryData, "\")
		If (iTab = 0) Then
			m_Category = CategoryData
		Else
			m_Category = CategoryData.Substring(0, iTab - 1)
			' Math.Abs turns a negative level into a positive tab count.
			m_SortLevel = Math.Abs(CLngX(CategoryData.Substring(iTab, CategoryData.Length - iTab)))
		End If
	End Sub

	''' <summary>
	''' Return the translated (if required) Category name.
	''' </summary>
	''' <param name="value"></param>
	''' <remarks>Attributes allow you to add information at compile time instead of run time, as a way of looking at the
	''' intent of the property. The Category is shown above the property when browsing in the PropertyGrid; the leading
	''' tabs order the categories in the PropertyGrid.</remarks>
	Protected Overrides Function GetLocalizedString(ByVal value As String) As String
		Dim s1 As String = vbTab ' By convention, the category name for properties is adding a tab before the DisplayName.
		Dim objBuilder As New Text.StringBuilder
		' The leading tabs sort higher levels first, because a tab sorts before letters. For
		' example, level 2 gives two tabs, the name, then four spaces.
		For i As Integer = 1 To m_SortLevel
			objBuilder.Append(s1)
		Next
		objBuilder.Append(cI18N.GT(m_Category, MyType.FullName))
		For i As Integer = 1 To m_SortLevel
			objBuilder.Append(Space(2))
		Next
		Return objBuilder.ToString
	End Function
	Protected MustOverride ReadOnly Property MyType As Type

End Class
