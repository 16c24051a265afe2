''' <summary>
''' Polygon meshing for the section-property calculation (modPropCalc, cPropCalc): triangles of one
''' polygon, the point-in-triangle test, the torsion mesh of the working polygons, closed loops from
''' boundary edges and the expansion of filleted corners. A polygon may run either way round. A
''' polygon with a hole is one point list that runs round the outside, along a cut to the hole, round
''' the hole the other way and back along the cut. Arrays are 1-based where the callers use them so.
''' </summary>
Friend Module modPolygonXY

    Friend Structure S_PolyMeshPoint
        Public x As Double
        Public y As Double
        Public Tag As String
        Public Alive As Boolean

        Public Function Initialize() As Boolean
            x = 0.0# : y = 0.0# : Tag = "0" : Alive = False
            Return True
        End Function
    End Structure

    ''' <summary>
    ''' One mesh element: Point(1 .. NumberPoints) are mesh point numbers, counterclockwise; 3 or 4.
    ''' </summary>
    Friend Structure S_PolyMeshArea
        Public NumberPoints As Integer
        Public Point() As Integer
        Public MaterialG As Double
        Public Alive As Boolean

        Public Function Initialize() As Boolean
            NumberPoints = 0 : ReDim Point(0) : MaterialG = 0.0# : Alive = False
            Return True
        End Function
    End Structure

    ''' <summary>
    ''' Splits the polygon into triangles by ear clipping. MyTriangle(1 .. NumberTriangles) hold
    ''' 0-based indices into OnePolygon.Points, counterclockwise.
    ''' </summary>
    Friend Function MakeTrianglesForPoly(ByVal OnePolygon As cPropCalcPoly, ByRef NumberTriangles As Integer, ByRef MyTriangle() As TYTriangles) As Boolean
        Dim n As Integer = OnePolygon.Points.Count
        Dim x(n - 1), y(n - 1) As Double
        For i As Integer = 0 To n - 1
            x(i) = OnePolygon.Points(i).X : y(i) = OnePolygon.Points(i).Y
        Next
        Dim tri As List(Of Integer()) = EarClip(x, y, Enumerable.Range(0, n).ToList())
        NumberTriangles = tri.Count
        ReDim MyTriangle(NumberTriangles)
        For i As Integer = 1 To NumberTriangles
            MyTriangle(i).j1 = tri(i - 1)(0) : MyTriangle(i).j2 = tri(i - 1)(1) : MyTriangle(i).j3 = tri(i - 1)(2)
        Next
        Return NumberTriangles > 0
    End Function

    ''' <summary>
    ''' True when (xp, yp) lies inside the triangle, or within Tol of its sides, either way round.
    ''' </summary>
    Friend Function FindPointInTriangleXY(ByVal xp As Double, ByVal yp As Double, ByVal x1 As Double, ByVal y1 As Double, _
                                          ByVal x2 As Double, ByVal y2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal Tol As Double) As Boolean
        If xp < Math.Min(x1, Math.Min(x2, x3)) - Tol OrElse xp > Math.Max(x1, Math.Max(x2, x3)) + Tol Then Return False
        If yp < Math.Min(y1, Math.Min(y2, y3)) - Tol OrElse yp > Math.Max(y1, Math.Max(y2, y3)) + Tol Then Return False
        Dim d1 As Double = SideDistance(xp, yp, x1, y1, x2, y2)
        Dim d2 As Double = SideDistance(xp, yp, x2, y2, x3, y3)
        Dim d3 As Double = SideDistance(xp, yp, x3, y3, x1, y1)
        Dim hasNeg As Boolean = d1 < -Tol OrElse d2 < -Tol OrElse d3 < -Tol
        Dim hasPos As Boolean = d1 > Tol OrElse d2 > Tol OrElse d3 > Tol
        Return Not (hasNeg AndAlso hasPos)
    End Function

    ''' <summary>
    ''' Meshes every polygon with a positive MaterialG for the torsion solver. Each polygon is split
    ''' into triangles (ear clipping, then edge flips toward Delaunay inside the polygon); points of
    ''' one polygon that lie on another's side are put into that side first, and points closer than
    ''' LengthTolerance are one point, so neighbouring polygons and the two sides of a hole's cut are
    ''' joined. Every triangle is then divided evenly into n x n parts, paired into parallelogram
    ''' quadrilaterals with one triangle left per row, all counterclockwise. The element size aims at
    ''' a tenth of the smaller of MinimumSectionThickness and the section's width and height, with at
    ''' most about 2500 parts in all. MaxAspectRatio is not used by this mesher.
    ''' </summary>
    Friend Function MeshWorkingPolygons(ByVal PolygonList As List(Of cPropCalcPoly), _
                                        ByRef NumberMeshPoints As Integer, ByRef MeshPoint() As S_PolyMeshPoint, _
                                        ByRef NumberMeshAreas As Integer, ByRef MeshArea() As S_PolyMeshArea, _
                                        ByVal LengthTolerance As Double, ByVal MaxAspectRatio As Double, ByVal MinimumSectionThickness As Double) As Boolean
        Const MaxParts As Integer = 2500
        Dim tol As Double = Math.Max(LengthTolerance, 0.000000001)
        Dim px As New List(Of Double), py As New List(Of Double)
        Dim polys As New List(Of List(Of Integer)), polyG As New List(Of Double)

        ' Points merged within the tolerance; each polygon as a list of point ids.
        For Each p As cPropCalcPoly In PolygonList
            If p.MaterialG <= 0.0# OrElse p.Points.Count < 3 Then Continue For
            Dim ids As New List(Of Integer)
            For Each pt As cPropCalcPolyPoint In p.Points
                ids.Add(PointId(px, py, pt.X, pt.Y, tol))
            Next
            polys.Add(ids) : polyG.Add(p.MaterialG)
        Next
        If polys.Count = 0 Then Return False

        ' Points of any polygon lying on a side of another go into that side, in order.
        For Each ids As List(Of Integer) In polys
            Dim k As Integer = 0
            Do While k < ids.Count
                Dim a As Integer = ids(k), b As Integer = ids((k + 1) Mod ids.Count)
                Dim onSide As New List(Of KeyValuePair(Of Double, Integer))
                Dim len2 As Double = (px(b) - px(a)) ^ 2 + (py(b) - py(a)) ^ 2
                For q As Integer = 0 To px.Count - 1
                    If q = a OrElse q = b OrElse len2 = 0.0# Then Continue For
                    Dim t As Double = ((px(q) - px(a)) * (px(b) - px(a)) + (py(q) - py(a)) * (py(b) - py(a))) / len2
                    If t > 0.0# AndAlso t < 1.0# AndAlso Math.Abs(SideDistance(px(q), py(q), px(a), py(a), px(b), py(b))) < tol Then
                        onSide.Add(New KeyValuePair(Of Double, Integer)(t, q))
                    End If
                Next
                onSide.Sort(Function(u, v) u.Key.CompareTo(v.Key))
                ids.InsertRange(k + 1, onSide.Select(Function(u) u.Value))
                k += onSide.Count + 1
            Loop
        Next

        ' Coarse triangles, improved by flips inside each polygon.
        Dim tris As New List(Of Integer()), triPoly As New List(Of Integer)
        Dim xa() As Double = px.ToArray(), ya() As Double = py.ToArray()
        For i As Integer = 0 To polys.Count - 1
            Dim t As List(Of Integer()) = EarClip(xa, ya, polys(i))
            FlipTowardDelaunay(xa, ya, t)
            For Each tr As Integer() In t
                tris.Add(tr) : triPoly.Add(i)
            Next
        Next
        If tris.Count = 0 Then Return False

        ' Divisions per triangle side.
        Dim xmin As Double = xa.Min(), xmax As Double = xa.Max(), ymin As Double = ya.Min(), ymax As Double = ya.Max()
        Dim size As Double = Math.Min(xmax - xmin, ymax - ymin)
        If MinimumSectionThickness > 0.0# Then size = Math.Min(size, MinimumSectionThickness)
        Dim longest As Double = 0.0#
        For Each tr As Integer() In tris
            For k As Integer = 0 To 2
                longest = Math.Max(longest, Math.Sqrt((xa(tr(k)) - xa(tr((k + 1) Mod 3))) ^ 2 + (ya(tr(k)) - ya(tr((k + 1) Mod 3))) ^ 2))
            Next
        Next
        Dim n As Integer = CInt(Math.Ceiling(longest / (size / 10.0#)))
        n = Math.Max(1, Math.Min(n, CInt(Math.Floor(Math.Sqrt(MaxParts / tris.Count)))))

        ' Mesh points: corners, then points shared along triangle sides, then inner points.
        Dim mx As New List(Of Double), my As New List(Of Double)
        Dim keyed As New Dictionary(Of String, Integer)
        Dim elems As New List(Of Integer()), elemG As New List(Of Double)
        For e As Integer = 0 To tris.Count - 1
            Dim tr As Integer() = LargestAngleFirst(xa, ya, tris(e))
            Dim grid(n, n) As Integer
            For i As Integer = 0 To n
                For j As Integer = 0 To n - i
                    grid(i, j) = GridPoint(xa, ya, tr, n, i, j, mx, my, keyed)
                Next
            Next
            For i As Integer = 0 To n - 1
                For j As Integer = 0 To n - 1 - i
                    If i + j <= n - 2 Then
                        elems.Add(New Integer() {grid(i, j), grid(i + 1, j), grid(i + 1, j + 1), grid(i, j + 1)})
                    Else
                        elems.Add(New Integer() {grid(i, j), grid(i + 1, j), grid(i, j + 1)})
                    End If
                    elemG.Add(polyG(triPoly(e)))
                Next
            Next
        Next

        NumberMeshPoints = mx.Count
        ReDim MeshPoint(NumberMeshPoints)
        MeshPoint(0).Initialize()
        For i As Integer = 1 To NumberMeshPoints
            MeshPoint(i).Initialize()
            MeshPoint(i).Alive = True
            MeshPoint(i).x = mx(i - 1) : MeshPoint(i).y = my(i - 1)
        Next
        NumberMeshAreas = elems.Count
        ReDim MeshArea(NumberMeshAreas)
        MeshArea(0).Initialize()
        For i As Integer = 1 To NumberMeshAreas
            MeshArea(i).Initialize()
            MeshArea(i).Alive = True
            MeshArea(i).MaterialG = elemG(i - 1)
            MeshArea(i).NumberPoints = elems(i - 1).Length
            ReDim MeshArea(i).Point(MeshArea(i).NumberPoints)
            For j As Integer = 1 To MeshArea(i).NumberPoints
                MeshArea(i).Point(j) = elems(i - 1)(j - 1) + 1
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Chains the edges EdgePoint1(i)-EdgePoint2(i) (i from 1) into closed loops, one new polygon
    ''' each, in PolygonList. Ends closer than MyTol count as one point.
    ''' </summary>
    Friend Function CreatePolysFromSectionEdgesLines(ByVal NumberPoints As Integer, ByVal NX() As Double, ByVal NY() As Double, _
                                                     ByVal NumberEdges As Integer, ByVal EdgePoint1() As Integer, ByVal EdgePoint2() As Integer, _
                                                     ByRef PolygonList As List(Of cPropCalcPoly), ByVal MyTol As Double) As Boolean
        PolygonList = New List(Of cPropCalcPoly)
        Dim used(NumberEdges) As Boolean
        For first As Integer = 1 To NumberEdges
            If used(first) Then Continue For
            used(first) = True
            Dim poly As New cPropCalcPoly
            Dim start As Integer = EdgePoint1(first), cur As Integer = EdgePoint2(first)
            AddPolyPoint(poly, NX(start), NY(start))
            Do Until Same(NX, NY, cur, start, MyTol)
                AddPolyPoint(poly, NX(cur), NY(cur))
                Dim nextPoint As Integer = 0
                For e As Integer = 1 To NumberEdges
                    If used(e) Then Continue For
                    If Same(NX, NY, EdgePoint1(e), cur, MyTol) Then
                        nextPoint = EdgePoint2(e)
                    ElseIf Same(NX, NY, EdgePoint2(e), cur, MyTol) Then
                        nextPoint = EdgePoint1(e)
                    Else
                        Continue For
                    End If
                    used(e) = True
                    Exit For
                Next
                If nextPoint = 0 Then Exit Do
                cur = nextPoint
            Loop
            PolygonList.Add(poly)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Replaces each corner i (1 .. NumberPoints) with Radius(i) &gt; 0 by an arc of that radius
    ''' tangent to both sides, in steps of at most MaxAngleStep degrees (2.5 when 0). xOut, yOut and
    ''' Index (the corner each output point comes from) are 1-based.
    ''' </summary>
    Friend Function PolyXYExpandFillets(ByVal x() As Double, ByVal y() As Double, ByVal Radius() As Double, ByVal NumberPoints As Integer, _
                                        ByRef xOut() As Double, ByRef yOut() As Double, ByRef Index() As Integer, _
                                        ByRef NumberPointsOut As Integer, ByVal MaxAngleStep As Double) As Boolean
        If MaxAngleStep <= 0.0# Then MaxAngleStep = 2.5
        Dim ox As New List(Of Double), oy As New List(Of Double), oi As New List(Of Integer)
        For i As Integer = 1 To NumberPoints
            Dim ip As Integer = If(i = 1, NumberPoints, i - 1), inx As Integer = If(i = NumberPoints, 1, i + 1)
            Dim l1 As Double = Math.Sqrt((x(ip) - x(i)) ^ 2 + (y(ip) - y(i)) ^ 2)
            Dim l2 As Double = Math.Sqrt((x(inx) - x(i)) ^ 2 + (y(inx) - y(i)) ^ 2)
            Dim theta As Double = 0.0#
            If l1 > 0.0# AndAlso l2 > 0.0# Then
                Dim c As Double = ((x(ip) - x(i)) * (x(inx) - x(i)) + (y(ip) - y(i)) * (y(inx) - y(i))) / (l1 * l2)
                theta = Math.Acos(Math.Max(-1.0#, Math.Min(1.0#, c)))
            End If
            If Radius(i) <= 0.0# OrElse theta < 0.000001 OrElse theta > Math.PI - 0.000001 Then
                AddOut(ox, oy, oi, x(i), y(i), i)
                Continue For
            End If
            Dim u1x As Double = (x(ip) - x(i)) / l1, u1y As Double = (y(ip) - y(i)) / l1
            Dim u2x As Double = (x(inx) - x(i)) / l2, u2y As Double = (y(inx) - y(i)) / l2
            Dim d As Double = Radius(i) / Math.Tan(theta / 2.0#)
            Dim bl As Double = Math.Sqrt((u1x + u2x) ^ 2 + (u1y + u2y) ^ 2)
            Dim cx As Double = x(i) + (u1x + u2x) / bl * Radius(i) / Math.Sin(theta / 2.0#)
            Dim cy As Double = y(i) + (u1y + u2y) / bl * Radius(i) / Math.Sin(theta / 2.0#)
            Dim a1 As Double = Math.Atan2(y(i) + u1y * d - cy, x(i) + u1x * d - cx)
            Dim a2 As Double = Math.Atan2(y(i) + u2y * d - cy, x(i) + u2x * d - cx)
            Dim sweep As Double = a2 - a1
            If sweep > Math.PI Then sweep -= 2.0# * Math.PI
            If sweep < -Math.PI Then sweep += 2.0# * Math.PI
            Dim steps As Integer = Math.Max(1, CInt(Math.Ceiling(Math.Abs(sweep) * 180.0# / Math.PI / MaxAngleStep - 0.000001)))
            For k As Integer = 0 To steps
                Dim a As Double = a1 + sweep * k / steps
                AddOut(ox, oy, oi, cx + Radius(i) * Math.Cos(a), cy + Radius(i) * Math.Sin(a), i)
            Next
        Next
        ' The last arc may end where the first began.
        If ox.Count > 1 AndAlso Math.Abs(ox(ox.Count - 1) - ox(0)) < 0.000000001 AndAlso Math.Abs(oy(oy.Count - 1) - oy(0)) < 0.000000001 Then
            ox.RemoveAt(ox.Count - 1) : oy.RemoveAt(oy.Count - 1) : oi.RemoveAt(oi.Count - 1)
        End If
        NumberPointsOut = ox.Count
        ReDim xOut(NumberPointsOut), yOut(NumberPointsOut), Index(NumberPointsOut)
        For k As Integer = 1 To NumberPointsOut
            xOut(k) = ox(k - 1) : yOut(k) = oy(k - 1) : Index(k) = oi(k - 1)
        Next
        Return True
    End Function

#Region " Helpers "
    ''' <summary>
    ''' Signed distance of (xp, yp) from the line 1-2, positive on its left.
    ''' </summary>
    Private Function SideDistance(ByVal xp As Double, ByVal yp As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
        Dim l As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        If l = 0.0# Then Return Math.Sqrt((xp - x1) ^ 2 + (yp - y1) ^ 2)
        Return ((x2 - x1) * (yp - y1) - (y2 - y1) * (xp - x1)) / l
    End Function

    Private Function Cross(ByVal x() As Double, ByVal y() As Double, ByVal a As Integer, ByVal b As Integer, ByVal c As Integer) As Double
        Return (x(b) - x(a)) * (y(c) - y(a)) - (y(b) - y(a)) * (x(c) - x(a))
    End Function

    ''' <summary>
    ''' Ear clipping of the polygon ids (into x, y), turned counterclockwise first. A corner is cut
    ''' off when it is convex and no other point, except those on its own corners, lies in or on the
    ''' triangle; straight corners stay until a neighbour takes them.
    ''' </summary>
    Private Function EarClip(ByVal x() As Double, ByVal y() As Double, ByVal ids As List(Of Integer)) As List(Of Integer())
        Dim result As New List(Of Integer())
        Dim idx As New List(Of Integer)(ids)
        If idx.Count > 1 AndAlso x(idx(0)) = x(idx(idx.Count - 1)) AndAlso y(idx(0)) = y(idx(idx.Count - 1)) Then idx.RemoveAt(idx.Count - 1)
        Dim area As Double = 0.0#
        For k As Integer = 0 To idx.Count - 1
            Dim a As Integer = idx(k), b As Integer = idx((k + 1) Mod idx.Count)
            area += x(a) * y(b) - x(b) * y(a)
        Next
        If area < 0.0# Then idx.Reverse()
        Dim eps As Double = 0.000000000001 * Math.Abs(area)
        Do While idx.Count >= 3
            Dim m As Integer = idx.Count, cutAt As Integer = -1, flatAt As Integer = -1, best As Integer = -1
            For k As Integer = 0 To m - 1
                Dim a As Integer = idx((k + m - 1) Mod m), b As Integer = idx(k), c As Integer = idx((k + 1) Mod m)
                Dim cr As Double = Cross(x, y, a, b, c)
                If cr <= eps Then
                    If flatAt < 0 AndAlso Math.Abs(cr) <= eps Then flatAt = k
                    Continue For
                End If
                If best < 0 Then best = k
                Dim blocked As Boolean = False
                For Each q As Integer In idx
                    If SamePlace(x, y, q, a) OrElse SamePlace(x, y, q, b) OrElse SamePlace(x, y, q, c) Then Continue For
                    If FindPointInTriangleXY(x(q), y(q), x(a), y(a), x(b), y(b), x(c), y(c), 0.0#) Then blocked = True : Exit For
                Next
                If Not blocked Then cutAt = k : Exit For
            Next
            If m = 3 AndAlso cutAt < 0 Then Exit Do
            If cutAt < 0 Then
                ' No clean ear: drop a flat corner, else cut the first convex one.
                If flatAt >= 0 Then idx.RemoveAt(flatAt) : Continue Do
                If best < 0 Then Exit Do
                cutAt = best
            End If
            result.Add(New Integer() {idx((cutAt + m - 1) Mod m), idx(cutAt), idx((cutAt + 1) Mod m)})
            idx.RemoveAt(cutAt)
        Loop
        Return result
    End Function

    Private Function SamePlace(ByVal x() As Double, ByVal y() As Double, ByVal p As Integer, ByVal q As Integer) As Boolean
        Return x(p) = x(q) AndAlso y(p) = y(q)
    End Function

    ''' <summary>
    ''' Lawson flips: a side shared by two triangles is swapped for the other diagonal while the
    ''' fourth point lies inside the first triangle's circumcircle and the pair is convex.
    ''' </summary>
    Private Sub FlipTowardDelaunay(ByVal x() As Double, ByVal y() As Double, ByVal tris As List(Of Integer()))
        For pass As Integer = 1 To 100
            Dim flipped As Boolean = False
            Dim sides As New Dictionary(Of Long, Integer)
            For t As Integer = 0 To tris.Count - 1
                For k As Integer = 0 To 2
                    sides(SideKey(tris(t)(k), tris(t)((k + 1) Mod 3))) = t
                Next
            Next
            Dim changed As New HashSet(Of Integer)
            For t1 As Integer = 0 To tris.Count - 1
                If changed.Contains(t1) Then Continue For
                For k As Integer = 0 To 2
                    Dim a As Integer = tris(t1)(k), b As Integer = tris(t1)((k + 1) Mod 3), c As Integer = tris(t1)((k + 2) Mod 3)
                    Dim t2 As Integer
                    If Not sides.TryGetValue(SideKey(b, a), t2) OrElse changed.Contains(t2) Then Continue For
                    Dim d As Integer = tris(t2).First(Function(v) v <> a AndAlso v <> b)
                    If Cross(x, y, a, d, c) <= 0.0# OrElse Cross(x, y, d, b, c) <= 0.0# Then Continue For
                    If InCircle(x, y, a, b, c, d) <= 0.0# Then Continue For
                    tris(t1) = New Integer() {a, d, c}
                    tris(t2) = New Integer() {d, b, c}
                    changed.Add(t1) : changed.Add(t2)
                    flipped = True
                    Exit For
                Next
            Next
            If Not flipped Then Exit For
        Next
    End Sub

    Private Function SideKey(ByVal a As Integer, ByVal b As Integer) As Long
        Return CLng(a) * 1000000000L + b
    End Function

    ''' <summary>
    ''' Positive when d lies inside the circle through the counterclockwise a, b, c.
    ''' </summary>
    Private Function InCircle(ByVal x() As Double, ByVal y() As Double, ByVal a As Integer, ByVal b As Integer, ByVal c As Integer, ByVal d As Integer) As Double
        Dim adx As Double = x(a) - x(d), ady As Double = y(a) - y(d)
        Dim bdx As Double = x(b) - x(d), bdy As Double = y(b) - y(d)
        Dim cdx As Double = x(c) - x(d), cdy As Double = y(c) - y(d)
        Return (adx * adx + ady * ady) * (bdx * cdy - cdx * bdy) - (bdx * bdx + bdy * bdy) * (adx * cdy - cdx * ady) + (cdx * cdx + cdy * cdy) * (adx * bdy - bdx * ady)
    End Function

    ''' <summary>
    ''' The triangle turned so its first corner has the largest angle, order kept.
    ''' </summary>
    Private Function LargestAngleFirst(ByVal x() As Double, ByVal y() As Double, ByVal tr As Integer()) As Integer()
        Dim bestK As Integer = 0, bestCos As Double = 2.0#
        For k As Integer = 0 To 2
            Dim a As Integer = tr(k), b As Integer = tr((k + 1) Mod 3), c As Integer = tr((k + 2) Mod 3)
            Dim ux As Double = x(b) - x(a), uy As Double = y(b) - y(a), vx As Double = x(c) - x(a), vy As Double = y(c) - y(a)
            Dim cosA As Double = (ux * vx + uy * vy) / Math.Sqrt((ux * ux + uy * uy) * (vx * vx + vy * vy))
            If cosA < bestCos Then bestCos = cosA : bestK = k
        Next
        Return New Integer() {tr(bestK), tr((bestK + 1) Mod 3), tr((bestK + 2) Mod 3)}
    End Function

    ''' <summary>
    ''' Mesh point of grid (i, j) in the triangle A B C divided n times: A + AB i/n + AC j/n. Points on
    ''' a side are computed and keyed from the side's lower id, so both triangles on it share them.
    ''' </summary>
    Private Function GridPoint(ByVal x() As Double, ByVal y() As Double, ByVal tr As Integer(), ByVal n As Integer, ByVal i As Integer, ByVal j As Integer, _
                               ByVal mx As List(Of Double), ByVal my As List(Of Double), ByVal keyed As Dictionary(Of String, Integer)) As Integer
        Dim a As Integer = tr(0), b As Integer = tr(1), c As Integer = tr(2)
        Dim key As String = Nothing, px As Double, py As Double
        If i = 0 AndAlso j = 0 Then
            key = "v" & a : px = x(a) : py = y(a)
        ElseIf i = n Then
            key = "v" & b : px = x(b) : py = y(b)
        ElseIf j = n Then
            key = "v" & c : px = x(c) : py = y(c)
        ElseIf j = 0 Then
            key = SidePoint(x, y, a, b, i, n, px, py)
        ElseIf i = 0 Then
            key = SidePoint(x, y, a, c, j, n, px, py)
        ElseIf i + j = n Then
            key = SidePoint(x, y, b, c, j, n, px, py)
        Else
            px = x(a) + (x(b) - x(a)) * i / n + (x(c) - x(a)) * j / n
            py = y(a) + (y(b) - y(a)) * i / n + (y(c) - y(a)) * j / n
        End If
        Dim id As Integer
        If key IsNot Nothing AndAlso keyed.TryGetValue(key, id) Then Return id
        mx.Add(px) : my.Add(py)
        If key IsNot Nothing Then keyed(key) = mx.Count - 1
        Return mx.Count - 1
    End Function

    Private Function SidePoint(ByVal x() As Double, ByVal y() As Double, ByVal p As Integer, ByVal q As Integer, ByVal k As Integer, ByVal n As Integer, ByRef px As Double, ByRef py As Double) As String
        If p > q Then
            Dim s As Integer = p : p = q : q = s : k = n - k
        End If
        px = x(p) + (x(q) - x(p)) * k / n
        py = y(p) + (y(q) - y(p)) * k / n
        Return "s" & p & "_" & q & "_" & k
    End Function

    Private Function PointId(ByVal px As List(Of Double), ByVal py As List(Of Double), ByVal x As Double, ByVal y As Double, ByVal tol As Double) As Integer
        For k As Integer = 0 To px.Count - 1
            If Math.Abs(px(k) - x) < tol AndAlso Math.Abs(py(k) - y) < tol Then Return k
        Next
        px.Add(x) : py.Add(y)
        Return px.Count - 1
    End Function

    Private Function Same(ByVal NX() As Double, ByVal NY() As Double, ByVal p As Integer, ByVal q As Integer, ByVal tol As Double) As Boolean
        Return p = q OrElse Math.Sqrt((NX(p) - NX(q)) ^ 2 + (NY(p) - NY(q)) ^ 2) < tol
    End Function

    Private Sub AddPolyPoint(ByVal poly As cPropCalcPoly, ByVal x As Double, ByVal y As Double)
        Dim pt As New cPropCalcPolyPoint
        pt.X = x : pt.Y = y
        poly.Points.Add(pt)
    End Sub

    Private Sub AddOut(ByVal ox As List(Of Double), ByVal oy As List(Of Double), ByVal oi As List(Of Integer), ByVal x As Double, ByVal y As Double, ByVal i As Integer)
        If ox.Count > 0 AndAlso Math.Abs(ox(ox.Count - 1) - x) < 0.000000001 AndAlso Math.Abs(oy(oy.Count - 1) - y) < 0.000000001 Then Return
        ox.Add(x) : oy.Add(y) : oi.Add(i)
    End Sub
#End Region

End Module
