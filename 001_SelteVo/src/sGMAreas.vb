Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' 1-based list of 3D faces: Areas(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sGMAreas
    ''' <summary>
    ''' Slot 0 is allocated but holds no face; loops in this structure run from 1 to Count.
    ''' </summary>
    Public Areas() As sGMArea

    Public Sub New(ByVal inCount As Integer)
        ' A negative count is clamped to 0, which still gives the single unused slot 0.
        ReDim Areas(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer
        Return ListCount(Areas)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sGMArea
        Get
            ' Returns a copy of the face, since sGMArea is a structure; change a stored face
            ' through the setter or Areas(Index) itself.
            Return Areas(Index)
        End Get
        Set(ByVal value As sGMArea)
            ' Writing past Count grows the array with ReDim Preserve; existing faces are kept, and
            ' any slots skipped over hold default faces with Alive False.
            If Index > Count() Then ReDim Preserve Areas(Index)
            Areas(Index) = value
        End Set
    End Property

    Public Sub AddArea(ByVal inArea As sGMArea)
        ListAdd(Areas, inArea)
    End Sub

    ''' <summary>
    ''' inAreas is 1-based; empty slots (no corners) are skipped.
    ''' </summary>
    Public Sub AddAreas(ByVal inAreas() As sGMArea)
        If inAreas Is Nothing Then Exit Sub
        For i As Integer = 1 To inAreas.GetUpperBound(0)
            ' Starting at 1 skips the source's unused slot 0, and faces with no corners are
            ' dropped, e.g. {unused, 4 corners, 0 corners, 3 corners} adds two faces.
            If inAreas(i).Points.Count > 0 Then AddArea(inAreas(i))
        Next
    End Sub

    Public Sub AddAreas(ByVal inAreas As sGMAreas)
        AddAreas(inAreas.Areas)
    End Sub

    Public Function Duplicate() As sGMAreas
        Duplicate = Me
        Dim n As Integer = Count()
        ' Duplicate = Me shares the Areas array, so a new array is made here; each face is then
        ' copied by sGMArea.Duplicate, which also replaces its Points with Points.Duplicate.
        ReDim Duplicate.Areas(n)
        For i As Integer = 1 To n
            Duplicate.Areas(i) = Areas(i).Duplicate
        Next
    End Function

    Public Sub AssignDispTag(ByVal inTag As String)
        ' The lambdas take the face ByRef because each call changes fields of the structure
        ' itself.
        ListEachRef(Areas, Sub(ByRef x As sGMArea) x.DispTag = inTag)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        ListEachRef(Areas, Sub(ByRef x As sGMArea) x.Move(inDx, inDy, inDz))
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        ListEachRef(Areas, Sub(ByRef x As sGMArea) x.Scale(inSx, inSy, inSz))
    End Sub

    Public Sub RotateAboutZ(ByVal inCX As Double, ByVal inCY As Double)
        ListEachRef(Areas, Sub(ByRef x As sGMArea) x.RotateAboutZ(inCX, inCY))
    End Sub

    Public Sub TransformByMatrix(ByVal inMat As sMatrix)
        ListEachRef(Areas, Sub(ByRef x As sGMArea) x.TransformByMatrix(inMat))
    End Sub

    Public Sub ProjectByMatrix(ByVal inMat As sMatrix)
        ListEachRef(Areas, Sub(ByRef x As sGMArea) x.ProjectByMatrix(inMat))
    End Sub

    Public Sub CopyModelToProj()
        ListEachRef(Areas, Sub(ByRef x As sGMArea) x.CopyModelToProj())
    End Sub

    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Model)
        ' inBound is only widened, never reset, so the caller seeds it before the first face.
        For i As Integer = 1 To Count()
            Areas(i).UpdateBounds3D(inBound, inCoord)
        Next
    End Sub

    Public Sub UpdateBounds2D(ByRef inBound As sBounds2D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Projected)
        For i As Integer = 1 To Count()
            Areas(i).UpdateBounds2D(inBound, inCoord)
        Next
    End Sub

    ''' <summary>
    ''' The faces under the projected point; they are marked Selected.
    ''' </summary>
    Public Function SelectAtPoint2D(ByVal inXp As Double, ByVal inYp As Double) As sGMAreas
        SelectAtPoint2D = New sGMAreas(0)
        ' Hit testing reads projected corners, so ProjectByMatrix or CopyModelToProj must run
        ' first; faces not under the point keep their old Selected flag, so call ClearSelection
        ' first for a fresh pick.
        For i As Integer = 1 To Count()
            If Areas(i).SelectAtPoint2D(inXp, inYp) Then
                Areas(i).Selected = True
                SelectAtPoint2D.AddArea(Areas(i))
            End If
        Next
    End Function

    Public Sub ClearSelection()
        ListEachRef(Areas, Sub(ByRef x As sGMArea) x.Selected = False)
    End Sub

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI, Optional ByVal inSetDrawProps As Boolean = True, Optional ByVal inDrawInvisible As Boolean = False) As Boolean
        ' Hidden faces are skipped unless inDrawInvisible is set; the result is True whatever was
        ' drawn.
        ListEachRef(Areas, Sub(ByRef x As sGMArea) x.Draw2D(inPaper, inViewer, inSetDrawProps, inDrawInvisible))
        Return True
    End Function
End Structure
