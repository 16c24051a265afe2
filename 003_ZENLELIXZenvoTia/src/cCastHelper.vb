Public Class cCastHelper
    '/// <summary>
    '/// Method to perform implicit cast
    '/// </summary>
    Public Shared Function Cast(Of T)(obj As Object) As T
        ' CType throws InvalidCastException when obj cannot convert to T; Nothing converts to the
        ' default of T.
        Return CType(obj, T)
    End Function

    '/// <summary>
    '/// Method to try and cast an object to a specific type.
    '/// If successful, holds the cast object. Otherwise holds Nothing.
    '/// </summary>
    Public Shared Function [TryCast](Of T As Class)(inObj As Object, ByRef outObj As T) As T
        ' TryCast yields Nothing on failure, and the return value is always the same reference
        ' stored in outObj.
        outObj = TryCast(inObj, T)

        Return outObj
    End Function

    '/// <summary>
    '/// Method to perform direct cast. If cast not possible will hit a run-time exception.
    '/// </summary>
    Public Shared Function [DirectCast](Of T As Class)(inObj As Object, ByRef outObj As T) As T
        ' Throws InvalidCastException when inObj is not a T; Nothing passes through as Nothing.
        outObj = DirectCast(inObj, T)

        Return outObj
    End Function

End Class
