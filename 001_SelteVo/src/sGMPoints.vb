Option Strict Off
Option Explicit On

''' <summary>
''' 1-based list of 3D points: Points(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sGMPoints
    ''' <summary>
    ''' Slot 0 of this array is left unused. Loops here run from 1 to Count() and skip it.
    ''' </summary>
    Public Points() As sGMPoint

    Public Sub New(ByVal inCount As Integer)
        ' New(4) gives Points(0 To 4): four default points in slots 1 to 4, ready to be filled by
        ' index. A negative count is clamped to 0, which leaves only the unused slot.
        ReDim Points(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer
        Return ListCount(Points)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sGMPoint
        Get
            Return Points(Index)
        End Get
        Set(ByVal value As sGMPoint)
            ' Set grows the array when needed and keeps the points already there. With Count 3,
            ' Item(6) = p leaves default points in slots 4 and 5. Get does not grow it, so reading
            ' past the upper bound throws IndexOutOfRangeException.
            If Index > Count() Then ReDim Preserve Points(Index)
            Points(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inPt As sGMPoint)
        ListAdd(Points, inPt)
    End Sub

    Public Function Duplicate() As sGMPoints
        ' Me is copied field by field, so the copy first shares this array.
        Duplicate = Me
        ' The cloned array lets slots of the copy be reassigned without touching this list.
        If Points IsNot Nothing Then Duplicate.Points = CType(Points.Clone, sGMPoint())
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        ' The lambda takes each point ByRef so that the change can reach the stored element rather
        ' than a copy.
        ListEachRef(Points, Sub(ByRef x As sGMPoint) x.Move(inDx, inDy, inDz))
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        ListEachRef(Points, Sub(ByRef x As sGMPoint) x.Scale(inSx, inSy, inSz))
    End Sub

    Public Sub RotateAboutZ(ByVal inCX As Double, ByVal inCY As Double)
        ListEachRef(Points, Sub(ByRef x As sGMPoint) x.RotateAboutZ(inCX, inCY))
    End Sub

    Public Sub TransformByMatrix(ByVal inMat As sMatrix)
        ListEachRef(Points, Sub(ByRef x As sGMPoint) x.TransformByMatrix(inMat))
    End Sub

    Public Sub ProjectByMatrix(ByVal inMat As sMatrix)
        ListEachRef(Points, Sub(ByRef x As sGMPoint) x.ProjectByMatrix(inMat))
    End Sub

    Public Sub CopyModelToProj()
        ListEachRef(Points, Sub(ByRef x As sGMPoint) x.CopyModelToProj())
    End Sub

    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Model)
        ' inBound is ByRef and only widened, so one bound can be passed through several lists in
        ' turn.
        For i As Integer = 1 To Count()
            Points(i).UpdateBounds3D(inBound, inCoord)
        Next
    End Sub

    Public Sub UpdateBounds2D(ByRef inBound As sBounds2D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Projected)
        For i As Integer = 1 To Count()
            Points(i).UpdateBounds2D(inBound, inCoord)
        Next
    End Sub
End Structure
