Option Strict Off
Option Explicit On

''' <summary>
''' The plan polygons that lie at one level ZLevel.
''' </summary>
Public Structure sObjectsAtZPlane
    Public Pgs As sPolygons2D
    Public ZLevel As Double

    Public Function Duplicate() As sObjectsAtZPlane
        Duplicate = Me
        Duplicate.Pgs = Pgs.Duplicate
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        Pgs.Move(inDx, inDy)
    End Sub

    Public Sub Rotate(ByVal inAngle As Double)
        Pgs.Rotate(inAngle)
    End Sub
End Structure
