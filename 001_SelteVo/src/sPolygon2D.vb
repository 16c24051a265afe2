Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports Clipper2Lib

''' <summary>
''' Closed outline. Points is 1-based; the constructors store the ring closed (last point repeats
''' the first), and the geometry below reads it with or without that closing point. Clipping,
''' subtracting and offsetting hand on to Clipper2.
''' </summary>
Public Structure sPolygon2D
    Implements iGraphicEntity2D

    Public IDName As String
    Public Points As sPoints2D
    Public DrawProps As sDrawProperties
    Public TextProps As sTextProperties
    Public DispTag As String
    Public Tag As String
    ''' <summary>
    ''' Set by every constructor and by FinishMake and FromPathsD. Clip clears it when nothing is
    ''' left, and Draw2D skips the polygon when it is False.
    ''' </summary>
    Public Alive As Boolean
    ''' <summary>
    ''' Only a flag: FromPathsD sets it from Clipper's winding, while FinishMake and ReadFromXML
    ''' take it as given. It is written to XML only when True.
    ''' </summary>
    Public IsHole As Boolean
    Public LevelZ As Double
    Public XMLTag As String
    ''' <summary>
    ''' What the polygon was made from (a section type name or an owner index).
    ''' </summary>
    Public ParentID As String
    ''' <summary>
    ''' Stacking rank where outlines overlap: the higher is drawn on top.
    ''' </summary>
    Public TopOrder As Double

    ''' <summary>
    ''' Decimal places Clipper2 keeps of model coordinates.
    ''' </summary>
    Private Const ClipPrecision As Integer = 4

    Public Sub New(ByVal inCount As Integer)
        Points = New sPoints2D(inCount)
        Alive = True
        DrawProps = New sDrawProperties(Color.Black)
    End Sub

    Public Sub New(ByVal inRect As sRectangle2D)
        ' Index 0 is a dummy because inPts is 1-based. The last corner repeats the first, so the
        ' ring is stored closed. X1=0, Y1=0, Width=2, Height=1 gives
        ' (0,0),(2,0),(2,1),(0,1),(0,0), which runs counter-clockwise with a signed area of +2.
        Me.New(New sPoint2D() {New sPoint2D, New sPoint2D(inRect.X1, inRect.Y1), New sPoint2D(inRect.X1 + inRect.Width, inRect.Y1),
                               New sPoint2D(inRect.X1 + inRect.Width, inRect.Y1 + inRect.Height), New sPoint2D(inRect.X1, inRect.Y1 + inRect.Height),
                               New sPoint2D(inRect.X1, inRect.Y1)})
    End Sub

    ''' <summary>
    ''' inPts is 1-based, as sPoints2D.Points.
    ''' </summary>
    Public Sub New(ByVal inPts() As sPoint2D)
        ' The points are stored as given, with no closing point added. Ring, ClosePolygon or
        ' SetRing deal with that later.
        Points = New sPoints2D(inPts)
        Alive = True
        DrawProps = New sDrawProperties(Color.Black)
    End Sub

    Public Sub New(ByVal inPts As sPoints2D)
        Me.New(inPts.Points)
    End Sub

    ''' <summary>
    ''' inNPoints corners evenly round the circle, counter-clockwise from angle 0, closed.
    ''' </summary>
    Public Sub New(ByVal inCircle As sCircle2D, ByVal inNPoints As Integer)
        Me.New(inCircle.GetPoints(inNPoints, True, True))
        ' Runs after the delegated constructor, so the circle's points end closed even if
        ' GetPoints did not repeat the first one.
        ClosePolygon()
    End Sub

    Public Function Duplicate() As sPolygon2D
        Duplicate = Me
        ' The assignment copies all the fields. Points is replaced by its own duplicate, so moving
        ' or rebuilding the copy's outline works on a separate point list.
        Duplicate.Points = Points.Duplicate
    End Function

    ''' <summary>
    ''' The corners without the closing repeat of the first, 0-based.
    ''' </summary>
    Private Function Ring() As List(Of sPoint2D)
        ' Most geometry starts from this list, so it works the same whether or not Points ends
        ' with the closing repeat. Only one trailing point equal to the first (by CheckOnPoint) is
        ' dropped. Two coincident points become a one-point ring, and an empty Points gives an
        ' empty list.
        Dim r As New List(Of sPoint2D)
        Dim n As Integer = Points.Count
        For i As Integer = 1 To n
            r.Add(Points.Points(i))
        Next
        If r.Count > 1 AndAlso r(0).CheckOnPoint(r(r.Count - 1)) Then r.RemoveAt(r.Count - 1)
        Return r
    End Function

    Private Sub SetRing(ByVal inRing As List(Of sPoint2D))
        ' Rebuilds Points as a new 1-based, closed list by appending the first corner again. An
        ' empty ring leaves Points empty with no closing point.
        Dim tmp As New sPoints2D(0)
        For Each p As sPoint2D In inRing
            tmp.Add(p)
        Next
        If inRing.Count > 0 Then tmp.Add(inRing(0))
        Points = tmp
    End Sub

    ''' <summary>
    ''' Appends the first point when the ring is not closed.
    ''' </summary>
    Public Sub ClosePolygon()
        Dim n As Integer = Points.Count
        ' With fewer than two points there is nothing to close.
        If n < 2 Then Exit Sub
        If Not Points.Points(1).CheckOnPoint(Points.Points(n)) Then Points.Add(Points.Points(1))
    End Sub

    ''' <summary>
    ''' Removes repeated points and points on a straight run, and closes the ring.
    ''' </summary>
    Public Sub CheckAndFix()
        RemoveIntermediatePoints()
    End Sub

    ''' <summary>
    ''' Drops repeated corners and corners that lie on the straight line between their neighbours.
    ''' </summary>
    Public Sub RemoveIntermediatePoints()
        ' Works on the open ring and closes it again through SetRing. After each removal the scan
        ' restarts, because the neighbours of the next corner have changed. It stops when a full
        ' pass removes nothing or two or fewer corners remain.
        Dim r As List(Of sPoint2D) = Ring()
        Dim changed As Boolean = True
        While changed And r.Count > 2
            changed = False
            For i As Integer = 0 To r.Count - 1
                Dim a As sPoint2D = r((i + r.Count - 1) Mod r.Count), b As sPoint2D = r(i), c As sPoint2D = r((i + 1) Mod r.Count)
                ' AndAlso binds tighter than OrElse. A corner goes when it equals the next one, or
                ' when it is collinear and the dot product of a→b and b→c is not negative. For
                ' a(0,0), b(1,0), c(2,0) the dot product is 1 and b is removed. For a(0,0),
                ' b(2,0), c(1,0) the path turns back (dot product −2) and b stays.
                If b.CheckOnPoint(c) OrElse CheckThreePointsColinear2D(a, b, c) AndAlso
                        ((b.X - a.X) * (c.X - b.X) + (b.Y - a.Y) * (c.Y - b.Y)) >= 0 Then
                    r.RemoveAt(i)
                    changed = True
                    Exit For
                End If
            Next
        End While
        SetRing(r)
    End Sub

    Public Sub Reverse()
        ' Reversing the open ring keeps the closing point correct. Stored 1,2,3,4,1 becomes ring
        ' 1,2,3,4, then 4,3,2,1, stored as 4,3,2,1,4, so the start moves to the former last
        ' corner.
        Dim r As List(Of sPoint2D) = Ring()
        r.Reverse()
        SetRing(r)
    End Sub

    ''' <summary>
    ''' Signed area: positive when the corners run counter-clockwise.
    ''' </summary>
    Private Function SignedArea() As Double
        ' Shoelace sum over the open ring; the Mod index adds the closing edge from the last
        ' corner back to the first. Empty and one-point rings give 0.
        Dim r As List(Of sPoint2D) = Ring()
        Dim a As Double
        For i As Integer = 0 To r.Count - 1
            Dim p As sPoint2D = r(i), q As sPoint2D = r((i + 1) Mod r.Count)
            a += p.X * q.Y - q.X * p.Y
        Next
        Return a / 2
    End Function

    Public Function ComputeArea() As Double
        Return Math.Abs(SignedArea())
    End Function

    Public Function Centroid() As sPoint2D
        Dim r As List(Of sPoint2D) = Ring()
        Dim a As Double = SignedArea()
        If r.Count = 0 Then Return New sPoint2D(0, 0)
        ' Areas near zero would make the 6·a divisor blow up, so collinear or collapsed rings fall
        ' back to the mean of their corners.
        If Math.Abs(a) < 0.000000000001 Then
            ' Degenerate: mean of the corners.
            Dim sx, sy As Double
            For Each p As sPoint2D In r
                sx += p.X : sy += p.Y
            Next
            Return New sPoint2D(sx / r.Count, sy / r.Count)
        End If
        ' Area-weighted centroid. Both sums and a share the same sign, so the winding does not
        ' matter. For corners (0,0),(1,0),(1,1),(0,1): a=1, cx=3 and cy=3, giving (3/6, 3/6) =
        ' (0.5, 0.5).
        Dim cx, cy As Double
        For i As Integer = 0 To r.Count - 1
            Dim p As sPoint2D = r(i), q As sPoint2D = r((i + 1) Mod r.Count)
            Dim f As Double = p.X * q.Y - q.X * p.Y
            cx += (p.X + q.X) * f
            cy += (p.Y + q.Y) * f
        Next
        Return New sPoint2D(cx / (6 * a), cy / (6 * a))
    End Function

    Public Function CheckPointOnBoundary(ByVal inPt As sPoint2D) As Boolean
        ' Tests every edge, the closing edge included, against the PointMerge tolerance. An empty
        ' ring is never on its boundary.
        Dim r As List(Of sPoint2D) = Ring()
        For i As Integer = 0 To r.Count - 1
            If mVectors.PointDistFromLineSegment2D(inPt, r(i), r((i + 1) Mod r.Count)) <= cApp.Tol.PointMerge Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Points on the boundary count as inside.
    ''' </summary>
    Public Function CheckPointInside(ByVal inPt As sPoint2D) As Boolean
        ' The boundary is tested first because the ray count below can fall either way for points
        ' lying on an edge.
        If CheckPointOnBoundary(inPt) Then Return True
        Return CheckPointStrictlyInside(inPt)
    End Function

    Private Function CheckPointStrictlyInside(ByVal inPt As sPoint2D) As Boolean
        ' Even-odd ray cast towards +X: each edge crossing the horizontal line through the point,
        ' to the right of it, flips the result. For the square 0..2 and the point (1,1), only the
        ' edge at x=2 counts, so the point is inside.
        Dim r As List(Of sPoint2D) = Ring()
        Dim inside As Boolean = False
        Dim j As Integer = r.Count - 1
        For i As Integer = 0 To r.Count - 1
            ' The half-open test counts a corner lying on the ray once and skips horizontal edges.
            ' That also guarantees the two Y values differ, so the division on the next line never
            ' divides by zero.
            If (r(i).Y > inPt.Y) <> (r(j).Y > inPt.Y) Then
                Dim x As Double = r(j).X + (inPt.Y - r(j).Y) * (r(i).X - r(j).X) / (r(i).Y - r(j).Y)
                If inPt.X < x Then inside = Not inside
            End If
            j = i
        Next
        Return inside
    End Function

    ''' <summary>
    ''' True when every corner of inPg lies inside or on this polygon.
    ''' </summary>
    Public Function CheckInside(ByVal inPg As sPolygon2D) As Boolean
        ' The stored points are tested, the closing repeat included. An inPg with no points
        ' returns True.
        For i As Integer = 1 To inPg.Points.Count
            If Not CheckPointInside(inPg.Points.Points(i)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The edges, closing edge included; each takes the polygon's tags, drawing and level.
    ''' </summary>
    Public Function GetLines() As sLines2D
        Dim r As List(Of sPoint2D) = Ring()
        GetLines = New sLines2D(0)
        ' Fewer than two corners gives no edges.
        If r.Count < 2 Then Exit Function
        For i As Integer = 0 To r.Count - 1
            Dim ln As New sLine2D(r(i), r((i + 1) Mod r.Count))
            ln.DispTag = DispTag
            ln.Tag = Tag
            ln.LevelZ = LevelZ
            ln.DrawProps = DrawProps
            GetLines.Add(ln)
        Next
    End Function

    ''' <summary>
    ''' Pieces of inLine inside (Inside, boundary included), outside (Outside), or along the
    ''' boundary (OnBoudary); All gives the line back whole.
    ''' </summary>
    Public Function ClipLine(ByVal inLine As sLine2D, Optional ByVal inRetain As ClipReturnTypes = ClipReturnTypes.Inside) As sLines2D
        ClipLine = New sLines2D(0)
        If inRetain = ClipReturnTypes.None Then Exit Function
        If inRetain = ClipReturnTypes.All Then
            ClipLine.Add(inLine)
            Exit Function
        End If
        ' Collects fractions t along inLine where the boundary meets it: 0 and 1 for the ends,
        ' each crossing, and, for edges on the same ray, those edge endpoints that lie on the
        ' line. Between consecutive values no edge crosses, so one midpoint test decides each
        ' whole piece.
        Dim L As Double = inLine.Length
        If L <= 0 Then Exit Function
        Dim ts As New List(Of Double) From {0.0#, 1.0#}
        Dim edges As sLines2D = GetLines()
        For i As Integer = 1 To edges.Count
            Dim pts() As sPoint2D = Nothing
            Select Case inLine.CheckIntersectionWithLine(edges.Lines(i), pts)
                Case LineLineChecks.Intersect
                    ' pts is 1-based, so pts(1) is the crossing point, and its distance from Pt1
                    ' divided by L gives its fraction.
                    ts.Add(inLine.Pt1.DistanceFromPoint(pts(1)) / L)
                Case LineLineChecks.SameRay
                    For Each p As sPoint2D In New sPoint2D() {edges.Lines(i).Pt1, edges.Lines(i).Pt2}
                        If inLine.IsPointOnLine(p) Then ts.Add(inLine.Pt1.DistanceFromPoint(p) / L)
                    Next
            End Select
        Next
        ' Example: line (−1,1)-(3,1) through the square 0..2, L=4. Crossings give ts = 0, 0.25,
        ' 0.75, 1. The midpoints x=−0.5, 1 and 2.5 are outside, inside and outside, so Inside
        ' keeps (0,1)-(2,1) and Outside keeps the two ends.
        ts.Sort()
        For k As Integer = 1 To ts.Count - 1
            ' Gaps no longer than the merge tolerance, such as repeated crossings at a corner, are
            ' skipped rather than classified.
            If (ts(k) - ts(k - 1)) * L <= cApp.Tol.PointMerge Then Continue For
            Dim mid As sPoint2D = inLine.GetPointAtXFraction((ts(k) + ts(k - 1)) / 2)
            Dim onB As Boolean = CheckPointOnBoundary(mid)
            Dim keep As Boolean
            Select Case inRetain
                Case ClipReturnTypes.Inside : keep = onB OrElse CheckPointStrictlyInside(mid)
                Case ClipReturnTypes.Outside : keep = Not onB AndAlso Not CheckPointStrictlyInside(mid)
                Case ClipReturnTypes.OnBoudary : keep = onB
            End Select
            If keep Then
                ' Starting from inLine carries its tags and drawing over to each piece; only the
                ' end points are replaced.
                Dim nl As sLine2D = inLine
                nl.Pt1 = inLine.GetPointAtXFraction(ts(k - 1))
                nl.Pt2 = inLine.GetPointAtXFraction(ts(k))
                ' Join with the piece before when they touch.
                If ClipLine.Count > 0 AndAlso ClipLine.Lines(ClipLine.Count).Pt2.CheckOnPoint(nl.Pt1) Then
                    ClipLine.Lines(ClipLine.Count).Pt2 = nl.Pt2
                Else
                    ClipLine.Add(nl)
                End If
            End If
        Next
    End Function

    Public Function GetLinesInside(ByVal inLine As sLine2D) As sLines2D
        Return ClipLine(inLine, ClipReturnTypes.Inside)
    End Function

    ''' <summary>
    ''' Where the boundary meets the X axis (Y = 0), sorted by X, each once.
    ''' </summary>
    Public Function GetVisiblePointsOnXAxis() As sPoints2D
        Dim xs As New List(Of Double)
        Dim r As List(Of sPoint2D) = Ring()
        ' A corner within tolerance of Y=0 is added by its own step. An edge adds an interpolated
        ' X only when it passes strictly from below −tol to above +tol or the reverse, so it
        ' cannot divide by zero. The square (−1,−1)..(1,1) gives (−1,0) and (1,0).
        Dim tol As Double = cApp.Tol.PointMerge
        For i As Integer = 0 To r.Count - 1
            Dim p As sPoint2D = r(i), q As sPoint2D = r((i + 1) Mod r.Count)
            If Math.Abs(p.Y) <= tol Then xs.Add(p.X)
            If (p.Y < -tol And q.Y > tol) Or (p.Y > tol And q.Y < -tol) Then xs.Add(p.X + (q.X - p.X) * (0 - p.Y) / (q.Y - p.Y))
        Next
        xs.Sort()
        GetVisiblePointsOnXAxis = New sPoints2D(0)
        For Each x As Double In xs
            ' After sorting, an X is kept only when it lies more than tol beyond the last kept
            ' one, so each cluster collapses to its smallest value.
            If GetVisiblePointsOnXAxis.Count = 0 OrElse x - GetVisiblePointsOnXAxis.Points(GetVisiblePointsOnXAxis.Count).X > tol Then
                GetVisiblePointsOnXAxis.Add(New sPoint2D(x, 0))
            End If
        Next
    End Function

    ''' <summary>
    ''' Band between the offsets inOff1 and inOff2 of inLine (positive to the left of Pt1 to Pt2).
    ''' </summary>
    Public Sub MakeFromLine(ByVal inLine As sLine2D, ByVal inOff1 As Double, ByVal inOff2 As Double, Optional ByVal inIsHole As Boolean = False)
        ' Line (0,0)-(1,0) with offsets 0 and 1 gives (0,0),(1,0),(1,1),(0,1), which runs
        ' counter-clockwise.
        Dim l1 As sLine2D = inLine.GetOffsetLine(inOff1), l2 As sLine2D = inLine.GetOffsetLine(inOff2)
        Dim r As New List(Of sPoint2D) From {l1.Pt1, l1.Pt2, l2.Pt2, l2.Pt1}
        ' When inOff2 is below inOff1 the four corners would run clockwise, so they are reversed
        ' to keep a counter-clockwise ring. Equal offsets give a zero-width band.
        If (inOff2 - inOff1) < 0 Then r.Reverse()
        FinishMake(r, inIsHole)
    End Sub

    ''' <summary>
    ''' Rectangle over the X span of inLine, from Y = inY1 to Y = inY2.
    ''' </summary>
    Public Sub MakeFromLineAlongX(ByVal inLine As sLine2D, ByVal inY1 As Double, ByVal inY2 As Double, Optional ByVal inIsHole As Boolean = False)
        ' Only the X values of inLine are used. Sorting both ranges makes the ring
        ' counter-clockwise whatever order the ends or Y values come in.
        Dim x1 As Double = Math.Min(inLine.Pt1.X, inLine.Pt2.X), x2 As Double = Math.Max(inLine.Pt1.X, inLine.Pt2.X)
        Dim y1 As Double = Math.Min(inY1, inY2), y2 As Double = Math.Max(inY1, inY2)
        FinishMake(New List(Of sPoint2D) From {New sPoint2D(x1, y1), New sPoint2D(x2, y1), New sPoint2D(x2, y2), New sPoint2D(x1, y2)}, inIsHole)
    End Sub

    Private Sub FinishMake(ByVal inRing As List(Of sPoint2D), ByVal inIsHole As Boolean)
        ' SetRing closes the ring. IsHole does not change the corner order here.
        SetRing(inRing)
        IsHole = inIsHole
        Alive = True
    End Sub

    Public Function ToGMArea() As sGMArea
        ' Uses the open ring, so the closing repeat is not passed on. Slots 1 to r.Count are
        ' filled, and every point gets LevelZ as its Z.
        Dim r As List(Of sPoint2D) = Ring()
        ToGMArea = New sGMArea(r.Count)
        For i As Integer = 1 To r.Count
            ToGMArea.Points.Points(i) = New sGMPoint(r(i - 1).X, r(i - 1).Y, LevelZ, "")
        Next
        ToGMArea.DispTag = DispTag
    End Function

    '---------------------------------------------------------------- Clipper2 hand-over
    Friend Function ToPathD() As PathD
        ' Clipper treats a polygon path as closed, so the ring is passed without its closing
        ' repeat.
        Dim p As New PathD
        For Each pt As sPoint2D In Ring()
            p.Add(New PointD(pt.X, pt.Y))
        Next
        Return p
    End Function

    ''' <summary>
    ''' Polygons from Clipper paths, each a copy of this one's tags and drawing; holes come back
    ''' with IsHole set.
    ''' </summary>
    Friend Function FromPathsD(ByVal inPaths As PathsD) As sPolygons2D
        FromPathsD = New sPolygons2D(0)
        For Each path As PathD In inPaths
            ' Paths with fewer than three points enclose no area and are skipped.
            If path.Count < 3 Then Continue For
            ' Copying Me carries IDName, ParentID, TopOrder, tags and drawing into every piece;
            ' only the points, IsHole and Alive are reset.
            Dim pg As sPolygon2D = Me
            Dim r As New List(Of sPoint2D)
            For Each pt As PointD In path
                r.Add(New sPoint2D(pt.x, pt.y))
            Next
            pg.SetRing(r)
            ' Clipper returns holes wound opposite to outer outlines, so the sign of the area
            ' tells the two apart.
            pg.IsHole = Clipper.Area(path) < 0
            pg.Alive = True
            FromPathsD.Add(pg)
        Next
    End Function

    ''' <summary>
    ''' The overlap of this polygon and inPg.
    ''' </summary>
    Public Function ClipPolygon(ByVal inPg As sPolygon2D) As sPolygons2D
        Dim s As New PathsD From {inPg.ToPathD}
        Dim c As New PathsD From {ToPathD()}
        ' The pieces are built from inPg, so they carry inPg's tags and drawing, not this
        ' polygon's. ClipPrecision makes Clipper round coordinates to four decimals.
        Return inPg.FromPathsD(Clipper.Intersect(s, c, FillRule.NonZero, ClipPrecision))
    End Function

    ''' <summary>
    ''' This polygon less inPg; a hole wholly inside comes back as a second polygon with IsHole.
    ''' </summary>
    Public Function Subtract(ByVal inPg As sPolygon2D) As sPolygons2D
        Dim s As New PathsD From {ToPathD()}
        Dim c As New PathsD From {inPg.ToPathD}
        ' Unlike ClipPolygon, the pieces here copy this polygon's own fields.
        Return FromPathsD(Clipper.Difference(s, c, FillRule.NonZero, ClipPrecision))
    End Function

    ''' <summary>
    ''' Offsets the outline outwards by inDist (inwards when negative) with mitred corners. When a
    ''' shrink splits it, the largest piece is kept; when it vanishes, the outline is emptied.
    ''' </summary>
    Public Sub Expand(ByVal inDist As Double)
        Dim p As PathD = ToPathD()
        ' An outline with fewer than three corners is left unchanged.
        If p.Count < 3 Then Exit Sub
        Dim ccw As Boolean = Clipper.Area(p) > 0
        ' The path is made counter-clockwise before the offset and turned back afterwards. That
        ' way the sign of inDist means the same for either winding, and the stored winding does
        ' not change.
        If Not ccw Then p.Reverse()
        ' A miter limit of 1000 keeps corners pointed rather than squared, except at very sharp
        ' angles. The square 0..2 with inDist 1 becomes −1..3.
        Dim res As PathsD = Clipper.InflatePaths(New PathsD From {p}, inDist, JoinType.Miter, EndType.Polygon, 1000.0, ClipPrecision)
        Dim best As PathD = Nothing
        For Each q As PathD In res
            ' Only positive-area results count, so holes produced by the offset are ignored.
            If Clipper.Area(q) > 0 AndAlso (best Is Nothing OrElse Clipper.Area(q) > Clipper.Area(best)) Then best = q
        Next
        Dim r As New List(Of sPoint2D)
        If best IsNot Nothing Then
            If Not ccw Then best.Reverse()
            For Each pt As PointD In best
                r.Add(New sPoint2D(pt.x, pt.y))
            Next
        End If
        ' When nothing survives, SetRing with an empty list empties Points, but Alive is left as
        ' it was.
        SetRing(r)
    End Sub

    '---------------------------------------------------------------- iGraphicEntity2D
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        ' The transforms work on every stored point, the closing repeat included, so the ring
        ' stays closed.
        Points.Move(inDx, inDy)
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        Points.Rotate(inAngle)
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
        Points.Rotate(inCX, inCY)
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        Points.Scale(inDx, inDy)
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        Points.UpdateBounds(inBound)
    End Sub

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
        ' Starts from an empty bounds and grows it over every stored point.
        GetBounds = New sBounds2D(0)
        UpdateBounds(GetBounds)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D
        If Not Alive Then Return False
        ' Edges come from the open ring plus the Mod wrap, so the closing edge is drawn once
        ' whether or not Points ends closed.
        Dim r As List(Of sPoint2D) = Ring()
        For i As Integer = 0 To r.Count - 1
            Dim q As sPoint2D = r((i + 1) Mod r.Count)
            inViewer.DrawLine(inPaper, DrawProps, r(i).X, r(i).Y, q.X, q.Y)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Picked when the point is inside or on the outline.
    ''' </summary>
    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        Return CheckPointInside(New sPoint2D(inX, inY))
    End Function

    Public Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        ' The polygon is picked only when every stored point lies inside or on the rectangle.
        Return New sPolygon2D(inRect).CheckInside(Me)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML
        ' Only the points and Alive are reset; fields absent from the file keep their current
        ' values. Reading stops at inEndTag, at "/Polygon2D" or at end of file, and always returns
        ' True.
        Points = New sPoints2D(0)
        Alive = True
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName", "Caption" : IDName = inFile.ValString
                Case "IsHole" : IsHole = inFile.ValBool
                Case "LevelZ" : LevelZ = inFile.ValDouble
                Case "DispTag" : DispTag = inFile.ValString
                Case "Tag" : Tag = inFile.ValString
                ' "Pt" holds the coordinates as comma-separated attribute values, the same form
                ' WriteToXML writes.
                Case "Pt", "Point" : Points.Add(New sPoint2D(inFile.AttributesDouble(",")) With {.Alive = True})
                Case "Point2DFull"
                    Dim p As New sPoint2D(0, 0)
                    p.ReadFromXML(inFile, "/Point2DFull")
                    Points.Add(p)
                Case inEndTag, "/Polygon2D" : Exit While
            End Select
        End While
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML
        ' A custom XMLTag is closed only through the caller's inEndTag on reading, since the
        ' fallback end tag is "/Polygon2D".
        If XMLTag = "" Then XMLTag = "Polygon2D"
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            ' Only values that differ from their defaults are written; ReadFromXML leaves fields
            ' that are not in the file as they are.
            If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
            If IsHole Then .WriteValueLine("IsHole", "True", inTabs + 1)
            If LevelZ <> 0 Then .WriteValueLine("LevelZ", cApp.DblToStr(LevelZ), inTabs + 1)
            If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
            If Tag <> "" Then .WriteValueLine("Tag", Tag, inTabs + 1)
            For i As Integer = 1 To Points.Count
                Points.Points(i).WriteAttributesToXML(inFile, inTabs + 1, "Pt")
            Next
            .WriteNodeEnd(XMLTag, inTabs)
        End With
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        inGRF.WritePolygon2D(Me)
        Return FunctionResponse.OK
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
    End Function

    Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
        Get
            Return DispTag
        End Get
        Set(ByVal value As String)
            DispTag = value
        End Set
    End Property

    Public Property DrawProperties As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            Return DrawProps
        End Get
        Set(ByVal value As sDrawProperties)
            DrawProps = value
        End Set
    End Property

    Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            Return TextProps
        End Get
        Set(ByVal value As sTextProperties)
            TextProps = value
        End Set
    End Property

    Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
    Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd

    Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            Return Alive
        End Get
        Set(ByVal value As Boolean)
            Alive = value
        End Set
    End Property

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
        Points.FlipAboutAxis(inAxis, False)
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine
        Points.FlipAboutLine(inLine, False)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    ''' <summary>
    ''' One polygon holds one outline: the largest retained piece is kept, or it dies.
    ''' </summary>
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        Dim pgs As sPolygons2D
        ' Inside keeps the overlap and Outside keeps this polygon minus inPg. None yields nothing,
        ' so the polygon dies. Any other mode returns with the outline unchanged.
        Select Case inRetain
            Case ClipReturnTypes.Inside : pgs = ClipPolygon(inPg)
            Case ClipReturnTypes.Outside : pgs = Subtract(inPg)
            Case ClipReturnTypes.None : pgs = New sPolygons2D(0)
            Case Else : Exit Sub
        End Select
        ' Hole pieces never win. Among the outer pieces the largest by area replaces Points; the
        ' remaining pieces are dropped, and all other fields stay as they were.
        Dim best As Integer = 0
        For i As Integer = 1 To pgs.Count
            If Not pgs.Polygons(i).IsHole AndAlso (best = 0 OrElse pgs.Polygons(i).ComputeArea > pgs.Polygons(best).ComputeArea) Then best = i
        Next
        If best = 0 Then
            Alive = False
        Else
            Points = pgs.Polygons(best).Points
        End If
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
    End Sub

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        Return GrEntityTypes.sPolygon2D.ToString
    End Function

    ''' <summary>
    ''' ExactMatch when the corners match one for one (same start and order), PartailMatch when the
    ''' same corners run from another start or the other way round, else NoMatch.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Works on open rings, so a closing repeat on either side does not change the result.
        ' Rings of different size, and empty rings, never match.
        If Not TypeOf obj Is sPolygon2D Then Return ObjectCompareResults.NoMatch
        Dim a As List(Of sPoint2D) = Ring(), b As List(Of sPoint2D) = CType(obj, sPolygon2D).Ring()
        If a.Count <> b.Count Or a.Count = 0 Then Return ObjectCompareResults.NoMatch
        ' Direction 1 walks b forwards and −1 walks it backwards, each from every start offset s.
        For dirn As Integer = 1 To -1 Step -2
            For s As Integer = 0 To a.Count - 1
                Dim ok As Boolean = True
                For i As Integer = 0 To a.Count - 1
                    ' VB's Mod keeps the sign of the dividend, so n is added back to wrap negative
                    ' indices. With n=4, s=0, dirn=−1 and i=1, the index is (−1 + 4) Mod 4 = 3.
                    If Not a(i).CheckOnPoint(b(((s + dirn * i) Mod a.Count + a.Count) Mod a.Count)) Then ok = False : Exit For
                Next
                ' Only the forward walk from offset 0 is an exact match; any other offset or the
                ' reverse direction is partial.
                If ok Then Return If(s = 0 And dirn = 1, ObjectCompareResults.ExactMatch, ObjectCompareResults.PartailMatch)
            Next
        Next
        Return ObjectCompareResults.NoMatch
    End Function

End Structure
