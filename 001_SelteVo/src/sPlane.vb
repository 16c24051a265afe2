Option Strict Off
Option Explicit On

''' <summary>
''' Plane through three points: UnitNormal follows the right-hand turn p1, p2, p3, and D is its
''' signed distance from the origin (n . p = D).
''' </summary>
Public Structure sPlane
    Public UnitNormal As sVector3
    Public D As Double

    Public Sub New(ByVal inP1 As sPoint3D, ByVal inP2 As sPoint3D, ByVal inP3 As sPoint3D)
        Dim a As New sVector3(CSng(inP2.X - inP1.X), CSng(inP2.Y - inP1.Y), CSng(inP2.Z - inP1.Z))
        Dim b As New sVector3(CSng(inP3.X - inP1.X), CSng(inP3.Y - inP1.Y), CSng(inP3.Z - inP1.Z))
        UnitNormal = sVector3.Cross(a, b)
        UnitNormal.Normalize()
        D = UnitNormal.X * inP1.X + UnitNormal.Y * inP1.Y + UnitNormal.Z * inP1.Z
    End Sub
End Structure
