''' <summary>
''' Holds a growable 1-based list of boxes. Count is the array's upper bound, which is zero when
''' unset, and Add grows the array by one slot and fills it.
''' </summary>
Public Structure sBounds2DList
    Public IDName As String
    Public Items() As sBounds2D
    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Return Items.GetUpperBound(0)
        End If
    End Function
    Public Sub Add(ByVal inItem As sBounds2D)
        Dim C As Integer = Me.Count
        ReDim Preserve Items(C + 1)
        Items(C + 1) = inItem
    End Sub
End Structure
