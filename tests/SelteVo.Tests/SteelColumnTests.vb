Imports SelteVo
Imports SelteVo.Globals

' The column layout of the ETABS sample (RC columns on grid lines A and B over both stories) with
' three steel column stacks over the roof story at x = 720.
Public Class SteelColumnTests

    ' The steel sub model's layout plans make the drawing, each at the steel columns' framing scale
    ' (1:96): the RC columns, which rise from the base, on the Base and the Story2 plan, the steel
    ' stacks only on Story2's, each mark under its column (steel 720 in right of C-1).
    <Fact>
    Public Sub ColumnLayoutPlansDrawSteelAndRCColumnsAtScale()
        DetailNew(SampleCopy("ETABS.csx", Function(t) t.Replace("</ETABSDetailingModel>",
                             "<EDColumnsHRS>" & vbLf & SteelColumn(1, 144, 0, 10) & SteelColumn(1, 144, 120, 12) & SteelColumn(1, 144, 240, 14) & "</EDColumnsHRS>" & vbLf & "</ETABSDetailingModel>")))
        Dim V As List(Of sView2D) = Views("Column Layout Plans").Select(Function(g) g.View2D).ToList()
        Dim Marks = Function(inV As sView2D) Enumerable.Range(1, inV.Annotations.Count).ToDictionary(Function(i) CStr(inV.Annotations.Item(i).Text), Function(i) CType(inV.Annotations.Item(i).RefPoint, sPoint2D))
        Dim RC As String() = {"C-1(1)", "C-2(2)", "C-3(3)", "C-4(4)"}
        Assert.Equal({"Column Layout - Base (EL. 0"")", "Column Layout - Story2 (EL. 12'-0"")"}, V.Select(Function(x) x.Caption.MainText))
        Assert.Equal(RC, Marks(V(0)).Keys)
        Assert.Equal({"SC-1", "SC-2", "SC-3"}.Concat(RC), Marks(V(1)).Keys)
        Assert.All(V, Sub(x) Assert.Equal(96.0, x.ScaleX))
        Assert.Equal(720 / 96, Marks(V(1))("SC-1").X - Marks(V(1))("C-1(1)").X, 6)
    End Sub

End Class
