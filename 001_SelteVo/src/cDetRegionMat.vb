' Builds and edits the reinforcement plan of a mat detail region. GenerateView draws the slab
' outline and strip quads, gathers top and bottom bar callouts from every peak of every quad, and
' wraps each callout with a long enough tag in an interactive rebar extent graphic. Callout tags
' carry the surface and the quad, peak, extent and call indices at fixed character positions.
' GenerateView and UpdateRebarExtent both decode these into shared selection fields, which the
' CallModified handler uses to write an edited extent back before regenerating. Draw2D needs
' GenerateView to have run first, because GenerateView creates the editing view.
Option Compare Text

Public Class cDetRegionMat
    Inherits cDetRegionSlab

    ''' <summary>
    ''' Region being detailed. Its TopQuads and BotQuads collections are walked from 1 to Count, so
    ''' every index parsed from a tag is 1-based.
    ''' </summary>
    Private myDR As sDetailRegionMat
    Private myDetObj As cDetailedObject

    Private myEditingView As cGrView2D


#Region "Properties and Variables for Ext Editing"
    ''' <summary>
    ''' Selection state shared by GenerateView, UpdateRebarExtent and the CallModified handler.
    ''' mySelQuadTop picks TopQuads or BotQuads, and the IDs then address the quad, its peak and the
    ''' bar extent within it.
    ''' </summary>
    Private mySelQuad As sDetailTrapezoid
    Private mySelExt As iRebarExtent
    Private mySelCall As sLineDotCall
    Private mySelQuadTop As Boolean
    Private mySelPeakID As Integer
    Private mySelQuadID As Integer
    Private mySelExtID As Integer
    Private mySelCallID As Integer

    ''' <summary>
    ''' Declared WithEvents so CallModified is handled here. Each reassignment moves the handler to
    ''' the new graphic, so only the most recently assigned extent raises events into this class.
    ''' </summary>
    Private WithEvents myCurrentExt As cGREntRebarExtent
#End Region


#Region "Inits and Properties"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The detailed object stored here is handed to the base view that GenerateView builds.
    ''' </summary>
    Public Sub New(ByVal inDR As sDetailRegionMat, ByVal inDetObj As cDetailedObject)
        MyBase.New()
        myDR = inDR
        myDetObj = inDetObj
    End Sub
    Public Property DetailedRegion() As sDetailRegionMat
        Get
            Return myDR
        End Get
        Set(ByVal value As sDetailRegionMat)
            myDR = value

        End Set
    End Property
#End Region


    Public Overrides Function GenerateView() As FunctionResponse
        Dim myResp As New FunctionResponse
        'Need to output base objects
        '----------- Bounds and plan view shown in SAFE ------------
        Dim mySavedViewBounds As New sBounds3D(0, 0, 0, 0, 0, 0)
        Dim myInsPt As sPoint3D
        Dim myAngleZ As sLine3D

        ' The plan uses one scale for both axes, taken from the slab's default X scale.
        Dim mySDx As Double = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleX
        Dim mySDY As Double = mySDx
        Dim myBoundsSafe As New sBounds2D(0)

        'Generate the Base Object
        Dim myTBaseView As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), _
                                                "Reinforcement Plan", MemberDetViewTypes.Plan, _
                                                mySDx, mySDY, mySavedViewBounds, myDetObj, myAngleZ, myInsPt, "")
        'Create the local view(Base Object Base View) and store in base object
        myTBaseView.View2D = New sView2D("Strip View")

        'Add Base lines in the current transformation
        Dim myView As sView2D = AddRebarRegionsToPlanView(myTBaseView)
        ' The bounds grow only from the region view's polylines and areas, not from the rebar
        ' view. They are passed to every extent graphic as its limits.
        myView.Plines.UpdateBounds(myBoundsSafe)
        myView.Areas.UpdateBounds(myBoundsSafe)
        myTBaseView.AddToView2D(myView)

        '----------------First the slab------------------
        myView = GenerateRebarPlanView(myTBaseView, True, True)
        ' The base view receives a copy made before the scale is assigned and the view is
        ' rescaled. The rescaled myView is the one whose callouts feed the extent graphics below.
        myTBaseView.AddToView2D(myView.Duplicate)
        myView.ScaleX = myTBaseView.ScaleX
        myView.ScaleY = myTBaseView.ScaleY
        myView.UpdateEntitiesList()
        ' The view is divided by its scale. For example, with ScaleX of 50 both factors passed to
        ' Scale are 0.02.
        myView.Scale(1 / myView.ScaleX, 1 / myView.ScaleY)
        myTBaseView.FinalizeView2D()
        'Now we have the updated view and set the bounds

        'Instantiate our editing view
        myEditingView = New cGrView2D
        myEditingView.View2D = myTBaseView.View2D
        myEditingView.View2D.AssignDrawPropertiesFromViewOpts()
        myEditingView.View2D.AssignTextPropertiesFromViewOpts()
        myEditingView.IsCurrent = True
        Me.ProjectedBounds = myEditingView.View2D.Bounds

        'cycle through the call outs and create our call out object; much like Draw Manager
        myExts.Clear()
        Dim myCallCount As Integer = myView.RebarCalls.Count
        For myCallID As Integer = 1 To myCallCount
            Dim myCall As sLineDotCall = myView.RebarCalls.Item(myCallID)
            Dim myTag As String = myCall.ParentTag
            ' The code reads fixed offsets. Characters 0 to 2 are the surface, 3 to 5 the quad
            ' index, 10 to 12 the peak, 17 to 19 the extent and 21 to 23 the call. For example,
            ' "002" at offset 3 gives quad 2. CInt throws if a slice is not numeric.
            If myTag <> "" AndAlso myTag.Length > 21 Then
                'The tag is the peak ID (iterator I), bar ID
                'myTag = rebarcall + "Top" + I.ToString.PadLeft(3, "0"c) + "Pk" + J.ToString.PadLeft(3, "0"c) + "Ex" + K.ToString.PadLeft(3, "0"c) + "Cl" + L.ToString.PadLeft(3, "0"c)
                mySelQuadID = CInt(myTag.Substring(3, 3)) 'I
                mySelPeakID = CInt(myTag.Substring(10, 3)) 'J
                mySelExtID = CInt(myTag.Substring(17, 3)) 'K
                mySelCallID = CInt(myTag.Substring(21, 3)) 'L

                Dim myQuadCline As sLine2D
                ' Option Compare Text makes this test case-insensitive. Any other prefix is
                ' treated as bottom reinforcement.
                If myTag.Substring(0, 3) = "Top" Then
                    mySelQuadTop = True
                    Dim myQuad As sDetailTrapezoid = myDR.TopQuads(mySelQuadID)
                    Dim myPeak As sSDAstPeak = myQuad.AstProf.Peaks(mySelPeakID)
                    mySelExt = myPeak.BarExts(mySelExtID)

                    myQuadCline = myDR.TopQuads(mySelQuadID).CLine
                Else
                    mySelQuadTop = False
                    Dim myQuad As sDetailTrapezoid = myDR.BotQuads(mySelQuadID)
                    Dim myPeak As sSDAstPeak = myQuad.AstProf.Peaks(mySelPeakID)
                    mySelExt = myPeak.BarExts(mySelExtID)

                    myQuadCline = myDR.BotQuads(mySelQuadID).CLine
                End If

                'The Quad is still there; not sure what to do if quad does not exist---------
                mySelCall = myCall
                'Still no sel quad-------------------------------------------------
                mySelQuad.IDName = "A"

                'Instantiate the graphic object
                myCurrentExt = New cGREntRebarExtent(CType(mySelExt, sRebarExtentStrip), mySelCall, Me, myView.ScaleX, myQuadCline, myBoundsSafe)
                myCurrentExt.Tag = myTag
                myExts.Add(myCurrentExt, "")
            End If
        Next

        Return myResp
    End Function
    ''' <summary>
    ''' Builds the non-rebar background: the closed slab outline, the grid centre line, and one
    ''' inset outline per top quad. Bottom quads get no outline or label here.
    ''' </summary>
    Private Function AddRebarRegionsToPlanView(ByVal inView As cDetBaseView) As sView2D
        Dim myView As New sView2D("Test")

        Dim myPoly As sPolygon2D = myDR.OLine.Duplicate
        Dim myAngle As Double = myDR.CLOrginal.AngleDeg
        myPoly.ClosePolygon()
        myPoly.DispTag = RCDetViewItems.SlabOL.ToString
        myView.Areas.Add(myPoly)

        'Add the grid cline
        Dim myLine As sLine2D = myDR.CLine
        myLine.DispTag = RCDetViewItems.GridLine.ToString
        myView.Lines.Add(myLine)

        'add the areas for the quads
        Dim myQuadCount As Integer = myDR.TopQuads.Count
        Dim myShowCounter As Boolean = True
        For myQuadID As Integer = 1 To myQuadCount
            Dim myP As sDetailTrapezoid = myDR.TopQuads(myQuadID)
            myPoly = myP.Quad.Duplicate
            myPoly.ClosePolygon()
            ' Each strip outline is expanded by -6 after closing, before it is tagged as a strip
            ' outline.
            myPoly.Expand(-6)
            myPoly.DispTag = RCDetViewItems.RebarStripOL.ToString
            myView.Areas.Add(myPoly)

            ' myShowCounter is set to True and never changed, so every top quad gets a label.
            If myShowCounter Then
                Dim myText As New sTextBox
                Dim myShowBounds As New sBounds2D(0)
                Dim myShowPt As sPoint2D
                myPoly.UpdateBounds(myShowBounds)
                myShowPt = myShowBounds.GetMidPoint
                ' The label "R-" plus the 1-based quad number sits at the centre of the outline's
                ' bounding box. For example, the third quad is labelled "R-3".
                myText = New sTextBox("R-" & myQuadID.ToString, myShowPt, 0)
                myText.DisplayTag = RCDetViewItems.BeamDim.ToString
                myView.Annotations.Add(myText)
            End If

        Next


        Return myView
    End Function
    ''' <summary>
    ''' Returns the region's whole top or bottom profile, not one quad's profile.
    ''' </summary>
    Public Overrides Function GetAstProfileData(inIsTop As Boolean) As sSDAstProfile
        If inIsTop Then Return myDR.TopProf
        Return myDR.BotProf
    End Function
    Private Function AddRebearRegionsToPlanView(ByVal inView As cDetBaseView) As sView2D
        Dim myView As New sView2D("Test")

        Dim myPoly As sPolygon2D = myDR.OLine.Duplicate
        Dim myAngle As Double = myDR.CLOrginal.AngleDeg
        myPoly.ClosePolygon()
        myPoly.DispTag = RCDetViewItems.SlabOL.ToString
        myView.Areas.Add(myPoly)

        'add the areas for the quads
        Dim myQuadCount As Integer = myDR.TopQuads.Count
        For myQuadID As Integer = 1 To myQuadCount
            Dim myP As sDetailTrapezoid = myDR.TopQuads(myQuadID)
            myPoly = myP.Quad.Duplicate
            myPoly.ClosePolygon()
            myPoly.Expand(-6)
            myPoly.DispTag = RCDetViewItems.RebarStripOL.ToString
            myView.Areas.Add(myPoly)
        Next


        Return myView
    End Function
    ''' <summary>
    ''' Collects bar callouts per quad and per peak for the requested surfaces. Lines are tagged top
    ''' or bottom while every callout shares one call tag, so the surface is told apart only by the
    ''' line tag.
    ''' </summary>
    Private Function GenerateRebarPlanView(ByVal inView As cDetBaseView, ByVal inAddTopBars As Boolean, ByVal inAddBotBars As Boolean) As sView2D
        Dim myView As New sView2D("Test")
        Dim myDR As sDetailRegionMat = Me.myDR

        Dim myQuadCount As Integer = myDR.TopQuads.Count

        If inAddTopBars Then
            '----------------------------------------------------------------------------
            'Top Reinforcement
            '----------------------------------------------------------------------------
            Dim myQuadID As Integer

            Dim myPeakCount As Integer
            Dim myPeakID As Integer
            Dim myCalls As sLineDotCalls
            '-------------------------------------------------------------------------------------------
            'Plan view of top bars
            '-------------------------------------------------------------------------------------------
            myQuadCount = myDR.TopQuads.Count
            For myQuadID = 1 To myQuadCount
                myPeakCount = myDR.TopQuads(myQuadID).AstProf.Peaks.Count
                For myPeakID = 1 To myPeakCount
                    Dim myPeak As sSDAstPeak = myDR.TopQuads(myQuadID).AstProf.Peaks(myPeakID)
                    ' Each quad's own LayerID is passed with the Top surface, so callouts follow
                    ' the quad's layer.
                    myCalls = myPeak.BarExts.GetCalloutsInPlan(-1, -1, -1, SurfaceLocations.Top, myDR.TopQuads(myQuadID).LayerID)
                    Dim myCallCount As Integer = myCalls.Count
                    For myCallID As Integer = 1 To myCallCount
                        myCalls.Items(myCallID).Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanTop.ToString)
                        myCalls.Items(myCallID).CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                    Next
                    ' Top callouts are added before bottom ones, which fixes the order
                    ' GenerateView iterates over them.
                    myView.RebarCalls.Add(myCalls)
                Next
            Next
        End If

        If inAddBotBars Then
            '-------------------------------------------------------------------------------------------
            'Bottom Reinforcement
            '-------------------------------------------------------------------------------------------
            '--------------------------------------------------------------------------------
            'Plan view of bottom bars
            '--------------------------------------------------------------------------------
            myQuadCount = myDR.BotQuads.Count
            For myQuadID As Integer = 1 To myQuadCount
                Dim myPeakCount As Integer = myDR.BotQuads(myQuadID).AstProf.Peaks.Count
                For myPeakID As Integer = 1 To myPeakCount
                    Dim myPeak As sSDAstPeak = myDR.BotQuads(myQuadID).AstProf.Peaks(myPeakID)
                    Dim myCalls As sLineDotCalls = myPeak.BarExts.GetCalloutsInPlan(-1, -1, -1, SurfaceLocations.Bottom, myDR.BotQuads(myQuadID).LayerID)
                    Dim myCallCount As Integer = myCalls.Count
                    For myCallID As Integer = 1 To myCallCount
                        myCalls.Items(myCallID).Lines.AssignDispTag(RCDetViewItems.RebarSlabPlanBot.ToString)
                        myCalls.Items(myCallID).CallOut.DispTag = RCDetViewItems.RebarSlabPlanCall.ToString
                    Next
                    myView.RebarCalls.Add(myCalls)
                Next
            Next
        End If

        Return myView
    End Function
    ''' <summary>
    ''' myEditingView is called outside the Try, so this throws if GenerateView has not run. Errors
    ''' from drawing the current extent are swallowed. No return value is set, so the result is
    ''' False.
    ''' </summary>
    Public Overrides Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        myEditingView.Draw2D(inPaper, inViewer)
        Try
            If Me.myCurrentExt IsNot Nothing Then
                myCurrentExt.Draw2D(inPaper, inViewer)
            End If
        Catch ex As Exception

        End Try

    End Function
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean

    End Function
    ''' <summary>
    ''' Mouse movement reaches the current extent only while it is selected. The arguments are
    ''' passed ByRef, so the extent can change them.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        If myCurrentExt IsNot Nothing Then
            If myCurrentExt.Selected Then
                myCurrentExt.OnMouseMove(inArgs, inDrawMode)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes the edited strip into the slot named by the selection fields. These match
    ''' myCurrentExt because both are set from the same callout in GenerateView.
    ''' </summary>
    Private Sub myCurrentExt_CallModified(ByVal sender As cGREntRebarExtent, ByVal outExt As sRebarExtentStrip) Handles myCurrentExt.CallModified
        If mySelQuadTop Then
            myDR.TopQuads.Items(mySelQuadID).AstProf.Peaks.Items(mySelPeakID).BarExts.Items(mySelExtID) = outExt
        Else
            myDR.BotQuads.Items(mySelQuadID).AstProf.Peaks.Items(mySelPeakID).BarExts.Items(mySelExtID) = outExt
        End If
        ' Regenerating rebuilds every graphic and reassigns myCurrentExt, so handling moves to the
        ' new instance.
        GenerateView()
    End Sub
    ''' <summary>
    ''' Decodes the tag at the same offsets as GenerateView and stores inExt in the addressed slot.
    ''' An empty tag or one of 21 characters or fewer changes nothing, and an empty response is
    ''' returned either way.
    ''' </summary>
    Public Overrides Function UpdateRebarExtent(ByVal inExt As sRebarExtentStrip, ByVal inTag As String) As FunctionResponse
        Dim myResp As New FunctionResponse

        Dim myTag As String = inTag
        If myTag <> "" AndAlso myTag.Length > 21 Then
            'The tag is the peak ID (iterator I), bar ID
            'myTag = rebarcall + "Top" + I.ToString.PadLeft(3, "0"c) + "Pk" + J.ToString.PadLeft(3, "0"c) + "Ex" + K.ToString.PadLeft(3, "0"c) + "Cl" + L.ToString.PadLeft(3, "0"c)
            If myTag.Substring(0, 3) = "Top" Then
                mySelQuadTop = True
            Else
                mySelQuadTop = False
            End If
            mySelQuadID = CInt(myTag.Substring(3, 3)) 'I
            mySelPeakID = CInt(myTag.Substring(10, 3)) 'J
            mySelExtID = CInt(myTag.Substring(17, 3)) 'K
            mySelCallID = CInt(myTag.Substring(21, 3)) 'L

            If mySelQuadTop Then
                myDR.TopQuads.Items(mySelQuadID).AstProf.Peaks.Items(mySelPeakID).BarExts.Items(mySelExtID) = inExt
                ' Only the bar lines of the affected quad are rebuilt. The plan view is not
                ' regenerated here, unlike in the CallModified handler.
                myDR.TopQuads.Items(mySelQuadID).GenerateAllBarsAsLines()
            Else
                myDR.BotQuads.Items(mySelQuadID).AstProf.Peaks.Items(mySelPeakID).BarExts.Items(mySelExtID) = inExt
                myDR.BotQuads.Items(mySelQuadID).GenerateAllBarsAsLines()
            End If

        End If

        Return myResp
    End Function

End Class
