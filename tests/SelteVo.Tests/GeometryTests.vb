Imports SelteVo
Imports SelteVo.Globals

' The 2D and 3D geometry the detailing jobs rest on; every expected value is worked out by hand.
Public Class GeometryTests

    Public Sub New()
        cApp.Tol = New sTolerances   ' default merge tolerance 0.001
    End Sub

    ' "x,y x,y ..." as a polygon (1-based corners, not closed).
    Private Shared Function Pg(ByVal inPts As String) As sPolygon2D
        Dim s() As String = inPts.Split(" "c)
        Dim pts(s.Length) As sPoint2D
        For i As Integer = 1 To s.Length
            Dim v() As String = s(i - 1).Split(","c)
            pts(i) = New sPoint2D(CDbl(v(0)), CDbl(v(1)))
        Next
        Return New sPolygon2D(pts)
    End Function

    Private Shared Sub Near(ByVal inX As Double, ByVal inY As Double, ByVal inPt As sPoint2D, Optional ByVal inTol As Double = 0.000001)
        Assert.True(Math.Abs(inPt.X - inX) <= inTol AndAlso Math.Abs(inPt.Y - inY) <= inTol,
                    String.Format("expected ({0}, {1}), got ({2}, {3})", inX, inY, inPt.X, inPt.Y))
    End Sub

    '------------------------------------------------------------------ lines
    <Theory>
    <InlineData(0, 0, 4, 4, 0, 4, 4, 0, LineLineChecks.Intersect, 2, 2)>
    <InlineData(0, 0, 1, 1, 4, 0, 3, 1, LineLineChecks.OutofSegment, 2, 2)>
    <InlineData(0, 0, 4, 0, 0, 1, 4, 1, LineLineChecks.Parallel, Double.NaN, Double.NaN)>
    <InlineData(0, 0, 4, 0, 2, 0, 6, 0, LineLineChecks.SameRay, Double.NaN, Double.NaN)>
    Public Sub LineLineIntersection(x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double,
                                    x4 As Double, y4 As Double, expected As LineLineChecks, px As Double, py As Double)
        Dim pts() As sPoint2D = Nothing
        Assert.Equal(expected, New sLine2D(x1, y1, x2, y2).CheckIntersectionWithLine(New sLine2D(x3, y3, x4, y4), pts))
        If Not Double.IsNaN(px) Then Near(px, py, pts(1))
    End Sub

    ' Line (0,0)-(4,3), length 5: a point 0.1 above it in Y is 0.08 away.
    <Theory>
    <InlineData(2, 1.5005, -1, True)>
    <InlineData(2, 1.6, -1, False)>
    <InlineData(2, 1.6, 0.1, True)>
    <InlineData(8, 6, -1, False)>
    Public Sub PointOnLine(x As Double, y As Double, tol As Double, expected As Boolean)
        Dim ln As New sLine2D(0, 0, 4, 3)
        Assert.Equal(expected, If(tol < 0, ln.IsPointOnLine(New sPoint2D(x, y)), ln.IsPointOnLine(New sPoint2D(x, y), tol)))
    End Sub

    <Fact>
    Public Sub OffsetAndExtendToMeet()
        Dim ln As New sLine2D(0, 0, 4, 0)
        Dim a As sLine2D = ln.GetOffsetLine(1.0)     ' left of Pt1 -> Pt2
        Near(0, 1, a.Pt1) : Near(4, 1, a.Pt2)
        a = ln.GetOffsetLine(-1.0)
        Near(0, -1, a.Pt1) : Near(4, -1, a.Pt2)
        ' Through a point: (0,5) is 4 to the left of (0,0)-(4,3), so the shift is 4 * (-3,4)/5.
        a = New sLine2D(0, 0, 4, 3).GetOffsetLine(New sPoint2D(0, 5))
        Near(-2.4, 3.2, a.Pt1) : Near(1.6, 6.2, a.Pt2)
        ' A callout leg (4,2)-(8,2) extended back to the leader (0,0)-(4,4) meets it at (2,2).
        Dim leg As New sLine2D(4, 2, 8, 2)
        leg.ExtendToMeet(New sLine2D(0, 0, 4, 4))
        Near(2, 2, leg.Pt1) : Near(8, 2, leg.Pt2)
        ' Parallel lines never meet: the leg stays.
        leg.ExtendToMeet(New sLine2D(0, 5, 4, 5))
        Near(2, 2, leg.Pt1) : Near(8, 2, leg.Pt2)
    End Sub

    ' Flipped about a line, a point lands on its mirror image across it: (1, 0) about y = x is
    ' (0, 1); about y = x + 1, through (0, 1), it is (-1, 2), and a line's ends go with it.
    <Fact>
    Public Sub FlipAboutALineMirrorsAcrossIt()
        Dim p As New sPoint2D(1, 0)
        p.FlipAboutLine(New sLine2D(0, 0, 2, 2))
        Near(0, 1, p)
        Dim ln As New sLine2D(1, 0, 3, 0)
        ln.FlipAboutLine(New sLine2D(0, 1, 1, 2))
        Near(-1, 2, ln.Pt1) : Near(-1, 4, ln.Pt2)
    End Sub

    '------------------------------------------------------------------ polygons
    Private Const LShape As String = "0,0 4,0 4,1 1,1 1,3 0,3"     ' area 4 + 2, centroid (9/6, 6/6)

    <Theory>
    <InlineData(LShape, 6, 1.5, 1)>
    <InlineData("0,3 1,3 1,1 4,1 4,0 0,0", 6, 1.5, 1)>
    Public Sub AreaAndCentroid(pts As String, area As Double, cx As Double, cy As Double)
        Dim p As sPolygon2D = Pg(pts)
        Assert.Equal(area, p.ComputeArea, 9)
        Near(cx, cy, p.Centroid)
        p.ClosePolygon()                            ' the closing repeat changes nothing
        Assert.Equal(area, p.ComputeArea, 9)
        Near(cx, cy, p.Centroid)
    End Sub

    <Theory>
    <InlineData(LShape, 0.5, 2.5, True)>
    <InlineData(LShape, 2, 2, False)>
    <InlineData(LShape, 1, 2, True)>
    Public Sub PointInside(pts As String, x As Double, y As Double, expected As Boolean)
        Assert.Equal(expected, Pg(pts).CheckPointInside(New sPoint2D(x, y)))
    End Sub

    ' The line y = 2 crosses the upright arm of the L (x 0..1) only.
    <Theory>
    <InlineData(ClipReturnTypes.Inside, "0,2,1,2")>
    <InlineData(ClipReturnTypes.Outside, "-1,2,0,2 1,2,5,2")>
    Public Sub ClipLineByPolygon(retain As ClipReturnTypes, pieces As String)
        Dim r As sLines2D = Pg(LShape).ClipLine(New sLine2D(-1, 2, 5, 2), retain)
        Dim s() As String = pieces.Split(" "c)
        Assert.Equal(s.Length, r.Count)
        For i As Integer = 1 To s.Length
            Dim v() As Double = Array.ConvertAll(s(i - 1).Split(","c), Function(t) CDbl(t))
            Near(v(0), v(1), r.Lines(i).Pt1) : Near(v(2), v(3), r.Lines(i).Pt2)
        Next
    End Sub

    <Fact>
    Public Sub ClipPolygonKeepsTheOverlap()
        ' L and the band 0..4 x 0..2 overlap in 4 x 1 plus 1 x 1.
        Dim r As sPolygons2D = Pg("0,0 4,0 4,2 0,2").ClipPolygon(Pg(LShape))
        Assert.Equal(1, r.Count)
        Assert.False(r.Polygons(1).IsHole)
        Assert.Equal(5.0, r.Polygons(1).ComputeArea, 6)
        Near(1.7, 0.7, r.Polygons(1).Centroid)      ' (4*(2,0.5) + 1*(0.5,1.5)) / 5
        Assert.Equal(0, Pg("5,5 6,5 6,6").ClipPolygon(Pg(LShape)).Count)
    End Sub

    <Fact>
    Public Sub SubtractHoleAndNotch()
        Dim outer As sPolygon2D = Pg("0,0 10,0 10,10 0,10")
        Dim r As sPolygons2D = outer.Subtract(Pg("4,4 6,4 6,6 4,6"))
        Assert.Equal(2, r.Count)
        Dim hole As Integer = If(r.Polygons(1).IsHole, 1, 2)
        Assert.True(r.Polygons(hole).IsHole)
        Assert.False(r.Polygons(3 - hole).IsHole)
        Assert.Equal(4.0, r.Polygons(hole).ComputeArea, 6)
        Assert.Equal(100.0, r.Polygons(3 - hole).ComputeArea, 6)
        ' A notch over the edge (x 8..10, y 0..3 inside) takes 6 off.
        r = outer.Subtract(Pg("8,-1 12,-1 12,3 8,3"))
        Assert.Equal(1, r.Count)
        Assert.Equal(94.0, r.Polygons(1).ComputeArea, 6)
    End Sub

    ' Overlap of (0..2.125 x 0..1) and (1..3 x 0.5..1.5) is 1.125 x 0.5: 2.125 + 2 - 0.5625.
    <Theory>
    <InlineData("0,0 2.125,0 2.125,1 0,1", "1,0.5 3,0.5 3,1.5 1,1.5", 1, 3.5625)>
    <InlineData("0,0 1,0 1,1 0,1", "2,0 3,0 3,2 2,2", 2, 3)>
    Public Sub MergeTwoPolygons(pts1 As String, pts2 As String, count As Integer, area As Double)
        Dim pgs As New sPolygons2D(0)
        pgs.Add(Pg(pts1))
        pgs.Add(Pg(pts2))
        pgs.Merge()
        Assert.Equal(count, pgs.Count)
        Dim total As Double
        For i As Integer = 1 To pgs.Count
            Assert.False(pgs.Polygons(i).IsHole)
            total += pgs.Polygons(i).ComputeArea
        Next
        Assert.Equal(area, total, 6)
    End Sub

    '------------------------------------------------------------------ XML
    <Fact>
    Public Sub XmlWriteThenReadGivesTheSameShapes()
        Dim f As String = Path.Combine(Path.GetTempPath(), "sv_geo_" & Guid.NewGuid().ToString("N") & ".xml")
        Dim ln As New sLine2D(1 / 3, -2.125, 1000000.75, 0.1)
        Dim pl As sPolygon2D = Pg("0,0 4.5,0 4.5,1.2 1.1,3 0,3")
        Dim pgs As New sPolygons2D(0)
        pgs.Add(Pg("0,0 10,0 10,10 0,10"))
        Dim h As sPolygon2D = Pg("4,4 6,4 6,6 4,6")
        h.IsHole = True
        pgs.Add(h)
        ' A transform keeps its shift, Z offset and rotation; a dimension line and a callout their
        ' IDName and Tag.
        Dim t As New sTransforms2D(0)
        t.Dx = 2 : t.ZOffset = 5 : t.Rz = 30
        Dim dl As New sDimLine2D("12", 0, 0, 4, 0) With {.IDName = "D7", .Tag = "Top"}
        Dim co As New sCallOut2D("4-#5", 2, 3, 4, 1) With {.IDName = "C3", .Tag = "Bars"}
        ' A point keeps its draw properties, a plank its movement, a parameter its flags and type.
        Dim pt As New sPoint2D(1, 2) With {.DrawProps = New sDrawProperties(Drawing.Color.Blue, 2.0)}
        Dim pk As New sGMPlank With {.MidPlane = New sGMAreas(0), .Movement = New sMovement With {.MoveType = "Swing", .MaxVal = 90}}
        Dim op As New sObjParams(1)
        op.Params(1) = New sObjParam With {.IDName = "Cover", .Editable = True, .Visible = True, .DataType = "Number"}
        Dim x As New cXMLFile(f, OpenMode.Output)
        x.WriteNodeStart("Shapes", 0)
        ln.WriteToXML(x, 1)
        pl.WriteToXML(x, 1)
        pgs.WriteToXML(x, 1)
        t.WriteToXML(x, 1)
        dl.WriteToXML(x, 1)
        co.WriteToXML(x, 1)
        pt.WriteToXML(x, 1) : pk.WriteToXML(x, 1) : op.WriteToXML(x, 1)
        x.WriteNodeEnd("Shapes", 0)
        x.CloseFile()

        Dim ln2 As New sLine2D(0, 0, 0, 0), pg2 As New sPolygon2D(0), pgs2 As New sPolygons2D(0)
        Dim t2 As New sTransforms2D(0), dl2 As New sDimLine2D(""), co2 As New sCallOut2D("")
        Dim pt2 As New sPoint2D(0, 0), pk2 As New sGMPlank, op2 As New sObjParams(0)
        x = New cXMLFile(f, OpenMode.Input)
        While Not x.EOF
            x.ReadNextLine()
            Select Case x.TagText
                Case "Line2D" : ln2.ReadFromXML(x, "/Line2D")
                Case "Polygon2D" : pg2.ReadFromXML(x, "/Polygon2D")
                Case "Polygons2D" : pgs2.ReadFromXML(x, "/Polygons2D")
                Case "Transformation" : t2.ReadFromXML(x, "/Transformation")
                Case "DimLine" : dl2.ReadFromXML(x, "/DimLine")
                Case "Callout" : co2.ReadFromXML(x, "/Callout")
                Case "Point2DFull" : pt2.ReadFromXML(x, "/Point2DFull")
                Case "Plank" : pk2.ReadFromXML(x, "/Plank")
                Case "ObjParameters" : op2.ReadFromXML(x, "/ObjParameters")
            End Select
        End While
        x.CloseFile()
        File.Delete(f)

        Assert.True(ln2.IsSameAsLine(ln, 0.000000001))
        Assert.Equal(ObjectCompareResults.ExactMatch, CType(pg2.CompareTo(pl), ObjectCompareResults))
        Assert.Equal(2, pgs2.Count)
        For i As Integer = 1 To 2
            Assert.Equal(ObjectCompareResults.ExactMatch, CType(pgs2.Polygons(i).CompareTo(pgs.Polygons(i)), ObjectCompareResults))
            Assert.Equal(pgs.Polygons(i).IsHole, pgs2.Polygons(i).IsHole)
        Next
        Assert.Equal({2.0, 5.0, 30.0}, {t2.Dx, t2.ZOffset, t2.Rz})
        Assert.Equal({"D7", "Top", "C3", "Bars"}, {dl2.IDName, dl2.Tag, co2.IDName, co2.Tag})
        Assert.Equal({Drawing.Color.Blue.ToArgb, 2}, {pt2.DrawProps.LineColor.ToArgb, CInt(pt2.DrawProps.LineWidth)})
        Assert.Equal({"Swing", "90"}, {pk2.Movement.MoveType, pk2.Movement.MaxVal.ToString})
        Assert.Equal({"True", "True", "Number"}, {op2.Params(1).Editable.ToString, op2.Params(1).Visible.ToString, op2.Params(1).DataType})
    End Sub

    ' A file read into a cXMLArray reads back line by line to its last line, then reports its end.
    <Fact>
    Public Sub XmlArrayReadsAFileBackToItsEnd()
        Dim f As String = Path.Combine(Path.GetTempPath(), "sv_geo_" & Guid.NewGuid().ToString("N") & ".xml")
        File.WriteAllLines(f, {"<Shapes>", "<Caption>A</Caption>", "</Shapes>"})
        Dim a As New cXMLArray
        a.ReadFromFile(f)
        File.Delete(f)
        a.GotoBegining()
        Dim lines As New List(Of String)
        While Not a.EOF
            lines.Add(a.ReadNextLine())
        End While
        Assert.Equal({"<Shapes>", "<Caption>A</Caption>", "</Shapes>"}, lines)
    End Sub

    ' Fractional margins are taken of the box as it was: 10 x 4 with 10% each side gives 12 x 4.8.
    <Fact>
    Public Sub FractionalMarginsUseTheBoxSizeBeforeTheMove()
        Dim b As New sBounds2D(0.0, 0.0, 10.0, 4.0)
        b.AdjustByMargins(New sMargins2D(0.1, 0.1, 0.1, 0.1, False))
        Assert.Equal({-1.0, -0.4, 11.0, 4.4}, {b.MinX, b.MinY, b.MaxX, b.MaxY}.Select(Function(v) Math.Round(v, 9)))
    End Sub

    ' Bounds read from their own section stop at the end tag given, not past what follows it.
    <Fact>
    Public Sub BoundsReadTheirSectionToTheEndTagGiven()
        Dim f As String = Path.Combine(Path.GetTempPath(), "sv_geo_" & Guid.NewGuid().ToString("N") & ".xml")
        File.WriteAllLines(f, {"<Extent>", "</Extent>", "<Caption>Next</Caption>", "</TextBox>"})
        Dim x As New cXMLFile(f, OpenMode.Input)
        x.ReadNextLine()
        Dim b As New sBounds2D(0.0)
        b.ReadFromXML(x, "/Extent")
        x.ReadNextLine()
        Dim after As String = x.TagText
        x.CloseFile()
        File.Delete(f)
        Assert.Equal("Caption", after)
    End Sub

    '------------------------------------------------------------------ 3D
    ' A wall face standing on its plan line, from the panel bottom Z 1 to Z 4, is moved to the line's
    ' start and turned by its mid-plane normal onto Z, as sEDWallPanel does for its elevation: the
    ' elevation runs along the wall in X from 0 to the length, and up in Y from 0 to the height 3.
    <Fact>
    Public Sub WallFaceTurnedIntoElevation()
        Dim cl As New sLine2D(1, 1, 4, 5)
        Dim face As New sGMArea(cl, 1, 4)
        Dim mat As sMatrix = mVectors.GetMatrixForVectorToGlobalZ(face.ToPlane().UnitNormal)
        Dim a As sGMArea = face.Duplicate
        a.Move(-cl.Pt1.X, -cl.Pt1.Y, -1)
        a.TransformByMatrix(mat)
        Dim p As sPolygon2D = a.ToPolygon2D(CoordinateTypes.Model)
        Assert.Equal(0.0, p.LevelZ, 4)
        Near(0, 0, p.Points(1), 0.0001)
        Near(5, 0, p.Points(2), 0.0001)
        Near(5, 3, p.Points(3), 0.0001)
        Near(0, 3, p.Points(4), 0.0001)
    End Sub

    ' View matrix: move (-1,-2,0), then turn 90 degrees about Z ((x,y) -> (-y,x)).
    <Fact>
    Public Sub ProjectAreasAndLinesTo2D()
        Dim m As sMatrix = sMatrix.Multiply(sMatrix.Translation(-1, -2, 0), sMatrix.RotationZ(Math.PI / 2))
        Dim ln As New sGMLine(1, 2, 0, 4, 6, 3)
        ln.ProjectByMatrix(m)
        Dim l2 As sLine2D = ln.ToLine2D()
        Near(0, 0, l2.Pt1, 0.0001) : Near(-4, 3, l2.Pt2, 0.0001)
        Assert.Equal(1.5, l2.LevelZ, 4)
        Near(1, 2, ln.ToLine2D(CoordinateTypes.Model).Pt1)     ' the model stays

        Dim areas As New sGMAreas(0)
        Dim sq As New sGMArea(4)
        sq.Points.Points(1) = New sGMPoint(1, 2, 5) : sq.Points.Points(2) = New sGMPoint(3, 2, 5)
        sq.Points.Points(3) = New sGMPoint(3, 4, 5) : sq.Points.Points(4) = New sGMPoint(1, 4, 5)
        areas.AddArea(sq)
        areas.ProjectByMatrix(m)
        Dim p As sPolygon2D = areas(1).ToPolygon2D(CoordinateTypes.Projected)
        Assert.Equal(4.0, p.ComputeArea, 4)
        Near(-1, 1, p.Centroid, 0.0001)
        Assert.Equal(5.0, p.LevelZ, 4)
        Near(2, 3, areas(1).ToPolygon2D(CoordinateTypes.Model).Centroid)
    End Sub

End Class
