Imports ZENLELIX.ZenvoTia.cCommonToChangeArgs

''' <summary>
''' Collection of objects to be notified upon model changes
''' </summary>
Public Class cCommonToList
	Inherits HashSet(Of IObserver)


	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New()
		' By default HashSet uses object equality and returns duplicates. Make it use reference equality.
		MyBase.New(New CommonToComparerer)
	End Sub

	''' <summary>
	''' Copy constructor
	''' </summary>
	''' <param name="value">instance to be copied</param>
	Public Sub New(ByVal value As cCommonToList)
		' By default HashSet uses object equality and returns duplicates. Make it use reference equality.
		MyBase.New(value, New CommonToComparerer)
	End Sub

	''' <summary>
	''' Make a copy of the instance
	''' </summary>
	''' <returns>A copy of the instance</returns>
	Public Function Clone() As cCommonToList
		' Shallow copy: the copy shares the observers and keeps reference equality.
		Return New cCommonToList(Me)
	End Function

	''' <summary>
	''' A simple test for the existance of an object in the collection
	''' </summary>
	''' <param name="item">The object in question</param>
	''' <returns>True or False based on the test</returns>
	''' <remarks>All this does is call contains</remarks>
	Public Function Exists(ByVal item As IObserver) As Boolean
		Return Contains(item)
	End Function

	''' <summary>
	''' Linear scan. Returns True if any observer is of type T or a type derived from it.
	''' </summary>
	Public Function TypeExists(Of T As cModelBase)() As Boolean
		For Each item As IObserver In Me
			If TypeOf item Is T Then Return True
		Next
		Return False
	End Function

	Private Class CommonToComparerer
		Inherits EqualityComparer(Of IObserver)

		Private Shared _defaultComparer As IEqualityComparer(Of IObserver)
		Public Shared Shadows ReadOnly Property [Default]() As IEqualityComparer(Of IObserver)
			Get
				If _defaultComparer Is Nothing Then
					' The shared comparer is created on the first read and reused after that.
					Return InlineAssignHelper(_defaultComparer, New CommonToComparerer())
				End If
				Return _defaultComparer
			End Get
		End Property

		Public Overloads Overrides Function Equals(ByVal x As IObserver, ByVal y As IObserver) As Boolean
			' Two distinct observers that compare equal by value are both kept.
			Return Object.ReferenceEquals(x, y)
		End Function

		Public Overloads Overrides Function GetHashCode(ByVal obj As IObserver) As Integer
			' The identity hash ignores any GetHashCode override, which keeps it consistent
			' with the ReferenceEquals test above.
			Return System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(obj)
		End Function

		Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
			target = value
			Return value
		End Function
	End Class
End Class
