' Builds the drawings for the footing sub-model. DefineDefaultViews registers a layout plan, a
' footing table and a bill of quantities, and GenerateNewView later routes each view by type to a
' generator that stores its drawing in the view's View2D. The table and BOQ generators both walk
' DetObjects and report only master footings. For each they use the count of similar IDs, the
' mid-plane bounds and thickness of the first slab outline, and bottom bar layers 1 and 2. Option
' Compare Text makes string comparisons here case-insensitive, including bar designation matching
' in the BOQ.
Option Compare Text

Public Class cDetSubModelFootings
    Inherits cDetailedSubModel


    Public Sub New()
        MyBase.New()
        ' Only the parameterless constructor sets the member type and tag. The tag is
        ' "DetSubModel" followed by the name of the Footings enum member. The two-argument
        ' constructor does not set either of them here.
        Me.MemberType = MemberTypes.SubModel
        XMLTag = "DetSubModel" & DetModelTypes.Footings.ToString
    End Sub

    Public Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        MyBase.New(inCap, inType)
    End Sub

    Public Overrides Sub DefineDefaultViews()
        ' The footing preferences' framing scale is used for both axes of the layout plan.
        Dim ScFraming As Double = cAppDet.PrefMain.Memb.Footing.DefScales.ScaleFraming
        Dim ScX As Double = ScFraming
        Dim ScY As Double = ScFraming

        'Create Views
        Dim BView As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), _
                                      "Footing Layout Plan ", MemberDetViewTypes.Framing, ScFraming, ScFraming, Me)
        BView.DetModelType = Me.ModelType
        Call myBaseViews.Add(BView)

        ' The table and BOQ views share these all-zero bounds and the default line and location,
        ' at a scale of 1.0 on both axes.
        Dim BB As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim L As sLine3D
        Dim PLoc As sPoint3D

        Call AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Footings Table", MemberDetViewTypes.Table, 1.0, 1.0, BB, L, PLoc, "Rebar Table")

        Call AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Footings Bill of Quantities", MemberDetViewTypes.BOQ, 1.0, 1.0, BB, L, PLoc, "BOQ")

        '*****************************************************
        Me.myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True
        '*****************************************************
    End Sub


    ''' <summary>
    ''' Each case returns its generator's response.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        ' RebarTable and RebarSchedule are handled even though DefineDefaultViews does not
        ' register them. Any other type, such as PlanNoBars, falls through to NotOK.
        Select Case inView.ViewType
            Case MemberDetViewTypes.Framing
                Return GenerateFramingView(inView)
            Case MemberDetViewTypes.Table
                Return GenerateTableView(inView)
            Case MemberDetViewTypes.RebarTable
                Return GenerateRebarTableView(inView)
            Case MemberDetViewTypes.RebarSchedule
                Return GenerateRebarScheduleView(inView)
            Case MemberDetViewTypes.BOQ
                Return GenerateBOQView(inView)
        End Select

        Return FunctionResponse.NotOK
    End Function

    Private Function GenerateFramingView(ByVal inView As cDetBaseView) As FunctionResponse
        Return GenerateFootingFramingView(inView)


    End Function

    Private Function GenerateRebarTableView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = Me.myRebarSched.RebarTableView(inView.Caption)

    End Function

    Private Function GenerateRebarScheduleView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = Me.myRebarSched.RebarScheduleView(inView.Caption)

    End Function

    Private Function GenerateBOQView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = GenerateRebarBOQ(inView.Caption)

    End Function

    Private Function GenerateTableView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim V As New sView2D(inView.Caption)

        ' Every DetObject must be a cDetObjFootingRC, or the cast throws.
        Dim LastDetIndex As Integer = Me.DetObjects.Count - 1
        ' The count starts at 1 for the header row and adds one row per master. For example, 3
        ' masters give NItems 4 and Ht = 4*0.5+0.5 = 2.5.
        Dim NItems As Integer = 1
        Dim I As Integer
        For I = 0 To LastDetIndex
            If CType(Me.DetObjects.Item(I), cDetObjFootingRC).IsMaster Then
                NItems = NItems + 1
            End If
        Next
        ' With no masters the table still gets two rows, the header and one empty body row.
        If NItems = 1 Then NItems = 2


        ' NRow equals the eight columns defined below and is passed as the table's column count.
        Dim NRow As Integer = 8
        Dim Ht As Double = NItems * 0.5 + 0.5
        ' The usable sheet height is the drawing setup's net height less 3. The split test below
        ' compares against this value.
        Dim AvailHt As Double = cAppDet.PrefMain.Drg.Setup.GetNetHeight - 3
        Dim ColWd As Double = 9.0
        Dim ColHt As Double = 0.5
        Dim WU1 As String = cApp.WorkUnits.UnitLabel(DataTypes.Length, True)
        Dim T As New cGrEntTable(0.0, 0.0, ColWd, Ht, NItems, NRow, True, True, True, "1111")
        T.HeaderLines = 1

        Dim Cnt As Integer = 0
        With T
            .UseAllCapText = False
            .Caption = inView.Caption
            .BorderFormat = New sDrawProperties(Color.Black, 2.0#)
            Call .DefineColumn(1, 0.7, "Sr. No", HorAlignTypes.Mid)
            Call .DefineColumn(2, 0.75, "Type", HorAlignTypes.Left)
            Call .DefineColumn(3, 0.75, "Nos", HorAlignTypes.Mid)
            Call .DefineColumn(4, 0.75, "Lx", HorAlignTypes.Mid)
            Call .DefineColumn(5, 0.75, "Ly", HorAlignTypes.Mid)
            Call .DefineColumn(6, 0.75, "T", HorAlignTypes.Mid)
            Call .DefineColumn(7, 1.25, "Rebars-A", HorAlignTypes.Mid)
            Call .DefineColumn(8, 1.25, "Rebars-B", HorAlignTypes.Mid)
            ' Row 1 is the header. SetRowFormat styles it in black and white, and body rows start
            ' at index 2.
            Call .DefineRow(1, 1.25, VerAlignTypes.Mid, "Sr. No.", "Type", "Nos", "Lx", "Ly", "T", "Rebars-A", "Rebars-B")
            .SetRowFormat(1, Color.Black, Color.White)
            Dim ActV As sDetAppActivation = cAppDet.DetActivation

            Dim MasObj As cDetObjFootingRC
            Dim M As Integer
            For M = 0 To LastDetIndex
                MasObj = CType(Me.DetObjects.Item(M), cDetObjFootingRC)

                ' Cnt numbers the masters from 1. Each master's row index is Cnt + 1 because the
                ' header occupies row 1.
                If MasObj.IsMaster Then
                    Cnt = Cnt + 1

                    ' Nos is the length of the returned ID array, its upper bound plus one. For
                    ' example, an upper bound of 2 gives "3".
                    Dim SimilarObjIDs() As String = MasObj.GetSimilarDetObjIDs(True, True)
                    Dim SldObj As sSDSlabObject = MasObj.SDSlabObject
                    ' Only the first slab outline is measured. Lx and Ly are the width and height
                    ' of its mid-plane bounds, converted to work units.
                    Dim Sld As sSDSlabOutline = SldObj.Slabs(1)
                    Dim BB As New sBounds2D(0)
                    Sld.MidPlane.UpdateBounds(BB)

                    Dim RCap As String = MasObj.Caption
                    Dim RNum As String = SimilarObjIDs.GetUpperBound(0) + 1
                    Dim RWd As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(BB.Width, DataTypes.Length)
                    Dim RHt As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(BB.Height, DataTypes.Length)
                    Dim RT As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(Sld.Thickness, DataTypes.Length)
                    ' Rebars-A and Rebars-B show the text of bottom layers 1 and 2 exactly as
                    ' returned.
                    Dim ABar As String = MasObj.GetBotBarsInLayer(1)
                    Dim BBar As String = MasObj.GetBotBarsInLayer(2)

                    Call .DefineRow(Cnt + 1, 0.5, VerAlignTypes.Mid, Cnt.ToString, RCap, RNum, RWd, RHt, RT, ABar, BBar)

                End If
            Next
        End With
        ' The typical detail is built in both branches. It is moved below the table when the
        ' table is not split, and beside the last part when it is split.
        Dim TypicalView As sView2D = TypicalFootingView

        ' The outer view's caption is hidden; the title shown is the one set on the table.
        V.Caption.Visible = False

        ' The 5 added to Ht makes this split sooner than the BOQ, which compares its height alone.
        ' For example, with a net height of 20, AvailHt is 17, so an Ht of 12.5 gives 17.5 > 17
        ' and takes this branch.
        If Ht + 5 > AvailHt Then
            'Split
            Dim NPages As Integer = System.Math.Ceiling(Ht / AvailHt)
            Dim CV As sTextTables = T.TextTable.SplitEqually(NPages)

            For I = 1 To CV.Count
                ' Each part is shifted right by ColWd + 0.5 = 9.5 per step, and its border's X1 is
                ' given the same offset. Parts 1, 2 and 3 therefore start at x 0, 9.5 and 19.
                CV.Tables(I).TransLocal.Dx = (I - 1) * (ColWd + 0.5)
                CV.Tables(I).Border.X1 = (I - 1) * (ColWd + 0.5)
                Call V.Tables.Add(CV.Tables(I))
            Next I
            ' The detail goes just past the last part. With 2 parts it starts at x = 2 * 9.5 = 19.
            TypicalView.Move(CV.Count * (ColWd + 0.5), 0)
        Else
            Call V.Tables.Add(T.TextTable)
            TypicalView.Move(0, -4)
        End If
        Call V.Add(TypicalView)

        ' Both calls come after every table and the detail have been added, so the entity list and
        ' the bounds reflect the final contents.
        Call V.UpdateEntitiesList()
        Call V.ComputeBounds()

        inView.View2D = V

    End Function

    ''' <summary>
    ''' Draws a schematic plan and cross-section with fixed sizes: a 4 by 3 bay and a thickness of
    ''' 1. It is not scaled to any footing. Its Lx, Ly, T, Bars-A and Bars-B labels match the table
    ''' columns.
    ''' </summary>
    Private Function TypicalFootingView() As sView2D
        Dim TBayX As Double = 4.0
        Dim TBayY As Double = 3.0
        Dim TSlabThk As Double = 1.0
        Dim TOffX As Double = 0.5

        ' The section starts at 0.5 + 4 + 1 = 5.5, which is 1.0 to the right of the plan's right
        ' edge at 4.5.
        Dim TOffX2 As Double = TOffX + TBayX + 1.0

        Dim P As New sPolygon2D(0)
        Dim DL As sDimLine2D
        Dim L As sLine2D

        '*******************************************************
        'Make and Draw View Area
        Dim AreaV As New sView2D("")

        ' The plan rectangle is built at the origin and moved to span x 0.5 to 4.5 and y 0 to 3.
        P = New sPolygon2D(New sRectangle2D(0, 0, TBayX, TBayY))
        P.DisplayTag = RCDetViewItems.SlabOL.ToString
        P.Move(TOffX, 0.0)
        AreaV.Areas.Add(P)

        'Add grid lines to identify centre of column strip
        L = New sLine2D(TOffX + TBayX / 2, -0.2, TOffX + TBayX / 2, TBayY + 0.2)
        L.DisplayTag = RCDetViewItems.GridLine.ToString
        AreaV.Lines.Add(L)

        L = New sLine2D(TOffX - 0.2, TBayY / 2, TOffX + TBayX + 0.2, TBayY / 2)
        L.DisplayTag = RCDetViewItems.GridLine.ToString
        AreaV.Lines.Add(L)

        ' The dimension lines sit 0.3 outside the plan. Lx runs along y 3.3 above the top edge,
        ' and Ly runs along x 0.2 left of the left edge.
        DL = New sDimLine2D("Lx", TOffX, TBayY + 0.3, TOffX + TBayX, TBayY + 0.3)
        DL.DispTag = RCDetViewItems.SlabXSDim.ToString
        AreaV.DimLines.Add(DL)

        DL = New sDimLine2D("Ly", TOffX - 0.3, 0.0, TOffX - 0.3, TBayY)
        DL.DispTag = RCDetViewItems.SlabXSDim.ToString
        AreaV.DimLines.Add(DL)


        'Draw Plan View Rebar
        Dim RS As New sRebarExtentStrip
        Dim RC As New sLineDotCall
        Dim RShape As New sRebarShape("Bars-A", 0.5)
        ' Bars-A is a straight bar of length 4 - 0.1 = 3.9 with cut ends, placed on the plan's
        ' horizontal centre line at y 1.5.
        RShape.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Cut, TBayX - 0.1)

        RS = New sRebarExtentStrip("A", RShape, 2, New sLine2D(TOffX, 0.5 * TBayY, TOffX + TBayX, 0.5 * TBayY), TBayY * 0.5, TBayY * 0.5, 0.05, TBayX - 0.1)

        RC = RS.GetCalloutInPlan(0.6, 0.1, 0.1, SurfaceLocations.Bottom, RebarStripLayerTypes.StripA)

        ' The callout text is replaced with the plain bar name.
        RC.CallOut.TextPt.Text = "Bars-A"

        RC.Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
        RC.DisplayTag = RCDetViewItems.RebarSlabPlanCall.ToString

        Call AreaV.RebarCalls.Add(RC)

        RShape = New sRebarShape("Bars-B", 0.5)
        RShape.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Cut, TBayX - 0.1)
        ' The Bars-B strip lies on the vertical centre line x 2.5 and runs from y 0 to 3.
        RS = New sRebarExtentStrip("B", RShape, 2, New sLine2D(TOffX + 0.5 * TBayX, 0.0, TOffX + 0.5 * TBayX, TBayY), TBayX * 0.5, TBayX * 0.5, 0.05, TBayY - 0.1)
        RC = RS.GetCalloutInPlan(0.2, 0.1, 0.1, SurfaceLocations.Bottom, RebarStripLayerTypes.StripA)

        RC.DisplayTag = RCDetViewItems.RebarSlabPlanCall.ToString
        RC.Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)

        RC.CallOut.TextPt.Text = "Bars-B"
        Call AreaV.RebarCalls.Add(RC)

        '*******************************************************
        'Cross Section
        P = New sPolygon2D(New sRectangle2D(0, 0, TBayX, TSlabThk))
        P.Move(TOffX2, 0.0)
        P.DisplayTag = RCDetViewItems.SlabXS.ToString
        AreaV.Areas.Add(P)

        'Add vertical grid line
        L = New sLine2D(TOffX2 + TBayX / 2, -0.25, TOffX2 + TBayX / 2, TSlabThk + 1)
        L.DisplayTag = RCDetViewItems.GridLine.ToString
        AreaV.Lines.Add(L)

        DL = New sDimLine2D("T", TOffX2 - 0.3, 0.0, TOffX2 - 0.3, TSlabThk)
        DL.DispTag = RCDetViewItems.SlabXSDim.ToString
        AreaV.DimLines.Add(DL)
        'Draw XSection Rebar
        RC = New sLineDotCall
        RShape = New sRebarShape("Bars-A", 0.4)
        ' The bar is built with 90-degree bends at ten times the length, (4-0.1)*10 = 39. It is
        ' then scaled by 0.1 back to 3.9 and moved to start at (5.55, 0.1).
        RShape.MakeStraight(RebarEndCodes.Bend90, RebarEndCodes.Bend90, (TBayX - 0.1) * 10)

        Dim RCPLine As sPolyLine2D = RShape.Pline.ToPLine2D
        RCPLine.Scale(0.1, 0.1)
        RCPLine.Move(TOffX2 + 0.05, 0.1)
        RC.Lines.Add(RCPLine)

        RC.CallOut = New sCallOut2D("Bars-A", TOffX2 + 0.5, 0.1, 0.2, -0.25)
        RC.DisplayTag = RCDetViewItems.RebarSlabXSCall.ToString
        RC.Lines.AssignDispTag(RCDetViewItems.RebarSlabXSEle.ToString)

        AreaV.RebarCalls.Add(RC)

        RC = New sLineDotCall
        ' Bars-B appears in section as dots. Points 1 and 2 lie at the bar level y 0.12, 0.1 in
        ' from each end, and points 3 and 4 lie at y -0.3, where the text is anchored.
        Dim CO As New sCallOut2D("Bars-B")
        CO.COType = CallOutTypes.TwoDotCall
        CO.Points = New sPoints2D(4)
        CO.Points(1) = New sPoint2D(TOffX2 + 0.1, 0.12)
        CO.Points(2) = New sPoint2D(TOffX2 + TBayX - 0.1, 0.12)
        CO.Points(3) = New sPoint2D(TOffX2 + 0.1, -0.3)
        CO.Points(4) = New sPoint2D(TOffX2 + TBayX - 0.1, -0.3)
        CO.PointsGlobal = True
        CO.TextPt.RefPoint = New sPoint2D(TOffX2 + 0.5, -0.3)
        L = New sLine2D(TOffX2 + 0.15, 0.12, TOffX2 + TBayX - 0.15, 0.12)
        ' The dots are taken along a line from x 5.65 to 9.35 at y 0.12, and each is given a
        ' diameter of 0.05.
        RC.Dots = L.GetPointsAlongLength(8, False)
        Dim I As Integer
        For I = 1 To RC.Dots.Count
            RC.Dots.Points(I).Dia = 0.05
        Next
        RC.CallOut = CO
        RC.DisplayTag = RCDetViewItems.RebarSlabXSCall.ToString
        AreaV.RebarCalls.Add(RC)
        RC.Dots.AssignDispTag(RCDetViewItems.RebarSlabXSEle.ToString)
        '************************************************
        AreaV.Caption.MainText = "Typical Footing Details"
        AreaV.Caption.Visible = True
        ' The detail is finalized here, so GenerateTableView only has to move it.
        Call AreaV.FinalizeView()
        '*******************************************************
        Return AreaV

    End Function

    Private Function GenerateRebarBOQ(ByVal inCap As String) As sView2D
        Dim V As New sView2D(inCap)

        '***************************************************
        'Find Quantities
        '***************************************************
        Dim DetCount As Integer = myObjs.Count
        Dim NItems As Integer = 0
        Dim Cnt As Integer = 0
        ' Quantities are kept per designation index. Every loop below runs from 1 to the upper
        ' bound, so index 0 is not visited.
        Dim AllBarDesigs() As String = cApp.RebarSet.Designations(False)
        Dim AllBarsUBound As Integer = AllBarDesigs.GetUpperBound(0)
        Dim FtBarQty(AllBarsUBound) As Double
        Dim WU2 As String
        Dim M As Integer = 0
        For M = 0 To DetCount - 1
            Dim MasObj As cDetObjFootingRC = CType(Me.DetObjects.Item(M), cDetObjFootingRC)

            If MasObj.IsMaster Then
                Cnt = Cnt + 1
                Dim SimilarSlabIDs() As String = MasObj.GetSimilarDetObjIDs(True, True)
                Dim SldObj As sSDSlabObject = MasObj.SDSlabObject
                Dim Sld As sSDSlabOutline = SldObj.Slabs(1)
                Dim BB As New sBounds2D(0)
                Sld.MidPlane.UpdateBounds(BB)

                Dim RCap As String = MasObj.Caption
                Dim RNum As String = SimilarSlabIDs.GetUpperBound(0) + 1
                Dim RWd As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(BB.Width, DataTypes.Length)
                Dim RHt As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(BB.Height, DataTypes.Length)
                Dim RT As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(Sld.Thickness, DataTypes.Length)
                Dim ABar As String = MasObj.GetBotBarsInLayer(1)
                Dim BBar As String = MasObj.GetBotBarsInLayer(2)
                If ABar <> "" Then
                    ' The bar text is split at the hyphen into a count and a designation. Empty
                    ' text is skipped, and a count that is not numeric throws when converted to
                    ' Integer.
                    Dim S() As String = ABar.Split("-".ToCharArray)
                    Dim ANum As Integer = S(0)
                    Dim ADia As String = S(1)
                    ' Layer A lengths use the footing width, and layer B below uses the height.
                    ' For example, width 60, RNum 3 and 6 bars give 60*3*6 = 1080 added to that
                    ' designation.
                    Dim TotLen As Double = BB.Width * RNum * ANum
                    For I As Integer = 1 To AllBarsUBound
                        ' Under Option Compare Text this match ignores case. A designation found
                        ' nowhere in the list adds nothing.
                        If ADia = AllBarDesigs(I) Then
                            FtBarQty(I) = FtBarQty(I) + TotLen
                        End If
                    Next
                End If
                If BBar <> "" Then
                    Dim S() As String = BBar.Split("-".ToCharArray)
                    Dim BNum As Integer = S(0)
                    Dim BDia As String = S(1)
                    Dim TotLen As Double = BB.Height * RNum * BNum
                    For I As Integer = 1 To AllBarsUBound
                        If BDia = AllBarDesigs(I) Then
                            FtBarQty(I) = FtBarQty(I) + TotLen
                        End If
                    Next
                End If
            End If
        Next M

        For I As Integer = 1 To AllBarsUBound
            If FtBarQty(I) > 0 Then NItems = NItems + 1
        Next I

        ' Two extra rows hold the header and the total.
        NItems = NItems + 2

        Dim NCol As Integer = 4
        ' For example, 5 sizes give NItems 7 and a table height of 7*0.35+0.4 = 2.85.
        Dim TblHt As Double = NItems * 0.35 + 0.4
        Dim AvailHt As Double = cAppDet.PrefMain.Drg.Setup.GetNetHeight - 3
        Dim TblWd As Double = 4.0

        Dim T As New sTextTable(0.0, 0.0, TblWd, TblHt, NItems, NCol, True, True, True, "1111")
        T.HeaderLines = 1

        Dim WU1 As String = cApp.WorkUnits.UnitLabel(DataTypes.BOQLength, True)
        WU2 = cApp.WorkUnits.UnitLabel(DataTypes.BOQWeight, True)

        ' Row 1 is the header. Each size with a nonzero quantity takes the next row, and its
        ' serial number is Cnt - 1.
        Cnt = 1
        With T
            .AllCap = False
            .Caption = inCap
            .BorderFmt = New sDrawProperties(Color.Black, 2.0#)
            Call .DefineColumn(1, 0.5, "Sr. No", HorAlignTypes.Mid)
            Call .DefineColumn(2, 1.0, "Bar Size", HorAlignTypes.Left)
            Call .DefineColumn(3, 1.0, "Length", HorAlignTypes.Mid)
            Call .DefineColumn(4, 1.0, "Weight", HorAlignTypes.Mid)
            Call .DefineRow(Cnt, 0.8, VerAlignTypes.Mid, "Sr. No", "Bar Size", "Length" & WU1, "Weight" & WU2)
            .SetRowFormat(Cnt, Color.Black, Color.White)


            Dim TextMgn As New sMargins2D(0.1, 0.1, 0.1, 0.1, False)

            Dim ActV As sDetAppActivation = cAppDet.DetActivation
            Dim TotalWt As Double = 0
            For I As Integer = 1 To AllBarsUBound
                If FtBarQty(I) > 0 Then
                    Cnt = Cnt + 1
                    Dim StrLen As String = cApp.WorkUnits.ConvertUnitAndFormatBarLengthForBOQ(FtBarQty(I))
                    ' Steel weighs 0.49 kip/ft3 = 0.49/12^3 kip/in3 in the model's kip-in units; a bar
                    ' area of 0.31 in2 therefore gives about 0.0879 lb/in.
                    Dim Area As Double = cApp.RebarSet.Area(AllBarDesigs(I)) * 0.49 / (12 ^ 3)
                    ' For example, 1080 in of a 0.31 in2 bar gives 1080 * 0.0000879, about 0.0949
                    ' kip, before unit conversion.
                    Dim TotWt As Double = FtBarQty(I) * Area
                    Dim StrWt As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(TotWt, DataTypes.BOQWeight)
                    ' Raw weights are summed and converted only once, for the total row.
                    TotalWt = TotalWt + TotWt

                    Call .DefineRow(Cnt, 0.5, VerAlignTypes.Mid, (Cnt - 1).ToString, AllBarDesigs(I), StrLen, StrWt)

                End If
            Next

            Cnt = Cnt + 1
            Dim STot As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(TotalWt, DataTypes.BOQWeight)

            ' The total row's serial is one past the last size. With 2 sizes, rows 2 and 3 show 1
            ' and 2 and the total row shows 3, with its length cell left blank.
            Call .DefineRow(Cnt, 0.5, VerAlignTypes.Mid, (Cnt - 1).ToString, "Total", "", STot)
        End With

        V.Caption.Visible = False

        ' Unlike the footing table, no margin is added here. For example, TblHt 20 against AvailHt
        ' 17 gives ceiling(20/17) = 2 parts.
        If TblHt > AvailHt Then
            'Split
            Dim NSegs As Integer = System.Math.Ceiling(TblHt / (AvailHt))
            Dim CV As sTextTables = T.SplitEqually(NSegs)
            Dim Ct As Integer = CV.Count
            For I As Integer = 1 To Ct
                ' Split parts are placed TblWd + 0.5 = 4.5 apart horizontally.
                CV.Tables(I).TransLocal.Dx = (I - 1) * (TblWd + 0.5)
                CV.Tables(I).Border.X1 = (I - 1) * (TblWd + 0.5)
                Call V.Tables.Add(CV.Tables(I))
            Next
        Else
            Call V.Tables.Add(T)
        End If

        Call V.UpdateEntitiesList()
        Call V.ComputeBounds()
        Return V

    End Function

End Class
