' Translates a DescriptionAttribute text at read time, using the FullName of the subclass's MyType
' as the translation context. Multi-line text is split on line feeds and each line is translated
' separately, then the lines are rejoined.
Imports System.ComponentModel

''' <summary>
''' Base class for a Description translated into the selected language. Multi-line descriptions are translated line by line.
''' </summary>
Public MustInherit Class cDescriptionAttributeBase
	Inherits DescriptionAttribute

	Protected MustOverride ReadOnly Property MyType As Type

	Public Sub New(ByVal Description As String)
		MyBase.New(Description)
	End Sub

	Public Overrides ReadOnly Property Description As String
		Get
			' For text like "a" + vbLf + "b", the two lines are translated on their own and
			' rejoined with one line feed between them, and no line feed is added after the last
			' line.
			If (MyBase.Description.Contains(vbLf)) Then
				Dim text As String = MyBase.Description
				Dim objBuilder As System.Text.StringBuilder
				Dim lines() As String
				lines = text.Split(ControlChars.Lf)
				objBuilder = New System.Text.StringBuilder
				For i As Integer = 0 To lines.Length - 1
					objBuilder.Append(cI18N.GT(lines(i), MyType.FullName))
					If (i < lines.Length - 1) Then
						objBuilder.Append(vbLf)
					End If
				Next
				Return objBuilder.ToString
			End If
			Return cI18N.GT(MyBase.Description, MyType.FullName)
		End Get
	End Property

	''' <summary>
	''' Returns the stored text untouched, for callers that need the source string rather than its
	''' translation.
	''' </summary>
	Public ReadOnly Property DescriptionWithoutTranslation As String
		Get
			Return MyBase.Description
		End Get
	End Property
End Class
