' Beam submodel that lists the captions of its master objects, creates one framing view for each
' story holding at least one of its objects, and builds views by type. GenerateNewView handles
' only the Framing type and passes it to the inherited GenerateBeamFramingView.
#Region "Beams - Hot Rolled Steel"
Public Class cDetSubModelBeamsHRS
    Inherits cDetailedSubModel

    Public Sub New()
        'This sub should never be called, introduced to enable XML deserialization
        MemberType = MemberTypes.SubModel
        XMLTag = "DetSubModel" + DetModelTypes.BeamsHRS.ToString
    End Sub
    Public Sub New(ByVal inCap As String, ByVal inType As DetModelTypes)
        MyBase.new(inCap, inType)

    End Sub

#Region "MasterBeamList"
    ''' <summary>
    ''' Captions of IsMaster objects, in list order. Slot 0 exists before the loop, so when
    ''' isZeroBased is False it stays Nothing and captions start at index 1. Masters "B1" and "B2"
    ''' give {Nothing, "B1", "B2"}, or {"B1", "B2"} when zero-based. With no masters the result is
    ''' one Nothing entry either way.
    ''' </summary>
    Public Function GetMasterBeamList(ByVal isZeroBased As Boolean) As String()
        Dim numBeams As Integer = myObjs.Count - 1
        Dim numMem As Integer = 0
        Dim myList(numMem) As String
        If isZeroBased Then numMem = -1
        For iMem As Integer = 0 To numBeams
            If myObjs.Item(iMem).IsMaster Then
                numMem += 1
                ReDim Preserve myList(numMem)
                myList(numMem) = myObjs.Item(iMem).Caption
            End If
        Next
        Return myList
    End Function
#End Region

#Region "Default Views"
    ''' <summary>
    ''' Stories are numbered from 1. A story gets a view only if some object's StoryID equals its
    ''' number, and that number is kept in the view's Tag as text. The beam preference scale is used
    ''' for both axes.
    ''' </summary>
    Public Overrides Sub DefineDefaultViews()
        Dim scaleFraming As Double = cAppDet.PrefMain.Memb.BeamHRS.DefScales.ScaleFraming
        Dim aView As cDetBaseView
        Dim iBeam As Integer
        Dim iStory As Integer
        Dim myCap As String
        Dim IsStoryFound As Boolean
        Dim SageStorys As sEDStorys = cAppDet.DetModel.Storys

        'The views that are generated at submodel level
        For iStory = 1 To SageStorys.Count
            'see if a beam exists at this story, generate plan view of that beam
            IsStoryFound = False
            For iBeam = 0 To myObjs.Count - 1
                If myObjs.Item(iBeam).StoryID = iStory Then
                    IsStoryFound = True
                    Exit For
                End If
            Next
            If Not IsStoryFound Then Continue For
            myCap = "Beam Framing - " & SageStorys.Item(iStory).IDName & SageStorys.Item(iStory).GetElevationLabel(True)
            aView = New cDetBaseView(cAppDet.GenerateDetItemID(DetItemTypes.BaseView), myCap, MemberDetViewTypes.Framing, scaleFraming, scaleFraming, Me)
            aView.Tag = iStory.ToString
            aView.DetModelType = Me.ModelType
            myBaseViews.Add(aView, "")
        Next

        ' The defined flag is set only after every view is added and the collection is handed this
        ' submodel.
        myBaseViews.SetDetObject(Me)
        myIsDefViewDefined = True

    End Sub

#End Region

    ''' <summary>
    ''' Only Framing is built. Every other type returns NotOK and leaves the view untouched.
    ''' </summary>
    Public Overrides Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse

        Select Case inView.ViewType
            Case MemberDetViewTypes.Framing
                Return GenerateFramingView(inView)
        End Select
        Return FunctionResponse.NotOK
    End Function

#Region "Detailing Levels"
    Private Function GenerateFramingView(ByVal inView As cDetBaseView) As FunctionResponse
        Return GenerateBeamFramingView(inView)
    End Function
#End Region

End Class
#End Region
