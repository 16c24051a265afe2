Option Compare Text

''' <summary>
''' A continuous RC beam detailed from its design points: default elevation and section views,
''' rebar generation and synchronising with the previous detailing.
''' </summary>
Public Class cDetObjBeamRC
    Inherits cDetObjectBeam

    Private mySDObj As sSDRCContBeam
    Private mySlab As cDetailedObject
    Private myTopBarExts As sRebarExtents
    Private myBotBarExts As sRebarExtents
    Private myStirrupExts As sRebarExtents

    Public Sub New()
        XMLTag = "DetObjBeamRC"
        ClassName = "DetObjBeamRC"
        MemberType = MemberTypes.BeamCont
    End Sub

    Public Sub New(ByVal inIDName As String, ByVal inType As MemberTypes, ByVal inParentSlab As cDetailedObject)
        XMLTag = "DetObjBeamRC"
        ClassName = "DetObjBeamRC"
        IDName = inIDName
        MemberType = inType
        mySlab = inParentSlab
        myMatProps = New sMatPropRC(0)
    End Sub

    ''' <summary>
    ''' Setting the beam defines its default views; a beam not to be detailed keeps none.
    ''' </summary>
    Public Property SDBeamObject As sSDRCContBeam
        Get
            Return mySDObj
        End Get
        Set(ByVal value As sSDRCContBeam)
            mySDObj = value
            myMatProps = mySDObj.MatProps
            IsRebarGenerated = False
            If ToBeDetailed Then DefineDefaultViews()
            IsDetailed = ToBeDetailed
        End Set
    End Property

    Private Sub DefineDefaultViews()
        myBaseViews.Clear()
        Dim S As Double = cAppDet.PrefMain.Memb.BeamRC.DefScales.ScaleX
        Dim SX As Double = cAppDet.PrefMain.Memb.BeamRC.DefScales.ScaleXsX
        Dim L As sLine3D
        Dim Pt As sPoint3D
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Caption & ":Elevation", MemberDetViewTypes.Elevation, _
                       S, S, New sBounds3D(0, 0, 0, 0, 0, 0), L, Pt, "")
        Dim Loc As Double = mySDObj.CLine.Length / 3
        L = New sLine3D(Loc, 0, 0, Loc, 0, 0)
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), Caption & ":" & cAppDet.PrefMain.Memb.BeamRC.DefScales.GetSectionCaption(1), _
                       MemberDetViewTypes.Section, SX, SX, New sBounds3D(0, 0, 0, 0, 0, 0), L, Pt, "").IDTag = "1"
    End Sub

    Public Overrides Function Bounds() As sBounds3D
        Dim B As New sBounds2D(0)
        mySDObj.UpdatePlanBounds(B)
        Dim Z As Double = cAppDet.DetModel.StoryElevation(StoryID)
        Return New sBounds3D(B.MinX, B.MinY, Z, B.MaxX, B.MaxY, Z)
    End Function

    Public Overrides Function GetMatProps() As sMatPropRC
        Return mySDObj.MatProps
    End Function

    ''' <summary>
    ''' The similar list of the beam (IDs split on ","); slot 0 stays empty unless inZeroBased.
    ''' </summary>
    Public Overrides Function GetSimilarDetObjIDs(ByVal inZeroBased As Boolean, Optional ByVal inIncludeSelf As Boolean = False) As String()
        Dim L As New List(Of String)
        If Not inZeroBased Then L.Add("")
        If mySDObj.SimilarList <> "" Then
            For Each S As String In mySDObj.SimilarList.Split(","c)
                If S <> "" AndAlso (inIncludeSelf OrElse S <> SequenceID) Then L.Add(S)
            Next
        ElseIf inIncludeSelf Then
            L.Add(SequenceID)
        End If
        Return L.ToArray
    End Function

    Public Sub SetSimilarObjList(ByVal inList As String)
        mySDObj.SimilarList = inList
    End Sub

    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim V As sView2D
        Select Case inView.ViewType
            Case MemberDetViewTypes.Elevation
                V = GenerateElevationView(inView)
            Case MemberDetViewTypes.Section
                V = GenerateSectionView(inView)
            Case Else
                Return FunctionResponse.NotOK
        End Select
        V.Caption.MainText = inView.Caption
        V.Caption.SubDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = V
        Return FunctionResponse.OK
    End Function

#Region "Create Views"
    ''' <summary>
    ''' The beam's concrete along its centre line (top at OffsetZ), one top and one bottom bar of
    ''' GenerateRebars with their calls, the stirrups at the ends of their run (every stirrup when
    ''' the preferences show every stirrup) with an extents call, the length and depth dimensions
    ''' and a cut mark for each section view.
    ''' </summary>
    Private Function GenerateElevationView(ByVal inView As cDetBaseView) As sView2D
        Dim aView As New sView2D("Test")
        Dim aPref As sDOPrefBeam = cAppDet.PrefMain.Memb.BeamRC
        Dim aDimTB As Double = cAppDet.PrefMain.Drg.Setup.TextGapInModelUnits(inView.ScaleX)
        Dim aPolys As sPolygons2D = mySDObj.GetPolygonsInElevation(mySDObj.CLine, 24.0#)
        aPolys.AssignDispTag(RCDetViewItems.BeamEle.ToString)
        aView.Areas.Add(aPolys)
        Dim aB As New sBounds2D(0)
        aPolys.UpdateBounds(aB)
        Dim aText As String = cApp.WorkUnits.ConvertUnitAndFormatNumber(aB.Width, DataTypes.Length)
        aView.DimLines.Add(New sDimLine2D(aText, aB.MinX, aB.MinY - 2 * aDimTB, aB.MaxX, aB.MinY - 2 * aDimTB) With {.DispTag = RCDetViewItems.BeamDim.ToString})
        aText = cApp.WorkUnits.ConvertUnitAndFormatNumber(aB.Height, DataTypes.Length)
        aView.DimLines.Add(New sDimLine2D(aText, aB.MinX - aDimTB, aB.MinY, aB.MinX - aDimTB, aB.MaxY) With {.DispTag = RCDetViewItems.BeamDim.ToString})

        ' The bar calls sit at mid-length, the top one above and the bottom one below.
        Dim aX As Double = aB.MinX + aB.Width / 2
        AddBarsInElevation(aView, myTopBarExts, FlipAxisTypes.None, aX, aPref.TopCallOffsets, RCDetViewItems.RebarBeamTop)
        AddBarsInElevation(aView, myBotBarExts, FlipAxisTypes.GlobalX, aX, aPref.BotCallOffsets, RCDetViewItems.RebarBeamBot)
        For i As Integer = 1 To myStirrupExts.Count
            Dim aE As sRebarExtentStirrup = CType(myStirrupExts.Item(i), sRebarExtentStirrup)
            Dim aH As Double = aE.Rebar.GetElevationViewPline().GetBounds().Height
            Dim aY As Double = mySDObj.OffsetZ + aE.Origin.Point.Z
            Dim aN As Integer = StirrupCount(aE)
            For j As Integer = 1 To aN
                If aPref.BarCall.ShowAllBars Or j = 1 Or j = aN Then
                    Dim aSX As Double = aE.CLine.Pt1.X + (j - 1) * aE.Spacing
                    aView.Plines.Add(New sPolyLine2D(New sLine2D(aSX, aY, aSX, aY + aH)) With {.DispTag = RCDetViewItems.RebarBeamWeb.ToString})
                End If
            Next
            ' The extents call runs at mid-depth from the first to the last stirrup.
            Dim aCallOut As New sCallOut2D(GetStirrupCall(aE))
            aCallOut.COType = CallOutTypes.Extents
            aCallOut.Points = New sPoints2D(2)
            aCallOut.Points.Item(1) = New sPoint2D(aE.CLine.Pt1.X, aY + aH / 2)
            aCallOut.Points.Item(2) = New sPoint2D(aE.CLine.Pt1.X + (aN - 1) * aE.Spacing, aY + aH / 2)
            aCallOut.PointsGlobal = True
            aCallOut.TextPt.RefPoint = New sLine2D(aCallOut.Points.Item(1), aCallOut.Points.Item(2)).GetMidPoint
            aCallOut.DisplayTag = RCDetViewItems.RebarBeamCall.ToString
            aView.Annotations.Add(aCallOut)
        Next

        For i As Integer = 0 To myBaseViews.Count - 1
            With myBaseViews.Item(i)
                If .ViewType = MemberDetViewTypes.Section Then
                    Dim aCut As New sLine2D(.ViewLine.Pt1.X, aB.MinY - aDimTB, .ViewLine.Pt1.X, aB.MaxY + aDimTB)
                    Dim aSectionCut As New sSectionCut2D(aPref.DefScales.GetSectionName(.IDTag), DetModelTypes.BeamsRC, .IDName, aCut)
                    aSectionCut.DisplayTag = RCDetViewItems.SectionMarkBeam.ToString
                    aView.Annotations.Add(aSectionCut)
                End If
            End With
        Next
        Return aView
    End Function

    ''' <summary>
    ''' The first bar of a layer in elevation, its hooks turned into the beam, and the call of the
    ''' layer at inX.
    ''' </summary>
    Private Sub AddBarsInElevation(ByRef ioView As sView2D, ByVal inExts As sRebarExtents, ByVal inFlip As FlipAxisTypes, ByVal inX As Double,
                                   ByVal inOffs As sDOBarCallOffsets, ByVal inTag As RCDetViewItems)
        If inExts.Count = 0 Then Exit Sub
        Dim aE As sRebarExtentSingle = CType(inExts.Item(1), sRebarExtentSingle)
        Dim aY As Double = mySDObj.OffsetZ + aE.Origin.Point.Z
        ioView.Plines.Add(aE.Rebar.GetElevationViewPline(inFlip, 0, aE.Origin.Point.X + aE.X1, aY, inTag.ToString))
        Dim aCallOut As New sCallOut2D(GetBarCall(inExts), inX, aY, inOffs.Dx, inOffs.Dy)
        aCallOut.DisplayTag = RCDetViewItems.RebarBeamCall.ToString
        ioView.Annotations.Add(aCallOut)
    End Sub

    ''' <summary>
    ''' The cut at the view line's distance along the beam, centred on the origin: the section
    ''' with its dimensions, each top and bottom bar as a dot with a two-dot call per layer, and
    ''' the stirrup with its call.
    ''' </summary>
    Private Function GenerateSectionView(ByVal inView As cDetBaseView) As sView2D
        Dim aView As New sView2D("Test")
        Dim aPref As sDOPrefBeam = cAppDet.PrefMain.Memb.BeamRC
        Dim aXS As sSDBeamXS = mySDObj.XSForDist(inView.ViewLine.Pt1.X)
        Dim aPolys As sPolygons2D = aXS.GetPolygons(True)
        aPolys.AssignDispTag(RCDetViewItems.BeamXS.ToString)
        aView.Areas.Add(aPolys)
        Dim aDimLines As sDimLines2D = aXS.GetDimLines(12.0#, 12.0#)
        aDimLines.AssignDispTag(RCDetViewItems.BeamDimXS.ToString)
        aView.DimLines.Add(aDimLines)
        ' Bars are placed down from the beam's top, which lies at half the depth here.
        Dim aDy As Double = aXS.Depth / 2
        AddBarsInSection(aView, myTopBarExts, aDy, aPref.TopCallOffsets, RCDetViewItems.RebarBeamTop)
        AddBarsInSection(aView, myBotBarExts, aDy, aPref.BotCallOffsets, RCDetViewItems.RebarBeamBot)
        For i As Integer = 1 To myStirrupExts.Count
            Dim aE As sRebarExtentStirrup = CType(myStirrupExts.Item(i), sRebarExtentStirrup)
            Dim aLP As sPolyLine2D = aE.Rebar.GetElevationViewPline(FlipAxisTypes.None, 0, aE.Origin.Point.Y, aE.Origin.Point.Z + aDy, RCDetViewItems.RebarBeamWeb.ToString)
            aView.Plines.Add(aLP)
            Dim aB As sBounds2D = aLP.GetBounds()
            Dim aCallOut As New sCallOut2D(GetStirrupCall(aE), aB.MaxX, aB.MinY + aB.Height / 2, aPref.TopCallOffsets.Dx, 0)
            aCallOut.DisplayTag = RCDetViewItems.RebarBeamCall.ToString
            aView.Annotations.Add(aCallOut)
        Next
        Return aView
    End Function

    Private Sub AddBarsInSection(ByRef ioView As sView2D, ByVal inExts As sRebarExtents, ByVal inDy As Double, ByVal inOffs As sDOBarCallOffsets, ByVal inTag As RCDetViewItems)
        Dim N As Integer = inExts.Count
        If N = 0 Then Exit Sub
        Dim aPoints As New sPoints2D(N)
        For i As Integer = 1 To N
            aPoints.Points(i) = New sPoint2D(inExts.Item(i).Origin.Point.Y, inExts.Item(i).Origin.Point.Z + inDy)
            aPoints.Points(i).Dia = inExts.Item(i).BarDia
            aPoints.Points(i).DispTag = inTag.ToString
        Next
        ioView.Points.Add(aPoints)
        Dim aCallOut As New sCallOut2D
        aCallOut.MakeTwoDotCall(GetBarCall(inExts), aPoints.Points(1), aPoints.Points(N), 0, inOffs.Dy)
        aCallOut.DisplayTag = RCDetViewItems.RebarBeamCall.ToString
        ioView.Annotations.Add(aCallOut)
    End Sub

    ''' <summary>
    ''' The call of the bars of a layer, e.g. "5-B-1-1 #6".
    ''' </summary>
    Private Function GetBarCall(ByVal inExts As sRebarExtents) As String
        Dim sDias As String = "", sMarks As String = "", sLocs As String = ""
        For i As Integer = 1 To inExts.Count
            sDias &= inExts.Item(i).BarDesig & "|"
            sMarks &= inExts.Item(i).BarMark & "|"
            sLocs &= inExts.Item(i).BarPlace.ToString & "|"
        Next
        Return cAppDet.GenerateRebarCall(sMarks, sDias, sLocs, "|")
    End Function

    ''' <summary>
    ''' The stirrups' number, mark, size and spacing, e.g. "22-B-1-3 #3 @ 11"".
    ''' </summary>
    Private Function GetStirrupCall(ByVal inExt As sRebarExtentStirrup) As String
        Return StirrupCount(inExt).ToString & "-" & cAppDet.GenerateRebarCall(inExt.BarMark, inExt.BarDesig, inExt.BarPlace) & " @ " & _
            cApp.WorkUnits.ConvertUnitAndFormatNumber(inExt.Spacing, DataTypes.RebarSpacing)
    End Function

    ''' <summary>
    ''' Stirrups from the start of their line at their spacing, both ends included.
    ''' </summary>
    Private Function StirrupCount(ByVal inExt As sRebarExtentStirrup) As Integer
        Return CInt(Math.Floor(inExt.CLine.ToLine2D.Length / inExt.Spacing + 0.000001)) + 1
    End Function
#End Region

    ''' <summary>
    ''' Top and bottom bars over the beam's length for the largest required areas of its design
    ''' points (at least the preferred minimum areas), in the preferred top and bottom sizes of the
    ''' beam preferences; where the design points ask for shear steel, closed stirrups of the
    ''' preferred size whose two legs give the largest required area per length, at a whole
    ''' spacing within the preferred limits, from StartStirrupX at each end of the concrete. Each
    ''' layer and the stirrups are marked in the sub model's rebar schedule for the beam and its
    ''' similar beams. X runs along the beam as in its elevation view.
    ''' </summary>
    Public Overrides Function GenerateRebars() As FunctionResponse
        If Not ToBeDetailed Then Return FunctionResponse.OK
        InitializeRebarSchedule()
        myTopBarExts = New sRebarExtents(0)
        myBotBarExts = New sRebarExtents(0)
        myStirrupExts = New sRebarExtents(0)
        Dim Nos As Integer = Math.Max(1, GetSimilarDetObjIDs(True, True).Length)
        Dim XS As sSDBeamXS = mySDObj.XSForDist(mySDObj.CLine.Length / 2)
        Dim M As sMatPropRC = mySDObj.MatProps
        Dim B As New sBounds2D(0)
        mySDObj.GetPolygonsInElevation(mySDObj.CLine, 24.0#).UpdateBounds(B)
        Dim Sched As cRebarSchedule = If(Parent IsNot Nothing, Parent.RebarSchedule, myRebarSched)
        With cAppDet.PrefMain.Memb.BeamRC.BarSelect
            Dim Av As Double = mySDObj.DesignPts.MaxAstShear
            Dim DesigV As String = cApp.RebarSet.FindMatchingDesig(.PrefSizeV)
            Dim Dv As Double = If(Av > 0, cApp.RebarSet.Dia(DesigV), 0)
            ' The minimum areas are percents of the web's concrete (TopBarPercent, BotBarPercent).
            AddBars(Sched, myTopBarExts, Math.Max(mySDObj.DesignPts.MaxAstTop, .MinAstT / 100 * XS.WebT * XS.Depth), .PrefSizeT, XS, B, Dv, Nos, True)
            AddBars(Sched, myBotBarExts, Math.Max(mySDObj.DesignPts.MaxAstBot, .MinAstB / 100 * XS.WebT * XS.Depth), .PrefSizeB, XS, B, Dv, Nos, False)
            If Av > 0 Then
                Dim Sp As Double = Math.Min(Math.Max(Math.Floor(2 * cApp.RebarSet.Area(DesigV) / Av), .MinSpacing), .MaxSpacing)
                Dim Sh As New sRebarShape(DesigV, Dv)
                Sh.MakeTieRect45End(XS.WebT - 2 * M.CoverS - Dv, XS.Depth - M.CoverT - M.CoverB - Dv, 0, Dv)
                Dim E As New sRebarExtentStirrup(Sh, Sp, New sLine3D(B.MinX + .StartStirrupX, 0, 0, B.MaxX - .StartStirrupX, 0, 0))
                E.SetDistances(0, -XS.WebT / 2 + M.CoverS + Dv / 2, -XS.Depth + M.CoverB + Dv / 2)
                E.BarMark = Sched.AddBar(Caption, DesigV, StirrupCount(E) * Nos, Sh)
                If Sched IsNot myRebarSched Then myRebarSched.AddBar(Caption, DesigV, StirrupCount(E), Sh)
                myStirrupExts.Add(E)
            End If
        End With
        IsRebarGenerated = True
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' The bars of inDesig for inAst into ioExts, one extent a bar: straight with 90 degree end
    ''' bends over the concrete inBE less the side covers, spread evenly across the web inside
    ''' stirrups of diameter inDv, under the top cover (inTop) or over the bottom cover. Y runs
    ''' across the beam from its centre line, Z up from its top.
    ''' </summary>
    Private Sub AddBars(ByVal inSched As cRebarSchedule, ByRef ioExts As sRebarExtents, ByVal inAst As Double, ByVal inDesig As String, ByVal inXS As sSDBeamXS,
                        ByVal inBE As sBounds2D, ByVal inDv As Double, ByVal inNos As Integer, ByVal inTop As Boolean)
        If inAst <= 0 Then Exit Sub
        Dim Lst() As String = cApp.RebarSet.ExpandBarListToArray(cApp.RebarSet.GetBarChoiceForAst(inAst, inDesig))
        If Lst Is Nothing OrElse Lst.GetUpperBound(0) < 1 Then Exit Sub
        Dim N As Integer = Lst.GetUpperBound(0)
        Dim M As sMatPropRC = mySDObj.MatProps
        Dim Db As Double = cApp.RebarSet.Dia(Lst(1))
        Dim Sh As New sRebarShape(Lst(1), Db)
        Sh.MakeStraight(RebarEndCodes.Bend90, RebarEndCodes.Bend90, inBE.Width - 2 * M.CoverS)
        Sh.Mark = inSched.AddBar(Caption, Lst(1), N * inNos, Sh)
        If inSched IsNot myRebarSched Then myRebarSched.AddBar(Caption, Lst(1), N, Sh)
        Dim A As Double = inXS.WebT / 2 - M.CoverS - inDv - Db / 2
        Dim Z As Double = If(inTop, -M.CoverT - inDv - Db / 2, -inXS.Depth + M.CoverB + inDv + Db / 2)
        For I As Integer = 1 To N
            ioExts.Add(New sRebarExtentSingle(Sh, inBE.MinX + M.CoverS, A * (2 * (I - 1) / Math.Max(1, N - 1) - 1), Z) With {.BarMark = Sh.Mark})
        Next
    End Sub

    Public Function UpdateRebarsAfterEditing() As FunctionResponse
        IsRebarGenerated = False
        ResetBaseViewsForUpdating()
        Return GenerateRebars()
    End Function

    Public Function UpdateRebarsAfterEditingCancelled() As FunctionResponse
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Takes the views of the matching beam of the previous detailing.
    ''' </summary>
    Public Function SynchronizeWithPrevious(ByVal inObj As cDetObjBeamRC) As FunctionResponse
        If inObj Is Nothing Then Return FunctionResponse.NotOK
        If inObj.Caption <> "" Then Caption = inObj.Caption
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Reads the previous beam from the detailing file (up to its end) and synchronises with it.
    ''' </summary>
    Public Function SynchronizeWithPrevious(ByVal inFile As cXMLFile) As FunctionResponse
        Dim P As New cDetObjBeamRC
        P.ReadLocalObjectsFromXML(inFile, "/" & XMLTag)
        Return SynchronizeWithPrevious(P)
    End Function

    Protected Overrides Sub WriteLocalObjectsToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
        If mySlab IsNot Nothing Then inFile.WriteValueLine("SlabID", mySlab.IDName, inTabs)
        mySDObj.WriteToXML(inFile, inTabs, "SDRCContBeam")
    End Sub

    Protected Overrides Sub ReadLocalObjectsFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "SlabID"
                    If cAppDet.DetModel IsNot Nothing Then mySlab = cAppDet.DetModel(DetModelTypes.Slabs).DetObjects.FindByIDName(inFile.ValString)
                Case "SDRCContBeam"
                    mySDObj.ReadFromXML(inFile, inFile.TagTextEnd)
                    myMatProps = mySDObj.MatProps
                Case inEndTag
                    Exit Sub
            End Select
        Loop
    End Sub

End Class
