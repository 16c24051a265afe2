Option Compare Text

''' <summary>
''' A continuous RC beam detailed from its design points: default elevation and section views,
''' rebar generation and synchronising with the previous detailing.
''' </summary>
Public Class cDetObjBeamRC
    Inherits cDetObjectBeam

    Private mySDObj As sSDRCContBeam
    Private mySlab As cDetailedObject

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
        Return New sBounds3D(B.MinX, B.MinY, 0, B.MaxX, B.MaxY, 0)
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

    ''' <summary>
    ''' Elevation: the beam's concrete in elevation along its centre line; section: the cut at the
    ''' view line's distance.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        Dim V As New sView2D(inView.Caption)
        Select Case inView.ViewType
            Case MemberDetViewTypes.Elevation
                Dim P As sPolygons2D = mySDObj.GetPolygonsInElevation(mySDObj.CLine, 24)
                P.AssignDispTag(RCDetViewItems.BeamXS.ToString)
                V.Areas.Add(P)
            Case MemberDetViewTypes.Section
                Dim X As Double = inView.ViewLine.Pt1.X
                Dim Pt As sPoint2D = mySDObj.CLine.GetPointAtDist(X)
                Dim Cut As New sLine2D(Pt, mySDObj.CLine.AngleDeg + 90, 1)
                Dim P As sPolygons2D = mySDObj.GetPolygonsInSection(Cut, New sSDSlabOutlines(0))
                P.AssignDispTag(RCDetViewItems.BeamXS.ToString)
                V.Areas.Add(P)
            Case Else
                Return FunctionResponse.NotOK
        End Select
        V.Caption.MainText = inView.Caption
        V.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = V
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Top and bottom bars over the beam's length for the largest required areas of its design
    ''' points (at least the preferred minimum areas), in the preferred top and bottom sizes of the
    ''' beam preferences, marked in the sub model's rebar schedule for the beam and its similar
    ''' beams.
    ''' </summary>
    Public Overrides Function GenerateRebars() As FunctionResponse
        If Not ToBeDetailed Then Return FunctionResponse.OK
        InitializeRebarSchedule()
        Dim Nos As Integer = Math.Max(1, GetSimilarDetObjIDs(True, True).Length)
        Dim Len As Double = mySDObj.CLine.Length
        Dim Sched As cRebarSchedule = If(Parent IsNot Nothing, Parent.RebarSchedule, myRebarSched)
        With cAppDet.PrefMain.Memb.BeamRC.BarSelect
            AddBars(Sched, Math.Max(mySDObj.DesignPts.MaxAstTop, .MinAstT), .PrefSizeT, Len, Nos)
            AddBars(Sched, Math.Max(mySDObj.DesignPts.MaxAstBot, .MinAstB), .PrefSizeB, Len, Nos)
        End With
        IsRebarGenerated = True
        Return FunctionResponse.OK
    End Function

    Private Sub AddBars(ByVal inSched As cRebarSchedule, ByVal inAst As Double, ByVal inDesig As String, ByVal inLen As Double, ByVal inNos As Integer)
        If inAst <= 0 Then Exit Sub
        Dim Lst() As String = cApp.RebarSet.ExpandBarListToArray(cApp.RebarSet.GetBarChoiceForAst(inAst, inDesig))
        If Lst Is Nothing OrElse Lst.GetUpperBound(0) < 1 Then Exit Sub
        Dim N As Integer = Lst.GetUpperBound(0)
        Dim Sh As New sRebarShape(Lst(1), cApp.RebarSet.Dia(Lst(1)))
        Sh.MakeStraight(RebarEndCodes.Bend90, RebarEndCodes.Bend90, inLen)
        Sh.Mark = inSched.AddBar(Caption, Lst(1), N * inNos, Sh)
        If inSched IsNot myRebarSched Then myRebarSched.AddBar(Caption, Lst(1), N, Sh)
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
