' Holds a flat triangle shape built from three corner points with one unit normal worked out once
' in the constructor. CalculateLimits feeds each corner to two extents: the projected pixel and
' depth from Camera3.Global2Screen, and the corner itself in world space. Intersect tests a ray
' against the triangle and fills an IntersectInfo, taking the colour from Material.
Namespace RayTracer
    ''' <summary>
    ''' A flat triangle pt1-pt2-pt3.
    ''' </summary>
    Public Class PlaneTriangle
        Inherits BaseShape

        Public Norm As Vector

        Public Sub New(ByVal p1 As Vector, ByVal p2 As Vector, ByVal p3 As Vector, ByVal material__2 As IMaterial, ByVal materialTexture__2 As IMaterial)
            pt1 = p1 : pt2 = p2 : pt3 = p3
            Material = material__2
            MaterialTexture = materialTexture__2
            Position = p1
            ' The normal's direction follows the winding order, so swapping p2 and p3 flips it.
            ' For collinear points the cross product is zero, and Normalize leaves it zero.
            Norm = (p2 - p1).Cross(p3 - p1).Normalize()
            ' New extents start empty, so the first corner passed in CalculateLimits sets them.
            Limits = New Extent()
            RealLimits = New Extent()
        End Sub

        Public Overrides Function CalculateLimits(Camera As Camera3, viewportW As Double, viewportH As Double, OffsetX As Integer, OffsetY As Integer, ZoomFactor As Double) As Boolean
            For Each p As Vector In {pt1, pt2, pt3}
                Dim s As New Vector(0, 0, 0)
                ' s.x, s.y and s.z are fields, so ByRef writes the projected pixel and depth
                ' straight into s.
                Camera.Global2Screen(p.x, p.y, p.z, s.x, s.y, s.z, viewportW, viewportH, OffsetX, OffsetY, ZoomFactor)
                CheckLimitsForOnePoint(s)
                CheckRealLimitsForOnePoint(p)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Möller-Trumbore: the hit must lie ahead of the ray origin and inside the three edges.
        ''' </summary>
        Public Overrides Function Intersect(ByVal ray As Ray) As IntersectInfo
            Dim info As New IntersectInfo()
            Dim e1 As Vector = pt2 - pt1, e2 As Vector = pt3 - pt1
            Dim p As Vector = ray.Direction.Cross(e2)
            Dim det As Double = e1.Dot(p)
            ' A determinant near zero means the ray runs parallel to the plane, and it also guards
            ' the divisions below. Its sign is not checked, so hits from either side count.
            If Math.Abs(det) < 0.000000000001 Then Return info
            Dim s As Vector = ray.Position - pt1
            Dim u As Double = s.Dot(p) / det
            If u < 0 OrElse u > 1 Then Return info
            Dim q As Vector = s.Cross(e1)
            Dim v As Double = ray.Direction.Dot(q) / det
            If v < 0 OrElse u + v > 1 Then Return info
            Dim t As Double = e2.Dot(q) / det
            ' t is measured in units of Direction. For example, origin (0,0,-1) and direction
            ' (0,0,1) against a triangle in z = 0 give t = 1.
            If t <= 0 Then Return info
            info.Element = Me
            info.IsHit = True
            info.Distance = t
            info.Position = ray.Position + ray.Direction * t
            info.Normal = Norm
            ' u and v are the weights of pt2 and pt3 in the hit point, and they are passed as
            ' texture coordinates.
            info.Color = Material.GetColor(u, v)
            Return info
        End Function
    End Class
End Namespace
