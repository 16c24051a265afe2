Option Compare Text

''' <summary>
''' An RC wall stack detailed from its panels: a plan view and the panels' rebar calls.
''' </summary>
Public Class cDetObjWallStackRC
    Inherits cDetObjectWall

    Private mySDObj As sEDWallPanelStack

    Public Sub New()
        XMLTag = "DetObjWallStackRC"
        ClassName = "DetObjWallStackRC"
        MemberType = MemberTypes.WallStack
    End Sub

    Public Sub New(ByVal inIDName As String, ByVal inType As MemberTypes)
        Me.New()
        IDName = inIDName
        MemberType = inType
        myMatProps = New sMatPropRC(0)
    End Sub

    Public Property SDWallObject As sEDWallPanelStack
        Get
            Return mySDObj
        End Get
        Set(ByVal value As sEDWallPanelStack)
            mySDObj = value
            IsRebarGenerated = False
            If ToBeDetailed Then DefineDefaultViews()
            IsDetailed = ToBeDetailed
        End Set
    End Property

    Private Sub DefineDefaultViews()
        myBaseViews.Clear()
        Dim S As Double = cAppDet.PrefMain.Memb.WallStack.DefScales.ScaleX
        Dim L As sLine3D
        Dim Pt As sPoint3D
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Caption & ":Plan", MemberDetViewTypes.Plan, _
                       S, S, New sBounds3D(0, 0, 0, 0, 0, 0), L, Pt, "")
    End Sub

    Public Overrides Function Bounds() As sBounds3D
        Dim B As New sBounds2D(0)
        mySDObj.GeneratePlanPolygons().UpdateBounds(B)
        Return New sBounds3D(B.MinX, B.MinY, 0, B.MaxX, B.MaxY, 0)
    End Function

    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        If inView.ViewType <> MemberDetViewTypes.Plan Then Return FunctionResponse.NotOK
        Dim V As New sView2D(inView.Caption)
        Dim P As sPolygons2D = mySDObj.GeneratePlanPolygons()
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
        For P As Integer = 1 To mySDObj.Panels.Count
            AddQuadBars(Sched, mySDObj.Panels.Items(P).DetQuadsHor)
            AddQuadBars(Sched, mySDObj.Panels.Items(P).DetQuadsVer)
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
