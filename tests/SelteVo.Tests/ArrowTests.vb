Imports SelteVo
Imports SelteVo.Globals

Public Class ArrowTests

    ' A view's lines and areas take the arrow heads of their view option when the view is
    ' finalized, as they take its line style.
    <Fact>
    Public Sub ViewOptionArrowsReachTheViewsLinesAndAreas()
        Dim Saved As sViewOptions = cApp.ViewOptions
        Try
            Dim O As New sViewOption("Leader", "Leader", ObjViewCategories.SlabPlan, ObjViewTypes.vtLine)
            O.HasArrows = True
            O.Arrow1 = New sArrowHead(ArrowHeadTypes.Triangle)
            O.Arrow2 = New sArrowHead(ArrowHeadTypes.Circle)
            Dim Opts As New sViewOptions
            Opts.Item(1) = O
            cApp.ViewOptions = Opts

            Dim V As New sView2D("Plan")
            V.Lines.Add(New sLine2D(0, 0, 10, 0) With {.DispTag = "Leader"})
            Dim A As New sPolygon2D(New sRectangle2D(0, 0, 10, 5))
            A.DispTag = "Leader"
            V.Areas.Add(A)
            V.FinalizeView()

            For Each E As iGraphicEntity2D In {V.Lines(1), V.Areas(1)}
                Assert.Equal(ArrowHeadTypes.Triangle, E.ArrowStart.HeadType)
                Assert.Equal(ArrowHeadTypes.Circle, E.ArrowEnd.HeadType)
            Next
        Finally
            cApp.ViewOptions = Saved
        End Try
    End Sub

End Class
