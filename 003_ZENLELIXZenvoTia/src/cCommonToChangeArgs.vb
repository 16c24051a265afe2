Imports System.Collections.Generic

''' <summary>
''' Class used as a parent class for the various CommonToChangeArgs classes
''' </summary>
Public MustInherit Class cCommonToChangeArgs
End Class

''' <summary>
''' Base for arguments that carry one list index. The index is stored as given, with no range
''' check.
''' </summary>
Public MustInherit Class cCommonToChangeArgsKillIndexBase
	Inherits cCommonToChangeArgs

	Private m_Index As Integer

	Public Sub New(ByVal index As Integer)
		m_Index = index
	End Sub

	Public ReadOnly Property Index() As Integer
		Get
			Return m_Index
		End Get
	End Property
End Class
''' <summary>
''' Base for arguments that carry a move from one index to another. Both values are stored
''' unchecked.
''' </summary>
Public MustInherit Class cCommonToChangeArgsChangeIndexBase
	Inherits cCommonToChangeArgs

	Private m_OldIndex As Integer
	Private m_NewIndex As Integer

	Public Sub New(ByVal oldIndex As Integer, ByVal newIndex As Integer)
		m_OldIndex = oldIndex
		m_NewIndex = newIndex
	End Sub
	''' <summary>
	''' Copies both indices from another instance, so obj must not be Nothing.
	''' </summary>
	Public Sub New(ByVal obj As cCommonToChangeArgsChangeIndexBase)
		Me.New(obj.m_OldIndex, obj.m_NewIndex)
	End Sub

	Public ReadOnly Property OldIndex() As Integer
		Get
			Return m_OldIndex
		End Get
	End Property

	Public ReadOnly Property NewIndex() As Integer
		Get
			Return m_NewIndex
		End Get
	End Property
End Class
''' <summary>
''' Class used to indicate that a model is to be removed from the list
''' </summary>
Public Class cCommonToChangeArgsKill
	Inherits cCommonToChangeArgs

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New()
		'nix to do here
	End Sub

	''' <summary>
	''' Test for equality of one instance to another
	''' </summary>
	''' <param name="obj">the instance to be compared</param>
	''' <returns>True or False based on the test</returns>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		' Any two Kill instances are equal, so a cCommonToChangeArgsList holds at most one of
		' them.
		Return TypeOf obj Is cCommonToChangeArgsKill
	End Function
End Class

''' <summary>
''' Class used to indicate that a model is to be re-ordered in the list
''' </summary>
Public Class cCommonToChangeArgsChangeIndex
	Inherits cCommonToChangeArgsChangeIndexBase

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="oldIndex">Old index</param>
	''' <param name="newIndex">New index</param>
	Public Sub New(ByVal oldIndex As Integer, ByVal newIndex As Integer)
		MyBase.New(oldIndex, newIndex)
	End Sub

	''' <summary>
	''' Test for equality of one instance to another
	''' </summary>
	''' <param name="obj">the instance to be compared</param>
	''' <returns>True or False based on the test</returns>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		' This needs an exact type match, so a Flip with the same indices never equals a plain
		' ChangeIndex, in either direction.
		If Object.Equals(obj.GetType(), GetType(cCommonToChangeArgsChangeIndex)) Then
			Dim objChangeIndex As cCommonToChangeArgsChangeIndex = TryCast(obj, cCommonToChangeArgsChangeIndex)
			' Equal only when both indices match, so (1,3) and (3,1) count as different moves.
			If OldIndex <> objChangeIndex.OldIndex OrElse NewIndex <> objChangeIndex.NewIndex Then
				Return False
			Else
				Return True
			End If
		Else
			Return False
		End If
	End Function
End Class
''' <summary>
''' Class used to indicate that a pair of models is to be flipped; not to be confused
''' with a simple reordering
''' </summary>
Public Class cCommonToChangeArgsChangeIndexFlip
	Inherits cCommonToChangeArgsChangeIndex

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="oldIndex">First index</param>
	''' <param name="newIndex">Second index</param>
	Public Sub New(ByVal oldIndex As Integer, ByVal newIndex As Integer)
		MyBase.New(oldIndex, newIndex)
		'nix to do here
	End Sub

	''' <summary>
	''' Test for equality of one instance to another
	''' </summary>
	''' <param name="obj">the instance to be compared</param>
	''' <returns>True or False based on the test</returns>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		' Same rule as the parent, but limited to the exact Flip type.
		If Object.Equals(obj.GetType(), GetType(cCommonToChangeArgsChangeIndexFlip)) Then
			Dim objChangeIndex As cCommonToChangeArgsChangeIndexFlip = TryCast(obj, cCommonToChangeArgsChangeIndexFlip)
			If OldIndex <> objChangeIndex.OldIndex OrElse NewIndex <> objChangeIndex.NewIndex Then
				Return False
			Else
				Return True
			End If
		Else
			Return False
		End If
	End Function
End Class

''' <summary>
''' Class used to indicate that a model is to be altered in the list
''' </summary>
Public Class cCommonToChangeArgsChangeCoordinates
	Inherits cCommonToChangeArgs

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New()
		'nix to do here
	End Sub
	''' <summary>
	''' Test for equality of one instance to another
	''' </summary>
	''' <param name="obj">the instance to be compared</param>
	''' <returns>True or False based on the test</returns>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		' Carries no data, so all instances are equal and the list keeps only one.
		Return TypeOf obj Is cCommonToChangeArgsChangeCoordinates
	End Function
End Class
Public MustInherit Class cCommonToChangeArgsCollectionBase
	Inherits cCommonToChangeArgs
End Class
''' <summary>
''' Class used to indicate that a model collection is to be deleted
''' </summary>
Public Class cCommonToChangeArgsCollectionKill
	Inherits cCommonToChangeArgsCollectionBase

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New()
		'nix to do here
	End Sub
	''' <summary>
	''' Test for equality of one instance to another
	''' </summary>
	''' <param name="obj">the instance to be compared</param>
	''' <returns>True or False based on the test</returns>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Return TypeOf obj Is cCommonToChangeArgsCollectionKill
	End Function
End Class

''' <summary>
''' Class used to indicate that a model collection is to be added
''' </summary>
Public Class cCommonToChangeArgsCollectionAdd
	Inherits cCommonToChangeArgsCollectionBase

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New()
		'nix to do here
	End Sub
	''' <summary>
	''' Test for equality of one instance to another
	''' </summary>
	''' <param name="obj">the instance to be compared</param>
	''' <returns>True or False based on the test</returns>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Return TypeOf obj Is cCommonToChangeArgsCollectionAdd
	End Function
End Class
''' <summary>
''' List of arguments
''' </summary>
Public Class cCommonToChangeArgsList
	Inherits List(Of cCommonToChangeArgs)

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Copy constructor
	''' </summary>
	''' <param name="value">instance to be copied</param>
	Public Sub New(ByVal value As cCommonToChangeArgsList)
		' Items are shared, not cloned. They pass through Add below, so the replace-on-equal
		' rule applies to them too.
		If value Is Nothing Then
			Throw New cException(cException.eType.NullPointer)
		End If
		For Each item As cCommonToChangeArgs In value
			Add(item)
		Next
	End Sub

	''' <summary>
	''' Make a copy of this instance
	''' </summary>
	''' <returns>A copy of the instance</returns>
	Public Function Clone() As cCommonToChangeArgsList
		' Shallow copy: a new list that holds the same argument instances.
		Return New cCommonToChangeArgsList(Me)
	End Function

	''' <summary>
	''' Add an item to the list
	''' </summary>
	''' <param name="item">the new item</param>
	Public Overloads Sub Add(ByVal item As cCommonToChangeArgs)
		' Only this Add applies the duplicate rule. Insert, AddRange and the indexer inherited
		' from List bypass it.
		If item Is Nothing Then
			Throw New cException(cException.eType.NullPointer)
		End If

		'find existing item
		Dim existingItem As cCommonToChangeArgs = Nothing
		' The incoming item's Equals decides the match, so the rule is the one for its own
		' type.
		For Each tmpitem As cCommonToChangeArgs In Me
			If item.Equals(tmpitem) Then
				existingItem = tmpitem
				Exit For
			End If
		Next

		'if found then remove
		If existingItem IsNot Nothing Then
			' Removing before appending moves the argument to the end. Adding Kill to [Kill,
			' ChangeIndex(1,2)] gives [ChangeIndex(1,2), Kill].
			Remove(existingItem)
		End If

		'add
		MyBase.Add(item)
	End Sub
End Class
