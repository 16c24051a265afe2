''' <summary>
''' Base class for the translated display text of a class type, used in type selection lists.
''' </summary>
Public MustInherit Class cClassTypeTextAttributeBase
	Inherits System.Attribute

	Private m_TypeText As String
	''' <summary>
	''' Type given by the constructor and exposed as BaseType; the shorter overloads leave it as
	''' Nothing.
	''' </summary>
	Private m_BaseType As Type
	Private m_IsDefaultType As Boolean
	Private m_SortOrder As Integer
	Private m_ListSeparatorAbove As eListSeparatorAbove = eListSeparatorAbove.None

	Protected MustOverride ReadOnly Property MyType As Type

	Public Sub New(ByVal typeText As String)
		' Every shorter overload forwards to the five-argument constructor, with defaults of sort
		' order 0, no separator, and not the default type.
		Me.New(typeText, Nothing, 0, eListSeparatorAbove.None, False)
	End Sub

	Public Sub New(ByVal typeText As String, ByVal baseType As Type)
		Me.New(typeText, baseType, 0, eListSeparatorAbove.None, False)
	End Sub

	Public Sub New(ByVal typeText As String, ByVal baseType As Type, ByVal sortOrder As Integer)
		Me.New(typeText, baseType, sortOrder, eListSeparatorAbove.None, False)
	End Sub

	Public Sub New(ByVal typeText As String, ByVal baseType As Type, ByVal sortOrder As Integer, ByVal listSeparator As eListSeparatorAbove)
		Me.New(typeText, baseType, sortOrder, listSeparator, False)
	End Sub

	Public Sub New(ByVal typeText As String, ByVal baseType As Type, ByVal isDefaultType As Boolean)
		Me.New(typeText, baseType, 0, eListSeparatorAbove.None, isDefaultType)
	End Sub

	Public Sub New(ByVal typeText As String, ByVal baseType As Type, ByVal sortOrder As Integer, ByVal isDefaultType As Boolean)
		Me.New(typeText, baseType, sortOrder, eListSeparatorAbove.None, isDefaultType)
	End Sub

	Public Sub New(ByVal typeText As String, ByVal baseType As Type, ByVal sortOrder As Integer, ByVal listSeparator As eListSeparatorAbove, ByVal isDefaultType As Boolean)
		m_TypeText = typeText
		m_BaseType = baseType
		m_SortOrder = sortOrder
		m_ListSeparatorAbove = listSeparator
		m_IsDefaultType = isDefaultType
	End Sub

	Public ReadOnly Property TypeText As String
		Get
			' The stored text is translated on every read, with the FullName of the concrete
			' attribute's MyType as context, so the same text can translate differently per owning
			' type.
			Return cI18N.GT(m_TypeText, MyType.FullName)
		End Get
	End Property

	Public ReadOnly Property BaseType As Type
		Get
			Return m_BaseType
		End Get
	End Property

	Public ReadOnly Property IsDefaultType As Boolean
		Get
			Return m_IsDefaultType
		End Get
	End Property

	Public ReadOnly Property SortOrder As Integer
		Get
			Return m_SortOrder
		End Get
	End Property

	Public ReadOnly Property ListSeparatorAbove As eListSeparatorAbove
		Get
			Return m_ListSeparatorAbove
		End Get
	End Property

	''' <summary>
	''' Return the names of the types that have a list separator above them.
	''' </summary>
	Public Shared Function GetSeparatorAboveList(ByVal myType As Type) As List(Of String)
		Dim separatorList As New List(Of String)
		' Walks every entry that cTypeInfoListAuto lists for myType and collects the key of each
		' entry whose attribute asks for a separator.
		Dim typeList As cTypeInfoListAuto = cTypeInfoListAuto.OfType(myType)
		Dim attributes() As Object
		For Each item As KeyValuePair(Of String, Type) In typeList
			' Passing True also finds attributes declared on base classes of the listed type.
			attributes = item.Value.GetCustomAttributes(GetType(cClassTypeTextAttributeBase), True)
			' Only the first matching attribute is consulted; types without one are skipped, so
			' they never get a separator.
			If (attributes IsNot Nothing AndAlso attributes.Length > 0 AndAlso CType(attributes(0), cClassTypeTextAttributeBase).ListSeparatorAbove <> eListSeparatorAbove.None) Then
				separatorList.Add(item.Key)
			End If
		Next
		Return separatorList
	End Function

	Public Enum eListSeparatorAbove As Integer
		None = 0
		Solid = 1
	End Enum
End Class
