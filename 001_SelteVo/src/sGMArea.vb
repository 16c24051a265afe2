Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' Flat 3D face: its corners in order (1-based in Points), not repeated at the end.
''' </summary>
Public Structure sGMArea
    Public Points As sGMPoints
    Public DispTag As String
    Public Tag As String
    Public DrawProps As sDrawProperties
    Public Alive As Boolean
    Public Selected As Boolean

    Public Sub New(ByVal inCount As Integer)
        Points = New sGMPoints(inCount)
        Alive = True
        DrawProps = New sDrawProperties(Color.DimGray)
    End Sub

    ''' <summary>
    ''' Quad between two strips: inA-inB along the first, inC-inD along the second, so the ring
    ''' runs inA, inB, inD, inC.
    ''' </summary>
    Public Sub New(ByVal inA As sGMPoint, ByVal inB As sGMPoint, ByVal inC As sGMPoint, ByVal inD As sGMPoint,
                   Optional ByVal inDispTag As String = "", Optional ByVal inAlive As Boolean = True)
        Me.New(4)
        Points.Points(1) = inA
        Points.Points(2) = inB
        Points.Points(3) = inD
        Points.Points(4) = inC
        DispTag = inDispTag
        Alive = inAlive
    End Sub

    ''' <summary>
    ''' Upright face standing on the plan line inLine from Z = inZ1 to Z = inZ2.
    ''' </summary>
    Public Sub New(ByVal inLine As sLine2D, ByVal inZ1 As Double, ByVal inZ2 As Double,
                   Optional ByVal inDispTag As String = "", Optional ByVal inAlive As Boolean = True)
        Me.New(New sGMPoint(inLine.Pt1.X, inLine.Pt1.Y, inZ1), New sGMPoint(inLine.Pt2.X, inLine.Pt2.Y, inZ1),
               New sGMPoint(inLine.Pt1.X, inLine.Pt1.Y, inZ2), New sGMPoint(inLine.Pt2.X, inLine.Pt2.Y, inZ2), inDispTag, inAlive)
    End Sub

    Public Function Duplicate() As sGMArea
        Duplicate = Me
        Duplicate.Points = Points.Duplicate
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        Points.Move(inDx, inDy, inDz)
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        Points.Scale(inSx, inSy, inSz)
    End Sub

    Public Sub RotateAboutZ(ByVal inCX As Double, ByVal inCY As Double)
        Points.RotateAboutZ(inCX, inCY)
    End Sub

    Public Sub TransformByMatrix(ByVal inMat As sMatrix)
        Points.TransformByMatrix(inMat)
    End Sub

    Public Sub ProjectByMatrix(ByVal inMat As sMatrix)
        Points.ProjectByMatrix(inMat)
    End Sub

    Public Sub CopyModelToProj()
        Points.CopyModelToProj()
    End Sub

    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Model)
        Points.UpdateBounds3D(inBound, inCoord)
    End Sub

    Public Sub UpdateBounds2D(ByRef inBound As sBounds2D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Projected)
        Points.UpdateBounds2D(inBound, inCoord)
    End Sub

    ''' <summary>
    ''' The edges, closing edge included.
    ''' </summary>
    Public Function ToLines() As sGMLines
        Dim n As Integer = Points.Count
        ToLines = New sGMLines(n)
        For i As Integer = 1 To n
            ToLines.Lines(i) = New sGMLine(Points.Points(i), Points.Points(If(i = n, 1, i + 1)))
            ToLines.Lines(i).DispTag = DispTag
        Next
    End Function

    ''' <summary>
    ''' The plane of the first three corners.
    ''' </summary>
    Public Function ToPlane() As sPlane
        If Points.Count < 3 Then Return New sPlane
        Return New sPlane(Points.Points(1).Model, Points.Points(2).Model, Points.Points(3).Model)
    End Function

    ''' <summary>
    ''' The face seen from above (X, Y of the chosen coordinates), closed, at the mean Z.
    ''' </summary>
    Public Function ToPolygon2D(Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Model) As sPolygon2D
        Dim n As Integer = Points.Count
        ToPolygon2D = New sPolygon2D(0)
        Dim z As Double
        For i As Integer = 1 To n
            Dim p As sPoint3D = Points.Points(i).GetPoint(inCoord)
            ToPolygon2D.Points.Add(New sPoint2D(p.X, p.Y, p.Z))
            z += p.Z
        Next
        If n > 0 Then
            ToPolygon2D.LevelZ = z / n
            ToPolygon2D.ClosePolygon()
        End If
        ToPolygon2D.DispTag = DispTag
    End Function

    ''' <summary>
    ''' True when the corners run clockwise seen from above (model X, Y).
    ''' </summary>
    Public Function IsOrderClockwiseXY() As Boolean
        Dim a As Double
        Dim n As Integer = Points.Count
        For i As Integer = 1 To n
            Dim p As sPoint3D = Points.Points(i).Model, q As sPoint3D = Points.Points(If(i = n, 1, i + 1)).Model
            a += p.X * q.Y - q.X * p.Y
        Next
        Return a < 0
    End Function

    ''' <summary>
    ''' Picked when the projected point falls inside the projected face.
    ''' </summary>
    Public Function SelectAtPoint2D(ByVal inXp As Double, ByVal inYp As Double) As Boolean
        Return ToPolygon2D(CoordinateTypes.Projected).CheckPointInside(New sPoint2D(inXp, inYp))
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI, Optional ByVal inSetDrawProps As Boolean = True, Optional ByVal inDrawInvisible As Boolean = False) As Boolean
        If Not Alive And Not inDrawInvisible Then Return False
        Dim n As Integer = Points.Count
        For i As Integer = 1 To n
            Dim p As sPoint3D = Points.Points(i).Proj, q As sPoint3D = Points.Points(If(i = n, 1, i + 1)).Proj
            inViewer.DrawLine(inPaper, DrawProps, p.X, p.Y, q.X, q.Y)
        Next
        Return True
    End Function
End Structure
