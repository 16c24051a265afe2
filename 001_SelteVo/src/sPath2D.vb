''' <summary>
''' Holds an ordered 1-based list of 2D points. Slot 0 is unused, so Count equals the upper bound
''' and is zero both for an unset array and after Clear. Add and AddPoints grow the array with ReDim
''' Preserve, and AddPoints copies inPts from index 1 onward. Duplicate gives the copy its own
''' array. Length sums the distances between consecutive points: (0,0), (3,4), (3,10) gives 5 + 6 =
''' 11, and fewer than two points gives 0. The getter returns a default point past Count.
''' </summary>
Public Structure sPath2D
    Public Points() As sPoint2D
    Public Function Count() As Integer
        If Points IsNot Nothing Then
            Return Points.GetUpperBound(0)
        End If
    End Function
    Default Public Property Item(ByVal inID As Integer) As sPoint2D
        Get
            If inID <= Me.Count Then
                Return Points(inID)
            End If
        End Get
        Set(ByVal inValue As sPoint2D)
            Points(inID) = inValue
        End Set
    End Property
    Public Sub Clear()
        ReDim Points(0)
    End Sub
    Public Function Duplicate() As sPath2D
        Dim R As sPath2D = Me
        If Points IsNot Nothing Then
            R.Points = DirectCast(Points.Clone, sPoint2D())
        End If
        Return R
    End Function

    Public Function AddNew(ByVal inX As Double, ByVal inY As Double) As sPoint2D
        Dim Pt As New sPoint2D(inX, inY)
        Add(Pt)
        Return Pt
    End Function
    Public Function AddNew(ByVal inX As Single, ByVal inY As Single) As sPoint2D
        Dim Pt As New sPoint2D(CDbl(inX), CDbl(inY))
        Add(Pt)
        Return Pt
    End Function
    Public Sub Add(ByVal inPt As sPoint2D)
        Dim Count As Integer = Me.Count + 1
        ReDim Preserve Points(Count)
        Points(Count) = inPt
    End Sub
    Public Sub AddPoints(ByVal inPts() As sPoint2D)

        Dim cInPts As Integer = inPts.GetUpperBound(0)
        Dim CExist As Integer
        If Points Is Nothing Then
            ReDim Points(cInPts)
            CExist = 0
        Else
            CExist = Points.GetUpperBound(0)
            ReDim Preserve Points(CExist + cInPts)
        End If
        For i As Integer = 1 To cInPts
            Points(CExist + i) = inPts(i)
        Next i
    End Sub
    Public Function Length() As Double
        Dim Sum As Double
        For i As Integer = 1 To Count - 1
            Sum += Points(i).DistanceFromPoint(Points(i + 1))
        Next i
        Return Sum
    End Function
End Structure
