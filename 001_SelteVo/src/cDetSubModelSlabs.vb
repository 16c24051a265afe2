' Slab submodel that creates one framing view for the whole model plus rebar table, rebar schedule
' and bill-of-quantities views, and builds each view by its type. The framing view is assembled by
' letting each slab draw into one shared temporary view and merging the results in order. The
' other three views come from myRebarSched. Rebar edits flag views as modified, clear that
' schedule and pass the update to each detailed slab, and applying edits read from file also
' clears the schedule before the base class runs.
#Region "Slabs and Posts/Stairs"
Public Class cDetSubModelSlabs
    Inherits cDetailedSubModel

    Public Sub New()
        'This sub should never be called, introduced to enable XML deserialization
        MemberType = MemberTypes.SubModel
        XMLTag = "DetSubModel" + DetModelTypes.Slabs.ToString
    End Sub

    Public Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        MyBase.new(inCap, inType)

    End Sub

#Region "Default Views"
    ''' <summary>
    ''' A single framing view covers all slabs and has no story Tag.
    ''' </summary>
    Public Overrides Sub DefineDefaultViews()
        Dim scaleFraming As Double = cAppDet.PrefMain.Memb.Slab.DefScales.ScaleFraming
        Dim SageStorys As sEDStorys = cAppDet.DetModel.Storys
        Dim numStorys As Integer = SageStorys.Count
        Dim defView As cDetBaseView
        Dim dwgBounds As sBounds3D
        Dim ptRef As New sPoint3D
        Dim lnSel As New sLine3D

        ' The framing view's scale comes from the slab preferences and is used for both axes.
        defView = New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Framing Plan ", MemberDetViewTypes.Framing, scaleFraming, scaleFraming, Me)
        defView.DetModelType = Me.ModelType
        myBaseViews.Add(defView, "")

        'Then the 'generic' views that are generated at submodel level
        dwgBounds = New sBounds3D(0, 0, 0, 0, 0, 0)
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Rebar Table", MemberDetViewTypes.RebarTable, 1, 1, dwgBounds, lnSel, ptRef, "Rebar Table")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Rebar Schedule", MemberDetViewTypes.RebarSchedule, 1, 1, dwgBounds, lnSel, ptRef, "Rebar Schedule")
        AddNewBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Bill of Quantities", MemberDetViewTypes.BOQ, 1, 1, dwgBounds, lnSel, ptRef, "BOQ")

        myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True

    End Sub

#End Region

    ''' <summary>
    ''' Each handled type returns its generator's response; other types return NotOK.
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
                Return GenerateBOQView(inView)
        End Select

        Return FunctionResponse.NotOK
    End Function

#Region "Detailing Levels"
    Private Function GenerateFramingView(ByVal inView As cDetBaseView) As FunctionResponse
        Dim defView As cDetBaseView
        Dim backSlab As cDetObjectSlab
        Dim dwgBounds As New sBounds3D
        Dim ptRef As New sPoint3D
        Dim lnSel As New sLine3D
        Dim iSlab As Integer
        Dim xScale, yScale As Double

        dwgBounds = New sBounds3D
        xScale = inView.ScaleX
        yScale = inView.ScaleY
        ' One temporary PlanNoBars view, using the caller's scales, is reused for every slab.
        defView = New cDetBaseView("ID", "Slab Framing Plan", MemberDetViewTypes.PlanNoBars, xScale, yScale, dwgBounds, Me, lnSel, ptRef, "")

        ' Every object must be a cDetObjectSlab. The first slab's drawing becomes the result and
        ' each later one is added to it, so drawing order follows DetObjects. With no slabs,
        ' inView.View2D is left as it was and OK is still returned.
        For iSlab = 0 To DetObjects.Count - 1
            backSlab = CType(DetObjects.Item(iSlab), cDetObjectSlab)
            backSlab.GenerateNewView(defView)
            If iSlab = 0 Then
                inView.View2D = defView.View2D
            Else
                Dim iViewTemp As sView2D
                iViewTemp = inView.View2D
                iViewTemp.Add(defView.View2D)
                inView.View2D = iViewTemp
            End If
        Next
        Return FunctionResponse.OK
    End Function
#End Region

#Region "Rebar Addition - Modification"

    ''' <summary>
    ''' Order: the submodel's views and each detailed slab's views are flagged, the schedule is
    ''' cleared, and only then does each detailed slab update. Slabs that are not IsDetailed are
    ''' skipped.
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
                CType(DetObjects.Item(iObj), cDetObjectSlab).UpdateRebarsAfterEditing()
            End If
        Next
    End Function

    ''' <summary>
    ''' On cancel only detailed slabs are called. Nothing is flagged and the schedule is kept.
    ''' </summary>
    Public Overrides Function UpdateRebarsAfterEditingCancelled() As FunctionResponse
        'To be executed after editing if edits were cancelled
        For iObj = 0 To DetObjects.Count - 1
            If DetObjects.Item(iObj).IsDetailed Then
                CType(DetObjects.Item(iObj), cDetObjectSlab).UpdateRebarsAfterEditingCancelled()
            End If
        Next

    End Function

    ''' <summary>
    ''' Each slab marks its bars again with the edits read from file, so the schedule is cleared
    ''' first, as after editing, and the marks start from 1 again.
    ''' </summary>
    Public Overrides Function ApplyEditedRebarsToCurrent() As FunctionResponse
        myRebarSched.Clear()
        Return MyBase.ApplyEditedRebarsToCurrent()
    End Function

    ''' <summary>
    ''' These three builders replace the view's View2D with output from myRebarSched, using the
    ''' caption as title.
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

#End Region

End Class
#End Region
