Option Compare Text

''' <summary>
''' One slab detail region (a design strip's region) opened for rebar editing: its editing plan
''' view, the projected bounds of that view and the selection state. cDetRegionMat does the same
''' for mats.
''' </summary>
Public Class cDetRegionSlab
    Inherits cBaseObject

    Private myDR As sDetailRegionSlab
    Private myDetObj As cDetailedObject
    Private mySelected As Boolean
    Private myProjBounds As sBounds2D
    Private myEditView As cGrView2D

    ''' <summary>
    ''' The graphic entities made for the region's rebar extents while editing.
    ''' </summary>
    Protected myExts As New cGraphicEntities

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal inDR As sDetailRegionSlab, ByVal inDetObj As cDetailedObject)
        MyBase.New()
        myDR = inDR
        myDetObj = inDetObj
        Caption = inDR.Caption
    End Sub

    Public Property DetailRegion As sDetailRegionSlab
        Get
            Return myDR
        End Get
        Set(ByVal value As sDetailRegionSlab)
            myDR = value
        End Set
    End Property

    Public Property Selected As Boolean
        Get
            Return mySelected
        End Get
        Set(ByVal value As Boolean)
            mySelected = value
        End Set
    End Property

    Public Property ProjectedBounds As sBounds2D
        Get
            Return myProjBounds
        End Get
        Set(ByVal value As sBounds2D)
            myProjBounds = value
        End Set
    End Property

    ''' <summary>
    ''' Makes the editing plan view of the region: its outline, quads and top and bottom bar
    ''' callouts, at the slab plan scale.
    ''' </summary>
    Public Overridable Function GenerateView() As FunctionResponse
        Dim S As Double = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleX
        Dim BV As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Reinforcement Plan", _
                                   MemberDetViewTypes.Plan, S, S, New sBounds3D(0, 0, 0, 0, 0, 0), myDetObj, New sLine3D, New sPoint3D, "")
        Dim V As New sView2D("Strip View")
        Dim P As sPolygon2D = myDR.OLine.Duplicate
        P.DispTag = RCDetViewItems.SlabOL.ToString
        V.Areas.Add(P)
        AddQuadCalls(V, myDR.TopQuads, SurfaceLocations.Top, RCDetViewItems.RebarSlabPlanTop)
        AddQuadCalls(V, myDR.BotQuads, SurfaceLocations.Bottom, RCDetViewItems.RebarSlabPlanBot)
        BV.View2D = V
        BV.FinalizeView2D()
        myEditView = New cGrView2D
        myEditView.View2D = BV.View2D
        myEditView.IsCurrent = True
        ProjectedBounds = myEditView.View2D.Bounds
        myExts.Clear()
        Return FunctionResponse.OK
    End Function

    Private Sub AddQuadCalls(ByRef inView As sView2D, ByVal inQuads As sDetailTrapezoids, ByVal inLoc As SurfaceLocations, ByVal inTag As RCDetViewItems)
        For Q As Integer = 1 To inQuads.Count
            For K As Integer = 1 To inQuads(Q).AstProf.Peaks.Count
                Dim C As sLineDotCalls = inQuads(Q).AstProf.Peaks(K).BarExts.GetCalloutsInPlan(-1, -1, -1, inLoc, inQuads(Q).LayerID)
                For I As Integer = 1 To C.Count
                    C.Items(I).Lines.AssignDispTag(inTag.ToString)
                    C.Items(I).CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                Next
                inView.RebarCalls.Add(C)
            Next
        Next
    End Sub

    Public Overridable Function GetAstProfileData(ByVal inIsTop As Boolean) As sSDAstProfile
        If inIsTop Then Return myDR.TopProf
        Return myDR.BotProf
    End Function

    Public Overridable Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        If myEditView Is Nothing Then Return False
        Return myEditView.Draw2D(inPaper, inViewer)
    End Function

    Public Overridable Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        Return myDR.OLine.CheckPointInside(New sPoint2D(inX, inY))
    End Function

    Public Overridable Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
    End Sub

    ''' <summary>
    ''' Puts an edited extent back; the tag names the quad, peak and extent as in the callouts
    ''' ("Top"/"Bot", quad at 3, peak at 10, extent at 17).
    ''' </summary>
    Public Overridable Function UpdateRebarExtent(ByVal inExt As sRebarExtentStrip, ByVal inTag As String) As FunctionResponse
        If inTag = "" OrElse inTag.Length <= 21 Then Return FunctionResponse.NotOK
        Dim Q As Integer = CInt(inTag.Substring(3, 3))
        Dim P As Integer = CInt(inTag.Substring(10, 3))
        Dim E As Integer = CInt(inTag.Substring(17, 3))
        If inTag.Substring(0, 3) = "Top" Then
            myDR.TopQuads.Items(Q).AstProf.Peaks.Items(P).BarExts.Items(E) = inExt
            myDR.TopQuads.Items(Q).GenerateAllBarsAsLines()
        Else
            myDR.BotQuads.Items(Q).AstProf.Peaks.Items(P).BarExts.Items(E) = inExt
            myDR.BotQuads.Items(Q).GenerateAllBarsAsLines()
        End If
        Return FunctionResponse.OK
    End Function

End Class
