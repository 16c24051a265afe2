Imports System.Drawing
Imports ZENLELIX.ZenvoTia

<Collection("ZenvoTia core")>
Public Class SectionPropsTests
    ' A polygon of E = G = 1 through the (x, y) pairs; r gives every corner that fillet radius.
    Private Shared Function Poly(ParamArray xy() As Double) As cPropCalcPoly
        ' Same as PolyR with a fillet radius of 0, that is, sharp corners.
        Return PolyR(0, xy)
    End Function

    Private Shared Function PolyR(r As Double, ParamArray xy() As Double) As cPropCalcPoly
        ' With E = G = 1, transformed and plain geometric properties coincide, so closed forms
        ' apply directly.
        Dim p As New cPropCalcPoly With {.MaterialE = 1, .MaterialG = 1}
        ' Reads the values as (x, y) pairs; an odd count throws IndexOutOfRangeException at xy(i +
        ' 1).
        For i = 0 To xy.Length - 1 Step 2
            p.Points.Add(New cPropCalcPolyPoint With {.X = xy(i), .Y = xy(i + 1), .Radius = r})
        Next
        Return p
    End Function

    ''' <summary>
    ''' Creates a new model first, then computes the properties of the one polygon. Bars default to
    ''' an empty list, and CalculateProperty must report success.
    ''' </summary>
    Private Shared Function Calc(p As cPropCalcPoly, thickness As Double, torsion As Boolean, Optional bars As List(Of cPropCalcRebar) = Nothing) As cPropCalcResult
        CoreFixture.NewModel() ' CalcFrameProp reads the model's length unit
        Dim res As New cPropCalcResult
        Dim polys As New List(Of cPropCalcPoly) From {p}
        Assert.True(cPropCalc.CalculateProperty(1, 1, polys, If(bars, New List(Of cPropCalcRebar)), res, thickness, False, torsion))
        Return res
    End Function

    ''' <summary>
    ''' The tolerance is relative to expected, so expected = 0 leaves a range of zero width and
    ''' needs an exact match.
    ''' </summary>
    Private Shared Sub Near(expected As Double, actual As Double, relTol As Double)
        Assert.InRange(actual, expected - Math.Abs(expected) * relTol, expected + Math.Abs(expected) * relTol)
    End Sub

    Public Shared ReadOnly Property Shapes As IEnumerable(Of Object())
        Get
            Return {
                New Object() {"I 10 x 10, flanges 1, web 0.5", Poly(0, 0, 10, 0, 10, 1, 5.25, 1, 5.25, 9, 10, 9, 10, 10, 0, 10, 0, 9, 4.75, 9, 4.75, 1, 0, 1), 24.0, 428.0, 166.75, 0.000000001},
                New Object() {"box 10 x 10, hole 8 x 8", Poly(0, 0, 10, 0, 10, 10, 0, 10, 0, 0, 1, 1, 1, 9, 9, 9, 9, 1, 1, 1), 36.0, 492.0, 492.0, 0.000000001},
                New Object() {"circle D 10 (square with fillets)", PolyR(5, 0, 0, 10, 0, 10, 10, 0, 10), Math.PI * 25, Math.PI * 10 ^ 4 / 64, Math.PI * 10 ^ 4 / 64, 0.002}}
        End Get
    End Property

    <Theory>
    <MemberData(NameOf(Shapes))>
    Public Sub AreaAndInertiasEqualClosedForm(name As String, p As cPropCalcPoly, area As Double, i33 As Double, i22 As Double, tol As Double)
        Dim res = Calc(p, 1, False)
        Near(area, res.Area, tol)
        Near(i33, res.I33, tol)
        Near(i22, res.I22, tol)
        ' Every shape is symmetric about both axes, so the product of inertia must be about zero.
        Assert.True(Math.Abs(res.I23) < 0.000001 * i33, name)
    End Sub

    <Fact>
    Public Sub RotatedRectangleGivesPrincipalInertiasAndAngle()
        ' 6 x 2, long side turned 30 degrees from X: Imax = 2*6^3/12 about the short side's direction.
        Dim c = Math.Cos(Math.PI / 6), s = Math.Sin(Math.PI / 6)
        ' Rotates the 6 x 2 corners by 30 degrees and shifts them by (10, 10); principal values do
        ' not depend on position, so Imax = 2*6^3/12 = 36 and Imin = 6*2^3/12 = 4.
        Dim pts = {0.0, 0.0, 6.0, 0.0, 6.0, 2.0, 0.0, 2.0}
        Dim xy(7) As Double
        For i = 0 To 6 Step 2
            xy(i) = 10 + pts(i) * c - pts(i + 1) * s : xy(i + 1) = 10 + pts(i) * s + pts(i + 1) * c
        Next
        Dim res = Calc(Poly(xy), 2, False)
        Near(36.0, res.Imax, 0.000000001)
        Near(4.0, res.Imin, 0.000000001)
        Near(60.0, res.MajorAlpha, 0.000000001)
    End Sub

    <Fact>
    Public Sub TorsionConstantOfThinWalledBox()
        ' Bredt: 10 x 10 box, wall 0.5, J = 4 Am^2 t / s with the mid-line.
        Dim box = Poly(0, 0, 10, 0, 10, 10, 0, 10, 0, 0, 0.5, 0.5, 0.5, 9.5, 9.5, 9.5, 9.5, 0.5, 0.5, 0.5)
        ' Mid-line is 9.5 square: Am = 9.5^2, s = 4*9.5 = 38, so J = 4*9.5^4*0.5/38 ≈ 428.7,
        ' allowed within 5%.
        Near(4 * 9.5 ^ 4 * 0.5 / 38, Calc(box, 0.5, True).Torsion, 0.05)
    End Sub

    <Fact>
    Public Sub RebarsGiveTransformedAreaAndInertias()
        ' 10 x 20 section with 4 bars of area 1 and modular ratio 8 at 3 and 8 from the centroid.
        Dim bars As New List(Of cPropCalcRebar)
        ' The section's centroid is (5, 10), so each bar is 3 off in x and 8 off in y. With a
        ' modular ratio of 8, each bar adds (8 - 1) * 1 = 7 to the transformed area.
        For Each xy In {({2.0, 2.0}), ({8.0, 2.0}), ({2.0, 18.0}), ({8.0, 18.0})}
            bars.Add(New cPropCalcRebar With {.X = xy(0), .Y = xy(1), .Area = 1, .MaterialE = 8, .MaterialG = 3})
        Next
        Dim res = Calc(Poly(0, 0, 10, 0, 10, 20, 0, 20), 10, False, bars)
        ' Each bar's own inertia is that of a circle of area 1, A^2/(4π) = 1/(4π). Scaled by 7 and
        ' taken over 4 bars, this gives 4*7/(4π).
        Dim own = 4 * 7 / (4 * Math.PI)
        Near(200 + 4 * 7, res.Area, 0.000000001)
        Near(10 * 20 ^ 3 / 12 + 4 * 7 * 8 ^ 2 + own, res.I33, 0.000000001)
        Near(20 * 10 ^ 3 / 12 + 4 * 7 * 3 ^ 2 + own, res.I22, 0.000000001)
    End Sub

    <Fact>
    Public Sub CalcPropTestGivesTheRectanglesPropertiesShearAreasAndTorsion()
        ' The library's sample run: a 24 x 36 rectangle with shear areas and torsion.
        CoreFixture.NewModel()
        Dim res = cPropCalc.CalcPropTest()
        ' 24 * 36 = 864, I33 = 24*36^3/12 = 93312, and I22 = 36*24^3/12 = 41472.
        Near(864.0, res.Area, 0.000000001)
        Near(93312.0, res.I33, 0.000000001)
        Near(41472.0, res.I22, 0.000000001)
        ' A rectangle's shear area is 5/6 of its area.
        Near(720.0, res.As2, 0.000001)
        Near(720.0, res.As3, 0.000001)
        ' Saint-Venant series for a 36 x 24 rectangle.
        Dim a = 36.0, b = 24.0, sum = 0.0
        ' The odd terms up to n = 41 are kept; the 2% tolerance covers the solver's mesh error.
        For n = 1 To 41 Step 2
            sum += Math.Tanh(n * Math.PI * a / (2 * b)) / n ^ 5
        Next
        Near(a * b ^ 3 / 3 * (1 - 192 / Math.PI ^ 5 * b / a * sum), res.Torsion, 0.02)
    End Sub

    <Fact>
    Public Sub CrossingLinesAndAPointOnAnArcAreFound()
        CoreFixture.NewModel() ' FindIntersectionPoint3D reads the model's length tolerance
        Dim rd1, rd2 As Double
        ' The lines (0,0)-(2,2) and (0,2)-(2,0) cross at (1,1), halfway along each, so both ratios
        ' are 0.5.
        Assert.True(xMath.FindIntersectionPoint3D(0, 0, 0, 2, 2, 0, 0, 2, 0, 2, 0, 0, rd1, rd2))
        Near(0.5, rd1, 0.000000001)
        Near(0.5, rd2, 0.000000001)
        ' The middle of a line lies on it at any angle tolerance.
        Dim rd, dist As Double
        Assert.True(xMath.PointOnLine2(1, 0, 0, 0, 0, 0, 2, 0, 0, 1, 0.01, rd, dist))
        ' Chord (0,0)-(8,0), radius 5, right side: centre (4,3), so (4,-2) is on the arc.
        Dim arcDist, xr, yr As Double
        Assert.True(xMath.PointOnArc2D(4, -2, 0, 0, 8, 0, 5, 2, 0.001, arcDist, xr, yr))
        ' From the centre, (0,0) lies along (-4,-3) and (4,-2) along (0,-5). The angle between
        ' them has cosine 15/25 = 0.6, which is atan2(4,3), so the arc length is 5*atan2(4,3).
        Near(5 * Math.Atan2(4, 3), arcDist, 0.000001)
    End Sub

    <Fact>
    Public Sub PointInTheGapBetweenTheProngsOfACombIsOutside()
        ' Three prongs x 0-1, 2-3 and 4-5 up to y 3 on a base up to y 1 (1-based arrays).
        Dim x = {0.0, 0, 5, 5, 4, 4, 3, 3, 2, 2, 1, 1, 0}
        Dim y = {0.0, 0, 0, 3, 3, 1, 1, 3, 3, 1, 1, 3, 3}
        Dim xpp As Double
        ' Index 0 of both arrays is padding. (3.5, 2) falls between the prongs at x 2-3 and 4-5,
        ' above the base, so it is outside; (4.5, 2) is inside the third prong.
        Assert.False(xMath.FindPointinPoly1Based(3.5, 2, 12, x, y, xpp))
        Assert.True(xMath.FindPointinPoly1Based(4.5, 2, 12, x, y, xpp))
    End Sub

    <Fact>
    Public Sub QuadraticWithComplexRootsAfterOneWithRealRootsGivesRealAndImaginaryParts()
        Dim r1, r2 As Double, isReal As Boolean
        ' x^2 - 3x + 2 has the real roots 1 and 2.
        Assert.True(xMath.SolveQuadratic(1, -3, 2, r1, r2, isReal))
        Assert.True(isReal)
        ' x^2 + 2x + 5 = 0 has the roots -1 +- 2i.
        Assert.True(xMath.SolveQuadratic(1, 2, 5, r1, r2, isReal))
        Assert.False(isReal)
        ' For complex roots, r1 holds the real part and r2 the imaginary part.
        Assert.Equal(-1.0, r1)
        Assert.Equal(2.0, r2)
    End Sub

    <Fact>
    Public Sub PackedSymmetricMatrixExpandsBackARowTransposesToAColumnAndOneOfThreeGivesThreeCombinations()
        Dim a = {{1.0, 2.0}, {2.0, 3.0}}, b() As Double = Nothing, back(1, 1) As Double
        ' The symmetric 2 x 2 matrix is packed row by row from its upper triangle into {1, 2, 3},
        ' and expanding with size 2 restores the full matrix.
        Assert.True(xMath.MatCondenseToColumns(a, b))
        Assert.Equal({1.0, 2.0, 3.0}, b)
        Assert.True(xMath.MatExpandfromColumns(b, back, 2))
        Assert.Equal(a, back)
        Dim t(,) As Double = Nothing
        Assert.True(xMath.MatTrans(t, {{1.0, 2.0, 3.0}}))
        Assert.Equal({{1.0}, {2.0}, {3.0}}, t)
        Dim c(,) As Boolean = Nothing, nc As Integer
        ' Choosing 1 of 3 gives 3 combinations; combination k has only entry k set.
        xMath.GetCombinations(c, nc, 1, 3)
        Assert.Equal(3, nc)
        Assert.True(c(1, 1) AndAlso c(2, 2) AndAlso c(3, 3))
    End Sub

    <Fact>
    Public Sub PureRedKeepsItsColourThroughHsl()
        Dim h, s, l As Double
        xColor.RGB2HSL(New xColor.ColorRGB(Color.Red), h, s, l)
        Assert.Equal(0.0, h)
        Assert.Equal(Color.Red.ToArgb(), CType(xColor.HSL2RGB(h, s, l), Color).ToArgb())
    End Sub

    <Fact>
    Public Sub ClockwiseMeshElementIsTurnedCounterclockwiseForTheTorsionSolver()
        ' The meshers give counterclockwise elements, so the check is called directly (it is private)
        ' with one triangle listed clockwise: (0,0), (0,1), (1,0).
        Dim asm = GetType(cPropCalc).Assembly
        ' Gets the private nested structures by name through reflection; the True argument makes
        ' GetType throw if a name is not found.
        Dim pointType = asm.GetType("ZENLELIX.ZenvoTia.modPolygonXY+S_PolyMeshPoint", True)
        Dim areaType = asm.GetType("ZENLELIX.ZenvoTia.modPolygonXY+S_PolyMeshArea", True)
        Dim points = Array.CreateInstance(pointType, 4)
        For Each xy In {({1.0, 0.0, 0.0}), ({2.0, 0.0, 1.0}), ({3.0, 1.0, 0.0})}
            Dim pt = CType(points.GetValue(CInt(xy(0))), ValueType) ' typed ValueType, so VB does not copy the box
            pointType.GetField("x").SetValue(pt, xy(1))
            pointType.GetField("y").SetValue(pt, xy(2))
            points.SetValue(pt, CInt(xy(0)))
        Next
        Dim areas = Array.CreateInstance(areaType, 2)
        Dim area = CType(areas.GetValue(1), ValueType)
        areaType.GetField("NumberPoints").SetValue(area, 3)
        ' Index 0 of Point is unused, so points 1, 2, 3 are (0,0), (0,1), (1,0), which run
        ' clockwise.
        areaType.GetField("Point").SetValue(area, New Integer() {0, 1, 2, 3})
        areas.SetValue(area, 1)
        ' The areas array is a reference type, so the method's changes to its element show up when
        ' it is read back through args(2).
        Dim args = New Object() {points, 1, areas}
        asm.GetType("ZENLELIX.ZenvoTia.modPropCalc", True).GetMethod("CheckMeshAreaPointsCounterclockwise", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, args)
        Dim turned = CType(areaType.GetField("Point").GetValue(CType(args(2), Array).GetValue(1)), Integer())
        ' The last two points are swapped to make the triangle counterclockwise: 1, 3, 2.
        Assert.Equal({0, 1, 3, 2}, turned)
    End Sub
End Class
