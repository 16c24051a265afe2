' Computes 2D curve geometry as shared routines on raw Double coordinates: circles through three
' points, arc apexes from bulge values, line–circle and circle–circle intersections, arc radius
' rounding, spline meshing and ellipse sampling. The B-spline meshers walk the input points span
' by span, call BSPLINE for each span and append its samples to outputs grown with ReDim Preserve,
' then report how many points they filled. The radius routines fit or read a circle and get a
' target radius. ModifyCircleForGivenRadiusForCenter or ModifyCircleForGivenRadius then slides the
' center along the line to the chord midpoint, so both chord ends stay on the circle.
' vbaParabolicSpline must run before vbaSpline, which reads the slopes it returns, and many point
' arrays here are 1-based with index 0 left unwritten.
Imports System.Math

Partial Class xMathCurve

    ''' <summary>
    ''' Side codes used by GetCircularCurveDataFor2DLine for CenterSide and CurveSide; left means a
    ''' positive z component when the chord vector is crossed with the vector toward the point.
    ''' </summary>
    Public Const LINESIDE_LEFT As Integer = 0
    Public Const LINESIDE_RIGHT As Integer = 1

    ''' <summary>
    ''' Evaluates one span of a uniform cubic B-spline from four control points at divisions + 1
    ''' evenly spaced t values from 0 to 1. It stores t = 0 at index 1 and t = i / divisions at
    ''' index i + 1, so index 0 is never written. The span runs from (p1 + 4·p2 + p3) / 6 to (p2 +
    ''' 4·p3 + p4) / 6; with divisions = 4, indices 1 to 5 hold t = 0, 0.25, 0.5, 0.75 and 1. It
    ''' always returns True.
    ''' </summary>
    Private Shared Function BSPLINE(ByVal p1x As Double, ByVal p1Y As Double, ByVal p2x As Double, ByVal p2y As Double, ByVal p3x As Double, ByVal p3y As Double, ByVal p4x As Double, ByVal p4y As Double, _
                                  ByVal divisions As Integer, ByRef Outx() As Double, ByRef OutY() As Double) As Boolean

        ' Index 0 holds the t³ coefficient, 1 the t², 2 the t and 3 the constant term; index 4 is
        ' not used.
        Dim cx(4) As Double
        Dim cY(4) As Double
        Dim Ax As Double
        Dim Ay As Double
        Dim Bx As Double
        Dim By As Double
        Dim dx As Double
        Dim dy As Double
        ' t is Single, so each parameter i / divisions is rounded to single precision before the
        ' Double arithmetic.
        Dim t As Single

        Ax = p1x
        Ay = p1Y
        Bx = p2x
        By = p2y
        dx = p3x
        dy = p3y

        ' The four coefficients sum to (B + 4·d + p4) / 6, which is the span's end point at t = 1.
        cx(0) = (-Ax + 3 * Bx - 3 * dx + p4x) / 6.0
        cx(1) = (3 * Ax - 6 * Bx + 3 * dx) / 6.0
        cx(2) = (-3 * Ax + 3 * dx) / 6.0
        cx(3) = (Ax + 4 * Bx + dx) / 6.0

        cY(0) = (-Ay + 3 * By - 3 * dy + p4y) / 6.0
        cY(1) = (3 * Ay - 6 * By + 3 * dy) / 6.0
        cY(2) = (-3 * Ay + 3 * dy) / 6.0
        cY(3) = (Ay + 4 * By + dy) / 6.0

        ' ReDim replaces whatever arrays the caller passed in with new ones sized 0 to divisions +
        ' 1.
        ReDim Outx(divisions + 1), OutY(divisions + 1)

        Outx(1) = cx(3)
        OutY(1) = cY(3)

        For i As Integer = 1 To divisions
            t = i / divisions

            ' Horner form of cx(0)·t³ + cx(1)·t² + cx(2)·t + cx(3).
            Outx(i + 1) = cx(3) + t * (cx(2) + t * (cx(1) + t * cx(0)))
            OutY(i + 1) = cY(3) + t * (cY(2) + t * (cY(1) + t * cY(0)))

        Next i

        Return True

    End Function
    ''' <summary>
    ''' This procedure gets the 3rd pt i.e apex from bulge and end pts.
    ''' </summary>
    Public Shared Sub FindArc3rdPointFromBulgeAndEndPts(ByVal StartPtx As Double, ByVal StartPty As Double, ByVal EndPtx As Double, ByVal EndPty As Double, ByVal Bulge As Double, ByRef ThirdPtx As Double, ByRef ThirdPty As Double)
        ' Bulge is treated as the tangent of a quarter of the included angle, so BulgeAng is half
        ' the included angle. Radius is half the chord over its sine, and Len1 is the distance
        ' from the chord midpoint to the center. Example: start (0, 0), end (2, 0) and bulge 1
        ' give BulgeAng = π/2, Radius = 1, Len1 ≈ 0, center (1, 0) and third point (1, −1); a
        ' bulge of −1 gives (1, 1).
        Dim BulgeAng, BulgeLen, Len1, MidPtx, MidPty, SinCos, SinSin, CenX, CenY, Radius As Double

        BulgeAng = Atan(Bulge) * 2.0
        BulgeLen = Sqrt((StartPtx - EndPtx) ^ 2 + (StartPty - EndPty) ^ 2)

        ' A zero-length chord has no defined arc, so the start point is returned.
        If BulgeLen = 0.0 Then
            ThirdPtx = StartPtx
            ThirdPty = StartPty
            Exit Sub
        Else
            MidPtx = (StartPtx + EndPtx) / 2.0
            MidPty = (StartPty + EndPty) / 2.0
            ' (SinCos, SinSin) is the unit vector from start to end; the center is offset by Len1
            ' along one normal of it and the apex by Radius along the opposite normal.
            SinCos = -(StartPtx - EndPtx) / BulgeLen
            SinSin = -(StartPty - EndPty) / BulgeLen
            ' A zero bulge is a straight segment, so the chord midpoint is returned as the third
            ' point.
            If BulgeAng = 0.0 Then
                ThirdPtx = MidPtx
                ThirdPty = MidPty
            Else
                Radius = BulgeLen / 2.0 / Sin(Abs(BulgeAng))
                Len1 = Radius * Cos(Abs(BulgeAng))
                If Bulge < 0.0 Then
                    CenX = MidPtx + Len1 * SinSin
                    CenY = MidPty - Len1 * SinCos
                Else
                    CenX = MidPtx - Len1 * SinSin
                    CenY = MidPty + Len1 * SinCos
                End If

                If Bulge < 0.0 Then
                    ThirdPtx = CenX - Radius * SinSin
                    ThirdPty = CenY + Radius * SinCos
                Else
                    ThirdPtx = CenX + Radius * SinSin
                    ThirdPty = CenY - Radius * SinCos
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the circle through three points as the meeting point of the perpendicular bisectors of
    ''' ab and bc. Example: a (0, 0), b (2, 0), c (0, 2) give center (1, 1) and radius √2. Collinear
    ''' points make the bisectors parallel, and the method then returns center a with radius 0,
    ''' which ModifyCircleForGivenRadius tests for. The test is for an exact zero, so nearly
    ''' collinear points give a very large radius instead.
    ''' </summary>
    Public Shared Sub FindCircle(ByVal ax As Double, ByVal ay As Double, ByVal bx As Double, ByVal by As Double, ByVal cx As Double, ByVal cy As Double, ByRef ox As Double, ByRef oy As Double, ByRef radius As Double)
        Dim m1 As Double, m2 As Double, s1 As Double, t2 As Double, ab As Double, ca As Double
        Dim dx As Double, dy As Double

        'perpendicular bisector for ab
        m1 = (bx + ax) / 2
        s1 = (by + ay) / 2
        ' The bisector of ab passes through (m1, s1) with direction (t2, ab), the chord turned by
        ' 90 degrees; the bc bisector below is built the same way with direction (dx, ca).
        ab = bx - ax
        t2 = -(by - ay)


        'perpendicular bisector for bc...points a and b are used over
        'so that we just have to change the coordintes
        m2 = (cx + bx) / 2
        ' dy and dx first hold the midpoint y and the bisector direction x for bc, and are reused
        ' later for the offset from a when the radius is computed.
        dy = (cy + by) / 2
        ca = cx - bx
        dx = -(cy - by)

        'takee care of divide by zero
        If t2 * ca - ab * dx = 0.0 Then
            ox = ax
            oy = ay
            radius = 0
            Exit Sub
        End If

        'get center of the circle
        ox = (s1 * t2 * dx + m2 * t2 * ca - m1 * ab * dx - dy * t2 * dx) / (t2 * ca - ab * dx)
        ' The denominator for oy is the negated denominator for ox, so the zero test above covers
        ' both divisions.
        oy = (m1 * ab * ca + dy * ab * dx - s1 * t2 * ca - m2 * ab * ca) / (ab * dx - t2 * ca)

        'calculate the radius
        dx = (ox - ax)
        dy = (oy - ay)
        radius = Math.Sqrt(dx * dx + dy * dy)
    End Sub

    ''' <summary>
    ''' Intersects two circles: d is the center distance, a the distance from the first center to
    ''' the foot P3 of the common chord, and h half that chord. Example: centers (0, 0) and (8, 0),
    ''' both radius 5, give d = 8, a = 4, h = 3 and the points (4, 3) and (4, −3). It returns False
    ''' when the centers are within DimensionsLengthTol or the circles are apart or nested. Touching
    ''' circles give h = 0 and two equal points.
    ''' </summary>
    Public Shared Function FindCircleCircleIntersection(ByVal Cenx1 As Double, ByVal Ceny1 As Double, ByVal radius1 As Double, ByVal Cenx2 As Double, ByVal Ceny2 As Double, ByVal radius2 As Double, ByRef intx() As Double, ByRef inty() As Double, ByVal DimensionsLengthTol As Double) As Boolean
        Dim p0_x, p0_y, p1_x, p1_y, P2_x, P2_y, p3_x, p3_y As Double
        Dim d, a, h, rx, ry As Double


        p0_x = Cenx1
        p0_y = Ceny1
        radius1 = radius1
        p1_x = Cenx2
        p1_y = Ceny2
        radius2 = radius2
        P2_x = p1_x - p0_x
        P2_y = p1_y - p0_y

        ' Determine the distance between points.
        d = Hypot(P2_x, P2_y)

        ' See if the circles intersect.
        If d <= DimensionsLengthTol Then Return False ' No solutions, the circles coincide.
        If d > radius1 + radius2 Then Return False ' No solutions, the circles are too far apart.

        If (d < Math.Abs(radius1 - radius2)) Then Return False ' No solutions, one circle contains the other.

        ' Find a and h.
        a = (radius1 * radius1 -
            radius2 * radius2 + d * d) / (2 * d)
        ' P3 lies on the line of centers at distance a from the first center.
        p3_x = p0_x + P2_x * a / d
        p3_y = p0_y + P2_y * a / d
        ' Pythagoras in the right triangle formed by the first center, P3 and an intersection
        ' point.
        h = Math.Sqrt(radius1 * radius1 - a * a)

        ' Find P3.
        rx = -P2_y * (h / d)
        ' (rx, ry) is the center-to-center direction turned 90 degrees counterclockwise and scaled
        ' to length h, so the two results sit symmetrically about P3.
        ry = P2_x * (h / d)

        ' Get the points P3.
        Dim intx1, intx2, inty1, inty2 As Double
        intx1 = p3_x + rx
        intx2 = p3_x - rx
        inty1 = p3_y + ry
        inty2 = p3_y - ry
        ' These outputs are zero-based with exactly two entries, unlike the 1-based mesh outputs.
        ReDim intx(1), inty(1)
        intx(0) = intx1
        inty(0) = inty1
        intx(1) = intx2
        inty(1) = inty2
        Return True
    End Function
    ''' <summary>
    ''' Intersects the infinite line through (X1, Y1) and (X2, Y2) with a circle, so results may lie
    ''' beyond the segment ends. Coordinates are shifted so the center is the origin. C is the
    ''' segment length, B the cross product of the two shifted points and A the discriminant r²·C² −
    ''' B². Example: (−10, 0) to (10, 0) against center (0, 0) and radius 5 gives C = 20, B = 0, A =
    ''' 10000 and the points (5, 0) and (−5, 0).
    ''' </summary>
    Public Shared Function FindIntersectionOfLineAndCurve(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal CenX As Double, ByVal CenY As Double, ByVal Radius As Double, ByRef IntX() As Double, ByRef IntY() As Double, ByVal DimensionsLengthTol As Double) As Boolean
        Dim A, B, C, D, E, Sign As Double
        Dim X01 As Double, Y01 As Double, X02 As Double
        Dim Y02 As Double

        X01 = X1 - CenX
        X02 = X2 - CenX
        Y01 = Y1 - CenY
        Y02 = Y2 - CenY
        D = X02 - X01
        E = Y02 - Y01
        C = Sqrt(D ^ 2 + E ^ 2)
        ' Coincident end points give no direction, so no intersection is computed.
        If C < DimensionsLengthTol Then
            Return False
        End If
        B = (X01 * Y02) - (Y01 * X02)
        A = (Radius ^ 2) * (C ^ 2) - (B ^ 2)
        ' An exact zero discriminant is the tangent case: the arrays get two entries but only
        ' index 0 is set, and near-tangent lines fall into the two-point branch below.
        If A = 0 Then
            ReDim IntX(1), IntY(1)
            ' Sign is the sign of the y span, with zero counted as positive, which keeps the x and
            ' y terms paired so both results land on the line.
            If E < 0 Then
                Sign = -1
            Else
                Sign = 1
            End If
            IntX(0) = (B * E + Sign * D * Sqrt(A)) / (C ^ 2)
            IntY(0) = (-B * D + Abs(E) * Sqrt(A)) / (C ^ 2)
            IntX(0) = IntX(0) + CenX
            IntY(0) = IntY(0) + CenY

            Return True
        ElseIf A < 0 Then
            ' An upper bound of −1 leaves both arrays empty.
            ReDim IntX(-1), IntY(-1)
            Return False
        ElseIf A > 0 Then
            ReDim IntX(1), IntY(1)
            If E < 0 Then
                Sign = -1
            Else
                Sign = 1
            End If
            IntX(0) = (B * E + Sign * D * Sqrt(A)) / (C ^ 2)
            IntY(0) = (-B * D + Abs(E) * Sqrt(A)) / (C ^ 2)
            IntX(1) = (B * E - Sign * D * Sqrt(A)) / (C ^ 2)
            IntY(1) = (-B * D - Abs(E) * Sqrt(A)) / (C ^ 2)
            ' Results were computed about the origin and are shifted back by the center.
            IntX(0) = IntX(0) + CenX
            IntY(0) = IntY(0) + CenY
            IntX(1) = IntX(1) + CenX
            IntY(1) = IntY(1) + CenY
            Return True
        End If
    End Function

    ''' <summary>
    ''' Compares the turn direction of the two arc end points seen from the third arc point with
    ''' their turn direction seen from the test point, using the z sign of 2D cross products. It
    ''' returns False only when the two z values have opposite signs, which happens when the test
    ''' point lies on the other side of the chord line through the end points than the third point.
    ''' </summary>
    Public Shared Function FindPointInCircularArc(ByVal ox As Double, ByVal oy As Double, ByVal arcX1 As Double, ByVal arcY1 As Double, _
                                                  ByVal arcX2 As Double, ByVal arcY2 As Double, ByVal ArcX3 As Double, ByVal ArcY3 As Double, _
                                                  ByVal Ptx As Double, ByVal Pty As Double, ByRef dist1 As Double, ByRef dist2 As Double, ByVal tol As Double) As Boolean

        'convert points into vectors
        Dim v1 As New SharpDX.Vector3(arcX1 - ArcX3, arcY1 - ArcY3, 0)
        Dim v2 As New SharpDX.Vector3(arcX2 - ArcX3, arcY2 - ArcY3, 0)
        Dim vPoint1 As New SharpDX.Vector3(arcX1 - Ptx, arcY1 - Pty, 0)
        Dim vPoint2 As New SharpDX.Vector3(arcX2 - Ptx, arcY2 - Pty, 0)

        'crossproduct to find the perpendicular line
        Dim p1 As SharpDX.Vector3 = SharpDX.Vector3.Cross(v1, v2)
        Dim p2 As SharpDX.Vector3 = SharpDX.Vector3.Cross(vPoint1, vPoint2)

        ' Normalizing keeps only the sign that matters, since vectors in the XY plane have a cross
        ' product along z alone.
        p1 = SharpDX.Vector3.Normalize(p1)
        p2 = SharpDX.Vector3.Normalize(p2)

        If p1.Z * p2.Z < 0.0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' (x1, y1) is the center and (x2, y2) a point on the circle; on entry (x3, y3) only gives a
    ''' direction. Any angle above π is shifted by −2π, and the difference is wrapped into [−π, π]
    ''' so the shorter sweep is used. On return, (x3, y3) is moved onto the circle along its
    ''' direction and (x4, y4) is the circle point at half the sweep. Example: angles 350° and 20°
    ''' become −10° and 20°, dtheta is 30° and (x4, y4) lands at 5°. It always returns True.
    ''' </summary>
    Public Shared Function Get4thPointFromCircleCenterAndTwoPoints(x1 As Double, y1 As Double, x2 As Double, y2 As Double, ByRef x3 As Double, ByRef y3 As Double, ByRef x4 As Double, ByRef y4 As Double) As Boolean
        Dim dist As Double
        Dim theta1, theta2 As Double
        Dim dtheta As Double

        dist = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        theta1 = xMath.CalCulateAngle(x2 - x1, y2 - y1)
        theta2 = xMath.CalCulateAngle(x3 - x1, y3 - y1)

        If theta1 > Math.PI Then theta1 = -(2 * Math.PI - theta1)
        If theta2 > Math.PI Then theta2 = -(2 * Math.PI - theta2)

        dtheta = theta2 - theta1
        If Math.Abs(dtheta) > Math.PI Then
            If dtheta > 0 Then dtheta = -2 * Math.PI + dtheta Else dtheta = 2 * Math.PI + dtheta
        End If

        x4 = x1 + dist * Math.Cos(theta1 + dtheta / 2)
        y4 = y1 + dist * Math.Sin(theta1 + dtheta / 2)
        x3 = x1 + dist * Math.Cos(theta2)
        y3 = y1 + dist * Math.Sin(theta2)
        Return True

    End Function

    ''' <summary>
    ''' InputType 1 takes chord ends (x1, y1), (x2, y2) and a third arc point (x3, y3). It outputs
    ''' the center, Radius, and the sides of the center and the third point relative to the chord.
    ''' InputType 2 takes the chord ends, Radius, CenterSide and CurveSide, and outputs the center
    ''' and the circle point (x3, y3) reached from the center along the chord normal on the
    ''' CurveSide. Other InputType values return True and change nothing; any exception ends the
    ''' function with its default False.
    ''' </summary>
    Public Shared Function GetCircularCurveDataFor2DLine(ByVal InputType As Integer, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef x3 As Double, ByRef y3 As Double, _
                                                         ByRef xc As Double, ByRef yc As Double, ByRef Radius As Double, ByRef CenterSide As Integer, _
                                                         ByRef CurveSide As Integer, ByVal tol As Double) As Boolean

        Dim xMean As Double, yMean As Double
        Dim xMean2 As Double, yMean2 As Double
        Dim ChordLen As Double
        Dim CrossVec1(2), CrossVec2(2) As Double
        Dim CrossVec3(2), CrossVec4(2) As Double
        Dim v1(2) As Double, v2(2) As Double, v3(2) As Double, v4(2) As Double, v5(2) As Double, v6(2) As Double, v7(2) As Double
        Dim m1, m2, s1, s2, t1, t2 As Double
        Dim d As Double

        Try
            If InputType = 1 Then

                ' Each bisector is represented by its midpoint and a second point offset by 100
                ' times the chord vector from xMath.Vector turned 90 degrees; any nonzero scale
                ' gives the same meeting point.
                If xMath.Vector(v1, d, x1, y1, 0.0, x3, y3, 0.0) = False Then Return False
                xMean = (x1 + x3) / 2.0
                yMean = (y1 + y3) / 2.0
                CrossVec1(0) = -v1(1)
                CrossVec1(1) = v1(0)
                CrossVec1(2) = 0.0
                s1 = xMean + CrossVec1(0) * 100.0
                t1 = yMean + CrossVec1(1) * 100.0

                If xMath.Vector(v2, d, x2, y2, 0.0, x3, y3, 0.0) = False Then Return False
                xMean2 = (x2 + x3) / 2.0
                yMean2 = (y2 + y3) / 2.0
                CrossVec2(0) = -v2(1)
                CrossVec2(1) = v2(0)
                CrossVec2(2) = 0.0
                s2 = xMean2 + CrossVec2(0) * 100.0
                t2 = yMean2 + CrossVec2(1) * 100.0

                ' The center is then taken as xMean + m1·(s1 − xMean), treating m1 as the
                ' parameter along the first bisector where it meets the second.
                If xMath.FindLineIntersection2D(xMean, yMean, s1, t1, xMean2, yMean2, s2, t2, m1, m2) = False Then Return False

                xc = xMean + m1 * (s1 - xMean)
                yc = yMean + m1 * (t1 - yMean)
                Radius = Math.Sqrt((xc - x1) ^ 2 + (yc - y1) ^ 2)

                ' The z sign of the cross product of v5, built from the two chord ends, with v1,
                ' built from the first end and the third point, picks the curve side; positive
                ' means left.
                If xMath.Vector(v5, d, x1, y1, 0.0, x2, y2, 0) = False Then Return False
                If xMath.CrossProduct(v5, v1, v6, tol) = False Then Return False
                If v6(2) > 0.0 Then
                    CurveSide = xMathCurve.LINESIDE_LEFT
                Else
                    CurveSide = xMathCurve.LINESIDE_RIGHT
                End If

                If xMath.Vector(v7, d, x1, y1, 0.0, xc, yc, 0.0) = False Then Return False
                ' When xMath.CrossProduct returns False here, the center is reported on the left.
                If xMath.CrossProduct(v5, v7, v6, tol) = True Then
                    If v6(2) > 0.0 Then CenterSide = xMathCurve.LINESIDE_LEFT Else CenterSide = xMathCurve.LINESIDE_RIGHT
                Else
                    CenterSide = xMathCurve.LINESIDE_LEFT
                End If

            ElseIf InputType = 2 Then

                ' The center is placed at distance √(Radius² − (d/2)²) from the chord midpoint
                ' along the normal of v1 chosen by CenterSide; Radius must be at least d/2, or the
                ' square root is NaN.
                If xMath.Vector(v1, d, x1, y1, 0.0, x2, y2, 0.0) = False Then Return False
                xMean = (x1 + x2) / 2.0
                yMean = (y1 + y2) / 2.0

                If CenterSide = xMathCurve.LINESIDE_LEFT Then
                    CrossVec3(0) = -v1(1)
                    CrossVec3(1) = v1(0)
                    CrossVec3(2) = 0.0
                ElseIf CenterSide = xMathCurve.LINESIDE_RIGHT Then
                    CrossVec3(0) = v1(1)
                    CrossVec3(1) = -v1(0)
                    CrossVec3(2) = 0.0
                End If

                ' Example, if xMath.Vector yields d = 2 and v1 = (1, 0) for the chord (0, 0)–(2,
                ' 0) with Radius √2: ChordLen = 1, a left center is (1, 1), and a right CurveSide
                ' gives (x3, y3) = (1, 1 − √2).
                ChordLen = Math.Sqrt(Radius ^ 2 - (d / 2.0) ^ 2)
                xc = xMean + CrossVec3(0) * ChordLen
                yc = yMean + CrossVec3(1) * ChordLen

                If CurveSide = xMathCurve.LINESIDE_LEFT Then
                    CrossVec4(0) = -v1(1)
                    CrossVec4(1) = v1(0)
                    CrossVec4(2) = 0.0
                ElseIf CurveSide = xMathCurve.LINESIDE_RIGHT Then
                    CrossVec4(0) = v1(1)
                    CrossVec4(1) = -v1(0)
                    CrossVec4(2) = 0.0
                End If

                x3 = xc + CrossVec4(0) * Radius
                y3 = yc + CrossVec4(1) * Radius
            End If

            Return True

        Catch ex As System.Exception
            'do nothing
        End Try


    End Function

    ''' <summary>
    ''' Euclidean length of (x, y); FindCircleCircleIntersection uses it for the center distance.
    ''' </summary>
    Public Shared Function Hypot(ByRef x As Double, ByRef y As Double) As Double
        Return Math.Sqrt(x ^ 2 + y ^ 2)
    End Function

    Public Shared Function InterpolateSplineSegment(ByVal X As Single, ByVal Indx As Integer, ByVal inPts() As PointF) As PointF

    End Function

    ''' <summary>
    ''' Keeps the chord (x1, y1)–(x2, y2) fixed and moves the center along the line to the chord
    ''' midpoint so the radius becomes newRadius. RadVertex and RadNew are the old and new
    ''' center-to-midpoint distances from Pythagoras; shrinking moves the center toward the
    ''' midpoint, and growing moves it away. Example: chord (−3, 0)–(3, 0), center (0, 8) and
    ''' newRadius 5 give RadVertex 8, RadNew 4 and the new center (0, 4). It returns False when half
    ''' the chord is not shorter than newRadius, or the center sits on the first point or on the
    ''' midpoint.
    ''' </summary>
    Public Shared Function ModifyCircleForGivenRadiusForCenter(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef CenX As Double, ByRef CenY As Double, ByVal newRadius As Double) As Boolean
        Dim linLen As Double
        Dim radius As Double
        Dim meanX, meanY As Double
        Dim linMeanLen As Double
        Dim RadVertex, RadNew As Double
        Dim deltaRad As Double
        Dim shiftx, shifty As Double
        linLen = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2) / 2.0
        If linLen >= newRadius Then Return False

        radius = Math.Sqrt((CenX - x1) ^ 2 + (CenY - y1) ^ 2)
        If radius = 0 Then Return False
        deltaRad = Math.Abs(radius - newRadius)
        ' An unchanged radius leaves the center as it is.
        If deltaRad = 0.0 Then
            ModifyCircleForGivenRadiusForCenter = True
            Exit Function
        End If
        meanX = (x1 + x2) / 2
        meanY = (y1 + y2) / 2
        linMeanLen = Math.Sqrt((CenX - meanX) ^ 2 + (CenY - meanY) ^ 2)
        If linMeanLen = 0 Then Return False
        RadVertex = Math.Sqrt(radius ^ 2 - linLen ^ 2)
        RadNew = Math.Sqrt(newRadius ^ 2 - linLen ^ 2)
        deltaRad = Math.Abs(RadVertex - RadNew)
        'set clockwise
        If radius > newRadius Then

            shiftx = CenX + (meanX - CenX) / linMeanLen * deltaRad
            shifty = CenY + (meanY - CenY) / linMeanLen * deltaRad
        Else                         'set anti-clockwise

            shiftx = CenX - (meanX - CenX) / linMeanLen * deltaRad
            shifty = CenY - (meanY - CenY) / linMeanLen * deltaRad
        End If
        CenX = shiftx
        CenY = shifty

        ModifyCircleForGivenRadiusForCenter = True
    End Function

    ''' <summary>
    ''' Snaps the radius measured to (x1, y1) with xGlobal.ModifyCoordinate and LeastCount,
    ''' recenters with ModifyCircleForGivenRadiusForCenter, then adjusts (x2, y2). When its x or y
    ''' offset from the new center is below LengthFactor, or within LengthFactor of 1, that
    ''' coordinate is set equal to the center's. The other offset is then scaled by radius over the
    ''' new center-to-first-point distance. The result is the recentering flag, and exceptions give
    ''' False.
    ''' </summary>
    Public Shared Function ModifyCircleRadius2(ByRef CenX As Double, ByRef CenY As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByVal LengthFactor As Double, ByVal LeastCount As Double) As Boolean
        Dim bValid As Boolean
        Dim lengthX As Double, lengthY As Double, LengthOld As Double
        Dim radius As Double
        Try


            radius = Math.Sqrt((CenX - x1) ^ 2 + (CenY - y1) ^ 2)

            radius = xGlobal.ModifyCoordinate(LeastCount, radius)
            bValid = ModifyCircleForGivenRadiusForCenter(x1, y1, x2, y2, CenX, CenY, radius)

            lengthX = Math.Abs(CenX - x2)
            lengthY = Math.Abs(CenY - y2)

            If Math.Abs(1.0 - lengthX) < 1.0 * LengthFactor Or Math.Abs(lengthX) < 1.0 * LengthFactor Then
                LengthOld = Math.Sqrt((CenX - x1) ^ 2 + (y1 - CenY) ^ 2)
                x2 = CenX
                y2 = CenY + (y2 - CenY) / LengthOld * radius
            ElseIf Math.Abs(1.0 - lengthY) < 1.0 * LengthFactor Or Math.Abs(lengthY) < 1.0 * LengthFactor Then
                LengthOld = Math.Sqrt((CenX - x1) ^ 2 + (y1 - CenY) ^ 2)
                x2 = CenX + (x2 - CenX) / LengthOld * radius
                y2 = CenY

            End If

            ModifyCircleRadius2 = bValid

        Catch ex As System.Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Uses the MeshBezierPointsGDI result when that call returns True. Otherwise InX(1) to
    ''' InX(InTotalPoints − 2) are copied into OutX(0) onward, with OutTotalPoints = InTotalPoints −
    ''' 2; two or fewer input points return False.
    ''' </summary>
    Public Shared Function MeshBezierPoints(ByVal InTotalPoints As Integer, ByVal InX() As Double, ByVal InY() As Double, ByVal InMinLength As Double, ByRef OutTotalPoints As Integer, ByRef OutX() As Double, ByRef OutY() As Double, ByVal DimensionsLengthTol As Double) As Boolean

        If MeshBezierPointsGDI(InTotalPoints, InX, InY, InMinLength, OutTotalPoints, OutX, OutY, DimensionsLengthTol) = True Then Return True

        OutTotalPoints = InTotalPoints - 2
        If OutTotalPoints > 0 Then
            ReDim OutX(OutTotalPoints), OutY(OutTotalPoints)
            For i As Integer = 0 To OutTotalPoints - 1
                OutX(i) = InX(i + 1)
                OutY(i) = InY(i + 1)
            Next i
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Meshes the input points into B-spline samples, first trying MeshBSplinePointsGDI and keeping
    ''' its result when it returns True. Otherwise negative counts return zero points, up to two
    ''' points are passed through as copies, and three or more are split into spans whose BSPLINE
    ''' samples are joined from OutX(1) on. Each span's division count is the reference leg length
    ''' over InMinLength, rounded to nearest (halves to even, as VB converts Double to Integer). One
    ''' more is then added unless IDIV1·LenMax equals InMinLength within 1e-12; a 10-unit leg and
    ''' InMinLength 3 give 3, then 4.
    ''' </summary>
    Public Shared Function MeshBSplinePoints2(ByVal InTotalPoints As Integer, ByVal InX() As Double, ByVal InY() As Double, ByVal InMinLength As Double, ByRef OutTotalPoints As Integer, ByRef OutX() As Double, ByRef OutY() As Double, ByVal LengthTol As Double) As Boolean

        Dim iDiv As Integer, TotalPts As Integer, REDIV As Integer, ICH As Integer, IDIV1 As Integer
        Dim Len1 As Double, Len2 As Double, LenMax As Double
        Dim BpX(), BpY() As Double
        Dim i As Integer
        Dim X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double, TEST As Double

        If MeshBSplinePointsGDI(InTotalPoints, InX, InY, InMinLength, OutTotalPoints, OutX, OutY, LengthTol) = True Then Return True

        If InTotalPoints < 0 Then
            OutTotalPoints = 0
            Return True
        End If
        Select Case InTotalPoints
            Case 0, 1, 2
                OutTotalPoints = InTotalPoints
                ' Clone gives the caller separate arrays, unlike MeshBSplinePoints, whose outputs
                ' share the input arrays in this case.
                OutX = InX.Clone
                OutY = InY.Clone
            Case 3
                ' With three points, LenMax takes the shorter of the two legs.
                Len1 = Math.Sqrt((InX(1) - InX(2)) ^ 2 + (InY(1) - InY(2)) ^ 2)
                Len2 = Math.Sqrt((InX(2) - InX(3)) ^ 2 + (InY(2) - InY(3)) ^ 2)
                If Len1 < Len2 Then
                    LenMax = Len1
                Else
                    LenMax = Len2
                End If

                IDIV1 = LenMax / InMinLength
                If Math.Abs(IDIV1 * LenMax - InMinLength) > 1.0E-12 Then IDIV1 = IDIV1 + 1
                TotalPts = 0
                ' The first span uses the points reversed with point 1 repeated, and its samples
                ' BpX(IDIV1 − 1) down to BpX(2) fill OutX(1) to OutX(IDIV1 − 2); with IDIV1 = 4
                ' that copies t = 0.5 and then t = 0.25.
                BSPLINE(InX(3), InY(3), InX(2), InY(2), InX(1), InY(1), InX(1), InY(1), IDIV1, BpX, BpY)
                ReDim Preserve OutX(IDIV1 - 2), OutY(IDIV1 - 2)
                REDIV = 0
                For ICH = IDIV1 - 1 To 2 Step -1
                    REDIV = REDIV + 1
                    OutX(REDIV) = BpX(ICH)
                    OutY(REDIV) = BpY(ICH)
                Next
                TotalPts = IDIV1 - 2

                ' The second span runs forward with point 3 repeated and appends BpX(1) to
                ' BpX(IDIV1 − 1), covering t = 0 up to (IDIV1 − 2) / IDIV1.
                BSPLINE(InX(1), InY(1), InX(2), InY(2), InX(3), InY(3), InX(3), InY(3), IDIV1, BpX, BpY)
                ReDim Preserve OutX(TotalPts + IDIV1 - 1), OutY(TotalPts + IDIV1 - 1)
                For iDiv = 1 To IDIV1 - 1
                    OutX(TotalPts + iDiv) = BpX(iDiv)
                    OutY(TotalPts + iDiv) = BpY(iDiv)
                Next
                TotalPts = TotalPts + IDIV1 - 1
                ' The reported count is one less than the number of samples the two spans wrote.
                OutTotalPoints = TotalPts - 1
                Return True
            Case Else
                TotalPts = 0
                ' Each iteration meshes one span, and iDiv selects its four control points. The
                ' first span matches the three-point case, the last uses points n − 2, n − 3 and n
                ' − 1 with n − 1 repeated, and the others use iDiv − 1 to iDiv + 2.
                For iDiv = 1 To InTotalPoints - 1
                    Select Case iDiv
                        Case 1
                            X1 = InX(3)
                            Y1 = InY(3)
                            X2 = InX(2)
                            Y2 = InY(2)
                            X3 = InX(1)
                            Y3 = InY(1)
                            X4 = InX(1)
                            Y4 = InY(1)
                        Case InTotalPoints - 1
                            X1 = InX(iDiv - 1)
                            Y1 = InY(iDiv - 1)
                            X2 = InX(iDiv - 2)
                            Y2 = InY(iDiv - 2)
                            X3 = InX(iDiv)
                            Y3 = InY(iDiv)
                            X4 = InX(iDiv)
                            Y4 = InY(iDiv)
                        Case InTotalPoints - 2
                            If InTotalPoints - 1 > 2 Then
                                X1 = InX(iDiv - 1)
                                Y1 = InY(iDiv - 1)
                                X2 = InX(iDiv)
                                Y2 = InY(iDiv)
                                X3 = InX(iDiv + 1)
                                Y3 = InY(iDiv + 1)
                                X4 = InX(iDiv + 2)
                                Y4 = InY(iDiv + 2)
                            Else
                                X1 = InX(iDiv - 2)
                                Y1 = InY(iDiv - 2)
                                X2 = InX(iDiv - 2)
                                Y2 = InY(iDiv - 2)
                                X3 = InX(iDiv - 1)
                                Y3 = InY(iDiv - 1)
                                X4 = InX(iDiv)
                                Y4 = InY(iDiv)
                            End If
                        Case Else
                            X1 = InX(iDiv - 1)
                            Y1 = InY(iDiv - 1)
                            X2 = InX(iDiv)
                            Y2 = InY(iDiv)
                            X3 = InX(iDiv + 1)
                            Y3 = InY(iDiv + 1)
                            ' Near the end of the array, the fourth control point falls back to
                            ' the third so the index stays within InX.
                            If UBound(InX) < iDiv + 2 Then
                                X4 = InX(iDiv + 1)
                                Y4 = InY(iDiv + 1)
                            Else
                                X4 = InX(iDiv + 2)
                                Y4 = InY(iDiv + 2)
                            End If
                    End Select
                    Len1 = Math.Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
                    Len2 = Math.Sqrt((X2 - X3) ^ 2 + (Y2 - Y3) ^ 2)
                    TEST = Math.Sqrt((X3 - X4) ^ 2 + (Y3 - Y4) ^ 2)

                    ' Here the division count uses the longest of the three legs.
                    LenMax = Math.Max(Len1, Len2)
                    LenMax = Math.Max(LenMax, TEST)
                    IDIV1 = LenMax / InMinLength
                    If Math.Abs(IDIV1 * LenMax - InMinLength) > 1.0E-12 Then IDIV1 = IDIV1 + 1
                    BSPLINE(X1, Y1, X2, Y2, X3, Y3, X4, Y4, IDIV1, BpX, BpY)
                    ' The first span is copied in reverse as in the three-point case; later spans
                    ' append BpX(1) to BpX(IDIV1 − 1), that is t = 0 to (IDIV1 − 2) / IDIV1.
                    If iDiv = 1 Then
                        ReDim Preserve OutX(IDIV1 - 2), OutY(IDIV1 - 2)
                        REDIV = 0
                        For ICH = IDIV1 - 1 To 2 Step -1
                            REDIV = REDIV + 1
                            OutX(REDIV) = BpX(ICH)
                            OutY(REDIV) = BpY(ICH)
                        Next
                        TotalPts = IDIV1 - 2
                    ElseIf iDiv = InTotalPoints - 1 Then
                        ReDim Preserve OutX(TotalPts + IDIV1 - 1), OutY(TotalPts + IDIV1 - 1)
                        For i = 1 To IDIV1 - 1
                            OutX(TotalPts + i) = BpX(i)
                            OutY(TotalPts + i) = BpY(i)
                        Next
                        TotalPts = TotalPts + IDIV1 - 1
                    Else
                        ReDim Preserve OutX(TotalPts + IDIV1 - 1), OutY(TotalPts + IDIV1 - 1)
                        For i = 1 To IDIV1 - 1
                            OutX(TotalPts + i) = BpX(i)
                            OutY(TotalPts + i) = BpY(i)
                        Next
                        TotalPts = TotalPts + IDIV1 - 1

                    End If

                Next
                OutTotalPoints = TotalPts
        End Select
        Return True

    End Function

    ''' <summary>
    ''' Follows the same steps as MeshBSplinePoints2, with DimensionsLengthTol as the tolerance
    ''' passed to MeshBSplinePointsGDI.
    ''' </summary>
    Public Shared Function MeshBSplinePoints(ByVal InTotalPoints As Integer, ByVal InX() As Double, ByVal InY() As Double, ByVal InMinLength As Double, ByRef OutTotalPoints As Integer, ByRef OutX() As Double, ByRef OutY() As Double, ByVal DimensionsLengthTol As Double) As Boolean
        Dim iDiv As Integer, TotalPts As Integer, REDIV As Integer, ICH As Integer, IDIV1 As Integer
        Dim Len1 As Double, Len2 As Double, LenMax As Double
        Dim BpX(), BpY() As Double
        Dim i As Integer
        Dim X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, X3 As Double, Y3 As Double, X4 As Double, Y4 As Double, TEST As Double

        If MeshBSplinePointsGDI(InTotalPoints, InX, InY, InMinLength, OutTotalPoints, OutX, OutY, DimensionsLengthTol) = True Then Return True

        If InTotalPoints < 0 Then
            OutTotalPoints = 0
            Return True
        End If
        Select Case InTotalPoints
            Case 0, 1, 2
                OutTotalPoints = InTotalPoints
                ' For up to two points the outputs refer to the same arrays as the inputs, so
                ' later changes to one show in the other.
                OutX = InX
                OutY = InY
            Case 3
                Len1 = Math.Sqrt((InX(1) - InX(2)) ^ 2 + (InY(1) - InY(2)) ^ 2)
                Len2 = Math.Sqrt((InX(2) - InX(3)) ^ 2 + (InY(2) - InY(3)) ^ 2)
                If Len1 < Len2 Then
                    LenMax = Len1
                Else
                    LenMax = Len2
                End If

                IDIV1 = LenMax / InMinLength
                If Math.Abs(IDIV1 * LenMax - InMinLength) > 1.0E-12 Then IDIV1 = IDIV1 + 1
                TotalPts = 0
                BSPLINE(InX(3), InY(3), InX(2), InY(2), InX(1), InY(1), InX(1), InY(1), IDIV1, BpX, BpY)
                ReDim Preserve OutX(IDIV1 - 2), OutY(IDIV1 - 2)
                REDIV = 0
                For ICH = IDIV1 - 1 To 2 Step -1
                    REDIV = REDIV + 1
                    OutX(REDIV) = BpX(ICH)
                    OutY(REDIV) = BpY(ICH)
                Next
                TotalPts = IDIV1 - 2

                BSPLINE(InX(1), InY(1), InX(2), InY(2), InX(3), InY(3), InX(3), InY(3), IDIV1, BpX, BpY)
                ReDim Preserve OutX(TotalPts + IDIV1 - 1), OutY(TotalPts + IDIV1 - 1)
                For iDiv = 1 To IDIV1 - 1
                    OutX(TotalPts + iDiv) = BpX(iDiv)
                    OutY(TotalPts + iDiv) = BpY(iDiv)
                Next
                TotalPts = TotalPts + IDIV1 - 1
                OutTotalPoints = TotalPts - 1
                Return True
            Case Else
                TotalPts = 0
                For iDiv = 1 To InTotalPoints - 1
                    Select Case iDiv
                        Case 1
                            X1 = InX(3)
                            Y1 = InY(3)
                            X2 = InX(2)
                            Y2 = InY(2)
                            X3 = InX(1)
                            Y3 = InY(1)
                            X4 = InX(1)
                            Y4 = InY(1)
                        Case InTotalPoints - 1
                            X1 = InX(iDiv - 1)
                            Y1 = InY(iDiv - 1)
                            X2 = InX(iDiv - 2)
                            Y2 = InY(iDiv - 2)
                            X3 = InX(iDiv)
                            Y3 = InY(iDiv)
                            X4 = InX(iDiv)
                            Y4 = InY(iDiv)
                        Case InTotalPoints - 2
                            If InTotalPoints - 1 > 2 Then
                                X1 = InX(iDiv - 1)
                                Y1 = InY(iDiv - 1)
                                X2 = InX(iDiv)
                                Y2 = InY(iDiv)
                                X3 = InX(iDiv + 1)
                                Y3 = InY(iDiv + 1)
                                X4 = InX(iDiv + 2)
                                Y4 = InY(iDiv + 2)
                            Else
                                X1 = InX(iDiv - 2)
                                Y1 = InY(iDiv - 2)
                                X2 = InX(iDiv - 2)
                                Y2 = InY(iDiv - 2)
                                X3 = InX(iDiv - 1)
                                Y3 = InY(iDiv - 1)
                                X4 = InX(iDiv)
                                Y4 = InY(iDiv)
                            End If
                        Case Else
                            X1 = InX(iDiv - 1)
                            Y1 = InY(iDiv - 1)
                            X2 = InX(iDiv)
                            Y2 = InY(iDiv)
                            X3 = InX(iDiv + 1)
                            Y3 = InY(iDiv + 1)
                            If UBound(InX) < iDiv + 2 Then
                                X4 = InX(iDiv + 1)
                                Y4 = InY(iDiv + 1)
                            Else
                                X4 = InX(iDiv + 2)
                                Y4 = InY(iDiv + 2)
                            End If
                    End Select
                    Len1 = Math.Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
                    Len2 = Math.Sqrt((X2 - X3) ^ 2 + (Y2 - Y3) ^ 2)
                    TEST = Math.Sqrt((X3 - X4) ^ 2 + (Y3 - Y4) ^ 2)

                    LenMax = Math.Max(Len1, Len2)
                    LenMax = Math.Max(LenMax, TEST)
                    IDIV1 = LenMax / InMinLength
                    If Math.Abs(IDIV1 * LenMax - InMinLength) > 1.0E-12 Then IDIV1 = IDIV1 + 1
                    BSPLINE(X1, Y1, X2, Y2, X3, Y3, X4, Y4, IDIV1, BpX, BpY)
                    If iDiv = 1 Then
                        ReDim Preserve OutX(IDIV1 - 2), OutY(IDIV1 - 2)
                        REDIV = 0
                        For ICH = IDIV1 - 1 To 2 Step -1
                            REDIV = REDIV + 1
                            OutX(REDIV) = BpX(ICH)
                            OutY(REDIV) = BpY(ICH)
                        Next
                        TotalPts = IDIV1 - 2
                    ElseIf iDiv = InTotalPoints - 1 Then
                        ReDim Preserve OutX(TotalPts + IDIV1 - 1), OutY(TotalPts + IDIV1 - 1)
                        For i = 1 To IDIV1 - 1
                            OutX(TotalPts + i) = BpX(i)
                            OutY(TotalPts + i) = BpY(i)
                        Next
                        TotalPts = TotalPts + IDIV1 - 1
                    Else
                        ReDim Preserve OutX(TotalPts + IDIV1 - 1), OutY(TotalPts + IDIV1 - 1)
                        For i = 1 To IDIV1 - 1
                            OutX(TotalPts + i) = BpX(i)
                            OutY(TotalPts + i) = BpY(i)
                        Next
                        TotalPts = TotalPts + IDIV1 - 1

                    End If

                Next
                OutTotalPoints = TotalPts
        End Select
        Return True

    End Function

    ''' <summary>
    ''' Fits a y = f(x) spline through InX(1) to InX(InTotalPoints) using vbaParabolicSpline slopes.
    ''' It samples the spline with vbaSpline at 20 evenly spaced x values from InX(1) to
    ''' InX(InTotalPoints) and keeps the 18 interior ones in OutX(1) to OutX(18), so OutTotalPoints
    ''' ends at 18. Example: x running from 0 to 19 gives sample x values 1, 2, …, 18. The x values
    ''' must ascend for the search in vbaSpline.
    ''' </summary>
    Public Shared Function MeshBSplinePointsMain(ByVal InTotalPoints As Integer, ByVal InX() As Double, ByVal InY() As Double, ByVal InMinLength As Double, ByRef OutTotalPoints As Integer, ByRef OutX() As Double, ByRef OutY() As Double) As Boolean
        Dim i As Integer
        Dim SplineX(), SplineY(), Derivation() As Double
        Dim COUNT As Integer
        ' Copying into arrays whose upper bound is InTotalPoints makes UBound equal the point
        ' count that both spline routines read.
        ReDim SplineX(InTotalPoints), SplineY(InTotalPoints)

        For i = 1 To InTotalPoints
            SplineX(i) = InX(i)
            SplineY(i) = InY(i)
        Next i
        Derivation = vbaParabolicSpline(SplineX, SplineY)

        If UBound(Derivation) = InTotalPoints Then
            OutTotalPoints = 20
            ReDim OutX(OutTotalPoints - 2), OutY(OutTotalPoints - 2)
            COUNT = 0
            For i = 2 To OutTotalPoints - 1
                COUNT = COUNT + 1
                OutX(COUNT) = InX(1) + (InX(InTotalPoints) - InX(1)) / (OutTotalPoints - 1) * (i - 1)
                OutY(COUNT) = vbaSpline(OutX(COUNT), SplineX, SplineY, Derivation)
            Next i
            OutTotalPoints = OutTotalPoints - 2
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Treats (x1, y1) and (x2, y2) as arc ends and (x3, y3) as a point on the arc and fits the
    ''' circle with FindCircle. It then moves the center as ModifyCircleForGivenRadiusForCenter does
    ''' and moves (x3, y3) radially. Example: (−3, 0), (3, 0), (0, 9) fit center (0, 4) and radius
    ''' 5; newRadius √10 gives RadVertex 4, RadNew 1, center (0, 1) and (x3, y3) = (0, 1 + √10).
    ''' Collinear points give radius 0 and False.
    ''' </summary>
    Public Shared Function ModifyCircleForGivenRadius(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double,
                                                      ByVal y2 As Double, ByRef x3 As Double, ByRef y3 As Double,
                                                                            ByVal newRadius As Double) As Boolean
        Dim linLen As Double
        Dim radius As Double
        Dim cenX, cenY As Double
        Dim meanX, meanY As Double
        Dim linMeanLen As Double
        Dim RadVertex, RadNew As Double
        Dim deltaRad As Double
        Dim shiftx, shifty As Double
        linLen = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2) / 2.0
        If linLen >= newRadius Then Return False
        FindCircle(x1, y1, x2, y2, x3, y3, cenX, cenY, radius)
        If radius = 0 Then Return False
        deltaRad = Math.Abs(radius - newRadius)
        If deltaRad = 0.0 Then
            ModifyCircleForGivenRadius = True
            Exit Function
        End If
        meanX = (x1 + x2) / 2
        meanY = (y1 + y2) / 2
        linMeanLen = Math.Sqrt((cenX - meanX) ^ 2 + (cenY - meanY) ^ 2)
        If linMeanLen = 0 Then Return False
        RadVertex = Math.Sqrt(radius ^ 2 - linLen ^ 2)
        RadNew = Math.Sqrt(newRadius ^ 2 - linLen ^ 2)
        deltaRad = Math.Abs(RadVertex - RadNew)
        'set clockwise
        If radius > newRadius Then

            shiftx = cenX + (meanX - cenX) / linMeanLen * deltaRad
            shifty = cenY + (meanY - cenY) / linMeanLen * deltaRad
        Else                         'set anti-clockwise

            shiftx = cenX - (meanX - cenX) / linMeanLen * deltaRad
            shifty = cenY - (meanY - cenY) / linMeanLen * deltaRad
        End If
        ' linMeanLen is reused as the old center-to-(x3, y3) distance, so (x3, y3) keeps its
        ' direction from the old center and is placed at newRadius from the new one.
        linMeanLen = Math.Sqrt((cenX - x3) ^ 2 + (cenY - y3) ^ 2)
        x3 = shiftx + (x3 - cenX) / linMeanLen * newRadius
        y3 = shifty + (y3 - cenY) / linMeanLen * newRadius
        ModifyCircleForGivenRadius = True
    End Function

    ''' <summary>
    ''' Fits the circle through the three points, snaps its radius with xGlobal.ModifyCoordinate and
    ''' LeastCount, and hands the snapped radius to ModifyCircleForGivenRadius, which moves only
    ''' (x3, y3); any exception returns False.
    ''' </summary>
    Public Shared Function ModifyCircleRadius(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef x3 As Double,
                                          ByRef y3 As Double, ByVal LeastCount As Double) As Boolean
        Dim bValid As Boolean
        Dim cenX, cenY, radius As Double
        bValid = False
        FindCircle(x1, y1, x2, y2, x3, y3, cenX, cenY, radius)
        Try
            Dim radF As Double
            radF = xGlobal.ModifyCoordinate(LeastCount, radius)
            bValid = ModifyCircleForGivenRadius(x1, y1, x2, y2, x3, y3, radF)

            ModifyCircleRadius = bValid
        Catch ex As System.Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Applies the same second-point snapping as the other ModifyCircleRadius2, with the tolerance
    ''' taken from cUnits.Factor.Length for the database length unit. The radius passed on is the
    ''' current center-to-(x1, y1) distance, so the recentering call only checks the chord and
    ''' radius and leaves the center where it is.
    ''' </summary>
    Public Shared Function ModifyCircleRadius2(ByVal ipw As Integer, ByRef CenX As Double, ByRef CenY As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double) As Boolean
        Dim bValid As Boolean
        Dim lengthX As Double, lengthY As Double, LengthOld As Double
        Dim radius As Double
        Try


            radius = Math.Sqrt((CenX - x1) ^ 2 + (CenY - y1) ^ 2)
            bValid = ModifyCircleForGivenRadiusForCenter(x1, y1, x2, y2, CenX, CenY, radius)

            lengthX = Math.Abs(CenX - x2)
            lengthY = Math.Abs(CenY - y2)

            If Math.Abs(1.0 - lengthX) < 1.0 * cUnits.Factor.Length(xApplication.ObjectModel.DatabaseUnits.Length) Or Math.Abs(lengthX) < 1.0 * cUnits.Factor.Length(xApplication.ObjectModel.DatabaseUnits.Length) Then
                LengthOld = Math.Sqrt((CenX - x1) ^ 2 + (y1 - CenY) ^ 2)
                x2 = CenX
                y2 = CenY + (y2 - CenY) / LengthOld * radius
            ElseIf Math.Abs(1.0 - lengthY) < 1.0 * cUnits.Factor.Length(xApplication.ObjectModel.DatabaseUnits.Length) Or Math.Abs(lengthY) < 1.0 * cUnits.Factor.Length(xApplication.ObjectModel.DatabaseUnits.Length) Then
                LengthOld = Math.Sqrt((CenX - x1) ^ 2 + (y1 - CenY) ^ 2)
                x2 = CenX + (x2 - CenX) / LengthOld * radius
                y2 = CenY

            End If

            ModifyCircleRadius2 = bValid

        Catch ex As System.Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Linear interpolation: Fraction 0 gives Pt1, 1 gives Pt2 and 0.5 the midpoint.
    ''' </summary>
    Private Shared Function PointBetween(ByVal Pt1 As PointF, ByVal Pt2 As PointF, ByVal Fraction As Single) As PointF
        Dim ptBetween As PointF
        ptBetween.X = Pt1.X + (Pt2.X - Pt1.X) * Fraction
        ptBetween.Y = Pt1.Y + (Pt2.Y - Pt1.Y) * Fraction
        Return ptBetween
    End Function

    ''' <summary>
    ''' Evaluates a Bézier curve of any degree by repeated linear interpolation (de Casteljau),
    ''' reusing ptControl in place, and needs at least two control points. Example: Fraction 0.5 on
    ''' (0, 0), (0, 2), (2, 2), (2, 0) gives (0, 1), (1, 2), (2, 1), then (0.5, 1.5), (1.5, 1.5),
    ''' then (1, 1.5).
    ''' </summary>
    Private Shared Function PointOfFraction(ByVal Fraction As Single, ByVal ptBeziers() As PointF) As PointF
        Dim i As Integer, j As Integer
        Dim ptControl(0 To ptBeziers.Length - 2) As PointF

        'Calculate points on lines between control points
        For i = 0 To ptBeziers.Length - 2
            ptControl(i) = PointBetween(ptBeziers(i), ptBeziers(i + 1), Fraction)
        Next i

        'Calculate points on lines between those points and so on until
        'the final point on the bezier curve is found
        For j = ptControl.Length - 2 To 0 Step -1
            For i = 0 To j
                ptControl(i) = PointBetween(ptControl(i), ptControl(i + 1), Fraction)
            Next i
        Next j

        'Returns the point on the Nth bezier line segment corresponding to the
        'Fraction of the N+1 line segments traversed.
        PointOfFraction = ptControl(0)
    End Function

    ''' <summary>
    ''' Returns a slope for each 1-based point. Each interior slope is the derivative at the middle
    ''' point of the parabola through that point and its neighbours, and the end slopes are that
    ''' parabola's derivative at the outer points. Example: x = 1, 2, 3 and y = 1, 4, 9 give slopes
    ''' 2, 4 and 6, exact for y = x². At least three points are needed, and neighbouring x values
    ''' must differ.
    ''' </summary>
    Public Shared Function vbaParabolicSpline(ByVal xrange() As Double, ByVal yrange() As Double) As Double()
        Dim Indx, max As Integer
        Dim dx1, dy1, dx2, dy2 As Double
        Dim xs(), ys(), ZS() As Double
        Dim i As Integer
        'get the maximum number of points specified
        max = UBound(xrange)
        ReDim xs(max), ys(max), ZS(max)
        For i = 1 To max
            xs(i) = xrange(i)
            ys(i) = yrange(i)
        Next i
        'get the distance between the first two points
        'and the first two ys
        dx2 = xs(2) - xs(1)
        dy2 = ys(2) - ys(1)
        For Indx = 2 To max - 1
            'save to previous x difference (dx1) and y difference (dy1)
            dx1 = dx2
            dy1 = dy2
            'get the new distance(dx2) and new y difference (dy2)
            dx2 = xs(Indx + 1) - xs(Indx)
            dy2 = ys(Indx + 1) - ys(Indx)
            If Indx = 2 Then
                ' The first slope is set once, as soon as the first two intervals are known.
                ZS(1) = ((2 * dx1 + dx2) * dy1 / dx1 - (dx1 * dy2 / dx2)) / (dx2 + dx1)
            End If
            ZS(Indx) = (dx1 * dy2 / dx2 + dx2 * dy1 / dx1) / (dx2 + dx1)
        Next Indx
        ' dx1, dy1, dx2 and dy2 still hold the last two intervals from the loop.
        ZS(max) = ((2 * dx2 + dx1) * dy2 / dx2 - ((dx2 * dy1 / dx1))) / (dx2 + dx1)
        vbaParabolicSpline = ZS
    End Function

    ''' <summary>
    ''' Evaluates the cubic Hermite curve through the 1-based points with the slopes from
    ''' vbaParabolicSpline, binary-searching for the interval that holds a, so xrange must ascend.
    ''' Beyond either end it extends linearly along the end slope. An upper bound below 1 returns 0,
    ''' and an upper bound of 1 returns yrange(1). Example with the y = x² data, slopes 2, 4, 6 and
    ''' a = 2.5: Indx 2, ihigh 3, h = 0.5, s = 1, p = 5, result 6.25.
    ''' </summary>
    Public Shared Function vbaSpline(ByVal a As Double, ByVal xrange() As Double, ByVal yrange() As Double, ByVal zrange() As Double) As Double
        Dim Indx, kIndx, ihigh As Integer
        Dim h, s, p As Double
        Dim max As Integer
        Dim xs(), ys(), ZS() As Double
        Dim i As Integer
        vbaSpline = 0
        'get the maximum number of points specified
        max = UBound(xrange)
        If max < 1 Then
            Exit Function
        ElseIf max = 1 Then
            vbaSpline = yrange(1)
        Else
            ReDim xs(max), ys(max), ZS(max)
            For i = 1 To max
                xs(i) = xrange(i)
                ys(i) = yrange(i)
                ZS(i) = zrange(i)
            Next i
            'find the two x values that surround the given value xa
            'and assign index values klow and khigh
            If a <= xs(1) Then
                vbaSpline = ys(1) + ZS(1) * (a - xs(1))
            ElseIf a >= xs(max) Then
                vbaSpline = ys(max) + ZS(max) * (a - xs(max))
            Else
                Indx = 1
                ihigh = max

                Do Until ihigh - Indx <= 1
                    ' Storing the Double average in an Integer rounds it; since ihigh − Indx is at
                    ' least 2 here, the result stays strictly between the two, so the loop ends.
                    kIndx = (Indx + ihigh) / 2
                    If a <= xs(kIndx) Then
                        ihigh = kIndx
                    Else
                        Indx = kIndx
                    End If
                Loop
                'calculates the (h)orinzontal and (v)ertical distance
                'between the x indexes in the xs() array
                h = a - xs(Indx)
                s = xs(ihigh) - xs(Indx)
                'calculate the slope between the two points found
                p = (ys(ihigh) - ys(Indx)) / s
                'calculate the interpolated value y
                vbaSpline = ys(Indx) + h * (ZS(Indx) + h * (3 * p - ZS(ihigh) - 2 * ZS(Indx) - h * (2 * p - ZS(ihigh) - ZS(Indx)) / s) / s)
            End If
        End If
    End Function

    ''' <summary>
    ''' Samples an axis-aligned ellipse with semi-axes inWidth / 2 and inHeight / 2 about (0, 0). x
    ''' steps from +a to −a in 2·H + 1 points across the upper half, then the inner 2·H − 1 points
    ''' are mirrored below in reverse order, giving 4·H points from index 1 on. The requested count
    ''' is made odd, H = (count − 1) / 2 is held at 4 or more, and the final count is written back.
    ''' Example: a request of 10 becomes 11, H = 5, and 20 points result.
    ''' </summary>
    Public Shared Function FindEllipsePoints(ByVal inWidth As Double, ByVal inHeight As Double, ByVal inCenX As Double, ByVal inCenY As Double, ByRef inOutNumberPoints As Integer, ByRef outPx() As Double, ByRef outPy() As Double) As Boolean

        Dim x1, y1 As Double
        Dim i, j, CalcNumberPoints, HalfNumberPoints As Integer

        x1 = inWidth / 2.0
        y1 = inHeight / 2.0

        If x1 = 0 And y1 = 0 Then
            inOutNumberPoints = 0
            ReDim outPx(0), outPy(0)
            Return False
        End If
        ' The test is true when inOutNumberPoints is even.
        If (inOutNumberPoints + 1) / 2.0 <> Int((inOutNumberPoints + 1) / 2.0) Then
            inOutNumberPoints = inOutNumberPoints + 1
        End If
        HalfNumberPoints = (inOutNumberPoints - 1) / 2.0

        If HalfNumberPoints < 4 Then HalfNumberPoints = 4
        ' (2·H + 1)·2 − 2 equals 4·H, the upper pass plus the mirrored lower pass.
        inOutNumberPoints = (2 * HalfNumberPoints + 1) * 2 - 2
        ReDim outPx(inOutNumberPoints), outPy(inOutNumberPoints)
        j = 0
        For i = 1 To 2 * HalfNumberPoints + 1
            j = j + 1
            outPx(j) = x1 - x1 * (i - 1) / HalfNumberPoints
            outPy(j) = FindYForEllipse(x1, y1, outPx(j))
        Next i

        CalcNumberPoints = j
        ' CalcNumberPoints walks back from 2·H to 2, so the two axis end points are not repeated.
        For i = 1 To 2 * HalfNumberPoints - 1
            j = j + 1
            CalcNumberPoints = CalcNumberPoints - 1

            outPx(j) = outPx(CalcNumberPoints)
            outPy(j) = -outPy(CalcNumberPoints)

        Next i


        Return True
    End Function

    ''' <summary>
    ''' Gives the upper-half y = inB·√(1 − x²/inA²) and returns 0 when |InX| ≥ inA, so the end
    ''' points, and any rounding past inA, give 0 rather than NaN.
    ''' </summary>
    Private Shared Function FindYForEllipse(ByVal inA As Double, ByVal inB As Double, ByVal InX As Double) As Double
        Dim outY As Double
        If InX ^ 2 / inA ^ 2 < 1.0 Then
            outY = Math.Sqrt((1 - (InX ^ 2 / inA ^ 2)) * inB ^ 2)
        Else
            Return 0.0
        End If
        Return outY
    End Function

End Class
