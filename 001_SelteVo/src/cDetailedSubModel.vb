' Holds the detailed objects of one model type and runs collection-wide work over them. That work
' covers material lists, rebar generation with progress and cancel, rebar cages, concrete
' surfaces, view gathering, XML read and write, and tree-node building. When a model is
' regenerated, ConnectToPreviousModel hands base views, captions and group membership from the old
' sub-model to the new one, matching objects by their 3D bounds. The framing-view methods build
' plan drawings for one story by pulling objects from other sub-models held in cAppDet.DetModel.
' Option Compare Text makes every string comparison here case-insensitive, including ID matching
' and XML tag dispatch.
Option Compare Text

Imports SelteVo.DetModelTypes
Imports System.Windows.Forms

Public Class cDetailedSubModel
    Inherits cDetailedObject

    ''' <summary>
    ''' Set by the typed constructor or by the "ModelType" XML node. It picks the caption prefix,
    ''' the default tree caption, the material-group caption, and the model type stamped on new base
    ''' views.
    ''' </summary>
    Protected myModelType As DetModelTypes

    ''' <summary>
    ''' Ordered list of the member objects. Its index order drives progress numbering, default
    ''' captions such as "Beam3", and the in-order pairing used for unbounded types in
    ''' ConnectToPreviousModel.
    ''' </summary>
    Protected myObjs As New cDetailedObjects 'Collection of CDetailed Beams/Columns/Slabs

    Protected myIsDefViewDefined As Boolean = False 'Default DefView have been generated already

#Region "Constructors, Properties"

    ''' <summary>
    ''' Used before ReadFromXML. No ID is generated here and the model type stays at its default
    ''' until the file supplies it. The fixed XMLTag is one of the end tags ReadFromXML stops on.
    ''' </summary>
    Public Sub New()
        MemberType = MemberTypes.SubModel
        XMLTag = "DeatiledSubModel"
    End Sub

    ''' <summary>
    ''' A new sub-model of type BeamsRC gets XMLTag "DetSubModelBeamsRC" and a fresh SubModel ID
    ''' from cAppDet. ReadFromXML later stops at "/DetSubModelBeamsRC".
    ''' </summary>
    Public Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        Caption = inCap
        myModelType = inType
        XMLTag = "DetSubModel" & inType.ToString

        MemberType = MemberTypes.SubModel

        'Generate new detailed Object ID
        IDName = cAppDet.GenerateDetItemID(DetItemTypes.SubModel)
    End Sub


    Public ReadOnly Property ModelType As DetModelTypes
        Get
            Return myModelType
        End Get
    End Property


    ''' <summary>
    ''' The setter swaps the whole collection and leaves the Parent of the incoming objects as it
    ''' was.
    ''' </summary>
    Public Property DetObjects As cDetailedObjects
        Get
            Return myObjs
        End Get
        Set(ByVal value As cDetailedObjects)
            myObjs = value
        End Set
    End Property

#End Region

#Region "Properties, Materials"

    ''' <summary>
    ''' Builds one material-property group captioned with the detailed model's caption for this
    ''' type. It adds one entry per object, keyed by the object's caption, in list order. Dead
    ''' objects are included as well.
    ''' </summary>
    Public Overridable Function GetMatPropList() As sGenNoteMatPropList
        Dim myMatProps As sGenNoteMatPropList  'List of Material Property Group
        Dim myMPGroupCap As String = cAppDet.DetModel.SubModelCaption(myModelType)

        myMatProps = New sGenNoteMatPropList(myModelType, myMPGroupCap)

        ' An empty object list still returns a valid, empty group.
        For i As Integer = 0 To myObjs.Count - 1
            myMatProps.Add(myObjs.Item(i).Caption, myObjs.Item(i).GetMatProps())
        Next

        Return myMatProps
    End Function

#End Region

#Region "Analysis Model"

    'Generate New Members based on Previous Model
    Public Function ConnectToPreviousModel(ByVal inModel As cDetailedSubModel) As FunctionResponse
        'Connect Base Views Lists
        Dim myViewsN As cDetBaseViews = Me.BaseViews
        ' The previous sub-model's own base views are re-parented to this sub-model and appended
        ' after any views it already has, so their settings carry over.
        Dim myViewsO As cDetBaseViews = inModel.BaseViews
        For i As Integer = 0 To myViewsO.Count - 1
            myViewsO.Item(i).DetailedObject = Me
            myViewsN.Add(myViewsO.Item(i))
        Next

        'Check if a new Grouping is introduced, if previously objects are member of a previous group, apply that
        ' group to the new groups
        Call UpdateObjectGroupsFromPreviousModel(inModel)

        'Connect Detailed Object Lists
        Dim iHit As Integer
        ' Records new objects already paired in the unbounded-type branch, so two previous objects
        ' never claim the same new one there.
        Dim zTaken As New List(Of cDetailedObject)

        ' Captured once, before any pairing, so only objects that existed when the call started
        ' are searched.
        Dim lastObject As Integer = DetObjects.Count - 1

        'Loop thrugh each object of previous model and see if there is any similar trying to assign that to same
        For j As Integer = 0 To inModel.DetObjects.Count - 1
            Dim tObjP As cDetailedObject = inModel.DetObjects.Item(j)
            Dim tObjN As cDetailedObject = Nothing
            Dim MemberMatch As ObjectCompareResults = ObjectCompareResults.NoMatch

            'Loop through all objects of new model and see if there is similar bound in new model
            Select Case tObjP.MemberType
                ' For these member types a previous object finds its new counterpart by geometry.
                ' It first tries an exact bound match, then tries its similar-object bounds when
                ' the new object is marked ToBeDetailed.
                Case MemberTypes.Beam, MemberTypes.BeamCont, MemberTypes.ColStack, MemberTypes.Footing, MemberTypes.WallGroup, MemberTypes.WallStack
                    'Connect Objects that are splitted as individual
                    For iHit = 0 To lastObject
                        tObjN = DetObjects.Item(iHit)
                        If tObjN.MemberType <> tObjP.MemberType Then Continue For   '' Wrong Type
                        ' The previous object is compared using its PreviousBounds, not its
                        ' current Bounds, against the new object's current Bounds.
                        Dim tBndP As sBounds3D = tObjP.PreviousBounds  'bounds of object in previous model 
                        Dim tBndN As sBounds3D = tObjN.Bounds 'bounds of object in New Model

                        'Check if exactly Same bound exists 
                        MemberMatch = tBndP.CompareTo(tBndN)

                        'This object is present in New model 
                        If MemberMatch = ObjectCompareResults.ExactMatch Then Exit For
                        'Does not have exact match, check if this object is splitted in new model as multiple object
                        'Compare if previous object is splitted in to many objects in new Model
                        If tObjN.ToBeDetailed = True Then
                            ' The old object's list of similar-object bounds lets a new object
                            ' match any former sibling. For example, a new beam whose bounds equal
                            ' one of three old similar beams still pairs with this old object.
                            Dim tSListP As sBounds3DList = tObjP.GetPreviousSimilarObjBoundsList() ' Find if this object is splitted in prev Model
                            Dim sCount As Integer = tSListP.Count()
                            If sCount > 0 Then
                                Dim MMatch As ObjectCompareResults = ObjectCompareResults.NoMatch
                                ' sBounds3DList is indexed from 1 here, so the loop runs 1 to
                                ' Count.
                                For MatchIndex As Integer = 1 To sCount
                                    MMatch = tSListP.Items(MatchIndex).CompareTo(tBndN)
                                    If MMatch = ObjectCompareResults.ExactMatch Then Exit For
                                Next
                                'Members ,which were individual in previous model, but merged in same group in this model,
                                'should connected and new will be part of old group
                                'Some objects may not be splitted, remove those during next loop
                                If MMatch = ObjectCompareResults.ExactMatch Then
                                    ' Forcing ExactMatch here makes the shared code below move
                                    ' views and caption exactly as for a direct bound match.
                                    MemberMatch = ObjectCompareResults.ExactMatch
                                    Exit For
                                End If
                            End If
                        End If

                    Next

                Case Else
                    'Connect object that are merged
                    'Find Similar Object in new Model
                    For iHit = 0 To lastObject
                        tObjN = DetObjects.Item(iHit)
                        If tObjN.MemberType <> tObjP.MemberType OrElse zTaken.Contains(tObjN) Then Continue For
                        ' For types not matched by bounds, each previous object pairs with the
                        ' first new object of the same type that no earlier one took, so they pair
                        ' in order.
                        zTaken.Add(tObjN)
                        MemberMatch = ObjectCompareResults.ExactMatch
                        Exit For
                    Next
            End Select

            ' The inner loops exit as soon as a match is found, so tObjN is the matched object
            ' whenever MemberMatch is ExactMatch. The Nothing check covers an empty new object
            ' list.
            If MemberMatch = ObjectCompareResults.ExactMatch Then
                If tObjN IsNot Nothing Then
                    'Connect to new Object Lists
                    tObjN.BaseViews.Clear()
                    ' The new object's own views are dropped and replaced by the previous object's
                    ' views, each re-pointed to the new owner. If two previous objects match the
                    ' same new object, the later one's views are the ones kept.
                    For k As Integer = 0 To tObjP.BaseViews.Count - 1
                        tObjP.BaseViews.Item(k).DetailedObject = tObjN
                        tObjN.BaseViews.Add(tObjP.BaseViews.Item(k))
                    Next

                    ' A blank previous caption never overwrites the caption the new object already
                    ' has.
                    If tObjP.Caption <> "" Then tObjN.Caption = tObjP.Caption

                End If
            End If
        Next

    End Function

    Public Overridable Function UpdateRebarsAfterEditing() As FunctionResponse
        'Nothing to do here

    End Function

    Public Overridable Function UpdateRebarsAfterEditingCancelled() As FunctionResponse

    End Function

    ''' <summary>
    ''' Runs before objects are paired. For each bounded-type previous object, every bound that
    ''' object stood for is checked against the new objects that belong to a multi-member group. A
    ''' hit hands off to ConnectMembersOfNewGroupThatAreAlsoInPreviousGroup to split or rename that
    ''' group.
    ''' </summary>
    Function UpdateObjectGroupsFromPreviousModel(ByVal inModel As cDetailedSubModel) As FunctionResponse
        Dim iHit As Integer
        Dim lastObject As Integer = DetObjects.Count - 1

        'Loop thrugh each object of previous model and see if there is any similar trying to assign that to same
        For j As Integer = 0 To inModel.DetObjects.Count - 1
            Dim tObjO As cDetailedObject = inModel.DetObjects.Item(j)
            Dim tObjN As cDetailedObject = Nothing
            ' Only the bounded member types take part. All other types are skipped before any
            ' bound list is built.
            Select Case tObjO.MemberType
                Case MemberTypes.Beam, MemberTypes.BeamCont, MemberTypes.ColStack, MemberTypes.Footing, MemberTypes.WallGroup, MemberTypes.WallStack
                Case Else
                    Continue For
            End Select

            ' The list holds the object's former similar-object bounds plus its own
            ' PreviousBounds, so it is never empty for these types.
            Dim tSListP As sBounds3DList = tObjO.GetPreviousSimilarObjBoundsList() ' Find if this object is splitted in prev Model
            tSListP.Add(tObjO.PreviousBounds)

            If tSListP.Count > 0 Then
                'Loop each object of p[revios model ientifies the group it belongs
                For iGroupindex As Integer = 1 To tSListP.Count
                    Dim tBndP As sBounds3D = tSListP.Items(iGroupindex) 'Bound of previous object
                    'Find Similar Objects of New Model ,identifies the group
                    For iHit = 0 To lastObject
                        ' New objects are scanned in list order, and the first one that satisfies
                        ' a test ends the scan for the current old bound.
                        tObjN = DetObjects.Item(iHit)
                        'Add Same group as previous model, if a member of group is in previous model

                        ' Compre if old bound is part of new ones
                        'Check if exactly Same bound exists 
                        Dim simIDs As String() = tObjN.GetSimilarDetObjIDs(False, True) 'Similar Object ID Name
                        ' A new object counts as grouped only when its similar-ID array has an
                        ' upper bound above 0, that is at least two slots. Ungrouped new objects
                        ' are never regrouped here.
                        If simIDs IsNot Nothing AndAlso simIDs.GetUpperBound(0) > 0 Then
                            Dim tBndN As sBounds3D = tObjN.Bounds 'bounds of object in New Model
                            ' First test: is the old bound reported as TruePartIn against the new
                            ' object's own bounds.
                            If tBndP.CompareTo(tBndN) = ObjectCompareResults.TruePartIn Then
                                Call ConnectMembersOfNewGroupThatAreAlsoInPreviousGroup(tObjO, tObjN, tSListP, iGroupindex, simIDs)
                                Exit For
                            Else
                                'Compare if previous object is splitted in to many objects in new Model
                                Dim tList As cDetailedObjects = GetObjectsForSeqIDList(simIDs)
                                ' Otherwise each member of the new object's group is tested the
                                ' same way. A hit on any member still regroups using tObjN as the
                                ' group's representative.
                                Dim isMatchFound As Boolean = False
                                For i As Integer = 0 To tList.Count - 1
                                    Dim tBndNO As sBounds3D = tList.Item(i).Bounds
                                    If tBndP.CompareTo(tBndNO) = ObjectCompareResults.TruePartIn Then
                                        Call ConnectMembersOfNewGroupThatAreAlsoInPreviousGroup(tObjO, tObjN, tSListP, iGroupindex, simIDs)
                                        isMatchFound = True
                                        Exit For
                                    End If
                                Next
                                ' Stops scanning new objects for this old bound once a group
                                ' member matched.
                                If isMatchFound Then Exit For
                            End If
                        End If
                    Next
                Next
            End If
        Next

    End Function


    'If Group is splitted, only connect objects that are common
    Private Function ConnectMembersOfNewGroupThatAreAlsoInPreviousGroup(ByVal tObjO As cDetailedObject, ByVal tObjN As cDetailedObject, ByVal tSListP As sBounds3DList, ByVal k As Integer, ByVal tList() As String) As FunctionResponse
        ' Resolves the new group's sequence IDs to objects. Each member is sorted into tInIDList
        ' when its bounds exactly equal one of the old group's bounds, and into tOutIDList
        ' otherwise.
        Dim inList As cDetailedObjects = Me.GetObjectsForSeqIDList(tList)

        ' Both arrays start with one unused slot 0, so real IDs begin at index 1. An upper bound
        ' of 0 therefore means the list is empty.
        Dim tInIDList(0) As String
        Dim tOutIDList(0) As String

        'Loop through members of New group and see if similar
        'members exists in old group also 
        For j As Integer = 0 To inList.Count - 1
            Dim tObj As cDetailedObject = inList.Item(j)
            Dim tBnd As sBounds3D = tObj.Bounds
            Dim tMatch As ObjectCompareResults = ObjectCompareResults.NoMatch
            ' The old bound list is one-based, and the first exact match ends the search.
            For i As Integer = 1 To tSListP.Count()
                tMatch = tSListP.Items(i).CompareTo(tBnd)
                If tMatch = ObjectCompareResults.ExactMatch Then Exit For
            Next

            ' Each sorted member grows its array by one. For example, after two matches tInIDList
            ' holds an empty slot 0 followed by two sequence IDs in slots 1 and 2.
            If tMatch = ObjectCompareResults.ExactMatch Then
                Dim k1 As Integer = tInIDList.GetUpperBound(0) + 1
                ReDim Preserve tInIDList(k1)
                tInIDList(k1) = tObj.SequenceID
            Else
                Dim k1 As Integer = tOutIDList.GetUpperBound(0) + 1
                ReDim Preserve tOutIDList(k1)
                tOutIDList(k1) = tObj.SequenceID
            End If
        Next

        ' When some members are not in the old group, the new group is split in two. The unmatched
        ' members get a group under the new object's caption, and the matched members get a group
        ' under the old caption. For example, three members with two matches give one group of one
        ' and one group of two.
        If tOutIDList.GetUpperBound(0) > 0 Then
            Dim newCap As String = tObjN.Caption
            cAppDet.DetModel.GenerateNewGroup(Me.ModelType, newCap, tOutIDList)
            cAppDet.DetModel.GenerateNewGroup(Me.ModelType, tObjO.Caption, tInIDList)
        Else
            ' When every member matched, no split is needed and the new object simply takes the
            ' old caption.
            tObjN.Caption = tObjO.Caption
        End If

        Return FunctionResponse.OK
    End Function

#End Region

#Region "base View Properties"

    'Runs internally, later it should be generate by default, but it can run 
    Public Overridable Sub DefineDefaultViews()

    End Sub

    ''' <summary>
    ''' Applies view options to the sub-model's own base views first, then to each object's base
    ''' views in list order.
    ''' </summary>
    Public Function AssignViewPropsFromViewOpts() As FunctionResponse
        For j As Integer = 0 To BaseViews.Count - 1
            BaseViews.Item(j).AssignViewPropsFromViewOpts()
        Next

        For i As Integer = 0 To DetObjects.Count - 1
            For j As Integer = 0 To DetObjects.Item(i).BaseViews.Count - 1
                DetObjects.Item(i).BaseViews.Item(j).AssignViewPropsFromViewOpts()
            Next
        Next
    End Function

#End Region

#Region "Detailed Objects Sub Models"

    'Get Name of Master Objects
    Public Overridable Function GetMasterObjectList(ByVal isZeroBased As Boolean) As String()
        ' Collects captions of master objects in list order. With isZeroBased the first caption
        ' lands at index 0; otherwise slot 0 stays empty and captions start at 1. For two masters
        ' that gives indices 0–1 or 1–2. With no masters a one-slot array is still returned.
        Dim iEnd As Integer = Me.myObjs.Count - 1
        Dim k As Integer = 0
        Dim tList(k) As String
        If isZeroBased Then
            k = -1
        End If
        For i As Integer = 0 To iEnd
            If myObjs.Item(i).IsMaster Then
                k += 1
                ReDim Preserve tList(k)
                tList(k) = myObjs.Item(i).Caption
            End If
        Next
        Return tList
    End Function


    'Modify from member objectlist, where ID's are sequence ID, instead of Caption
    Public Overridable Function GetObjectsForSeqIDList(ByVal inList() As String) As cDetailedObjects
        ' The result follows the order of this sub-model's list, not the order of inList. Each
        ' object appears at most once even if its ID is repeated. Sequence IDs are compared
        ' case-insensitively under Option Compare Text.
        Dim iEnd As Integer = Me.myObjs.Count - 1
        Dim retObj As New cDetailedObjects
        ' A null ID list gives an empty collection rather than an exception, so callers may pass
        ' an unresolved ID array directly.
        If inList Is Nothing Then Return retObj
        For i As Integer = 0 To iEnd
            For j As Integer = 0 To inList.GetUpperBound(0)
                If inList(j) = myObjs.Item(i).SequenceID Then
                    retObj.Add(myObjs.Item(i))
                    Exit For
                End If
            Next
        Next
        Return retObj
    End Function

    ''' <summary>
    ''' Counts objects flagged for detailing, including dead ones.
    ''' </summary>
    Public Function ToBeDetailedCount() As Integer
        Dim n As Integer = 0
        For Each obj As cDetailedObject In myObjs
            If obj.ToBeDetailed Then n += 1
        Next
        Return n
    End Function

    ''' <summary>
    ''' Only objects that are both detailed and already have rebars generated contribute, each
    ''' appending its whole cage to the combined result.
    ''' </summary>
    Public Overrides Function GetRebarCage() As sRebarPlines3D

        Dim n As Integer = myObjs.Count - 1
        Dim retCage As New sRebarPlines3D
        For i As Integer = 0 To n
            If myObjs.Item(i).IsDetailed AndAlso myObjs.Item(i).IsRebarGenerated Then
                retCage.Add(myObjs.Item(i).GetRebarCage)
            End If
        Next

        Return retCage

    End Function

    ''' <summary>
    ''' Uses the same filter as GetRebarCage, so surfaces and cages come from the same set of
    ''' objects.
    ''' </summary>
    Public Overrides Function GetConcreteSurfaces() As sGMAreas
        Dim n As Integer = myObjs.Count - 1
        Dim retCS As New sGMAreas
        For i As Integer = 0 To n
            If myObjs.Item(i).IsDetailed AndAlso myObjs.Item(i).IsRebarGenerated Then
                retCS.AddAreas(myObjs.Item(i).GetConcreteSurfaces)
            End If
        Next

        Return retCS
    End Function

#End Region

#Region "Materials"

    ''' <summary>
    ''' Counts objects of the given material. GenerateRebars uses it with RC to skip sub-models that
    ''' have nothing to reinforce.
    ''' </summary>
    Public Function MaterailCount(ByVal inType As DetMaterialTypes) As Integer
        MaterailCount = 0
        For Each iObj As cDetailedObject In myObjs
            If iObj.MaterialType = inType Then
                MaterailCount += 1
            End If
        Next
    End Function

#End Region

#Region "BaseViews"


    ''' <summary>
    ''' Returns a new flat list: the sub-model's own views first, then each object's views in object
    ''' order. The views themselves are shared, not duplicated.
    ''' </summary>
    Public Function GetBaseViews() As cDetBaseViews
        Dim retViews As New cDetBaseViews
        For i As Integer = 0 To myBaseViews.Count - 1
            retViews.Add(myBaseViews.Item(i))
        Next
        For j As Integer = 0 To Me.myObjs.Count - 1
            For k As Integer = 0 To myObjs.Item(j).BaseViews.Count - 1
                retViews.Add(myObjs.Item(j).BaseViews.Item(k))
            Next
        Next
        Return retViews
    End Function


    ''' <summary>
    ''' Returns view copies only when the sub-model has objects and is flagged for detailing. It
    ''' reports per-object progress on the current activity and stops early when the user cancels.
    ''' </summary>
    Public Overridable Function GetViews(ByVal inMat As DetMaterialTypes, ByVal ParamArray inViewTypes() As MemberDetViewTypes) As cGrViews2D
        Dim retViews As New cGrViews2D
        '-------------------------------------------------------------------------
        'Base Views for Assembly 
        If IsDetailed And ToBeDetailed Then

            'Assembly 
            For i As Integer = 0 To BaseViews.Count - 1
                ' The sub-model's own views are matched against only the first requested view
                ' type, while object views below are matched against every requested type.
                Dim tView As cDetBaseView = BaseViews.Item(i)
                If tView.ViewType = inViewTypes(0) Then
                    Dim tID As String = tView.IDName
                    Dim tCap As String = tView.Caption
                    Dim grV As cGrView2D = GetNewViewCopy(tID, tCap)
                    retViews.Add(grV)
                End If
            Next

            '-------------------------------------------------------------------------
            'For Each Detailed Object
            Dim act As cActivity = cApp.ActivityLog.CurrentActivity
            ' Stays OK unless a cancel is detected. Only then is the activity left as Cancelled
            ' instead of being marked OK at the end.
            Dim myRetValue As FunctionResponse = FunctionResponse.OK

            Dim isFlag As Boolean = True
            Dim iEnd As Integer = myObjs.Count - 1
            ' The prefix plus "j+1 of count" gives captions such as " Beam 3 of 10". Skipped
            ' objects still count, because the total is the full list size.
            Dim baseCap As String = Me.GetObjectCaptionPrefix()

            'add pier object views
            For j As Integer = 0 To iEnd
                ' Objects not flagged for detailing or of another material are skipped without
                ' updating progress.
                If myObjs.Item(j).ToBeDetailed And myObjs.Item(j).MaterialType = inMat Then
                    act.Caption = baseCap & j + 1 & " of " & (iEnd + 1)
                    act.ChangeStatus(FunctionResponse.None)

                    For k As Integer = 0 To DetObjects.Item(j).BaseViews.Count - 1
                        If isFlag Then
                            act.Caption = baseCap & j + 1 & " of " & (iEnd + 1) & " (View - " & DetObjects.Item(j).BaseViews.Item(k).Caption & ")"
                            act.ChangeStatus(FunctionResponse.None)
                        End If
                        ' Processes pending window messages between views so the progress caption
                        ' repaints while cApp.UserAction is polled.
                        Application.DoEvents()

                        'add key views
                        Dim tView As cDetBaseView = DetObjects.Item(j).BaseViews.Item(k)
                        ' A view whose type appears more than once in inViewTypes is copied once
                        ' per occurrence.
                        For v = 0 To inViewTypes.GetUpperBound(0)
                            If tView.ViewType = inViewTypes(v) Then
                                Dim tID As String = tView.IDName
                                Dim tCap As String = tView.Caption

                                Dim grV As cGrView2D = Me.DetObjects.Item(j).GetNewViewCopy(tID, tCap)
                                retViews.Add(grV)
                            End If
                        Next


                        'does do anything when cancels
                        If cApp.UserAction = UserResponseTypes.Cancel Then Exit For
                    Next

                    ' The cancel check after the view loop also ends the object loop, so views
                    ' already collected are still returned.
                    If cApp.UserAction = UserResponseTypes.Cancel Then
                        act.ChangeStatus(FunctionResponse.Cancelled)
                        myRetValue = FunctionResponse.Cancelled
                        Exit For
                    End If
                End If
            Next

            ' The activity is only marked OK when the whole loop finished without a cancel.
            If myRetValue = FunctionResponse.OK Then
                act.ChangeStatus(FunctionResponse.OK)
            End If
        End If
        Return retViews
    End Function

    ''' <summary>
    ''' Clears the sub-model's own base views and those of every object. The objects themselves stay
    ''' in the list.
    ''' </summary>
    Public Overridable Sub ClearBaseViews()
        MyBase.myBaseViews.Clear()
        For i As Integer = 0 To Me.myObjs.Count - 1
            myObjs.Item(i).BaseViews.Clear()
        Next
    End Sub

#End Region

#Region "Generate Rebars"

    ''' <summary>
    ''' Regenerates the cage of every object, alive or not, updating the progress caption before
    ''' each. There is no cancel check in this loop.
    ''' </summary>
    Public Overrides Function GenerateRebarCage() As FunctionResponse

        Dim act As cActivity = cApp.ActivityLog.CurrentActivity
        Dim iCap As String = Me.GetObjectCaptionPrefix()
        Dim objCount As Integer = Me.myObjs.Count
        For i As Integer = 0 To Me.myObjs.Count - 1
            act.Caption = "Generating Cage," & iCap & i + 1 & " of " & objCount
            act.ChangeStatus(FunctionResponse.None)
            Application.DoEvents()
            myObjs.Item(i).GenerateRebarCage()
        Next
    End Function

    ''' <summary>
    ''' Runs rebar generation object by object under two nested log activities. The outer one is for
    ''' the model type and the inner one tracks per-object progress. Cancel stops the loop and marks
    ''' both activities Cancelled and the sub-model as not generated.
    ''' </summary>
    Public Overrides Function GenerateRebars() As FunctionResponse
        Dim retValue As FunctionResponse
        Dim SubModelStatus As FunctionResponse = FunctionResponse.OK
        ' A sub-model not flagged for detailing reports OK without touching its objects.
        If Me.ToBeDetailed = False Then
            retValue = FunctionResponse.OK
            Return retValue
        End If

        Dim iCap As String = Me.GetObjectCaptionPrefix()

        '--------------------------------------------------------------------------
        'If No RC members, avoid generate rebars Text
        Dim RCCount As Integer = Me.MaterailCount(DetMaterialTypes.RC)
        ' With no RC objects the method returns before any activity is created.
        If RCCount <= 0 Then
            Return retValue
        End If

        ' The outer activity is made current before the inner one is added, so the inner one nests
        ' under it and receives the per-object captions.
        Dim act1 As cActivity = cApp.ActivityLog.AddToCurrent("Generating Rebars, " & myModelType.ToString)

        cApp.ActivityLog.CurrentActivity = act1
        Dim act As cActivity = cApp.ActivityLog.AddToCurrent(" " & myModelType.ToString())
        cApp.ActivityLog.CurrentActivity = act

        ' The rebar schedule is initialized once, before any object adds rebars to it.
        Call Me.InitializeRebarSchedule()

        Dim objCount As Integer = Me.myObjs.Count
        For i As Integer = 0 To Me.myObjs.Count - 1
            Try
                'Skip those object that are not yet finalized
                If myObjs.Item(i).Alive And myObjs.Item(i).ToBeDetailed Then
                    Application.DoEvents()
                    act.Caption = iCap & i + 1 & " of " & objCount
                    act.ChangeStatus(FunctionResponse.None)
                    ' Cancel is checked per live object before generating it, so objects already
                    ' processed keep their rebars.
                    If cApp.UserAction = UserResponseTypes.Cancel Then
                        act.ChangeStatus(FunctionResponse.Cancelled)
                        SubModelStatus = FunctionResponse.Cancelled
                        Exit For
                    End If

                    'Calculate Rebar only if not done previously
                    If Me.myObjs.Item(i).IsRebarGenerated = False Then
                        ' Objects whose rebars already exist are left untouched, so a second run
                        ' after a cancel only fills in the rest.
                        Me.myObjs.Item(i).GenerateRebars()
                    End If


                End If
            Catch ex As Exception
                ' A failure in one object is logged and shown, and the loop continues with the
                ' next object. The sub-model status stays OK in that case.
                cApp.HandleException(ex, "Sub Model", "Can not Generate Rebars,Object-" & i.ToString(), ExceptionActions.ShowMessageAndLog)
            End Try
        Next

        act.ChangeStatus(SubModelStatus)

        ' Only a cancel changes the outcome. An exception alone still marks the sub-model as
        ' rebar-generated.
        If SubModelStatus = FunctionResponse.OK Then
            Me.IsRebarGenerated = True
            act1.ChangeStatus(FunctionResponse.OK)
            retValue = FunctionResponse.OK
        Else
            Me.IsRebarGenerated = False
            act1.ChangeStatus(FunctionResponse.Cancelled)
            retValue = FunctionResponse.Cancelled
        End If

        Return retValue

    End Function


    ''' <summary>
    ''' Label used in progress captions and view gathering. The spaces are part of the value, so "
    ''' Beam " plus "3 of 10" reads " Beam 3 of 10". Types not listed fall back to " Object".
    ''' </summary>
    Public Overridable Function GetObjectCaptionPrefix() As String

        Dim myVal As String = " Object"

        Select Case Me.ModelType
            Case DetModelTypes.BeamsRC : myVal = " Beam "
            Case DetModelTypes.Slabs : myVal = " Slab/Mat "
            Case DetModelTypes.Mats : myVal = " Mat "
        End Select

        Return myVal
    End Function

#End Region

#Region "Read | Write XML"

    ''' <summary>
    ''' Writes nothing at all when no object is alive. Otherwise it writes the model type, ID, base
    ''' views and each live object, nested one and two tab levels deeper.
    ''' </summary>
    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean

        'For Base Class, Write Detailed Objects 
        If Me.myObjs.AliveCount > 0 Then
            ' The node name is XMLTag, which for typed sub-models embeds the model type and is
            ' what ReadFromXML later treats as its closing tag.
            inFile.WriteNodeStart(XMLTag, (inTabs))  'Detailed Model Tag
            inFile.WriteValueLine("ModelType", ModelType.ToString(), inTabs + 1)
            inFile.WriteValueLine("IDName", IDName, inTabs + 1)
            'Write Base Views Data
            myBaseViews.WriteToXML(inFile, inTabs + 1)

            'Initiate Detailed Object Tag
            inFile.WriteNodeStart("DetailedObjects", inTabs + 1)

            ' Dead objects are left out of the file, so reading it back yields only live objects.
            For i As Integer = 0 To myObjs.Count - 1
                If myObjs.Item(i).Alive Then
                    myObjs.Item(i).WriteToXML(inFile, inTabs + 2)
                End If
            Next

            'End Detailed Objects
            inFile.WriteNodeEnd("DetailedObjects", inTabs + 1)

            'End Detailed Model
            inFile.WriteNodeEnd(XMLTag, (inTabs))  'Detailed Model Tag
        End If
    End Function

    ''' <summary>
    ''' Reads child nodes until EOF, the caller's end tag, or the closing form of XMLTag.
    ''' Unrecognised tags are skipped line by line.
    ''' </summary>
    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        '**** while till End Object tag is not found 
        ' This function picks Start and cals functions to REad deficated variables
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText

                Case "IDName"
                    IDName = inFile.ValString
                Case "Caption"
                    MyBase.Caption = inFile.ValString
                Case "ModelType"
                    Try
                        ' An unparsable model type name falls back to Main instead of aborting the
                        ' read.
                        myModelType = CType(System.Enum.Parse(GetType(DetModelTypes), inFile.ValString), DetModelTypes)
                    Catch ex As Exception
                        myModelType = DetModelTypes.Main
                    End Try

                ' Base views are read as a block, then re-pointed to this sub-model because they
                ' are read without an owner.
                Case "DetBaseViews"
                    myBaseViews.ReadFromXML(inFile, inFile.TagTextEnd)
                    For i As Integer = 0 To myBaseViews.Count - 1
                        myBaseViews.Item(i).DetailedObject = Me
                    Next

                Case "DetailedObjects"
                    'Read Detailed Objects 
                    ReadDetObjectsFromXML(inFile, inFile.TagTextEnd)

                ' Either the caller's end tag or "/"+XMLTag ends the read. Under Option Compare
                ' Text both match regardless of case.
                Case inEndTag, "/" & XMLTag
                    Exit Do
            End Select

        Loop


    End Function

    ''' <summary>
    ''' Creates one object per recognised tag name and lets it read its own block up to its end tag.
    ''' It then sets this sub-model as its parent and appends it. Unknown tags are skipped.
    ''' </summary>
    Private Sub ReadDetObjectsFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)

        'Create new ToBeDetailedAction based on text value by checking various ToBeDetailedAction Type
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Dim tDetObj As cDetailedObject = Nothing

            ' The tag name fixes the concrete class. An object written under any other tag is
            ' silently dropped on read.
            Select Case inFile.TagText
                Case "DetObjBeamHRS"
                    tDetObj = New cDetObjBeamHRS
                Case "DetObjBeamRC"
                    tDetObj = New cDetObjBeamRC
                Case "DetObjColumnStackHRS"
                    tDetObj = New cDetObjColumnStackHRS
                Case "DetObjColumnStackRC"
                    tDetObj = New cDetObjColumnStackRC
                Case "DetObjFootingRC"
                    tDetObj = New cDetObjFootingRC
                Case "DetObjFrame"
                    tDetObj = New cDetObjFrame

                Case "DetObjMatRC"
                    tDetObj = New cDetObjMatRC
                Case "DetObjSlabRC"
                    tDetObj = New cDetObjSlabRC
                Case "DetObjWallGroupRC"
                    tDetObj = New cDetObjWallGroupRC
                Case "DetObjWallStackRC"
                    tDetObj = New cDetObjWallStackRC

                Case "DetObjTendon"
                    tDetObj = New cDetObjTendon

                Case inEndTag
                    Exit Do
            End Select

            ' Parent is set after the object has read itself, so parent-dependent code must not
            ' run during its ReadFromXML.
            If tDetObj IsNot Nothing Then
                tDetObj.ReadFromXML(inFile, inFile.TagTextEnd)
                tDetObj.Parent = Me
                myObjs.Add(tDetObj)
            End If
        Loop

    End Sub

#End Region

#Region "Apply Edited Rebar"

    ''' <summary>
    ''' Forwards to every object in list order and always reports OK, whatever the objects return.
    ''' </summary>
    Public Overrides Function ApplyEditedRebarsToCurrent() As FunctionResponse
        For i As Integer = 0 To myObjs.Count - 1
            myObjs.Item(i).ApplyEditedRebarsToCurrent()
        Next
        Return FunctionResponse.OK
    End Function

#End Region

    ''' <summary>
    ''' The getter recomputes the flag from the object count each time, so the sub-model counts as
    ''' detailed exactly when it holds at least one object.
    ''' </summary>
    Public Overrides Property IsDetailed As Boolean
        Get
            MyBase.IsDetailed = False
            If myObjs.Count > 0 Then
                MyBase.IsDetailed = True
            End If
            Return MyBase.IsDetailed
        End Get
        Set(ByVal value As Boolean)
            ' The setter always stores True. Any value set is replaced by the count-based value on
            ' the next read.
            MyBase.IsDetailed = True
        End Set
    End Property

    'This should be made abstract, when all object module is added
    Public Overrides Function UpdateTreeNode(ByVal inNode As TreeNode, Optional ByVal inAddBaseViews As Boolean = True) As FunctionResponse
        ' Fills inNode with this sub-model's caption, its live base views and, except for
        ' footings, a node per detailed master object.
        If myObjs Is Nothing Then Return FunctionResponse.NotOK
        Dim myVCap As String

        ' When base views are requested the node texts get a " Views" suffix.
        If inAddBaseViews Then
            myVCap = " Views"
        End If

        If myObjs.Count = -111 Then
            If Caption = "" Then Caption = myModelType.ToString()
            inNode.Text = Caption & myVCap
            inNode.Tag = Me

            If myBaseViews IsNot Nothing Then
                For i As Integer = 0 To myBaseViews.Count - 1
                    Dim k As TreeNode = inNode.Nodes.Add(myBaseViews.Item(i).Caption)
                    k.Name = inNode.Name & "_BV" & i
                    myBaseViews.Item(i).UpdateTreeNode(k)
                Next
            End If

            'If object count = 1, No need to show members seperately
            If myObjs.Item(0).IsMaster And myObjs.Item(0).IsDetailed Then
                If myObjs.Item(0).Caption = "" Then myObjs.Item(0).Caption = myObjs.Item(0).MemberType.ToString()
                myObjs.Item(0).UpdateTreeNode(inNode, inAddBaseViews)
                inNode.Text = Caption & myVCap
            End If

        ElseIf myObjs.Count >= 1 Then
            ' An empty caption is replaced by the model type name the first time the node is
            ' built, and that change persists on the sub-model.
            If Caption = "" Then Caption = myModelType.ToString()
            inNode.Text = Caption & myVCap
            inNode.Tag = Me

            ' Only live base views get nodes. Names such as "<parent>_BV2" keep the original
            ' index, so gaps appear where dead views are skipped.
            If myBaseViews IsNot Nothing And inAddBaseViews Then
                For i As Integer = 0 To myBaseViews.Count - 1
                    If myBaseViews.Item(i).Alive Then
                        Dim k As TreeNode = inNode.Nodes.Add(myBaseViews.Item(i).Caption)
                        k.Name = inNode.Name & "_BV" & i
                        myBaseViews.Item(i).UpdateTreeNode(k)
                    End If
                Next
            End If

            ' For some model , objects should not be displaed inunder (Footings, Misc-Object, ...)
            Select Case myModelType
                ' Footing objects are never listed under the sub-model node.
                Case DetModelTypes.Footings
                    'Do nothing
                Case Else
                    If myObjs IsNot Nothing Then
                        Dim sc = myObjs.Count
                        If sc > 0 Then
                            ' With base views requested, objects go under an extra "Individual …
                            ' Views" node tagged with the object collection. Without them, objects
                            ' hang directly under inNode.
                            If inAddBaseViews Then
                                Dim k As TreeNode = inNode.Nodes.Add("Individual " & Caption & myVCap)
                                k.Tag = myObjs
                                k.Name = inNode.Name & "_Objects"
                                For i As Integer = 0 To sc - 1
                                    If myObjs.Item(i).IsMaster And myObjs.Item(i).IsDetailed Then
                                        ' Blank captions become the member type plus a 1-based
                                        ' list index, e.g. the third object, a beam, becomes
                                        ' "Beam3". This caption is kept on the object.
                                        If myObjs.Item(i).Caption = "" Then myObjs.Item(i).Caption = myObjs.Item(i).MemberType.ToString() & (i + 1)
                                        Dim l As TreeNode = k.Nodes.Add(myObjs.Item(i).Caption)
                                        l.Name = inNode.Name & "_Obj" & i
                                        myObjs.Item(i).UpdateTreeNode(l, inAddBaseViews)
                                    End If
                                Next
                            Else
                                ' Same master-and-detailed filter as above, so both layouts show
                                ' the same objects.
                                For i As Integer = 0 To sc - 1
                                    If myObjs.Item(i).IsMaster And myObjs.Item(i).IsDetailed Then
                                        If myObjs.Item(i).Caption = "" Then myObjs.Item(i).Caption = myObjs.Item(i).MemberType.ToString() & (i + 1)
                                        Dim l As TreeNode = inNode.Nodes.Add(myObjs.Item(i).Caption)
                                        l.Name = inNode.Name & "_Obj" & i
                                        myObjs.Item(i).UpdateTreeNode(l, inAddBaseViews)
                                    End If
                                Next

                            End If
                        End If
                    End If

            End Select

        End If

        Return FunctionResponse.OK
    End Function


#Region "Properties , Methods to be Overridden by Child Class"

    ''' <summary>
    ''' Add New base view to appropriate drawing order
    ''' </summary>
    ''' <param name="inID"></param>
    ''' <param name="inCap"></param>
    ''' <param name="inType"></param>
    ''' <param name="inScaleX"></param>
    ''' <param name="inScaleY"></param>
    ''' <param name="inViewBound"></param>
    ''' <param name="inViewLine"></param>
    ''' <param name="inViewDir"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function AddNewBaseView(ByVal inID As String, ByVal inCap As String, ByVal inType As MemberDetViewTypes, _
                                      ByVal inScaleX As Double, ByVal inScaleY As Double, ByVal inViewBound As sBounds3D, _
                                      ByVal inViewLine As sLine3D, ByVal inViewDir As sPoint3D, _
                                      Optional ByVal inSubType As String = "") As cDetBaseView
        ' The base class builds and registers the view. This override only tags the returned view
        ' with the sub-model's model type.
        Dim retView As cDetBaseView = MyBase.AddNewBaseView(inID, inCap, inType, inScaleX, inScaleY, inViewBound, inViewLine, _
                                                            inViewDir, inSubType)

        retView.DetModelType = ModelType

        Return retView
    End Function

    ''' <summary>
    ''' Exapnd an existing group of object to least possible subsets based on input
    ''' </summary>
    ''' <param name="inObj"></param>
    ''' <param name="inExpIDList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function ExandObjetGroup(ByVal inObj As cDetailedObject, ByVal inExpIDList() As String) As FunctionResponse

    End Function

#End Region

#Region "Members Frraimng Views"

    ''' <summary>
    ''' Draws one plan for the story held in inView.Tag. It shows HRS and RC column stacks that
    ''' reach that story. Stacks ending at the story appear as hidden outlines. Other stacks appear
    ''' as filled sections with a caption label, optionally followed by the sequence ID in brackets.
    ''' </summary>
    Protected Function GenerateColumnFramingView(ByVal inView As cDetBaseView) As FunctionResponse

        ' The view's Tag carries the story number that selects which columns appear.
        Dim maxSubStory As Integer = inView.Tag
        Dim newSV As New sView2D("Test")

        Dim textGapIn1D As Double
        ' Horizontal gap, in model units, between a column's reference point and its label.
        textGapIn1D = cAppDet.PrefMain.Drg.Setup.TextGapInModelUnits()

        newSV.GridSystems = cAppDet.DetModel.GetPlanGridSystems()

        ' Grid systems are one-based and are scaled with the view's X scale so they line up with
        ' the drawn geometry.
        For i As Integer = 1 To newSV.GridSystems.Count
            newSV.GridSystems.GridSys(i).SetScaleFactor(inView.ScaleX)
        Next

        Dim HRSSubModel As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.ColumnsHRS)
        Dim RCSubModel As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.ColumnsRC)

        Dim iScaleY As Double = inView.ScaleY

        Dim yOffset As Double = 1

        ' Reloaded from the HRS and then the RC preferences, so each column family uses its own
        ' setting.
        Dim iSeqID As Boolean
        If HRSSubModel IsNot Nothing Then
            Dim HRSDetObjColumn As cDetailedObjects = HRSSubModel.DetObjects()
            iSeqID = cAppDet.PrefMain.Memb.ColumnHRS.PlanDispSeqID
            For j As Integer = 0 To HRSDetObjColumn.Count - 1
                Dim [cObj] As cDetObjColumnStackHRS = HRSDetObjColumn(j)
                Dim tColObj As sEDColumnStackHRS = [cObj].SDColumnObject

                ' Keeps stacks with LowestStoryID ≥ story−1 and TopStoryID ≤ story. For story 5,
                ' Lowest 4 / Top 5 passes, while Lowest 3 or Top 6 fails.
                If tColObj.LowestStoryID + 1 >= maxSubStory And tColObj.TopStoryID <= maxSubStory Then

                    ' The base angle plus 90 is applied negated. A base angle of 0 rotates the
                    ' plan shape by −90, while a base angle of −90 gives 0 and skips rotation.
                    Dim ColumnBaseAngle = tColObj.GetBaseAngle()
                    ColumnBaseAngle = ColumnBaseAngle + 90
                    Dim plygons As sPolygons2D = tColObj.GeneratePlanPolygons()
                    Dim plygonRefPt As sPoint2D = tColObj.CLine.Pt1.ToPoint2D

                    If ColumnBaseAngle <> 0 Then plygons.Rotate(-ColumnBaseAngle)

                    plygons.AssignDispTag(RCDetViewItems.ColumnXS.ToString)

                    ' Bounds are taken after rotation but before the move, so MinY is measured
                    ' relative to the column's reference point.
                    Dim plygonBound As New sBounds2D(0)
                    plygons.UpdateBounds(plygonBound)

                    plygons.Move(plygonRefPt.X, plygonRefPt.Y)

                    ' A stack ending at this story is drawn as hidden outline lines with no label.
                    ' Otherwise the section is filled and labelled.
                    If tColObj.TopStoryID = maxSubStory Then

                        Dim plygonLines As sLines2D = plygons.GetLines
                        plygonLines.AssignDispTag(RCDetViewItems.ColumnXS.ToString)
                        For k As Integer = 1 To plygonLines.Count

                            plygonLines.Lines(k).Hidden = True

                        Next


                        newSV.Lines.Add(plygonLines)

                    Else

                        Dim columnLabel As String = [cObj].Caption
                        If iSeqID = True Then
                            columnLabel = columnLabel & "(" & [cObj].SequenceID & ")"
                        End If


                        ' The label sits below the section. With MinY −6 and ScaleY 2 the label
                        ' point moves down 8 units and right by the text gap.
                        yOffset = plygonBound.MinY - iScaleY

                        ' The label point is a local copy of the column's start point, so moving
                        ' it does not shift the polygons.
                        plygonRefPt.Move(textGapIn1D, yOffset)
                        Dim newAnnotation As New sTextBox(columnLabel, plygonRefPt, 0)
                        newAnnotation.DisplayTag = RCDetViewItems.ColumnNo.ToString

                        newSV.Annotations.Add(newAnnotation)
                        newSV.Areas.Add(plygons)
                    End If

                End If

            Next

        End If

        ' Same story filter, rotation, bounds and labelling as the HRS loop, applied to RC column
        ' stacks.
        If RCSubModel IsNot Nothing Then
            Dim RCDetObjColumn As cDetailedObjects = RCSubModel.DetObjects()
            iSeqID = cAppDet.PrefMain.Memb.ColumnRC.PlanDispSeqID
            For j As Integer = 0 To RCDetObjColumn.Count - 1
                Dim [cObj] As cDetObjColumnStackRC = RCDetObjColumn(j)
                Dim tColObj As sEDColumnStack = [cObj].SDColumnObject

                ' Uses the same stack-range test as the HRS loop.
                If tColObj.LowestStoryID + 1 >= maxSubStory And tColObj.TopStoryID <= maxSubStory Then
                    Dim plygons As New sPolygons2D(0)
                    Dim plygonRefPt As sPoint2D
                    Dim ColumnBaseAngle = tColObj.GetBaseAngle() + 90

                    plygons = tColObj.GeneratePlanPolygons()
                    plygonRefPt = tColObj.CLine.Pt1.ToPoint2D

                    If ColumnBaseAngle <> 0 Then plygons.Rotate(-ColumnBaseAngle)

                    plygons.AssignDispTag(RCDetViewItems.ColumnXS.ToString)

                    Dim plygonBound As New sBounds2D(0)
                    plygons.UpdateBounds(plygonBound)

                    plygons.Move(plygonRefPt.X, plygonRefPt.Y)

                    If tColObj.TopStoryID = maxSubStory Then

                        Dim plygonLines As sLines2D = plygons.GetLines
                        plygonLines.AssignDispTag(RCDetViewItems.ColumnXS.ToString)
                        For k As Integer = 1 To plygonLines.Count


                            plygonLines.Lines(k).Hidden = True

                        Next

                        newSV.Lines.Add(plygonLines)

                    Else
                        Dim columnLabel As String = [cObj].Caption
                        If iSeqID = True Then
                            columnLabel = columnLabel & "(" & [cObj].SequenceID & ")"
                        End If

                        yOffset = plygonBound.MinY - iScaleY

                        plygonRefPt.Move(textGapIn1D, yOffset)
                        Dim newAnnotation As New sTextBox(columnLabel, plygonRefPt, 0)
                        newAnnotation.DisplayTag = RCDetViewItems.ColumnNo.ToString

                        newSV.Annotations.Add(newAnnotation)
                        newSV.Areas.Add(plygons)
                    End If
                End If

            Next

        End If

        newSV.Caption.MainText = inView.Caption
        newSV.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = newSV
        Return FunctionResponse.OK

    End Function

    ''' <summary>
    ''' Composes a story framing plan by merging partial views in a fixed layer order: slab outline,
    ''' HRS columns, RC columns, RC walls, HRS beams, RC beams. Each layer is added only when its
    ''' sub-model exists.
    ''' </summary>
    Protected Function GenerateBeamFramingView(ByVal inView As cDetBaseView) As FunctionResponse

        Dim newSV As New sView2D("Test")

        newSV.GridSystems = cAppDet.DetModel.GetPlanGridSystems()
        For i As Integer = 1 To newSV.GridSystems.Count
            newSV.GridSystems.GridSys(i).SetScaleFactor(inView.ScaleX)
        Next

        Dim HRSSubModel As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.BeamsHRS)
        Dim RCSubModel As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.BeamsRC)



        Dim HRSSubModelColumn As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.ColumnsHRS)
        Dim RCSubModelColumn As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.ColumnsRC)

        Dim RCSubModelWalls As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.WallGroup)

        Dim CompositeSubModelSlabs As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.Slabs)

        ' The slab outline is drawn only with fine detailing on, and any exception while building
        ' it is swallowed so the rest of the plan still draws.
        If cAppDet.Detailer.UseFineDetailing = True Then
            Try
                newSV.Add(GenSlabOutlinePlan(inView))
            Catch ex As Exception

            End Try

        End If

        ' Each helper re-fetches its own sub-model and reads the story from inView.Tag.
        If HRSSubModelColumn IsNot Nothing Then
            Call newSV.Add(GenColHRSFramingView(inView))

        End If

        If RCSubModelColumn IsNot Nothing Then
            Call newSV.Add(GenColRCFramingView(inView))
        End If

        '-------------------------------- Generate Wall view
        If RCSubModelWalls IsNot Nothing Then
            Call newSV.Add(GenWallRCFramingView(inView))
        End If

        ' Beams are added after columns and walls, so they sit later in the view's lists.
        If HRSSubModel IsNot Nothing Then
            Call newSV.Add(GenBeamHRSFramingView(inView))
        End If

        If RCSubModel IsNot Nothing Then
            Call newSV.Add(GenBeamRCFramingView(inView))
        End If

        newSV.Caption.MainText = inView.Caption
        newSV.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = newSV
        Return FunctionResponse.OK


    End Function

    ''' <summary>
    ''' Draws all footings with labels, then fits grid systems to the resulting extent and scales
    ''' them with the view's X scale.
    ''' </summary>
    Protected Function GenerateFootingFramingView(ByVal inView As cDetBaseView) As FunctionResponse

        Dim newSV As New sView2D("Test")

        Dim RCSubModelFoots As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.Footings)

        If RCSubModelFoots IsNot Nothing Then newSV.Add(GenFootingRCFramingView(inView))

        ' Finalizing first makes newSV.Bounds reflect the footing geometry, which the grid lookup
        ' below depends on.
        newSV.FinalizeView()
        ' Grid lines are limited to the footings' extent instead of the full plan grid used by the
        ' other framing views.
        newSV.GridSystems = cAppDet.DetModel.GetPlabGridSystems(newSV.Bounds)
        For i As Integer = 1 To newSV.GridSystems.Count
            newSV.GridSystems.GridSys(i).SetScaleFactor(inView.ScaleX)
        Next
        newSV.FinalizeView()
        newSV.Caption.MainText = inView.Caption
        newSV.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        inView.View2D = newSV
        Return FunctionResponse.OK


    End Function

#End Region

#Region "Generate Beam | Column | Wall FramingView"

    ''' <summary>
    ''' Builds the HRS beam layer for the story in inView.Tag. It draws centre lines pulled back
    ''' from the supports, plus captions or composite annotations chosen by the HRS beam
    ''' preferences.
    ''' </summary>
    Private Function GenBeamHRSFramingView(ByVal inView As cDetBaseView) As sView2D

        Dim HRSSubModel As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.BeamsHRS)

        If HRSSubModel Is Nothing Then Exit Function
        Dim newSV As New sView2D("Test")
        Dim BeamHRSObj As cDetailedObjects = HRSSubModel.DetObjects()


        'Loop through all beam, only find those that are in current story
        Dim MemberCount = BeamHRSObj.Count()
        ' Separate one-based counters fill the frame lines, ID labels, section labels and
        ' four-slot composite annotations independently. Each array is trimmed to its counter at
        ' the end.
        Dim realCount As Integer = 0
        Dim realCount2 As Integer = 0
        Dim realCount3 As Integer = 0
        Dim realCount4 As Integer = 0

        ' Arrays are sized for the worst case, where every beam is on this story and every
        ' reaction slot is used.
        Dim tBeamFrameLines As New sLines2D(MemberCount)
        Dim tBeamTextAnnots As New sAnnotations2D(MemberCount)
        Dim tBeamDescAnnots As New sAnnotations2D(MemberCount)
        Dim tBeamReacAnnots As New sAnnotations2D(MemberCount * 4)


        ' Only beams whose StoryID equals this value are drawn.
        Dim desSubStory As Integer = inView.Tag
        Dim Story1 As sEDStory = cAppDet.DetModel.Storys()(desSubStory)

        Dim textLength As Double


        ' Extra clearance added to each end offset so framing lines stop short of the supporting
        ' members.
        Dim gap As Double = cAppDet.PrefMain.Tol.Beams.DrawGapFromCol

        Dim tObjB As sDOPrefBeamHRS = cAppDet.PrefMain.Memb.BeamHRS
        Dim iDispSeq As Boolean = cAppDet.PrefMain.Memb.BeamHRS.PlanDispSeqID


        ' realCount numbers only the beams on this story, so slot realCount in the line array
        ' always holds the current beam's line.
        For i As Integer = 0 To MemberCount - 1
            If BeamHRSObj.Item(i).StoryID = desSubStory Then
                realCount += 1

                Dim HRSObject As cDetObjBeamHRS = BeamHRSObj.Item(i)

                Dim tBeamValue As sEDBeamHRS
                tBeamValue = HRSObject.SDBeamObject
                tBeamFrameLines(realCount) = tBeamValue.CLine.ToLine2D()
                Dim tsecName As String
                'For current Story View , generate points for beam text annotaion
                textLength = cAppDet.PrefMain.Drg.Setup.TextLengthInModelUnits(8, 1)
                tsecName = HRSObject.SDBeamObject.XSection.IDName

                Dim LineLength As Double = tBeamFrameLines(realCount).Length
                Dim LineAngle As Double = tBeamFrameLines(realCount).AngleDeg
                Dim OffSet1 As Double = tBeamValue.Offset1 + gap
                Dim OffSet2 As Double = tBeamValue.Offset2 + gap
                ' The line is shortened only when it stays longer than both pulled-back ends. With
                ' offsets 10 and 12 and gap 2 the ends become 12 and 14, so a 40-unit line shrinks
                ' to 14 while a 30-unit one is left whole.
                If LineLength > OffSet1 + OffSet2 + 2 * gap Then
                    tBeamFrameLines.Lines(realCount).ExpandShrink(-OffSet1, -OffSet2, False)
                End If
                tBeamFrameLines.Lines(realCount).DispTag = RCDetViewItems.BeamFraming.ToString()

                ' Composite beams get the four-part annotation only when the preference is on and
                ' the line is longer than five times textLength. Otherwise they fall through to
                ' the plain labels below.
                If tObjB.PlanDispComposite = True And LineLength > textLength * 5 And tBeamValue.IsComposite = True Then

                    ' Each composite beam owns four consecutive slots: the first beam uses 1–4,
                    ' the second 5–8. Slots whose preference is off stay empty.
                    realCount4 += 4

                    Dim textToAdd As String = ""
                    If tObjB.PlanDisplayBeamID = True Then textToAdd = BeamHRSObj.Item(i).Caption
                    If iDispSeq = True Then textToAdd = textToAdd & "(" & BeamHRSObj.Item(i).SequenceID & ")"
                    If tObjB.PlanDisplaySectionID = True Then textToAdd = textToAdd & " " & tsecName
                    If tObjB.PlanDispFy = True Then textToAdd = textToAdd & "  Fy=" & cApp.WorkUnits.ConvertUnitAndFormatNumber(tBeamValue.CompFy, DataTypes.Stress)
                    If tObjB.PlanDispBolts = True Then textToAdd = textToAdd & "  " & "(" & tBeamValue.StudLayout & ")"

                    ' Slot layout per beam: description at mid-span, left reaction at 0.25, camber
                    ' at 0.5, right reaction at 0.75 of the line. All are rotated to the line's
                    ' angle.
                    tBeamReacAnnots.Items(realCount4 - 3) = New sTextBox(textToAdd, tBeamFrameLines(realCount).GetMidPoint(), LineAngle, RCDetViewItems.MemberDesc.ToString)

                    If tObjB.PlanDispReactions = True Then
                        textToAdd = cApp.WorkUnits.ConvertUnitAndFormatNumber(tBeamValue.ReacLeft, DataTypes.Force)
                        tBeamReacAnnots.Items(realCount4 - 2) = New sTextBox(textToAdd, tBeamFrameLines(realCount).GetPointAtXFraction(0.25), LineAngle, RCDetViewItems.MembDataDn.ToString)
                    End If

                    If tObjB.PlanDispCamber = True Then
                        textToAdd = "C=" & cApp.WorkUnits.ConvertUnitAndFormatNumber(tBeamValue.Camber, DataTypes.XSSize)
                        tBeamReacAnnots.Items(realCount4 - 1) = New sTextBox(textToAdd, tBeamFrameLines(realCount).GetPointAtXFraction(0.5), LineAngle, RCDetViewItems.MembDataDn.ToString)
                    End If

                    If tObjB.PlanDispReactions = True Then

                        textToAdd = cApp.WorkUnits.ConvertUnitAndFormatNumber(tBeamValue.ReacRight, DataTypes.Force)
                        tBeamReacAnnots.Items(realCount4) = New sTextBox(textToAdd, tBeamFrameLines(realCount).GetPointAtXFraction(0.75), LineAngle, RCDetViewItems.MembDataDn.ToString)
                    End If
                Else
                    ' Plain beams get up to two mid-span labels: member caption with optional
                    ' sequence ID, and section name.
                    Dim mbrCap As String = ""
                    Dim xsCap As String = ""
                    If tObjB.PlanDisplayBeamID Then
                        mbrCap = BeamHRSObj.Item(i).Caption
                        If iDispSeq Then mbrCap = mbrCap & "(" & BeamHRSObj.Item(i).SequenceID & ")"
                    End If

                    If tObjB.PlanDisplaySectionID Then
                        xsCap = tsecName
                    End If


                    Dim memCapLen As Double = cAppDet.PrefMain.Drg.Setup.TextLengthInModelUnits(8, mbrCap.Length)
                    Dim secCapLen As Double = cAppDet.PrefMain.Drg.Setup.TextLengthInModelUnits(8, xsCap.Length)

                    ' A label is placed only when the line is longer than its estimated text
                    ' length, so short beams stay unlabelled.
                    If mbrCap <> "" And LineLength > memCapLen Then
                        realCount2 += 1
                        tBeamTextAnnots.Items(realCount2) = New sTextBox(mbrCap, tBeamFrameLines(realCount).GetMidPoint(), LineAngle, RCDetViewItems.BeamNo.ToString)
                    End If

                    If xsCap <> "" And LineLength > secCapLen Then
                        realCount3 += 1
                        tBeamDescAnnots.Items(realCount3) = New sTextBox(xsCap, tBeamFrameLines(realCount).GetMidPoint(), LineAngle, RCDetViewItems.MemberDesc.ToString)
                    End If
                End If
            End If
        Next

        ' Trimming to the counters drops unused tail slots. Gaps inside the reaction array remain
        ' where slots were skipped.
        ReDim Preserve tBeamFrameLines.Lines(realCount)
        ReDim Preserve tBeamTextAnnots.Items(realCount2)
        ReDim Preserve tBeamDescAnnots.Items(realCount3)
        ReDim Preserve tBeamReacAnnots.Items(realCount4)

        tBeamFrameLines.AssignDispTag(RCDetViewItems.BeamFraming.ToString)
        newSV.Lines.Add(tBeamFrameLines)

        newSV.Annotations.Add(tBeamTextAnnots)
        newSV.Annotations.Add(tBeamDescAnnots)
        newSV.Annotations.Add(tBeamReacAnnots)

        Return newSV

    End Function

    ''' <summary>
    ''' Builds the RC beam layer for the story in inView.Tag. Each continuous beam gets one frame
    ''' line and one caption label at its midpoint, rotated to the line.
    ''' </summary>
    Private Function GenBeamRCFramingView(ByVal inView As cDetBaseView) As sView2D

        Dim RCSubModel As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.BeamsRC)

        If RCSubModel Is Nothing Then Exit Function
        Dim newSV As New sView2D("Test")
        Dim BeamRCObj As cDetailedObjects = RCSubModel.DetObjects()
        Dim memberCount As Integer = BeamRCObj.Count

        Dim desSubStory As Integer = inView.Tag

        Dim iDispSeq As Boolean = cAppDet.PrefMain.Memb.BeamRC.PlanDispSeqID

        Dim RCBeamLine As New sLines2D(memberCount)
        Dim RCBeamPline As New sPolyLines2D(memberCount)
        Dim RCBeamTextAnnot As New sAnnotations2D(memberCount)
        Dim RCBeamDescAnnot As New sAnnotations2D(memberCount)
        Dim RCBeamReacAnnot As New sAnnotations2D(memberCount * 4)

        Dim realCount As Integer = 0
        Dim plinecount As Integer = 0
        Dim tempText As String
        Dim colGap As Double = cAppDet.PrefMain.Tol.Beams.DrawGapFromCol

        Dim ModelTolerence As Double = cApp.Tol.MeshLength

        For i As Integer = 0 To memberCount - 1

            If BeamRCObj.Item(i).StoryID = desSubStory Then
                Dim RCObject As cDetObjBeamRC = BeamRCObj.Item(i)
                Dim Rscobject As sSDRCContBeam = RCObject.SDBeamObject


                ' A continuous beam made of a single curved span uses that span's centre line as
                ' is, with no end shortening.
                If Rscobject.Beams.Count() = 1 And Rscobject.Beams(1).CLine.HasCurve = True Then
                    realCount += 1
                    RCBeamLine(realCount) = Rscobject.Beams(1).CLine
                    RCBeamLine.Lines(realCount).DispTag = RCDetViewItems.BeamFraming.ToString
                    RCBeamLine.Lines(realCount).Alive = True
                    tempText = RCObject.Caption
                    If iDispSeq = True Then tempText = tempText & "(" & RCObject.SequenceID & ")"
                    Dim tannotate As New sTextBox(tempText)
                    tannotate.DispTag = (RCDetViewItems.BeamNo.ToString)
                    tannotate.RefPoint = New sPoint2D(RCBeamLine(realCount).GetMidPoint().X, RCBeamLine(realCount).GetMidPoint().Y)
                    tannotate.Angle = RCBeamLine(realCount).AngleDeg
                    RCBeamTextAnnot.Items(realCount) = tannotate
                Else
                    ' All other beams use the continuous beam's centre line, shortened by the same
                    ' rule as HRS beams.
                    realCount += 1
                    RCBeamLine(realCount) = Rscobject.CLine

                    Dim OffSet1 As Double = Rscobject.Offset1 + colGap
                    Dim OffSet2 As Double = Rscobject.Offset2 + colGap
                    ' With offsets 10 and 12 and colGap 2 the ends become 12 and 14, so only lines
                    ' longer than 30 units are shortened.
                    If RCBeamLine(realCount).Length > OffSet1 + OffSet2 + 2 * colGap Then
                        RCBeamLine.Lines(realCount).ExpandShrink(-OffSet1, -OffSet2, False)
                    End If
                    RCBeamLine.Lines(realCount).DispTag = RCDetViewItems.BeamFraming.ToString
                    RCBeamLine.Lines(realCount).Alive = True
                    tempText = RCObject.Caption
                    If iDispSeq = True Then tempText = tempText & "(" & RCObject.SequenceID & ")"
                    Dim tannotate As New sTextBox(tempText)
                    tannotate.DispTag = (RCDetViewItems.BeamNo.ToString)
                    tannotate.RefPoint = New sPoint2D(RCBeamLine(realCount).GetMidPoint().X, RCBeamLine(realCount).GetMidPoint().Y)
                    tannotate.Angle = RCBeamLine(realCount).AngleDeg
                    RCBeamTextAnnot.Items(realCount) = tannotate


                End If

            End If
        Next

        ' When no beam is on the story, nothing is added and an empty view is returned.
        If realCount > 0 Then
            ReDim Preserve RCBeamTextAnnot.Items(realCount)
            ReDim Preserve RCBeamLine.Lines(realCount)
            RCBeamLine.AssignDispTag(RCDetViewItems.BeamFraming.ToString)
            newSV.Lines.Add(RCBeamLine)
            newSV.Annotations.Add(RCBeamTextAnnot)

        End If

        If plinecount > 0 Then
            ReDim Preserve RCBeamPline.PLines(plinecount)
            newSV.Plines.Add(RCBeamPline)
        End If
        '-----------------------------------------------------

        Return newSV

    End Function

    ''' <summary>
    ''' Draws every footing's slab mid-planes as outline areas and labels each footing once near the
    ''' lower-left corner of its combined slab bounds. The story in inView.Tag is not used to
    ''' filter.
    ''' </summary>
    Private Function GenFootingRCFramingView(ByVal inView As cDetBaseView) As sView2D

        Dim RCSubModelFoots As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.Footings)

        If RCSubModelFoots Is Nothing Then Exit Function
        Dim newSV As New sView2D("Test")

        Dim RCObjects As cDetailedObjects = RCSubModelFoots.DetObjects()
        Dim memberCount As Integer = RCObjects.Count

        Dim maxSubStory As Integer = inView.Tag
        ' Fixed to True, so footing labels always carry the sequence ID in brackets.
        Dim iDispSeq As Boolean = True

        Dim FDTextAnnot As New sAnnotations2D(memberCount)

        Dim FDReacAnnot As New sAnnotations2D(memberCount)

        Dim FDCamberAnnot As New sAnnotations2D((memberCount * 4))


        Dim realCount As Integer = 0
        Dim realCount2 As Integer = 0

        Dim bounds As sBounds2D

        realCount = 0
        Dim tempText As String

        FDTextAnnot = New sAnnotations2D(memberCount)


        ' Sized for up to 20 slab outlines per footing.
        Dim FDoutline As New sPolygons2D((memberCount * 20))

        For i As Integer = 0 To memberCount - 1
            Dim tempObj As cDetObjFootingRC = RCObjects.Item(i)
            Dim tempRC As sSDSlabObject = tempObj.SDSlabObject



            ' Bounds restart for each footing so its label position depends only on its own slabs.
            bounds = New sBounds2D(0)

            For j As Integer = 1 To tempRC.Slabs.Count

                realCount += 1

                Dim k As Integer = realCount
                Dim tempSDSlabOutline As sSDSlabOutline = tempRC.Slabs(j)

                ' A duplicate of each mid-plane is stored, so later tag changes here leave the
                ' slab object untouched. realCount numbers slabs across all footings.
                FDoutline(k) = tempSDSlabOutline.MidPlane.Duplicate()
                FDoutline(realCount).UpdateBounds(bounds)


            Next

            tempText = tempObj.Caption

            If iDispSeq = True Then tempText = tempText & "(" & tempObj.SequenceID & ")"

            realCount2 += 1
            Dim tannotate As New sTextBox(tempText)
            tannotate.DispTag = (RCDetViewItems.FootingNo.ToString)
            ' The label sits 24 units right of and 12 units above the footing's minimum corner.
            tannotate.RefPoint = New sPoint2D(bounds.MinX + 24, bounds.MinY + 12)
            FDTextAnnot.Items(realCount2) = tannotate

        Next

        ' Trimmed to the slab count and the footing count. Nothing is added when no footing has
        ' slabs.
        If realCount > 0 Then
            ReDim Preserve FDTextAnnot.Items(realCount2)
            ReDim Preserve FDoutline.Polygons(realCount)
            FDoutline.AssignDispTag(RCDetViewItems.FootingOL.ToString)
            newSV.Areas.Add(FDoutline)
            newSV.Annotations.Add(FDTextAnnot)
        End If

        Return newSV
    End Function

    ''' <summary>
    ''' RC column layer for beam framing plans. It uses the same story range test and rotation as
    ''' GenerateColumnFramingView but adds no labels.
    ''' </summary>
    Private Function GenColRCFramingView(ByVal inView As cDetBaseView) As sView2D

        Dim RCSubModel As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.ColumnsRC)

        If RCSubModel Is Nothing Then Exit Function

        Dim newSV As New sView2D("Test")

        Dim RCDetObjColumn As cDetailedObjects = RCSubModel.DetObjects()

        Dim memberCoutn As Integer = RCDetObjColumn.Count

        Dim maxSubStory As Integer = inView.Tag
        Dim RCColoutline As sPolygons2D
        Dim rcColRefPt As sPoint2D


        For i As Integer = 0 To memberCoutn - 1

            Dim RCColobj As cDetObjColumnStackRC = RCDetObjColumn(i)
            Dim tempRC As sEDColumnStack = RCColobj.SDColumnObject
            ' Keeps stacks with LowestStoryID ≥ story−1 and TopStoryID ≤ story, as in
            ' GenerateColumnFramingView.
            If tempRC.LowestStoryID + 1 >= maxSubStory And tempRC.TopStoryID <= maxSubStory Then
                RCColoutline = tempRC.GeneratePlanPolygons()
                rcColRefPt = tempRC.CLine.Pt1.ToPoint2D
                Dim ColumnBaseAngle As Double = tempRC.GetBaseAngle + 90
                Dim plygonBound As New sBounds2D(0)
                RCColoutline.UpdateBounds(plygonBound)
                If ColumnBaseAngle <> 0 Then RCColoutline.Rotate(-ColumnBaseAngle)
                RCColoutline.Move(rcColRefPt.X, rcColRefPt.Y)
                ' Stacks ending at this story are drawn as hidden lines. Others are drawn as
                ' filled column sections.
                If tempRC.TopStoryID = maxSubStory Then
                    Dim plygonLines As sLines2D = RCColoutline.GetLines
                    plygonLines.AssignDispTag(RCDetViewItems.ColumnXS.ToString)
                    For k As Integer = 1 To plygonLines.Count
                        plygonLines.Lines(k).Hidden = True
                    Next
                    newSV.Lines.Add(plygonLines)
                Else

                    RCColoutline.AssignDispTag(RCDetViewItems.ColumnXS.ToString)
                    newSV.Areas.Add(RCColoutline)

                End If

            End If

        Next

        Return newSV

    End Function

    ''' <summary>
    ''' HRS counterpart of GenColRCFramingView, using the same selection, rotation and
    ''' hidden-or-filled choice.
    ''' </summary>
    Private Function GenColHRSFramingView(ByVal inView As cDetBaseView) As sView2D

        Dim HRSSubModel As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.ColumnsHRS)

        If HRSSubModel Is Nothing Then Exit Function

        Dim newSV As New sView2D("Test")

        Dim HRSDetObjColumn As cDetailedObjects = HRSSubModel.DetObjects()

        Dim memberCoutn As Integer = HRSDetObjColumn.Count

        Dim maxSubStory As Integer = inView.Tag
        Dim HRSColoutline As sPolygons2D
        Dim hrsColRefPt As sPoint2D

        For i As Integer = 0 To memberCoutn - 1
            Dim HRSColobj As cDetObjColumnStackHRS = HRSDetObjColumn(i)
            Dim tempHRS As sEDColumnStackHRS = HRSColobj.SDColumnObject
            If tempHRS.LowestStoryID + 1 >= maxSubStory And tempHRS.TopStoryID <= maxSubStory Then

                HRSColoutline = tempHRS.GeneratePlanPolygons()
                hrsColRefPt = tempHRS.CLine.Pt1.ToPoint2D
                Dim ColumnBaseAngle As Double = tempHRS.GetBaseAngle + 90
                Dim plygonBound As New sBounds2D(0)
                HRSColoutline.UpdateBounds(plygonBound)

                If ColumnBaseAngle <> 0 Then HRSColoutline.Rotate(-ColumnBaseAngle)

                HRSColoutline.Move(hrsColRefPt.X, hrsColRefPt.Y)


                If tempHRS.TopStoryID = maxSubStory Then


                    Dim plygonLines As sLines2D = HRSColoutline.GetLines
                    plygonLines.AssignDispTag(RCDetViewItems.ColumnXS.ToString)
                    For k As Integer = 1 To plygonLines.Count


                        plygonLines.Lines(k).Hidden = True

                    Next

                    newSV.Lines.Add(plygonLines)

                Else
                    HRSColoutline.AssignDispTag(RCDetViewItems.ColumnXS.ToString)
                    newSV.Areas.Add(HRSColoutline)
                End If

            End If

        Next

        Return newSV

    End Function

    ''' <summary>
    ''' Merges the plan view of each RC wall group whose StoryID equals the story in inView.Tag.
    ''' </summary>
    Private Function GenWallRCFramingView(ByVal inView As cDetBaseView) As sView2D

        Dim RCSubModelWalls As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.WallGroup)

        If RCSubModelWalls Is Nothing Then Exit Function

        Dim newSV As New sView2D("Test")

        Dim RCDetObjWalls As cDetailedObjects = RCSubModelWalls.DetObjects()

        Dim memberCoutn As Integer = RCDetObjWalls.Count

        Dim maxSubStory As Integer = inView.Tag

        For i As Integer = 0 To memberCoutn - 1
            Dim RCobj As cDetObjWallGroupRC = RCDetObjWalls(i)

            ' Walls are matched on exact story equality, unlike the column range test.
            If RCobj.StoryID = maxSubStory Then
                Dim newWall As sEDWallGroup = RCobj.SDWallObject

                Dim newsv2 As sView2D = newWall.GeneratePlanView()
                newSV.Add(newsv2)

            End If


        Next

        Return newSV

    End Function

    ''' <summary>
    ''' Draws the plan outline of the first slab object found on the story. It uses a throw-away
    ''' PlanNoBars base view so no view is registered on the slab.
    ''' </summary>
    Private Function GenSlabOutlinePlan(ByVal inView As cDetBaseView) As sView2D
        Dim RCSubModelSlabs As cDetailedSubModel = cAppDet.DetModel.Item(DetModelTypes.Slabs)

        Dim newSV As New sView2D("Test")

        If RCSubModelSlabs IsNot Nothing Then

            Dim RCDetObjSlabs As cDetailedObjects = RCSubModelSlabs.DetObjects()

            Dim memberCoutn As Integer = RCDetObjSlabs.Count

            Dim maxSubStory As Integer = inView.Tag

            For i As Integer = 0 To memberCoutn - 1
                Dim RCobj As cDetObjectSlab = RCDetObjSlabs.Item(i)

                ' Only the first slab object on the story is drawn because of the Exit For below.
                If RCobj.StoryID = maxSubStory Then
                    Dim slabObj As cDetObjectSlab = RCobj
                    Dim scalex1 As Double = inView.ScaleX
                    Dim scaley1 As Double = inView.ScaleY
                    ' The temporary view gets a new base-view ID from cAppDet and the plan view's
                    ' scales, so the outline matches the framing plan's scale.
                    Dim slabBaseView As New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), "Slab Plan", MemberDetViewTypes.PlanNoBars, scalex1, scaley1, slabObj)
                    slabObj.GenerateNewView(slabBaseView)
                    Dim ventSlab As sView2D = slabBaseView.View2D
                    ' Annotations are removed so slab text does not clutter the framing plan. Only
                    ' the outline geometry is kept.
                    ventSlab.Annotations.Clear()

                    newSV.Add(ventSlab)
                    ' Stops after one slab, so the outline shown is that of the first matching
                    ' object in list order.
                    Exit For
                End If


            Next
        End If


        Return newSV

    End Function


#End Region

End Class
