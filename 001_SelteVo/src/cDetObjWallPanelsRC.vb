Option Compare Text

''' <summary>
''' An RC wall detailed from its panels (cDetObjWallGroupRC, cDetObjWallStackRC): its views and the panels'
''' rebar calls. TWall is the wall's design object; the subclass says where its plan, panels and default scale are.
''' </summary>
Public MustInherit Class cDetObjWallPanelsRC(Of TWall)
    Inherits cDetObjectWall

    Private mySDObj As TWall

    Protected MustOverride Function PlanPolygons(ByVal inWall As TWall) As sPolygons2D
    Protected MustOverride Function WallPanels(ByVal inWall As TWall) As sEDWallPanels
    Protected MustOverride Function DefaultScale() As Double

    ''' <summary>
    ''' The views the wall is drawn in; a stack's drawing asks for its elevation and section instead.
    ''' </summary>
    Protected Overridable Function ViewTypes() As MemberDetViewTypes()
        Return {MemberDetViewTypes.Plan}
    End Function

    Public Property SDWallObject As TWall
        Get
            Return mySDObj
        End Get
        Set(ByVal value As TWall)
            mySDObj = value
            IsRebarGenerated = False
            If ToBeDetailed Then DefineDefaultViews()
            IsDetailed = ToBeDetailed
        End Set
    End Property

    Private Sub DefineDefaultViews()
        myBaseViews.Clear()
        Dim S As Double = DefaultScale()
        Dim L As sLine3D
        Dim Pt As sPoint3D
        For Each T As MemberDetViewTypes In ViewTypes()
            AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Caption & ":" & T.ToString, T, _
                           S, S, New sBounds3D(0, 0, 0, 0, 0, 0), L, Pt, "")
        Next
    End Sub

    Public Overrides Function Bounds() As sBounds3D
        Dim B As New sBounds2D(0)
        PlanPolygons(mySDObj).UpdateBounds(B)
        Dim Z As Double = cAppDet.DetModel.StoryElevation(StoryID)
        Return New sBounds3D(B.MinX, B.MinY, Z, B.MaxX, B.MaxY, Z)
    End Function

    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim V As New sView2D(inView.Caption)
        Select Case inView.ViewType
            Case MemberDetViewTypes.Plan, MemberDetViewTypes.Section
                Dim P As sPolygons2D = PlanPolygons(mySDObj)
                P.AssignDispTag(RCDetViewItems.WallXS.ToString)
                V.Areas.Add(P)
                ' The bars at the foot of the panels: all of a group's, a stack's lowest (its section).
                Dim Ps As sEDWallPanels = WallPanels(mySDObj)
                For I As Integer = 1 To If(inView.ViewType = MemberDetViewTypes.Section, 1, Ps.Count)
                    V.RebarCalls.Add(Ps.Items(I).DetQuadsVer.GenerateRebarCallsInPlan(0).Calls)
                    V.RebarCalls.Add(Ps.Items(I).DetQuadsHor.GenerateRebarCallsInPlan(0).Calls)
                Next
            Case MemberDetViewTypes.Elevation
                ' Each panel's elevation (drawn from its base) with its bars is set at its level.
                Dim Ps As sEDWallPanels = WallPanels(mySDObj)
                For I As Integer = 1 To Ps.Count
                    Dim E As sView2D = Ps.Items(I).GenerateElevationView()
                    E.RebarCalls.Add(Ps.Items(I).DetQuadsHor.GenerateRebarCallsInElevation(0.25).Calls)
                    E.RebarCalls.Add(Ps.Items(I).DetQuadsVer.GenerateRebarCallsInElevation(0.6).Calls)
                    E.UpdateEntitiesList()
                    E.Move(0, Ps.Items(I).ZOffset)
                    V.Add(E)
                Next
            Case Else
                Return FunctionResponse.NotOK
        End Select
        V.Caption.MainText = inView.Caption
        V.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = V
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' The bars of the panels' horizontal and vertical detail quads (both faces, at the quad's
    ''' spacing across it, over its length), marked in the sub model's rebar schedule.
    ''' </summary>
    Public Overrides Function GenerateRebars() As FunctionResponse
        InitializeRebarSchedule()
        Dim Sched As cRebarSchedule = If(Parent IsNot Nothing, Parent.RebarSchedule, myRebarSched)
        Dim Panels As sEDWallPanels = WallPanels(mySDObj)
        For P As Integer = 1 To Panels.Count
            AddQuadBars(Sched, Panels.Items(P).DetQuadsHor)
            AddQuadBars(Sched, Panels.Items(P).DetQuadsVer)
        Next
        IsRebarGenerated = True
        Return FunctionResponse.OK
    End Function

    Private Sub AddQuadBars(ByVal inSched As cRebarSchedule, ByRef ioQuads As sEDWallDetQuads)
        ' A group and the stack made of the same panels share the quads: each marks a copy of its own.
        If ioQuads.Items IsNot Nothing Then ioQuads.Items = CType(ioQuads.Items.Clone, sEDWallDetQuad())
        For Q As Integer = 1 To ioQuads.Count
            Dim D As sEDWallDetQuad = ioQuads.Items(Q)
            If D.BarDesig = "" Or D.Quad.Points.Count = 0 Then Continue For
            Dim B As New sBounds2D(0)
            D.Quad.UpdateBounds(B)
            Dim L As Double = If(D.Angle = 0, B.Width, B.Height)
            Dim N As Integer = 2 * D.BarsPerFace()
            Dim Sh As New sRebarShape(D.BarDesig, cApp.RebarSet.Dia(D.BarDesig))
            Sh.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Cut, L)
            Sh.Mark = inSched.AddBar(Caption, D.BarDesig, N, Sh)
            ioQuads.Items(Q).BarMark = Sh.Mark
            If inSched IsNot myRebarSched Then myRebarSched.AddBar(Caption, D.BarDesig, N, Sh)
        Next
    End Sub

End Class
