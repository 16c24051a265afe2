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
            Case MemberDetViewTypes.Elevation
                ' Each panel's elevation (drawn from its base) is set at its level.
                Dim Ps As sEDWallPanels = WallPanels(mySDObj)
                For I As Integer = 1 To Ps.Count
                    Dim E As sView2D = Ps.Items(I).GenerateElevationView()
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
