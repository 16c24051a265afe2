' Reinforced-concrete beam submodel that creates per-story framing views plus rebar table, rebar
' schedule and bill-of-quantities views, and builds each view by its type. The last three views
' come from the shared myRebarSched. After rebar editing it flags views as modified, clears that
' schedule and has each detailed member update, while a cancel goes only to the detailed members.
' ExandObjetGroup turns beams listed by sequence ID into masters, numbers them after the existing
' masters, generates their rebars and blanks their IDs in the group's similar list. Option Compare
' Text makes the string comparisons here ignore case.
Option Compare Text
#Region "Beams - Detailed RC"
Public Class cDetSubModelBeamsRC
    Inherits cDetailedSubModel

    Public Sub New()
        'This sub should never be called, introduced to enable XML deserialization
        MemberType = MemberTypes.SubModel
        XMLTag = "DetSubModel" + DetModelTypes.BeamsRC.ToString
    End Sub
    Public Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        MyBase.new(inCap, inType)

    End Sub

#Region "Default Views"
    Public Overrides Sub DefineDefaultViews()
        Dim aPrefs As sDetailingPrefMain = cAppDet.PrefMain
        Dim StorySched As sEDStorys = cAppDet.DetModel.Storys()
        Dim aView As cDetBaseView
        Dim iStory As Integer
        Dim myCap As String
        Dim IsStoryFound As Boolean
        Dim iBeam As Integer
        Dim aScale As Double
        Dim dwgBounds As sBounds3D
        Dim lnSel As New sLine3D
        Dim ptRef As New sPoint3D

        ' The framing scale is read from the slab preferences and used for both axes.
        aScale = aPrefs.Memb.Slab.DefScales.ScaleFraming

        ' One framing view for each story number that matches at least one object's StoryID. The
        ' story number goes into the view's Tag as text.
        For iStory = 1 To StorySched.Count
            'see if a beam exists at this story, generate plan view of that beam
            IsStoryFound = False
            For iBeam = 0 To myObjs.Count - 1
                If myObjs.Item(iBeam).StoryID = iStory Then
                    IsStoryFound = True
                    Exit For
                End If
            Next
            If Not IsStoryFound Then Continue For
            myCap = "Beam Framing - " & StorySched.Item(iStory).IDName & StorySched.Item(iStory).GetElevationLabel(True)
            aView = New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), myCap, MemberDetViewTypes.Framing, aScale, aScale, Me)
            aView.DetModelType = Me.ModelType
            aView.Tag = iStory.ToString
            myBaseViews.Add(aView, "")
        Next

        'Then the 'generic' views that are generated at submodel level
        dwgBounds = New sBounds3D(0, 0, 0, 0, 0, 0)
        ' The three schedule-type views share zero bounds, unit scale and the same selection line
        ' and reference point.
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Beams Rebar Table", MemberDetViewTypes.RebarTable, 1, 1, dwgBounds, lnSel, ptRef, "Rebar Table")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Beams Rebar Schedule", MemberDetViewTypes.RebarSchedule, 1, 1, dwgBounds, lnSel, ptRef, "Rebar Schedule")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Beams Bill of Quantities", MemberDetViewTypes.BOQ, 1, 1, dwgBounds, lnSel, ptRef, "BOQ")

        myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True

    End Sub

#End Region

    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse

        ' Framing goes to the inherited beam framing builder and the rest to the schedule
        ' builders. Unhandled types return NotOK.
        Select Case inView.ViewType
            Case MemberDetViewTypes.Framing
                Return GenerateFramingView(inView)
            Case MemberDetViewTypes.RebarTable
                Return GenerateRebarTableView(inView)
            Case MemberDetViewTypes.RebarSchedule
                Return GenerateRebarScheduleView(inView)
            Case MemberDetViewTypes.BOQ
                Return GenerateBOQView(inView)
        End Select

        Return FunctionResponse.NotOK
    End Function

#Region "Detailing Levels"
    Private Function GenerateFramingView(ByVal inView As cDetBaseView) As FunctionResponse
        Return GenerateBeamFramingView(inView)
    End Function
#End Region


#Region "Rebar Addition - Modification"
    ''' <summary>
    ''' These three builders replace the view's View2D with output from myRebarSched, using the
    ''' caption as title. They show whatever the schedule holds at call time.
    ''' </summary>
    Private Function GenerateRebarTableView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = myRebarSched.RebarTableView(inView.Caption)
    End Function

    Private Function GenerateRebarScheduleView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = myRebarSched.RebarScheduleView(inView.Caption)
    End Function

    Private Function GenerateBOQView(ByRef inView As cDetBaseView) As FunctionResponse
        inView.View2D = myRebarSched.GenerateRebarBOQ(inView.Caption)
    End Function

    ''' <summary>
    ''' Order: the submodel's own views and each detailed member's views are flagged modified, and
    ''' the schedule is cleared before any member's UpdateRebarsAfterEditing runs. Members that are
    ''' not IsDetailed are skipped. Each detailed object must be a cDetObjBeamRC or the CType
    ''' throws.
    ''' </summary>
    Public Overrides Function UpdateRebarsAfterEditing() As FunctionResponse
        Dim aViews As cDetBaseViews
        'Mark all Base Views Modified
        aViews = BaseViews
        For iView = 0 To aViews.Count - 1
            aViews.Item(iView).IsModified = True
        Next

        'Clear rebar schedule
        myRebarSched.Clear()

        'For each detailed member, mark the member's base views as modified and regenerate its rebars
        For iObj = 0 To DetObjects.Count - 1
            If DetObjects.Item(iObj).IsDetailed Then
                aViews = DetObjects.Item(iObj).BaseViews
                For iView = 0 To aViews.Count - 1
                    aViews.Item(iView).IsModified = True
                Next
                CType(DetObjects.Item(iObj), cDetObjBeamRC).UpdateRebarsAfterEditing()
            End If
        Next
    End Function
    ''' <summary>
    ''' On cancel only detailed members are called. No view is flagged and the schedule is not
    ''' cleared.
    ''' </summary>
    Public Overrides Function UpdateRebarsAfterEditingCancelled() As FunctionResponse
        'To be executed after editing if edits were cancelled
        For iObj = 0 To DetObjects.Count - 1
            If DetObjects.Item(iObj).IsDetailed Then
                CType(DetObjects.Item(iObj), cDetObjBeamRC).UpdateRebarsAfterEditingCancelled()
            End If
        Next
    End Function

    ''' <summary>
    ''' IDs are read from index 1 to the upper bound of inExpIDList, so index 0 is never used. A
    ''' list whose upper bound is 0 changes nothing and still returns OK.
    ''' </summary>
    Public Overrides Function ExandObjetGroup(ByVal inObj As cDetailedObject, ByVal inExpIDList() As String) As FunctionResponse
        'Update The beams that are to be expanded from the object group
        Dim iObj As Integer
        Dim jObj As Integer
        Dim objPrefix As String
        Dim numMembers As Integer
        Dim numExpIDs As Integer
        Dim iEXP As Integer
        Dim aDetObj As cDetObjBeamRC
        Dim SDObj As cDetObjBeamRC
        Dim newSimList As String

        numMembers = DetObjects.Count - 1
        numExpIDs = inExpIDList.GetUpperBound(0)
        If numExpIDs > 0 Then
            objPrefix = cAppDet.PrefSets.GetDetPrefVal(DetPrefOptsMainBeam.MemberIDPrefix)

            aDetObj = CType(inObj, cDetObjBeamRC)
            newSimList = aDetObj.SDBeamObject.SimilarList
            ' New numbers continue after the current master count. With 3 masters, prefix "B" and
            ' two matching IDs, the beams become "B4" and "B5". Each match advances the counter,
            ' so a repeated ID uses up a number.
            jObj = 0
            For iObj = 0 To numMembers
                If DetObjects.Item(iObj).IsMaster = True Then jObj += 1
            Next
            For iObj = 0 To numMembers
                SDObj = CType(DetObjects.Item(iObj), cDetObjBeamRC)
                For iEXP = 1 To numExpIDs
                    ' Each beam is checked against every ID, and under Option Compare Text the
                    ' match ignores case.
                    If inExpIDList(iEXP) = SDObj.SequenceID Then
                        jObj += 1
                        ' Every list entry equal to the ID is emptied and the separators are left
                        ' in place. Removing "B7" from "B7,B9" gives ",B9".
                        newSimList = RemoveIDFromList(newSimList, inExpIDList(iEXP))
                        With SDObj
                            .IsMaster = True
                            .ToBeDetailed = True
                            .Caption = objPrefix & jObj.ToString
                            .SDBeamObject = SDObj.SDBeamObject
                            'Call the assign new section and rebar assignments from the UI if over rides exist
                            If .ToBeDetailed Then
                                .GenerateRebars()
                            End If
                        End With
                    End If
                Next
            Next
            ' The similar list, with the matched IDs blanked, is written back to the group object
            ' once, after all beams are handled.
            aDetObj.SetSimilarObjList(newSimList)
        End If
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Parts are trimmed only for the comparison, which ignores case here; other parts keep their
    ''' spacing. Removing "B7" from "B5, b7" gives "B5,".
    ''' </summary>
    Private Function RemoveIDFromList(ByVal inList As String, ByVal inID As String) As String
        Dim parts() As String = inList.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            If parts(i).Trim() = inID Then parts(i) = ""
        Next
        Return String.Join(",", parts)
    End Function
#End Region

End Class
#End Region
