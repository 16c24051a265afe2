Imports System.IO
Imports ZENLELIX.QuickAnalysis
Imports ZENLELIX.ZenvoTia.QuickAnalysis

Public Class QuickAnalysisTests
    ' A w x h rectangle in nx x ny cells, counter-clockwise quads or each quad split in two triangles (node 4 = 0).
    Private Shared Function TorsionOfRectangle(w As Double, h As Double, nx As Integer, ny As Integer, triangles As Boolean, Optional ByRef stress(,) As Double = Nothing) As Double
        Dim nNode = (nx + 1) * (ny + 1), nElem = nx * ny * If(triangles, 2, 1)
        Dim x(nNode) As Double, y(nNode) As Double, node(nElem, 4) As Integer, g(nElem) As Double
        For j = 0 To ny
            For i = 0 To nx
                x(j * (nx + 1) + i + 1) = w * i / nx
                y(j * (nx + 1) + i + 1) = h * j / ny
            Next
        Next
        Dim e = 0
        For j = 0 To ny - 1
            For i = 0 To nx - 1
                Dim a = j * (nx + 1) + i + 1, b = a + 1, c = a + nx + 2, d = a + nx + 1
                If triangles Then
                    e += 1 : node(e, 1) = a : node(e, 2) = b : node(e, 3) = c
                    e += 1 : node(e, 1) = a : node(e, 2) = c : node(e, 3) = d
                Else
                    e += 1 : node(e, 1) = a : node(e, 2) = b : node(e, 3) = c : node(e, 4) = d
                End If
            Next
        Next
        For e = 1 To nElem : g(e) = 1.0 : Next
        If stress IsNot Nothing Then ReDim stress(nNode, 3)
        Return cJConst.Calculate(nNode, nElem, x, y, node, g, stress)
    End Function

    <Theory>
    <InlineData(1.0, 1.0, False, 0.1406)>
    <InlineData(1.0, 1.0, True, 0.1406)>
    Public Sub TorsionConstantOfRectangleIsSaintVenants(w As Double, h As Double, triangles As Boolean, expected As Double)
        Dim stress(0, 0) As Double
        Dim j = TorsionOfRectangle(w, h, CInt(20 * w), 20, triangles, stress)
        Assert.InRange(j, expected * 0.99, expected * 1.01)
        ' The peak shear, 0.675 G a at the middle of a side (node 11), averaged from the Gauss points
        ' next to each node; row 0 is no node.
        Assert.InRange(stress(11, 3), 0.635, 0.675)
        Assert.Equal(0.0, stress(0, 0))
    End Sub

    <Fact>
    Public Sub CableBetweenLevelSupportsCarriesItsLoadWithSymmetricSag()
        Dim ndiv = 10, span = 10.0, L0 = 10.1, q = 0.2 + 0.3
        Dim ends(4) As Double, disp(4 * (ndiv - 1)) As Double
        Assert.True(cCableShapeCalc.Calculate(0, 0, span, 0, 100000.0, L0, ndiv, 0.2, 0.3, ends, disp))
        ' ends: joint 1 (F1, F3), joint 2 (F1, F3); disp: per station, before/after it, (U1, U3).
        Assert.Equal(q * L0, ends(2) + ends(4), 9)
        Assert.Equal(0.0, ends(1) + ends(3), 9)
        Dim U3 = Function(s As Integer, side As Integer) disp(((s - 1) * 2 + side) * 2 + 2)
        For s = 1 To ndiv - 1
            Assert.Equal(U3(s, 0), U3(ndiv - s, 1), 9)
        Next
        ' Half-cable moment about midspan: H * sag ~ q L0 span / 8 for a shallow cable.
        Dim sag = -U3(ndiv \ 2, 0)
        Assert.InRange(Math.Abs(ends(1)) * sag, 0.99 * q * L0 * span / 8, 1.01 * q * L0 * span / 8)
    End Sub

    <Fact>
    Public Sub ModelFilesAreGoneAfterACalculation()
        Dim pattern = "*.GOModel.txt"
        Dim before = Directory.GetFiles(Path.GetTempPath(), pattern).Length
        cQuickAnalysis.PrintGoModel = True
        Try
            Assert.InRange(TorsionOfRectangle(1.0, 1.0, 20, 20, False), 0.1406 * 0.99, 0.1406 * 1.01)
        Finally
            cQuickAnalysis.PrintGoModel = False
        End Try
        Assert.Equal(before, Directory.GetFiles(Path.GetTempPath(), pattern).Length)
    End Sub
End Class
