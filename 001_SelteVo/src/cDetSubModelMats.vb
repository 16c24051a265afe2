''' <summary>
''' Builds the drawings for the mat sub-model. DefineDefaultViews registers a layout plan, a rebar
''' table, a rebar schedule and a bill of quantities, and GenerateNewView later routes each view by
''' type. The layout plan is drawn by the first mat object through a temporary PlanNoBars view, then
''' overlaid with every slab outline and caption of the footings held in the DetModel's Footings
''' sub-model. The rebar table and schedule come from myRebarSched using the view caption. The
''' layout requires the first DetObject to be a cDetObjMatRC and every footing object to be a
''' cDetObjFootingRC, or the casts throw.
''' </summary>
Public Class cDetSubModelMats
    Inherits cDetailedSubModel

    Public Sub New()
        MyBase.New()
        Me.MemberType = MemberTypes.SubModel
        XMLTag = "DetSubModel" & DetModelTypes.Mats.ToString
    End Sub

    Public Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        MyBase.New(inCap, inType)
    End Sub

    Public Overrides Sub DefineDefaultViews()
        ' The mat plan takes its scale from the slab preferences and uses it for both axes.
        Dim ScFraming As Double = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleFraming
        Dim ScX As Double = ScFraming
        Dim ScY As Double = ScFraming


        Dim Stories As sEDStorys = cAppDet.DetModel.Storys
        Dim NStories As Integer = Stories.Count

        'Create Views
        Dim BView As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), _
                                      "Mat Layout Plan ", MemberDetViewTypes.Framing, ScFraming, ScFraming, Me)
        BView.DetModelType = Me.ModelType
        Call myBaseViews.Add(BView)

        Dim BB As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim L As sLine3D
        Dim PLoc As sPoint3D

        Call AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Mat Rebar Table", MemberDetViewTypes.RebarTable, 1.0, 1.0, BB, L, PLoc, "Rebar Table")

        Call AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Mat Rebar Schedule", MemberDetViewTypes.RebarSchedule, 1.0, 1.0, BB, L, PLoc, "Rebar Schedule")

        Call AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Mat Bill of Quantities", MemberDetViewTypes.BOQ, 1.0, 1.0, BB, L, PLoc, "BOQ")

        '*****************************************************
        Me.myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True
        '*****************************************************
    End Sub


    ''' <summary>
    ''' Framing, rebar table and rebar schedule return their generator's response. BOQ builds no
    ''' view and returns NotOK.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        Select Case inView.ViewType
            Case MemberDetViewTypes.Framing
                Return GenerateFramingView(inView)
            Case MemberDetViewTypes.RebarTable
                Return GenerateRebarTableView(inView)
            Case MemberDetViewTypes.RebarSchedule
                Return GenerateRebarScheduleView(inView)
            Case MemberDetViewTypes.BOQ
                GenerateBOQView(inView)
        End Select

        Return FunctionResponse.NotOK
    End Function

    Private Function GenerateFramingView(ByVal inView As cDetBaseView) As FunctionResponse
        Dim TL As New sLine3D
        Dim PLoc As New sPoint3D

        Dim Bounds As New sBounds3D

        ' With no mat objects, the method returns NotOK before any drawing is built.
        If Me.DetObjects.Count = 0 Then
            Return FunctionResponse.NotOK
        End If
        ' The temporary view uses the incoming view's scales. Only the object at index 0 is asked
        ' to draw it.
        Dim BV As New cDetBaseView("ID", "Layout Plan", MemberDetViewTypes.PlanNoBars, inView.ScaleX, inView.ScaleY, Bounds, Me, TL, PLoc, "")

        CType(Me.DetObjects.Item(0), cDetObjMatRC).GenerateNewView(BV)
        Dim PV As sView2D = BV.View2D

        'Add any footing 
        Dim FootM As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.Footings)

        ' The footing overlay is skipped when the Footings sub-model is Nothing or holds no
        ' objects.
        If Not FootM Is Nothing AndAlso FootM.DetObjects.Count > 0 Then
            Dim NObj As Integer = FootM.DetObjects.Count
            Dim ShowSeqNo As Boolean = False

            Dim I As Integer
            For I = 0 To NObj - 1
                Dim FObj As cDetObjFootingRC = CType(FootM.DetObjects.Item(I), cDetObjFootingRC)

                Dim FSlabs As sSDSlabOutlines = FObj.SDSlabObject.Slabs
                Dim NSlab As Integer
                ' BB is created anew for each footing. It grows to cover all of that footing's
                ' slab outlines, which are added to the plan tagged as footing outlines.
                Dim BB As New sBounds2D(0)
                For NSlab = 1 To FSlabs.Count
                    Dim SOL As sPolygon2D = FSlabs.Item(NSlab).MidPlane
                    SOL.DisplayTag = RCDetViewItems.FootingOL.ToString
                    SOL.UpdateBounds(BB)
                    PV.Areas.Add(SOL)
                Next NSlab
                'Add footing ID
                Dim FCap As String = FObj.Caption

                If ShowSeqNo Then
                    FCap = FCap & "(" & FObj.SequenceID & ")"
                End If
                Dim TLoc As New sPoint2D
                ' The label is placed 12 units right of and above the footing's lower-left bound.
                ' For example, minimum bounds of (100, 200) give (112, 212).
                Dim TX As Double = BB.MinX + 12.0
                Dim TY As Double = BB.MinY + 12.0
                TLoc.Move(TX, TY)

                Dim TB As New sTextBox(FCap, TLoc, 0)
                TB.DisplayTag = RCDetViewItems.FootingNo.ToString
                PV.Annotations.Add(TB)

            Next I
        End If

        ' The plan built from the temporary view, with its footing overlay, becomes the requested
        ' view's drawing.
        inView.View2D = PV

        Return FunctionResponse.OK


    End Function

    Private Function GenerateRebarTableView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = Me.myRebarSched.RebarTableView(inView.Caption)


    End Function

    Private Function GenerateRebarScheduleView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = Me.myRebarSched.RebarScheduleView(inView.Caption)


    End Function

    Private Function GenerateBOQView(ByRef inView As cDetBaseView) As FunctionResponse


    End Function

End Class
