Option Explicit On
Option Strict On

''' <summary>
''' Equality test for optional values. It returns 0 when the values are equal and 1 otherwise,
''' never -1, so the results cannot be used for ordering or sorting.
''' </summary>
Public Class cCompareNullableItems

	''' <summary>
	''' Compares two nullable objects. 
	''' The underlying type must be one of IComparable(int, bool, double)
	''' and have both be the same underlying type or are both enums of the same type.
	''' For double, a tolerance of 1e-8 is used
	''' </summary>
	Public Shared Function CompareTo(ByVal obj1 As Object, ByVal obj2 As Object) As Integer
		' Two Nothing values count as equal. A Nothing against a value counts as different,
		' whichever side the Nothing is on.
		If obj1 Is Nothing Then
			If obj2 Is Nothing Then
				Return 0
			End If
			Return 1
		ElseIf obj2 Is Nothing Then
			Return 1
		End If
		' Dispatch to the typed overloads depends on the boxed type of both arguments, so both
		' must be the same type.
		If TypeOf obj1 Is Boolean? AndAlso TypeOf obj2 Is Boolean? Then
			Dim b1 As Boolean? = DirectCast(obj1, Boolean?)
			Dim b2 As Boolean? = DirectCast(obj2, Boolean?)
			Return CompareTo(b1, b2)
		ElseIf TypeOf obj1 Is Integer? AndAlso TypeOf obj2 Is Integer? Then
			Dim b1 As Integer? = DirectCast(obj1, Integer?)
			Dim b2 As Integer? = DirectCast(obj2, Integer?)
			Return CompareTo(b1, b2)
		ElseIf TypeOf obj1 Is Double? AndAlso TypeOf obj2 Is Double? Then
			Dim b1 As Double? = DirectCast(obj1, Double?)
			Dim b2 As Double? = DirectCast(obj2, Double?)
			Return CompareTo(b1, b2)
		Else
			'Not implemented because I don't support other types. Easy to add if needed.
			Dim type1 As Type = If(Nullable.GetUnderlyingType(obj1.GetType()), obj1.GetType()), type2 As Type = If(Nullable.GetUnderlyingType(obj2.GetType()), obj2.GetType())
			If type1.IsEnum AndAlso type2.IsEnum AndAlso type1.FullName = type2.FullName Then
				Dim b1 As Integer? = DirectCast(obj1, Integer?)
				Dim b2 As Integer? = DirectCast(obj2, Integer?)
				Return CompareTo(b1, b2)
			End If
		End If
		Return 1
	End Function

	Public Shared Function CompareTo(ByVal obj1 As Boolean?, ByVal obj2 As Boolean?) As Integer
		If Not obj1.HasValue Then
			If Not obj2.HasValue Then
				Return 0
			End If
			Return 1
		ElseIf Not obj2.HasValue Then
			Return 1
		End If
		If CBool(obj1) = CBool(obj2) Then
			Return 0
		End If
		Return 1
	End Function

	''' <summary>
	''' Comparison for nullable integers. Returns 0 if equal, 1 if not
	''' </summary>
	Public Shared Function CompareTo(ByVal obj1 As Integer?, ByVal obj2 As Integer?) As Integer
		If Not obj1.HasValue Then
			If Not obj2.HasValue Then
				Return 0
			End If
			Return 1
		ElseIf Not obj2.HasValue Then
			Return 1
		End If
		If CInt(obj1) = CInt(obj2) Then
			Return 0
		End If
		Return 1
	End Function

	''' <summary>
	''' Comparison for nullable double. Uses tolerance of 1e-8
	''' </summary>
	Public Shared Function CompareTo(ByVal obj1 As Double?, ObJ2 As Double?) As Integer
		Return CompareTo(obj1, obj2, 0.00000001)
	End Function
	''' <summary>
	''' Comparison for nullable double. Returns 0 if equal, 1 if not
	''' Used Tolerance to test equality
	''' </summary>

	Public Shared Function CompareTo(ByVal obj1 As Double?, obj2 As Double?, ByVal tolerance As Double) As Integer
		' The tolerance is relative to obj1: the values are equal when |obj1 - obj2| <= |obj1|
		' * tolerance. With obj1 = 250 and the default 1e-8, differences up to 2.5e-6 count as
		' equal, but with obj1 = 0 only an exact 0 matches. Swapping the arguments can
		' therefore change the result.
		If tolerance < 0.0 Then
			Throw New cException((cException.eType.InvalidArgument), "Tolerance can nopt be negative")
		End If
		If Not obj1.HasValue Then
			If Not obj2.HasValue Then
				Return 0
			End If
			Return 1
		ElseIf Not obj2.HasValue Then
			Return 1
		End If
		If Math.Abs((CDbl(obj1)) - (CDbl(obj2))) <= Math.Abs((CDbl(obj1)) * (tolerance)) Then
			Return 0
		End If
		Return 1
	End Function

End Class
