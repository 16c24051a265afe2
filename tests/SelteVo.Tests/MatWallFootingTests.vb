Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

' The wall group layout plans of the ETABS sample, and a SAFE model with a mat (holding an opening
' of its own) beside the slab and footings: the views and tables of their drawings; tendons in a
' mat.
Public Class MatWallFootingTests

    ' The SAFE sample with a mat beside the slab holding an opening, two footings of one size and
    ' a larger one.
    Private Shared Function MatAndFootings(ByVal inText As String) As String
        Return inText.Replace("</SDSlabOutlines>", SlabOutline("Mat", 600, 0, 1080, 360) & SlabOutline("Footing", 1200, 0, 1272, 72) &
                              SlabOutline("Footing", 1200, 288, 1272, 360) & SlabOutline("Footing", 1320, 0, 1416, 96) & "</SDSlabOutlines>").
                      Replace("</SDSlabOpenings>", "<SDOpeningOutline>" & vbLf & "<IDName>O2</IDName>" & vbLf & "<MidPlane>" & vbLf &
                              "<Pt>800,150</Pt>" & vbLf & "<Pt>848,150</Pt>" & vbLf & "<Pt>848,198</Pt>" & vbLf & "<Pt>800,198</Pt>" & vbLf &
                              "</MidPlane>" & vbLf & "</SDOpeningOutline>" & vbLf & "</SDSlabOpenings>")
    End Function

    ' Each wall number stands centred 12 model units under its wall on the wall group layout plans,
    ' in a new run and after a synchronised re-run.
    <Fact>
    Public Sub WallNumbersStandUnderTheirWallsAlsoAfterSynchronising()
        Dim Check = Sub()
                        For Each V As cGrView2D In Views("Wall Group Layout Plans")
                            Dim W As New sBounds2D(0)
                            V.View2D.Areas.UpdateBounds(W)
                            Dim N As sTextBox = CType(V.View2D.Annotations(1), sTextBox)
                            Assert.Equal(W.MidX, N.RefPoint.X, 4)
                            Assert.Equal(W.MinY - 12 / V.View2D.ScaleX, N.RefPoint.Y, 4)
                            Assert.InRange(V.View2D.Outline.Height, W.Height, 100)
                        Next
                    End Sub
        Dim f1 As String = PreviousCopy("ETABS.csx")
        Session(f1)
        Check()
        Close(f1)
        Assert.Equal(FunctionResponse.OK, Session(PreviousCopy("ETABS.csx", Path.ChangeExtension(f1, ".cedb")), "No", "Yes"))
        Check()
    End Sub

    ' The mat's top and bottom bar plans carry their own captions.
    <Fact>
    Public Sub MatPlansCarryTheirViewsCaptions()
        SafeSession(AddressOf MatAndFootings)
        For Each V As cGrView2D In Views("Mat Rebar Plan - Top Bars").Concat(Views("Mat Rebar Plan - Bottom Bars"))
            Assert.Equal({V.Caption, RCDetViewItems.ViewCaption.ToString}, {V.View2D.Caption.MainText, V.View2D.Caption.MainDispTag})
        Next
    End Sub

    ' With a mat in the model the main window's tree lists the slab as a slab and the mat as a mat.
    <Fact>
    Public Sub SlabAndMatKeepTheirOwnMemberTypeAndCaption()
        SafeSession(AddressOf MatAndFootings)
        Using w As New fDetMain
            Dim T As TreeView = GetControls(w).OfType(Of TreeView)().First()
            Dim Members = Function(inNode As String) T.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = inNode).Nodes.Cast(Of TreeNode).
                              Single(Function(n) n.Text.StartsWith("Individual")).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text)
            Assert.Equal({"Slab1", "Mat1"}, Members("Slabs Views").Concat(Members("Mats Views")))
        End Using
        Assert.Equal({"Slab", "Mat"}, {DetModelTypes.Slabs, DetModelTypes.Mats}.Select(Function(m) cAppDet.DetModel(m).DetObjects.Item(0).MemberType.ToString))
    End Sub

    ' With the sample's slab made a mat, the tendons in it have no slab: the developed elevation
    ' draws a tendon alone. A tendon laid in the mat, written and read back, is drawn in the mat's
    ' section.
    <Fact>
    Public Sub TendonElevationDrawsTheMatItLiesInOrTheTendonAlone()
        StartOn(SampleCopy("SAFE.csx", Function(x) x.Replace("<SectionType>Suspended<", "<SectionType>Mat<")))
        Dim Elevation = Function(inT As cDetailedObject)
                            Dim V As cDetBaseView = inT.BaseViews.Item(0)
                            Assert.Equal(MemberDetViewTypes.ElvationTendonCurve, V.ViewType)
                            inT.GenerateNewView(V)
                            Return V.View2D
                        End Function
        Dim T1 As cDetObjTendon = cAppDet.DetModel(DetModelTypes.Tendons).DetObjects.Item(0)
        Dim Alone As sView2D = Elevation(T1)
        Assert.Equal(0, Alone.Areas.Count)
        Assert.True(Alone.Lines.Count > 0)

        Dim T As New cDetObjTendon("T", MemberTypes.Tendon, cAppDet.DetModel(DetModelTypes.Mats).DetObjects.Item(0))
        T.ToBeDetailed = True
        T.SDTendonObject = T1.SDTendonObject
        Dim F As String = Path.GetTempFileName()
        Dim W As New cXMLFile(F, OpenMode.Output)
        T.WriteToXML(W, 0)
        W.CloseFile()
        Dim T2 As New cDetObjTendon
        Dim R As New cXMLFile(F, OpenMode.Input)
        R.ReadNextLine()
        T2.ReadFromXML(R, "/" & T2.XMLTag)
        R.CloseFile()
        File.Delete(F)
        Dim InMat As Integer = Elevation(T).Areas.Count
        Assert.True(InMat > 0)
        Assert.Equal(InMat, Elevation(T2).Areas.Count)
    End Sub

    ' The footings table counts each type's footings: two of the first type, one of the second.
    <Fact>
    Public Sub FootingsTableCountsEachTypesFootings()
        SafeSession(AddressOf MatAndFootings)
        Dim T As sTextTable = Views("Footings Table")(0).View2D.Tables.Tables(1)
        Assert.Equal({"2", "1"}, {T.CellText(2, 3), T.CellText(3, 3)})
    End Sub

    ' The footings' bill of quantities, picked in the main window's tree, weighs each bar size's
    ' length at 0.49 kip/ft3 of steel: 0.31 in2 #5 bars, in pounds.
    <Fact>
    Public Sub FootingsBillWeighsItsBarsInPounds()
        SafeSession(AddressOf MatAndFootings)
        Using w As New fDetMain
            w.Show()
            Dim T As TreeView = GetControls(w).OfType(Of TreeView)().First()
            T.SelectedNode = T.Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)).First(Function(n) n.Text = "Footings Bill of Quantities")
            Dim B As sTextTable = w.CurrentView.View2D.Tables.Tables(1)
            Assert.Equal({"#5", "Weight(lb)"}, {B.CellText(2, 2), B.CellText(1, 4)})
            Assert.Equal(CDbl(B.CellText(2, 3)) * 12 * 0.31 * 0.49 / 1.728, CDbl(B.CellText(2, 4)), 1)
            Assert.Equal(B.CellText(2, 4), B.CellText(3, 4))
        End Using
    End Sub

    ' With more footing types than leave room under the footings table, the table is set out in
    ' parts side by side and the typical footing detail stands clear of every part.
    <Theory>
    <InlineData(26)>
    <InlineData(60)>
    Public Sub TypicalFootingDetailStandsClearOfALongFootingsTable(ByVal inTypes As Integer)
        SafeSession(Function(t) t.Replace("</SDSlabOutlines>", String.Concat(Enumerable.Range(1, inTypes).Select(Function(i) SlabOutline("Footing", 1200 + 100 * i, 0, 1248 + 100 * i, 24 + i))) & "</SDSlabOutlines>"))
        Dim V As sView2D = Views("Footings Table")(0).View2D
        Dim D As New sBounds2D(0)
        V.Areas.UpdateBounds(D)
        For I As Integer = 1 To V.Tables.Count
            Dim B As New sBounds2D(0)
            V.Tables.Tables(I).UpdateBounds(B)
            Assert.True(D.MinX >= B.MaxX Or D.MaxX <= B.MinX Or D.MinY >= B.MaxY Or D.MaxY <= B.MinY, $"{I}")
        Next
    End Sub

End Class
