Option Compare Text

''' <summary>
''' An RC wall detailed from its panels (cDetObjWallGroupRC, cDetObjWallStackRC): a plan view and the panels'
''' rebar calls. TWall is the wall's design object; the subclass says where its plan, panels and default scale are.
''' </summary>
Public MustInherit Class cDetObjWallPanelsRC(Of TWall)
    Inherits cDetObjectWall

    Private mySDObj As TWall

    Protected MustOverride Function PlanPolygons(ByVal inWall As TWall) As sPolygons2D
    Protected MustOverride Function WallPanels(ByVal inWall As TWall) As sEDWallPanels
    Protected MustOverride Function DefaultScale() As Double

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
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Caption & ":Plan", MemberDetViewTypes.Plan, _
                       S, S, New sBounds3D(0, 0, 0, 0, 0, 0), L, Pt, "")
    End Sub

    Public Overrides Function Bounds() As sBounds3D
        Dim B As New sBounds2D(0)
        PlanPolygons(mySDObj).UpdateBounds(B)
        Return New sBounds3D(B.MinX, B.MinY, 0, B.MaxX, B.MaxY, 0)
    End Function

    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        If inView.ViewType <> MemberDetViewTypes.Plan Then Return FunctionResponse.NotOK
        Dim V As New sView2D(inView.Caption)
        Dim P As sPolygons2D = PlanPolygons(mySDObj)
        P.AssignDispTag(RCDetViewItems.WallXS.ToString)
        V.Areas.Add(P)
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

    Private Sub AddQuadBars(ByVal inSched As cRebarSchedule, ByVal inQuads As sEDWallDetQuads)
        For Q As Integer = 1 To inQuads.Count
            Dim D As sEDWallDetQuad = inQuads.Items(Q)
            If D.BarDesig = "" Or D.Quad.Points.Count = 0 Then Continue For
            Dim B As New sBounds2D(0)
            D.Quad.UpdateBounds(B)
            Dim L As Double = If(D.Angle = 0, B.Width, B.Height)
            Dim W As Double = If(D.Angle = 0, B.Height, B.Width)
            Dim N As Integer = 2 * (CInt(Math.Floor(W / D.Spacing)) + 1)
            Dim Sh As New sRebarShape(D.BarDesig, cApp.RebarSet.Dia(D.BarDesig))
            Sh.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Cut, L)
            Sh.Mark = inSched.AddBar(Caption, D.BarDesig, N, Sh)
            If inSched IsNot myRebarSched Then myRebarSched.AddBar(Caption, D.BarDesig, N, Sh)
        Next
    End Sub

End Class
