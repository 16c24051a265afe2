' Sweeps a circle along a chain of 3D nodes to build a closed tube as a triangle mesh with
' per-vertex normals. Nodes are collected in strDXRebar through Initialize and AddPoint.
' CreateTrianguleMesh then uses FindTMatrix to build a frame at the first and last node, and
' places those two rings with CreatePointAroundCenter. Each interior ring is made by pushing the
' previous ring's points along the incoming segment onto the cut plane that FindTMatrix2 gives for
' that bend, using Intersect3D_RayPlane. Because each interior ring comes from the one before it,
' rings are produced strictly in node order. CalCulateAngleDX is a separate 2D helper.
Option Explicit On

Imports System
Imports System.Drawing
Imports SharpDX

Namespace Common
Module modStrRebar
    ''' <summary>
    ''' Number of points in every ring; ring k occupies output indices 12 * (k - 1) + 1 to 12 * k.
    ''' </summary>
    Public Const PointsPerRing As Integer = 12

    ''' <summary>
    ''' Gives the direction of (xDiff, yDiff) as an angle from 0 up to but not including 2π. The
    ''' zero checks set the axis directions; otherwise Atan gives the reference angle and the sign
    ''' tests pick the quadrant. Example: (-1, 1) gives Atan = -π/4, so π - π/4 = 3π/4. For (0, 0)
    ''' the second check overrides the first and the result is 0.
    ''' </summary>
    Public Function CalCulateAngleDX(ByRef xDiff As Double, ByRef yDiff As Double) As Double
        Dim Angle As Double

        If xDiff = 0 Then
            If yDiff >= 0 Then
                Angle = System.Math.PI / 2
            Else
                Angle = System.Math.PI * 3 / 2
            End If
        End If
        If yDiff = 0 Then
            If xDiff >= 0 Then
                Angle = 0
            Else
                Angle = System.Math.PI
            End If
        End If
        If Not (xDiff = 0) And Not (yDiff = 0) Then
            Angle = System.Math.Atan(yDiff / xDiff)
            If xDiff > 0 And yDiff > 0 Then
                Angle = System.Math.Abs(Angle)
            End If
            If xDiff < 0 And yDiff > 0 Then
                Angle = System.Math.PI - System.Math.Abs(Angle)
            End If
            If xDiff < 0 And yDiff < 0 Then
                Angle = System.Math.PI + System.Math.Abs(Angle)
            End If
            If xDiff > 0 And yDiff < 0 Then
                Angle = 2 * System.Math.PI - System.Math.Abs(Angle)
            End If
        End If

        CalCulateAngleDX = Angle
    End Function

    ''' <summary>
    ''' Drops Point perpendicularly onto the plane using Factor = -n·(Point - PlanePoint) / (n·n),
    ''' so PlaneNormal need not be unit length but must not be zero. Example: normal (0,0,2), plane
    ''' point at the origin and point (1,1,3) give Factor -6 / 4 = -1.5 and the result (1,1,0).
    ''' </summary>
    Private Function FindPointAtIntersectionOfPlane(ByVal PlaneNormal As Vector3, ByVal PlanePoint As Vector3, ByVal Point As Vector3) As Vector3
        Dim Result As New Vector3(CSng(0), CSng(0), CSng(0))
        Dim Diff As New Vector3(CSng(0), CSng(0), CSng(0))

        Diff.X = Point.X - PlanePoint.X
        Diff.Y = Point.Y - PlanePoint.Y
        Diff.Z = Point.Z - PlanePoint.Z

        Dim Factor, Denom As Double
        Dim Numer As Double = -Vector3.Dot(PlaneNormal, Diff)
        Denom = Vector3.Dot(PlaneNormal, PlaneNormal)
        Factor = Numer / Denom

        Result.X = Point.X + Factor * PlaneNormal.X
        Result.Y = Point.Y + Factor * PlaneNormal.Y
        Result.Z = Point.Z + Factor * PlaneNormal.Z

        FindPointAtIntersectionOfPlane = Result
    End Function

    ''' <summary>
    ''' One tube: its nodes sit in the 1-based arrays x, y and z with index 0 as padding, numPnts
    ''' counts them, radius is the tube radius, and clr is a value the shown code only stores.
    ''' </summary>
    Public Structure strDXRebar
        Dim numPnts As Integer
        Dim radius As Double
        Dim x() As Double
        Dim y() As Double
        Dim z() As Double
        Dim clr As Integer

        Sub Initialize(ByVal Radius1 As Double, ByVal inclr As Integer)
            numPnts = 0
            ReDim x(0)
            ReDim y(0)
            ReDim z(0)
            radius = Radius1
            clr = inclr
        End Sub

        ''' <summary>
        ''' Grows all three arrays by one slot per call, so the node count and the highest filled
        ''' index stay equal. Always returns True.
        ''' </summary>
        Function AddPoint(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double) As Boolean
            numPnts = numPnts + 1
            ReDim Preserve x(numPnts)
            ReDim Preserve y(numPnts)
            ReDim Preserve z(numPnts)
            x(numPnts) = x1
            y(numPnts) = y1
            z(numPnts) = z1
            AddPoint = True
        End Function

        ''' <summary>
        ''' Returns 1 / sin(θ / 2), where θ is the angle between the normalised directions of
        ''' segments 1→2 and 2→3. Example: a right-angle bend gives dot 0, θ = π/2 and a result of
        ''' about 1.414. A straight run gives θ = 0, and the function then returns 0.
        ''' </summary>
        Private Function getRadiusMultiplier(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double) As Double
            Dim Theta As Double = 1
            Dim rval As Double
            Dim VEC1 As New Vector3(CSng(x2 - x1), CSng(y2 - y1), CSng(z2 - z1))
            Dim VEC2 As New Vector3(CSng(x3 - x2), CSng(y3 - y2), CSng(z3 - z2))
            Dim ABSval As Double

            ABSval = VEC1.Length()
            VEC1.X = VEC1.X / ABSval
            VEC1.Y = VEC1.Y / ABSval
            VEC1.Z = VEC1.Z / ABSval

            ABSval = VEC2.Length()
            VEC2.X = VEC2.X / ABSval
            VEC2.Y = VEC2.Y / ABSval
            VEC2.Z = VEC2.Z / ABSval

            rval = Vector3.Dot(VEC1, VEC2)
            Theta = System.Math.Acos(rval) / 2

            If Theta <> 0 Then
                Theta = 1 / System.Math.Sin(Theta)
                Theta = System.Math.Abs(Theta)
            End If

            getRadiusMultiplier = Theta

        End Function

        ''' <summary>
        ''' Builds a closed tube: one ring of PointsPerRing points per node, quads between consecutive rings
        ''' split into two triangles, and a fan cap at each end. Needs at least two nodes, because
        ''' the first ring reads node 2. All output arrays are 1-based.
        ''' </summary>
        Public Function CreateTrianguleMesh(ByRef NumberPoints As Integer, ByRef outX() As Double, ByRef outy() As Double, ByRef outZ() As Double, ByRef nx() As Double, ByRef ny() As Double, ByRef nz() As Double, ByRef NumberTriangles As Integer, ByRef Connectivity(,) As Integer) As Boolean
            ' One ring per node plus two cap centres: NumberPoints - 1 holds the first node and
            ' NumberPoints holds the last. Example: 3 nodes give 3 * 12 + 2 = 38 points.
            NumberPoints = numPnts * PointsPerRing + 2
            ReDim outX(NumberPoints)
            ReDim outy(NumberPoints)
            ReDim outZ(NumberPoints)
            ReDim nx(NumberPoints)
            ReDim ny(NumberPoints)
            ReDim nz(NumberPoints)

            ' Two side triangles per ring point per segment, plus 12 triangles for each end cap.
            ' The fixed 24 equals the two caps only while PointsPerRing is 12. Example: 3 nodes
            ' give 48 + 24 = 72.
            NumberTriangles = (numPnts - 1) * PointsPerRing * 2 + 24
            ReDim Connectivity(NumberTriangles, 3)

            Dim i As Integer
            Dim j As Integer
            Dim flag As Boolean
            Dim B As Double
            Dim T(,) As Double
            Dim Arrayx() As Double
            Dim Arrayy() As Double
            Dim Arrayz() As Double
            Dim tempd As Double
            Dim TempX As Double
            Dim TempY As Double
            Dim Tempz As Double
            Dim plane, planePoint, fp As Vector3
            Dim loc As Integer
            Dim ray0, ray1 As Vector3
            Dim Dist, Nvx, Nvy, Nvz As Double

            Dim Vec1 As New Vector3(CSng(0), CSng(0), CSng(0))

            ' Keeps in Vec1 the unit normal of the first three consecutive nodes that are not
            ' collinear. It is the reference direction passed to every frame builder. With fewer
            ' than three nodes, or a straight chain, Vec1 stays zero and the builders use their
            ' axis-based fallbacks.
            flag = False
            For i = 1 To numPnts - 2
                Dim vec3, vec4 As Vector3

                vec3 = New Vector3(CSng(x(i) - x(i + 1)), CSng(y(i) - y(i + 1)), CSng(z(i) - z(i + 1)))
                vec4 = New Vector3(CSng(x(i + 2) - x(i + 1)), CSng(y(i + 2) - y(i + 1)), CSng(z(i + 2) - z(i + 1)))
                Vec1 = Vector3.Cross(vec3, vec4)
                If Vec1.Length() > 0 Then
                    Vec1.Normalize()
                    flag = True

                End If
                If flag Then
                    Exit For
                End If
            Next

            ' From here the counter tracks only side triangles; cap triangles go to fixed rows
            ' after them and are counted at the end.
            NumberTriangles = 0
            For i = 1 To numPnts
                ReDim Arrayx(0)
                ReDim Arrayy(0)
                ReDim Arrayz(0)

                ' Interior node: the cut plane passes through the node, with its normal taken from
                ' the third column of T. Each point of the previous ring, written in the last
                ' pass, is cast along the unit direction of the incoming segment by a ray one
                ' segment long. Hits beyond the ray's end are still accepted.
                If i > 1 And i < numPnts Then
                    T = FindTMatrix2(x(i - 1), y(i - 1), z(i - 1), x(i), y(i), z(i), x(i + 1), y(i + 1), z(i + 1), Vec1)
                    plane = New Vector3(CSng(T(1, 3)), CSng(T(2, 3)), CSng(T(3, 3)))
                    planePoint = New Vector3(CSng(x(i)), CSng(y(i)), CSng(z(i)))
                    ' A repeated node makes tempd zero. The direction then keeps its earlier value
                    ' and the ray has no length, so every point falls back to ray1, which equals
                    ' ray0, and the ring is copied unchanged.
                    tempd = System.Math.Sqrt((x(i) - x(i - 1)) ^ 2 + (y(i) - y(i - 1)) ^ 2 + (z(i) - z(i - 1)) ^ 2)
                    If tempd > 0 Then
                        TempX = (x(i) - x(i - 1)) / tempd
                        TempY = (y(i) - y(i - 1)) / tempd
                        Tempz = (z(i) - z(i - 1)) / tempd
                    End If
                    ReDim Arrayx(PointsPerRing)
                    ReDim Arrayy(PointsPerRing)
                    ReDim Arrayz(PointsPerRing)
                    For j = 1 To PointsPerRing
                        loc = PointsPerRing * (i - 2) + j
                        ray0 = New Vector3(CSng(outX(loc)), CSng(outy(loc)), CSng(outZ(loc)))
                        ray1 = New Vector3(CSng(outX(loc) + TempX * tempd), CSng(outy(loc) + TempY * tempd), CSng(outZ(loc) + Tempz * tempd))
                        fp = New Vector3(CSng(0), CSng(0), CSng(0))
                        If Intersect3D_RayPlane(ray0, ray1, plane, planePoint, fp) = 1 Then
                            Arrayx(j) = fp.X
                            Arrayy(j) = fp.Y
                            Arrayz(j) = fp.Z
                        Else
                            ' No hit (the ray is parallel or the plane lies behind the point) and
                            ' the in-plane result 2 both use ray1, the previous point moved by the
                            ' whole segment.
                            Arrayx(j) = ray1.X
                            Arrayy(j) = ray1.Y
                            Arrayz(j) = ray1.Z
                        End If
                    Next
                ElseIf i = 1 Then
                    ' The first ring is built fresh, perpendicular to the first segment, which is
                    ' why node 2 must exist; B = 1 leaves the radius unscaled.
                    B = 1
                    T = FindTMatrix(x(i), y(i), z(i), x(i + 1), y(i + 1), z(i + 1), Vec1)
                    CreatePointAroundCenter(x(i), y(i), z(i), T, radius * B, PointsPerRing, Arrayx, Arrayy, Arrayz)
                ElseIf i = numPnts Then
                    ' The last ring is also built fresh from the last segment's frame rather than
                    ' swept from the previous ring.
                    B = 1
                    T = FindTMatrix(x(i - 1), y(i - 1), z(i - 1), x(i), y(i), z(i), Vec1)
                    CreatePointAroundCenter(x(i), y(i), z(i), T, radius * B, PointsPerRing, Arrayx, Arrayy, Arrayz)
                End If

                ' The normal of each ring point is the unit vector from its node. Example: a point
                ' at node + (0, 2, 0) gets (0, 1, 0). A zero radius leaves these normals at zero,
                ' and the two cap centres never get a normal.
                For j = 1 To PointsPerRing
                    outX(PointsPerRing * (i - 1) + j) = Arrayx(j)
                    outy(PointsPerRing * (i - 1) + j) = Arrayy(j)
                    outZ(PointsPerRing * (i - 1) + j) = Arrayz(j)
                    Dist = System.Math.Sqrt((Arrayx(j) - x(i)) ^ 2 + (Arrayy(j) - y(i)) ^ 2 + (Arrayz(j) - z(i)) ^ 2)
                    If Dist > 0 Then
                        Nvx = (Arrayx(j) - x(i)) / Dist
                        Nvy = (Arrayy(j) - y(i)) / Dist
                        Nvz = (Arrayz(j) - z(i)) / Dist
                        nx(PointsPerRing * (i - 1) + j) = Nvx
                        ny(PointsPerRing * (i - 1) + j) = Nvy
                        nz(PointsPerRing * (i - 1) + j) = Nvz
                    End If
                Next

                ' The last ring has no next ring, so after the loop the counter is (numPnts - 1) *
                ' 24.
                If i <> numPnts Then
                    For j = 1 To PointsPerRing
                        NumberTriangles = NumberTriangles + 1
                        ' Columns are filled 3, 2, 1, and j = PointsPerRing wraps back to the first point of
                        ' the ring. Example: for node 1 and j = 12, the triangles are (24, 1, 12)
                        ' and (1, 13, 24), listed as columns 1, 2, 3.
                        Connectivity(NumberTriangles, 3) = j + (i - 1) * PointsPerRing
                        Connectivity(NumberTriangles, 2) = j + 1 + (i - 1) * PointsPerRing
                        If j + 1 > PointsPerRing Then
                            Connectivity(NumberTriangles, 2) = 1 + (i - 1) * PointsPerRing
                        End If
                        Connectivity(NumberTriangles, 1) = j + i * PointsPerRing

                        NumberTriangles = NumberTriangles + 1
                        Connectivity(NumberTriangles, 3) = j + i * PointsPerRing
                        Connectivity(NumberTriangles, 2) = j + 1 + i * PointsPerRing
                        If j + 1 > PointsPerRing Then
                            Connectivity(NumberTriangles, 2) = 1 + i * PointsPerRing
                        End If
                        Connectivity(NumberTriangles, 1) = j + 1 + (i - 1) * PointsPerRing
                        If j + 1 > PointsPerRing Then
                            Connectivity(NumberTriangles, 1) = 1 + (i - 1) * PointsPerRing
                        End If
                    Next
                End If

                ' Start cap rows follow the side triangles at (numPnts - 1) * 24 + 1 to + 12. Each
                ' row has the centre in column 3 and ring points j and j + 1 (wrapping) in columns
                ' 2 and 1. Example with 3 nodes: row 60 is (1, 12, 37).
                If i = 1 Then
                    outX(NumberPoints - 1) = x(i)
                    outy(NumberPoints - 1) = y(i)
                    outZ(NumberPoints - 1) = z(i)
                    For j = 1 To PointsPerRing
                        Connectivity((numPnts - 1) * PointsPerRing * 2 + j, 3) = NumberPoints - 1
                        Connectivity((numPnts - 1) * PointsPerRing * 2 + j, 2) = j + (i - 1) * PointsPerRing
                        If j <> PointsPerRing Then
                            Connectivity((numPnts - 1) * PointsPerRing * 2 + j, 1) = j + 1 + (i - 1) * PointsPerRing
                        Else
                            Connectivity((numPnts - 1) * PointsPerRing * 2 + j, 1) = 1 + (i - 1) * PointsPerRing
                        End If
                    Next
                End If

                ' End cap rows come next with the centre in column 1, so their vertex order runs
                ' opposite to the start cap's. Example with 3 nodes: row 72 is (38, 36, 25).
                If i = numPnts Then
                    outX(NumberPoints) = x(i)
                    outy(NumberPoints) = y(i)
                    outZ(NumberPoints) = z(i)
                    For j = 1 To PointsPerRing
                        Connectivity((numPnts - 1) * PointsPerRing * 2 + PointsPerRing + j, 1) = NumberPoints
                        Connectivity((numPnts - 1) * PointsPerRing * 2 + PointsPerRing + j, 2) = j + (i - 1) * PointsPerRing
                        If j <> PointsPerRing Then
                            Connectivity((numPnts - 1) * PointsPerRing * 2 + PointsPerRing + j, 3) = j + 1 + (i - 1) * PointsPerRing
                        Else
                            Connectivity((numPnts - 1) * PointsPerRing * 2 + PointsPerRing + j, 3) = 1 + (i - 1) * PointsPerRing
                        End If
                    Next
                End If
            Next

            ' Adds the 24 cap rows written at fixed positions, so the count matches the rows
            ' filled.
            NumberTriangles = NumberTriangles + 24
            CreateTrianguleMesh = True

        End Function

        ''' <summary>
        ''' Places the points evenly on a circle around the centre. Local points lie in the frame's
        ''' XY plane starting from angle 0, and each is mapped through the first two columns of T;
        ''' column 3 adds nothing because lz is 0. Example: with 12 points the step is 30°, point 1
        ''' is centre + radius × column 1 and point 4 is centre + radius × column 2.
        ''' </summary>
        Private Function CreatePointAroundCenter(ByVal Cenx As Double, ByVal cenY As Double, ByVal cenz As Double, ByVal T(,) As Double, ByVal radius As Double, ByVal NumberPoints As Integer, ByRef outx() As Double, ByRef outy() As Double, ByRef outz() As Double) As Boolean
            ReDim outx(NumberPoints)
            ReDim outy(NumberPoints)
            ReDim outz(NumberPoints)
            Dim Angle As Double
            Dim i As Integer
            Dim lx(NumberPoints) As Double
            Dim ly(NumberPoints) As Double
            Dim lz(NumberPoints) As Double

            Angle = 2 * System.Math.PI / NumberPoints
            For i = 1 To NumberPoints
                lx(i) = radius * System.Math.Cos(Angle * (i - 1))
                ly(i) = radius * System.Math.Sin(Angle * (i - 1))
                lz(i) = 0
            Next

            For i = 1 To NumberPoints
                outx(i) = Cenx + lx(i) * T(1, 1) + ly(i) * T(1, 2) + lz(i) * T(1, 3)
                outy(i) = cenY + lx(i) * T(2, 1) + ly(i) * T(2, 2) + lz(i) * T(2, 3)
                outz(i) = cenz + lx(i) * T(3, 1) + ly(i) * T(3, 2) + lz(i) * T(3, 3)
            Next

            CreatePointAroundCenter = True
        End Function

        ''' <summary>
        ''' Builds a right-handed frame in a 1-based 3x3 array. Its third column is the unit
        ''' direction from point 1 to point 2, and its first two columns span the ring plane. A
        ''' zero-length segment, or a reference parallel to it, yields the identity.
        ''' </summary>
        Private Function FindTMatrix(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal Inplane As Vector3) As Double(,)
            Dim T(3, 3) As Double
            Dim i As Integer
            Dim j As Integer

            For i = 1 To 3
                For j = 1 To 3
                    T(i, j) = 0
                Next
            Next

            Dim Len1, Len2 As Double
            Dim Axis As New Vector3(CSng(x2 - x1), CSng(y2 - y1), CSng(z2 - z1))
            Len1 = Axis.Length()
            If Len1 = 0 Then
                T(1, 1) = 1
                T(2, 2) = 1
                T(3, 3) = 1
                Return T
            End If

            Dim RefVec As Vector3
            ' When exactly one coordinate is unchanged, that axis is already perpendicular to the
            ' segment. Otherwise the bend normal is used, or Z if the bend normal is zero. A
            ' segment along Z with no bend therefore gets a zero cross product and the identity,
            ' whose third column is parallel to the segment anyway.
            If x1 = x2 And Not (y1 = y2) And Not (z1 = z2) Then
                RefVec = New Vector3(CSng(1), CSng(0), CSng(0))
            ElseIf y1 = y2 And Not (x1 = x2) And Not (z1 = z2) Then
                RefVec = New Vector3(CSng(0), CSng(1), CSng(0))
            ElseIf z1 = z2 And Not (x1 = x2) And Not (y1 = y2) Then
                RefVec = New Vector3(CSng(0), CSng(0), CSng(1))
            ElseIf Inplane.Length() > 0 Then
                RefVec = Inplane
            Else
                RefVec = New Vector3(CSng(0), CSng(0), CSng(1))
            End If

            Dim Perp As Vector3 = Vector3.Cross(Axis, RefVec)
            Len2 = Perp.Length()
            If Len2 = 0 Then
                T(1, 1) = 1
                T(2, 2) = 1
                T(3, 3) = 1
                Return T
            End If
            Perp.X = Perp.X / Len2
            Perp.Y = Perp.Y / Len2
            Perp.Z = Perp.Z / Len2

            ' Example: segment (0,0,0) to (0,0,2) with bend normal (1,0,0) gives X = (0,1,0), Y =
            ' Z × X = (-1,0,0) and Z = (0,0,1).
            Dim XAxis, YAxis As Vector3
            Dim ZAxis As New Vector3(CSng(Axis.X / Len1), CSng(Axis.Y / Len1), CSng(Axis.Z / Len1))
            XAxis = New Vector3(Perp.X, Perp.Y, Perp.Z)
            YAxis = Vector3.Cross(ZAxis, XAxis)
            Len1 = YAxis.Length()
            YAxis.X = YAxis.X / Len1
            YAxis.Y = YAxis.Y / Len1
            YAxis.Z = YAxis.Z / Len1

            T(1, 1) = XAxis.X
            T(1, 2) = YAxis.X
            T(1, 3) = ZAxis.X
            T(2, 1) = XAxis.Y
            T(2, 2) = YAxis.Y
            T(2, 3) = ZAxis.Y
            T(3, 1) = XAxis.Z
            T(3, 2) = YAxis.Z
            T(3, 3) = ZAxis.Z

            Return T
        End Function

        ''' <summary>
        ''' Builds the frame at the middle of three nodes. Column 1 is the unit bisector, column 3
        ''' is Bisector × reference and serves as the cut-plane normal, and column 2 completes the
        ''' frame. Column 3 is not normalised; the ray-plane t is a ratio in which its length
        ''' cancels.
        ''' </summary>
        Private Function FindTMatrix2(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double, ByVal inplane As Vector3) As Double(,)
            Dim T(3, 3) As Double
            Dim i As Integer
            Dim j As Integer

            For i = 1 To 3
                For j = 1 To 3
                    T(i, j) = 0
                Next
            Next

            Dim Len As Double
            Dim Len1 As Double = System.Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)
            Dim Len2 As Double = System.Math.Sqrt((x2 - x3) ^ 2 + (y2 - y3) ^ 2 + (z2 - z3) ^ 2)
            ' Moves both neighbours to unit distance so the bisector does not lean toward the
            ' longer segment; this is skipped if either segment has zero length.
            If Len1 > 0 And Len2 > 0 Then
                x1 = x2 - (x2 - x1) / Len1
                y1 = y2 - (y2 - y1) / Len1
                z1 = z2 - (z2 - z1) / Len1
                x3 = x2 - (x2 - x3) / Len2
                y3 = y2 - (y2 - y3) / Len2
                z3 = z2 - (z2 - z3) / Len2
            End If

            Dim LenNormal As Double
            ' The bisector points into the inside of the bend. A straight run makes it zero, so
            ' the incoming direction is used instead.
            Dim Bisector As New Vector3(CSng((x1 + x3) / 2 - x2), CSng((y1 + y3) / 2 - y2), CSng((z1 + z3) / 2 - z2))
            Len = Bisector.Length()
            If Len = 0 Then
                Bisector = New Vector3(CSng(x2 - x1), CSng(y2 - y1), CSng(z2 - z1))
                Bisector = Vector3.Normalize(Bisector)
            Else
                Bisector.X = Bisector.X / Len
                Bisector.Y = Bisector.Y / Len
                Bisector.Z = Bisector.Z / Len
            End If

            Dim RefVec As Vector3
            ' Nodes that share one coordinate bend in a plane whose normal is that axis. Example:
            ' (0,0,0), (1,0,0) and (1,1,0) share z, giving bisector (-0.707, 0.707, 0) and column
            ' 3 (0.707, 0.707, 0), halfway between the incoming and outgoing directions.
            If x1 = x2 And x2 = x3 Then
                RefVec = New Vector3(CSng(1), CSng(0), CSng(0))
            ElseIf y1 = y2 And y2 = y3 Then
                RefVec = New Vector3(CSng(0), CSng(1), CSng(0))
            ElseIf z1 = z2 And z2 = z3 Then
                RefVec = New Vector3(CSng(0), CSng(0), CSng(1))
            ElseIf inplane.Length() > 0 Then
                RefVec = inplane
            Else
                RefVec = New Vector3(CSng(0), CSng(0), CSng(1))
            End If

            Dim Normal As Vector3 = Vector3.Cross(Bisector, RefVec)
            LenNormal = Normal.Length()
            If LenNormal = 0 Then
                T(1, 1) = 1
                T(2, 2) = 1
                T(3, 3) = 1
                Return T
            End If

            Dim XAxis, YAxis As Vector3
            Dim ZAxis As New Vector3(Normal.X, Normal.Y, Normal.Z)
            XAxis = New Vector3(Bisector.X, Bisector.Y, Bisector.Z)
            YAxis = Vector3.Cross(ZAxis, XAxis)
            Len = YAxis.Length()
            YAxis.X = YAxis.X / Len
            YAxis.Y = YAxis.Y / Len
            YAxis.Z = YAxis.Z / Len

            T(1, 1) = XAxis.X
            T(1, 2) = YAxis.X
            T(1, 3) = ZAxis.X
            T(2, 1) = XAxis.Y
            T(2, 2) = YAxis.Y
            T(2, 3) = ZAxis.Y
            T(3, 1) = XAxis.Z
            T(3, 2) = YAxis.Z
            T(3, 3) = ZAxis.Z

            Return T
        End Function
    End Structure

    ''' <summary>
    ''' Where the ray from Ray0 through Ray1 meets the plane through PlanePoint with normal
    ''' PlaneNormal: 1 with the point in IntersectPoint; 0 when the ray runs parallel to the plane
    ''' off it or the plane lies behind Ray0; 2 when the ray lies in the plane (IntersectPoint = Ray0).
    ''' </summary>
    Private Function Intersect3D_RayPlane(ByVal Ray0 As Vector3, ByVal Ray1 As Vector3, ByVal PlaneNormal As Vector3, ByVal PlanePoint As Vector3, ByRef IntersectPoint As Vector3) As Integer
        Dim direction As Vector3 = Ray1 - Ray0
        Dim denom As Double = Vector3.Dot(PlaneNormal, direction)
        Dim numer As Double = Vector3.Dot(PlaneNormal, PlanePoint - Ray0)
        ' The 0.0000001 tolerance is absolute, so it scales with the lengths of PlaneNormal and
        ' the direction. IntersectPoint is left as passed in whenever 0 is returned.
        If Math.Abs(denom) < 0.0000001 Then
            If Math.Abs(numer) < 0.0000001 Then
                IntersectPoint = Ray0
                Return 2
            End If
            Return 0
        End If
        ' t is measured in units of Ray1 - Ray0, so t = 1 lands on Ray1 and larger values are hits
        ' past it.
        Dim t As Double = numer / denom
        If t < 0 Then Return 0
        IntersectPoint = Ray0 + direction * CSng(t)
        Return 1
    End Function

End Module
End Namespace
