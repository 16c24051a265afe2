Imports System.Drawing

Namespace RayTracer

#Region " CylinderShape class "
''' <summary>
''' A finite cylinder centred at Position with axis Norm, radius Rd and height Ht, closed by two
''' flat caps.
''' </summary>
Public Class CylinderShape
    Inherits BaseShape

    Public Rd As Double
    Public Ht As Double
    Public DTop As Double
    Public DEnd As Double
    Public PositionTop As Vector
    Public PositionEnd As Vector
    Public Norm As Vector
    Public MaxDistance As Double

    Public Sub New(pos As Vector, Nor As Vector, r As Double, h As Double, material__2 As IMaterial, _
   materialTexture__2 As IMaterial)
        Rd = r
        Ht = h
        Position = pos
        Material = material__2
        MaterialTexture = materialTexture__2
        Norm = Nor
        ' The cap centres sit h/2 either side of pos along Nor. That is h/2 in distance only when
        ' Nor has unit length, which the intersection tests also rely on.
        PositionTop = pos + Nor * h / 2.0
        PositionEnd = pos - Nor * h / 2.0
        ' DTop and DEnd are the d terms of the cap planes Nor·p + d = 0. Example: pos (0,0,0), Nor
        ' (0,0,1), h = 4 gives PositionTop (0,0,2) and DTop = −2.
        DTop = -PositionTop.x * Nor.x - PositionTop.y * Nor.y - PositionTop.z * Nor.z
        DEnd = -PositionEnd.x * Nor.x - PositionEnd.y * Nor.y - PositionEnd.z * Nor.z
        ' Distance from the centre to a cap's rim: r = 3, h = 8 gives sqrt(16 + 9) = 5.
        MaxDistance = Math.Sqrt(Math.Pow((h / 2.0), 2) + Math.Pow((r), 2))
    End Sub

#Region " Intersect Top Cap "
    Public Function IntersectTopCap(ByVal ray As Ray) As IntersectInfo
        Dim Info As New IntersectInfo()
        Dim A As Vector
        Dim b As Double
        Dim t As Double
        Dim denominator As Double

        denominator = Norm.Dot(ray.Direction)
        ' A ray parallel to the cap plane never meets it; returning here also avoids dividing by
        ' zero.
        If denominator = 0.0 Then
            Return Info
        End If
        t = -(Norm.Dot(ray.Position) + DTop) / denominator
        ' Rejects plane hits at or behind the ray origin.
        If t <= 0.0 Then
            Return Info
        End If
        A = ray.Position + ray.Direction * t
        b = (PositionTop - A).Magnitude()
        ' Hits farther than Rd from the cap centre lie on the plane outside the disc.
        If b > Rd Then
            Return Info
        End If
        Info.Element = Me
        Info.IsHit = True
        Info.Position = ray.Position + ray.Direction * t
        Info.Normal = Norm
        Info.Distance = t
        ' Both branches sample at (0, 0), so a textured cap shows a single texel colour.
        If Me.Scene.UseTexture Then
            If Me.MaterialTexture.HasTexture Then
                Dim colorTop = Me.MaterialTexture.GetColor(0, 0)
                Info.Color = colorTop
            Else
                Info.Color = Me.MaterialTexture.GetColor(0, 0)
            End If
        Else
            If Me.Material.HasTexture Then
                Dim colorTop = Me.Material.GetColor(0, 0)
                Info.Color = colorTop
            Else
                Info.Color = Me.Material.GetColor(0, 0)
            End If
        End If
        Return Info
    End Function
#End Region

#Region " Intersect End Cap "
    Public Function IntersectEndCap(ByVal ray As Ray) As IntersectInfo
        Dim Info As New IntersectInfo()
        Dim A As Vector
        Dim b As Double
        Dim t As Double
        Dim denominator As Double

        denominator = Norm.Dot(ray.Direction)
        ' A ray parallel to the cap plane returns no hit.
        If denominator = 0.0 Then
            Return Info
        End If
        t = -(Norm.Dot(ray.Position) + DEnd) / denominator
        If t <= 0.0 Then
            Return Info
        End If
        A = ray.Position + ray.Direction * t
        b = (PositionEnd - A).Magnitude()
        If b > Rd Then
            Return Info
        End If
        Info.Element = Me
        Info.IsHit = True
        Info.Position = ray.Position + ray.Direction * t
        Info.Normal = Norm
        Info.Distance = t
        If Me.Scene.UseTexture Then
            If Me.MaterialTexture.HasTexture Then
                Dim tcm As Double
                Dim tOm As Double
                'Kind of bad way to calculate the texture
                Dim ux As New Vector(Position.y, Position.z, -Position.x)
                Dim vx As Vector = ux.Cross(Position)
                tcm = Info.Position.Dot(ux)
                tOm = Info.Position.Dot(vx)
                Dim colorEnd = Me.MaterialTexture.GetColor(tcm, tOm)
                Info.Color = colorEnd
            Else
                Info.Color = Me.MaterialTexture.GetColor(0, 0)
            End If
        Else
            'No texture, override
            If Me.Material.HasTexture Then
                Dim tcm As Double
                Dim tOm As Double
                'Kind of bad way to calculate the texture
                Dim ux As New Vector(Position.y, Position.z, -Position.x)
                Dim vx As Vector = ux.Cross(Position)
                tcm = Info.Position.Dot(ux)
                tOm = Info.Position.Dot(vx)
                Dim colorEnd = Me.Material.GetColor(tcm, tOm)
                Info.Color = colorEnd
            Else
                Info.Color = Me.Material.GetColor(0, 0)
            End If
        End If
        Return Info
    End Function
#End Region

    Private Shared Function NearerHit(ByVal first As IntersectInfo, ByVal second As IntersectInfo) As IntersectInfo
        If Not second.IsHit Then Return first
        If Not first.IsHit OrElse second.Distance < first.Distance Then Return second
        Return first
    End Function

    Public Overrides Function Intersect(ByVal ray As Ray) As IntersectInfo

        Dim Info As New IntersectInfo()
        Dim a As Double
        Dim b As Double
        Dim c As Double
        Dim d As Double
        Dim InqRd As Double

        'Assume the cylinder is infinite and then we check the height
        'Render up and down faces first
        Dim capInfo As IntersectInfo = NearerHit(IntersectTopCap(ray), IntersectEndCap(ray))

        ' Element is set even when the side test below reports no hit.
        Info.Element = Me

        ' With Norm of unit length, |v × Norm| is the distance of v from the axis. Solving |X +
        ' tY|² = Rd² gives where the ray meets the infinite side. Example: axis z through the
        ' origin, Rd = 1, ray from (5,0,0) heading (−1,0,0): X = (0,−5,0), Y = (0,1,0), a = 1, b =
        ' −10, c = 24, disc = 4. The roots are 6 and 4, and the hit is at (1,0,0).
        Dim X As Vector = (ray.Position - Position).Cross(Norm)
        Dim Y As Vector = ray.Direction.Cross(Norm)

        InqRd = Math.Pow(Rd, 2)

        a = Y.Dot(Y)
        ' a is zero when the ray runs parallel to the axis; such a ray can only meet a cap, and
        ' caps were tested above.
        If a = 0.0 Then
            Info.IsHit = False
            Return NearerHit(Info, capInfo)
        End If
        b = 2 * X.Dot(Y)
        c = X.Dot(X) - InqRd

        Dim u1 As Double = 0.0
        Dim u2 As Double = 0.0
        d = 0.0
        Dim disc As Double = b ^ 2 - (4 * a * c)
        ' A zero discriminant, a ray grazing the side, counts as a miss.
        If a <> 0 AndAlso disc > 0 Then
            u1 = (-b + Math.Sqrt(disc)) / 2 / a
            u2 = (-b - Math.Sqrt(disc)) / 2 / a
        Else
            Return NearerHit(Info, capInfo)
        End If

        If u1 < 0 AndAlso u2 < 0 Then 'No hit on color cylinder due to view direction
            Info.IsHit = False
            Return NearerHit(Info, capInfo)
        End If

        ' With both roots ahead the nearer is taken. With one behind, the origin is inside the
        ' infinite cylinder and Max picks the root ahead.
        If u1 > 0 AndAlso u2 > 0 Then
            d = Math.Min(u1, u2)
        Else
            d = Math.Max(u1, u2)
        End If
        Info.Distance = d
        Info.Position = ray.Position + ray.Direction * Info.Distance
        ' Every side point within the height lies no farther than MaxDistance from the centre, so
        ' this drops hits on the infinite surface beyond the caps.
        If (Info.Position - Position).Magnitude() > MaxDistance Then
            Info.IsHit = False
            Return NearerHit(Info, capInfo)
        End If
        Info.IsHit = True
        ' Norm × (v × Norm) is the part of v perpendicular to the axis, so the normal points
        ' radially out from the axis.
        Info.Normal = Norm.Cross((Info.Position - Position).Cross(Norm)).Normalize()
        'Let's provide a texture
        If Me.Scene.UseTexture Then
            If Me.MaterialTexture.HasTexture Then
                Dim tU As Double
                Dim tV As Double
                Dim ux As Double
                Dim vx As Double
                Dim v1x As Double
                Dim pu As Vector
                Dim pv As Vector
                Dim pn As Vector
                Dim x1 As New Vector(0, 0, 0)
                Dim v1 As Vector
                Dim n1 As New Vector(0, 0, 0)
                Dim dir As New Vector(0, 0, 1)
                ' The texture frame comes from the world z axis crossed with the axis. When the
                ' axis is parallel to z that product is zero, so the world axes are used.
                v1 = dir.Cross(Norm)

                If v1.Magnitude() = 0 Then
                    x1 = New Vector(1, 0, 0)
                    v1 = New Vector(0, 1, 0)
                    n1 = New Vector(0, 0, 1)
                Else
                    v1 = v1.Normalize()
                    x1 = v1.Cross(Norm).Normalize()
                    n1 = x1.Cross(v1).Normalize()
                End If

                pv = Norm
                pu = x1
                pn = (Info.Position - Position).Normalize()
                ux = Math.Acos(-pn.Dot(pv))
                ' |P − C|² = Rd² + h², where h is the offset along a unit axis, so vx is h/2.
                ' Example: Rd = 1, hit 2 above the centre: sqrt(5 − 1) / 2 = 1.
                vx = (Math.Sqrt(Math.Pow((Info.Position - Position).Magnitude(), 2) - Math.Pow(Rd, 2))) / 2
                v1x = pu.Dot(pn) / Math.Sin(ux)
                ' Rounding can push the ratio just past ±1, where Math.Acos returns NaN; clamping
                ' keeps tV finite.
                If v1x < -1 Then
                    v1x = -1
                ElseIf v1x > 1 Then
                    v1x = 1
                End If
                ' Acos lies in [0, π], so tV runs from 0 to 2. The sign test below picks which
                ' half of the circle the hit is on.
                tV = (Math.Acos(v1x) * 2.0) / Math.PI
                If pv.Cross(pu).Dot(pn) > 0 Then
                    tU = (tV * Rd) / 3
                Else
                    tU = ((1 - tV) * Rd) / 3
                End If
                Info.Color = Me.MaterialTexture.GetColor(tU, vx)
            Else
                Info.Color = Me.MaterialTexture.GetColor(0, 0)
            End If
        Else
            ' Same mapping as the UseTexture branch above, sampling Material instead.
            If Me.Material.HasTexture Then
                Dim tU As Double
                Dim tV As Double
                Dim ux As Double
                Dim vx As Double
                Dim v1x As Double
                Dim pu As Vector
                Dim pv As Vector
                Dim pn As Vector
                Dim x1 As New Vector(0, 0, 0)
                Dim v1 As Vector
                Dim n1 As New Vector(0, 0, 0)
                Dim dir As New Vector(0, 0, 1)
                v1 = dir.Cross(Norm)
                If v1.Magnitude() = 0 Then
                    x1 = New Vector(1, 0, 0)
                    v1 = New Vector(0, 1, 0)
                    n1 = New Vector(0, 0, 1)
                Else
                    v1 = v1.Normalize()
                    x1 = v1.Cross(Norm).Normalize()
                    n1 = x1.Cross(v1).Normalize()
                End If

                pv = Norm
                pu = x1
                pn = (Info.Position - Position).Normalize()
                ux = Math.Acos(-pn.Dot(pv))
                vx = (Math.Sqrt(Math.Pow((Info.Position - Position).Magnitude(), 2) - Math.Pow(Rd, 2))) / 2
                v1x = pu.Dot(pn) / Math.Sin(ux)
                If v1x < -1 Then
                    v1x = -1
                ElseIf v1x > 1 Then
                    v1x = 1
                End If
                tV = (Math.Acos(v1x) * 2.0) / Math.PI
                If pv.Cross(pu).Dot(pn) > 0 Then
                    tU = (tV * Rd) / 3
                Else
                    tU = ((1 - tV) * Rd) / 3
                End If
                Info.Color = Me.Material.GetColor(tU, vx)
            Else
                Info.Color = Me.Material.GetColor(0, 0)
            End If
        End If

        Return NearerHit(Info, capInfo)

    End Function

    ''' <summary>
    ''' Extents come from the corners of a 2·Rd square round each cap. These corners enclose the cap
    ''' discs and so the whole cylinder.
    ''' </summary>
    Public Overrides Function CalculateLimits(Camera As Camera3, viewportW As Double, viewportH As Double, OffsetX As Integer, OffsetY As Integer, ZoomFactor As Double) As Boolean
        Dim p1 As New Vector(0, 0, 0)
        Dim p2 As New Vector(0, 0, 0)
        Dim p3 As New Vector(0, 0, 0)
        Dim p4 As New Vector(0, 0, 0)
        Dim pt4 As New Vector(0, 0, 0)
        Dim s1 As New Vector(0, 0, 0)
        Dim s2 As New Vector(0, 0, 0)
        Dim s3 As New Vector(0, 0, 0)
        Dim s4 As New Vector(0, 0, 0)
        Dim xdir As Vector
        Dim ydir As Vector
        Dim zdir As Vector
        ' xdir is perpendicular to the axis and ydir to both, so zdir lies along the axis. Thus
        ' ±Ht/2 along zdir reaches the two cap planes.
        xdir = Norm.Cross(New Vector(0, 0, 1))
        ydir = New Vector(0, 0, 0)
        zdir = New Vector(0, 0, 0)
        If xdir.Magnitude() = 0 Then
            xdir = New Vector(1, 0, 0)
            ydir = New Vector(0, 1, 0)
            zdir = New Vector(0, 0, 1)
        Else
            xdir = xdir.Normalize()
            ydir = xdir.Cross(Norm).Normalize()
            zdir = xdir.Cross(ydir).Normalize()
        End If
        pt1 = Position - xdir * Rd - ydir * Rd + zdir * Ht / 2.0
        pt2 = Position + xdir * Rd - ydir * Rd + zdir * Ht / 2.0
        pt3 = Position + xdir * Rd + ydir * Rd + zdir * Ht / 2.0
        pt4 = Position - xdir * Rd + ydir * Rd + zdir * Ht / 2.0
        CheckRealLimitsForOnePoint(pt1)
        CheckRealLimitsForOnePoint(pt2)
        CheckRealLimitsForOnePoint(pt3)
        CheckRealLimitsForOnePoint(pt4)
        ' CInt rounds ZoomFactor to a whole number, ties to even, so fractional zoom is lost.
        Camera.Global2Screen(pt1.x, pt1.y, pt1.z, p1.x, p1.y, p1.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        Camera.Global2Screen(pt2.x, pt2.y, pt2.z, p2.x, p2.y, p2.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        Camera.Global2Screen(pt3.x, pt3.y, pt3.z, p3.x, p3.y, p3.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        Camera.Global2Screen(pt4.x, pt4.y, pt4.z, p4.x, p4.y, p4.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        pt1 = Position - xdir * Rd - ydir * Rd - zdir * Ht / 2.0
        pt2 = Position + xdir * Rd - ydir * Rd - zdir * Ht / 2.0
        pt3 = Position + xdir * Rd + ydir * Rd - zdir * Ht / 2.0
        pt4 = Position - xdir * Rd + ydir * Rd - zdir * Ht / 2.0
        CheckRealLimitsForOnePoint(pt1)
        CheckRealLimitsForOnePoint(pt2)
        CheckRealLimitsForOnePoint(pt3)
        CheckRealLimitsForOnePoint(pt4)
        Camera.Global2Screen(pt1.x, pt1.y, pt1.z, s1.x, s1.y, s1.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        Camera.Global2Screen(pt2.x, pt2.y, pt2.z, s2.x, s2.y, s2.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        Camera.Global2Screen(pt3.x, pt3.y, pt3.z, s3.x, s3.y, s3.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        Camera.Global2Screen(pt4.x, pt4.y, pt4.z, s4.x, s4.y, s4.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        'Lets do it twice, no need really, the center should be always on screen
        CheckLimitsForOnePoint(p1)
        CheckLimitsForOnePoint(p2)
        CheckLimitsForOnePoint(p3)
        CheckLimitsForOnePoint(p4)
        CheckLimitsForOnePoint(s1)
        CheckLimitsForOnePoint(s2)
        CheckLimitsForOnePoint(s3)
        CheckLimitsForOnePoint(s4)
        Return True

    End Function

    Public Overrides Function ToString() As String
        Return String.Format("Cylinder ({0},{1},{2}) Radius: {3} Direction: ({4},{5},{6})", Me.Position.x, Me.Position.y, Me.Position.z, Me.Rd, Norm.x, Norm.y, Norm.z)
    End Function

End Class
#End Region

#Region "Plane class and Quad"
''' <summary>
''' A flat four-cornered panel pt1..pt4, hit-tested as the triangles pt1-pt2-pt3 and pt1-pt3-pt4.
''' Those two only cover the panel when the corners go round the border in order and the panel is
''' convex.
''' </summary>
Public Class PlaneQuad
    Inherits BaseShape

    ' Properties
    Public D As Double
    Public OddColor As Color
    Public pt4 As Vector
    ''' <summary>
    ''' Read from the third column of T, not derived from Position.
    ''' </summary>
    Public Norm As Vector
    Public pt1p As Vector
    Public pt2p As Vector
    Public pt3p As Vector
    Public pt4p As Vector

    ' Methods
    ' Support functions
    Public Sub New(ByVal p1 As Vector, ByVal p2 As Vector, ByVal p3 As Vector, ByVal p4 As Vector, ByVal material__2 As IMaterial, ByVal materialTexture__2 As IMaterial, ByVal scene__1 As Scene)

        ' When p2 and p3 coincide within 1e-12, the corners become p1, p2, p4, p4. The panel is
        ' then the triangle p1-p2-p4, and the second half-triangle has zero area.
        If (p2 - p3).Magnitude < 0.000000000001 Then
            pt1 = p1
            pt2 = p2
            pt3 = p4
            pt4 = p4
        Else
            pt1 = p1
            pt2 = p2
            pt3 = p3
            pt4 = p4
        End If

        Me.Material = material__2
        MaterialTexture = materialTexture__2


        Me.FindPlaneEquation()

        Dim outx, outy, outz, outd As Double
        ' The plane goes through pt1, pt2 and pt3 as chosen above.
        Me.FindPlaneEquation(pt1.x, pt1.y, pt1.z, pt2.x, pt2.y, pt2.z, pt3.x, pt3.y, pt3.z, outx, outy, outz, outd)

        ' FindPlaneEquation gives a, b, c, d of ax+by+cz+d=0 through those three points. Position
        ' keeps (a, b, c) and D keeps d, as ToString prints them.
        Position = New Vector(outx, outy, outz)
        D = outd

        Limits = New Extent()
        RealLimits = New Extent()

        Norm = New Vector(T(1, 3), T(2, 3), T(3, 3))
        Me.Scene = scene__1

        ' Screen corners start at zero; CalculateLimits fills them.
        pt1p = New Vector(0, 0, 0)
        pt2p = New Vector(0, 0, 0)
        pt3p = New Vector(0, 0, 0)
        pt4p = New Vector(0, 0, 0)

    End Sub
    ''' <summary>
    ''' Takes the corners as given, without the coincident-corner check of the first constructor.
    ''' </summary>
    Public Sub New(ByVal p1 As Vector, ByVal p2 As Vector, ByVal p3 As Vector, ByVal p4 As Vector, ByVal color As Color, ByVal oddcolor__2 As Color, ByVal reflection As Double, ByVal transparency As Double, ByVal scene__1 As Scene)

        pt1 = p1
        pt2 = p2
        pt3 = p3
        pt4 = p4

        Me.FindPlaneEquation()

        Dim outx, outy, outz, outd As Double
        Me.FindPlaneEquation(p1.x, p1.y, p1.z, p2.x, p2.y, p2.z, p3.x, p3.y, p3.z, outx, outy, outz, outd)

        Position = New Vector(outx, outy, outz)
        D = outd

        OddColor = oddcolor__2

        Limits = New Extent()
        RealLimits = New Extent()

        Norm = New Vector(T(1, 3), T(2, 3), T(3, 3))
        Me.Scene = scene__1

        pt1p = New Vector(0, 0, 0)
        pt2p = New Vector(0, 0, 0)
        pt3p = New Vector(0, 0, 0)
        pt4p = New Vector(0, 0, 0)

    End Sub


    Public Function PointInSideTriangle(ByVal hit As Vector, ByVal pt1 As Vector, ByVal pt2 As Vector, ByVal pt3 As Vector) As Boolean
        Dim v0, v1, v2 As Vector
        Dim dot00, dot01, dot02, dot11, dot12, invDenom, u, v As Double

        v0 = pt2 - pt1
        v1 = pt3 - pt1
        v2 = hit - pt1

        dot00 = v0.Dot(v0)
        dot01 = v0.Dot(v1)
        dot02 = v0.Dot(v2)
        dot11 = v1.Dot(v1)
        dot12 = v1.Dot(v2)

        ' A zero-area triangle makes the denominator zero. The division then gives Infinity or
        ' NaN, every test below fails, and the result is False. Example: (0,0,0),(1,0,0),(0,1,0)
        ' with hit (0.25,0.25,0) gives u = v = 0.25, inside.
        invDenom = 1 / (dot00 * dot11 - dot01 * dot01)
        u = (dot11 * dot02 - dot01 * dot12) * invDenom
        v = (dot00 * dot12 - dot01 * dot02) * invDenom

        ' Check if point is in triangle
        If u >= 0 AndAlso v >= 0 AndAlso (u + v) < 1 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Intersect reads RealLimits and InsideQuad reads pt1p..pt4p, so this must run before them.
    ''' </summary>
    Public Overrides Function CalculateLimits(Camera As Camera3, viewportW As Double, viewportH As Double, OffsetX As Integer, OffsetY As Integer, ZoomFactor As Double) As Boolean
        Camera.Global2Screen(pt1.x, pt1.y, pt1.z, pt1p.x, pt1p.y, pt1p.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        Camera.Global2Screen(pt2.x, pt2.y, pt2.z, pt2p.x, pt2p.y, pt2p.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        Camera.Global2Screen(pt3.x, pt3.y, pt3.z, pt3p.x, pt3p.y, pt3p.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        Camera.Global2Screen(pt4.x, pt4.y, pt4.z, pt4p.x, pt4p.y, pt4p.z, viewportW, viewportH, OffsetX, OffsetY, CInt(ZoomFactor))
        CheckLimitsForOnePoint(pt1p)
        CheckLimitsForOnePoint(pt2p)
        CheckLimitsForOnePoint(pt3p)
        CheckLimitsForOnePoint(pt4p)
        CheckRealLimitsForOnePoint(pt1)
        CheckRealLimitsForOnePoint(pt2)
        CheckRealLimitsForOnePoint(pt3)
        CheckRealLimitsForOnePoint(pt4)

        Return True
    End Function

    Public Overrides Function Intersect(ByVal ray As Ray) As IntersectInfo
        Dim i As New IntersectInfo()

        ' Position holds no location here. The constructors load it with the plane coefficients
        ' (a, b, c) of ax+by+cz+d=0 and D with d, so Position.Dot(direction) is the
        ' plane-intersection denominator. Zero means the ray runs parallel to the plane.
        Dim denom As Double = Position.Dot(ray.Direction)

        If denom = 0.0 Then
            Return i
        End If

        Dim t As Double = -(Position.Dot(ray.Position) + D) / denom

        If t <= 0.0 Then
            Return i
        End If

        'Let's check the limits before get into the real intersection
        Dim hit As Vector = ray.Position + ray.Direction * t
        Dim inlimits As Boolean
        inlimits = True
        ' A cheap box test drops hits more than 3 world units outside the corners' extent. Hits
        ' inside the margin still face the exact triangle tests.
        Dim threshold As Double = 3
        If hit.x < RealLimits.xmin - threshold Then
            inlimits = False
            Return i
        End If
        If hit.x > RealLimits.xmax + threshold Then
            inlimits = False
            Return i
        End If
        'now for y
        If hit.y < RealLimits.ymin - threshold Then
            inlimits = False
            Return i
        End If
        If hit.y > RealLimits.ymax + threshold Then
            inlimits = False
            Return i
        End If
        'now for z
        If hit.z < RealLimits.zmin - threshold Then
            inlimits = False
            Return i
        End If
        If hit.z > RealLimits.zmax + threshold Then
            inlimits = False
            Return i
        End If

        'Just in case the point is on the real quad limits
        inlimits = False
        Dim pa As Vector, pb As Vector, pc As Vector
        ' The hit already lies on the plane; the triangles only decide whether it falls inside the
        ' panel.
        If PointInSideTriangle(hit, pt1, pt2, pt3) Then
            pa = pt1
            pb = pt2
            pc = pt3
            inlimits = True
        ElseIf PointInSideTriangle(hit, pt1, pt3, pt4) Then
            pa = pt1
            pb = pt3
            pc = pt4
            inlimits = True
        Else
            Return i
        End If

        i.Element = Me
        i.IsHit = True
        i.Position = ray.Position + ray.Direction * t

        i.Normal = Me.Norm
        i.Distance = t

        'Let's provide a texture
        Dim tu, tv As Double

        ' tu and tv come from TransformPointGlobaltoLocal with Position's coefficients and T.
        If Me.Scene.UseTexture Then
            If Me.MaterialTexture.HasTexture Then
                TransformPointGlobaltoLocal(Me.Position.x, Me.Position.y, Me.Position.z, Me.T, _
                hit.x, hit.y, hit.z, tu, tv, 0)

                Dim colorQuad = Me.MaterialTexture.GetColor(tu, tv)
                i.Color = colorQuad
            Else
                i.Color = Me.MaterialTexture.GetColor(0, 0)
            End If
        Else
            If Me.Material.HasTexture Then
                TransformPointGlobaltoLocal(Me.Position.x, Me.Position.y, Me.Position.z, Me.T, _
                hit.x, hit.y, hit.z, tu, tv, 0)

                Dim colorQuad = Me.Material.GetColor(tu, tv)
                i.Color = colorQuad
            Else
                i.Color = Me.Material.GetColor(0, 0)
            End If
        End If

        Return i
    End Function

    Public Function Intersect2(ByVal ray As Ray) As IntersectInfo
        Dim A As Vector
        Dim i As New IntersectInfo()
        Dim t As Double
        Dim denom As Double = Position.Dot(ray.Direction)
        ' Unlike Intersect, no corner test is made and hits behind the origin (negative t) are
        ' returned. Only a near-parallel ray or |t| below 1e-12 is rejected.
        If Math.Abs(denom) < 0.000000000001 Then
            Return i
        End If
        t = -(Position.Dot(ray.Position) + D) / denom
        If Math.Abs(t) < 0.000000000001 Then
            Return i
        End If
        A = ray.Position + ray.Direction * t
        i.Element = Me
        i.IsHit = True
        i.Position = ray.Position + ray.Direction * t
        i.Normal = Me.Norm
        i.Distance = t
        Return i
    End Function

    Private Function PointInSideQuad(ByVal InPt As Vector) As Boolean
        Dim x, y, z As Double
        ' Uses the viewport, offsets and zoom stored on the scene camera. It matches pt1p..pt4p
        ' only when CalculateLimits used the same settings.
        Dim camera As Camera3 = Me.Scene.Camera3
        camera.Global2Screen(InPt.x, InPt.y, InPt.z, x, y, z, camera.viewportW, camera.viewportH, camera.OffsetX, camera.OffsetY, camera.ZoomFactor)
        camera = Nothing
        If InsideQuad(x, y) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Reads the screen corners pt1p..pt4p, so CalculateLimits must have run.
    ''' </summary>
    Private Function InsideQuad(ByVal inXScreen As Double, ByVal inYScreen As Double) As Boolean

        ' We need an even number of edge intersections here
        Dim intersected As Integer = 0
        If InsideQuadOneLineIntersection(pt1p, pt2p, inXScreen, inYScreen) Then
            intersected += 1
        End If
        If InsideQuadOneLineIntersection(pt2p, pt3p, inXScreen, inYScreen) Then
            intersected += 1
        End If

        ' Only two intersections possible if coming from this side
        If intersected = 2 Then
            Return False
        End If

        If InsideQuadOneLineIntersection(pt3p, pt4p, inXScreen, inYScreen) Then
            intersected += 1
        End If

        ' Only two intersections possible if already coming from this direction
        If intersected = 2 Then
            Return True
        End If

        If InsideQuadOneLineIntersection(pt4p, pt1p, inXScreen, inYScreen) Then
            intersected += 1
        End If

        If intersected <> 2 Then
            Return True
        End If

        Return True
    End Function

    ''' <summary>
    ''' An edge counts when the point's y lies within its y span, ends included, and the point is
    ''' not right of both endpoints. An edge straddling the point in x counts even if the crossing
    ''' is to its left.
    ''' </summary>
    Private Function InsideQuadOneLineIntersection(ByVal Pt1 As Vector, ByVal pt2 As Vector, ByVal inxScreen As Double, ByVal inYScreen As Double) As Boolean
        If inxScreen > Pt1.x AndAlso inxScreen > pt2.x Then
            Return False
        End If

        If inYScreen < Pt1.y AndAlso inYScreen < pt2.y Then
            Return False
        End If

        If inYScreen > Pt1.y AndAlso inYScreen > pt2.y Then
            Return False
        End If

        Return True
    End Function

    Public Overrides Function ToString() As String
        ' The four numbers are the plane coefficients, not a location.
        Return String.Format("Quad {0}x+{1}y+{2}z+{3}=0)", Me.Position.x, Me.Position.y, Me.Position.z, Me.D)
    End Function

#Region "Draw this quad to a device context for representatino"
    ''' <summary>
    ''' Projects the corners afresh with the given viewport rather than reusing pt1p..pt4p.
    ''' </summary>
    Public Function DrawQuad(ByRef grap As Graphics, ByVal camera As Camera3, ByVal viewport As Rectangle, ByVal OffsetX As Integer, ByVal OffsetY As Integer, ByVal ZoomFactor As Double) As Boolean
        Dim p1 As New Vector(0, 0, 0)
        Dim p2 As New Vector(0, 0, 0)
        Dim p3 As New Vector(0, 0, 0)
        Dim p4 As New Vector(0, 0, 0)
        camera.Global2Screen(pt1.x, pt1.y, pt1.z, p1.x, p1.y, p1.z, viewport.Width, viewport.Height, OffsetX, OffsetY, CInt(ZoomFactor))
        camera.Global2Screen(pt2.x, pt2.y, pt2.z, p2.x, p2.y, p2.z, viewport.Width, viewport.Height, OffsetX, OffsetY, CInt(ZoomFactor))
        camera.Global2Screen(pt3.x, pt3.y, pt3.z, p3.x, p3.y, p3.z, viewport.Width, viewport.Height, OffsetX, OffsetY, CInt(ZoomFactor))
        camera.Global2Screen(pt4.x, pt4.y, pt4.z, p4.x, p4.y, p4.z, viewport.Width, viewport.Height, OffsetX, OffsetY, CInt(ZoomFactor))
        grap.DrawLine(Pens.Red, CSng(p1.x), CSng(p1.y), CSng(p2.x), CSng(p2.y))
        grap.DrawLine(Pens.Red, CSng(p2.x), CSng(p2.y), CSng(p3.x), CSng(p3.y))
        grap.DrawLine(Pens.Red, CSng(p3.x), CSng(p3.y), CSng(p4.x), CSng(p4.y))
        grap.DrawLine(Pens.Red, CSng(p4.x), CSng(p4.y), CSng(p1.x), CSng(p1.y))
    End Function
#End Region

#Region "Line Quad intersection"
    ''' <summary>
    ''' p1 and p2 are on the same side of line a-b when (b − a) × (p − a) points the same way for
    ''' both, so their dot product is positive. The small negative tolerance lets a point on the
    ''' line count as same side.
    ''' </summary>
    Public Function SameSide(ByVal p1x As Double, ByVal p1y As Double, ByVal p1z As Double, ByVal p2x As Double, _
         ByVal p2y As Double, ByVal p2z As Double, ByVal ax As Double, _
         ByVal ay As Double, ByVal az As Double, ByVal bx As Double, _
         ByVal by As Double, ByVal bz As Double) As Boolean

        Dim cpx1, cpy1, cpz1, cpx2, cpy2, cpz2 As Double
        Dim tolerance As Double
        tolerance = -0.0000000001
        cpx1 = 0.0 : cpy1 = 0.0 : cpz1 = 0.0 : cpx2 = 0.0 : cpy2 = 0.0 : cpz2 = 0.0

        Call Cross3(bx - ax, by - ay, bz - az, p1x - ax, p1y - ay, p1z - az, cpx1, cpy1, cpz1)
        Call Cross3(bx - ax, by - ay, bz - az, p2x - ax, p2y - ay, p2z - az, cpx2, cpy2, cpz2)

        If Dot3(cpx1, cpy1, cpz1, cpx2, cpy2, cpz2) > tolerance Then
            Return True
        End If
        Return False
    End Function

    Private Sub Cross3(ByVal ax As Double, ByVal ay As Double, ByVal az As Double, ByVal bx As Double, _
          ByVal by As Double, ByVal bz As Double, ByRef outx As Double, _
          ByRef outy As Double, ByRef outz As Double)

        outx = ay * bz - az * by
        outy = az * bx - ax * bz
        outz = ax * by - ay * bx
    End Sub

    Private Function Dot3(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, _
        ByVal y2 As Double, ByVal z2 As Double) As Double

        Return x1 * x2 + y1 * y2 + z1 * z2
    End Function

    ''' <summary>
    ''' Inside a triangle means on the same side of each edge as the opposite vertex, tested for
    ''' pt1-pt2-pt3 and pt1-pt3-pt4. Through SameSide's tolerance, border points count as inside,
    ''' unlike PointInSideTriangle.
    ''' </summary>
    Public Function rtPointInQuad(ByVal px As Double, ByVal py As Double, ByVal pz As Double) As Boolean
        If SameSide(px, py, pz, pt1.x, pt1.y, pt1.z, pt2.x, pt2.y, pt2.z, pt3.x, pt3.y, pt3.z) Then
            If SameSide(px, py, pz, pt2.x, pt2.y, pt2.z, pt1.x, pt1.y, pt1.z, pt3.x, pt3.y, pt3.z) Then
                If SameSide(px, py, pz, pt3.x, pt3.y, pt3.z, pt1.x, pt1.y, pt1.z, pt2.x, pt2.y, pt2.z) Then
                    Return True
                End If
            End If
        End If

        If SameSide(px, py, pz, pt1.x, pt1.y, pt1.z, pt3.x, pt3.y, pt3.z, pt4.x, pt4.y, pt4.z) Then
            If SameSide(px, py, pz, pt3.x, pt3.y, pt3.z, pt1.x, pt1.y, pt1.z, pt4.x, pt4.y, pt4.z) Then
                If SameSide(px, py, pz, pt4.x, pt4.y, pt4.z, pt1.x, pt1.y, pt1.z, pt3.x, pt3.y, pt3.z) Then
                    Return True
                End If
            End If
        End If

        Return False
    End Function
#End Region

End Class
#End Region

End Namespace
