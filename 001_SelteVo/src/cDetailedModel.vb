Option Compare Text

''' <summary>
''' The detailing model: one sub model per DetModelTypes slot (slabs, RC beams, mats, footings,
''' tendons, columns, walls, frames, steel members), read from the host's model and detailed
''' together. The kinds of host model (SAFE, ETABS, user) override how the model is read and its
''' sub models are filled.
''' </summary>
Public Class cDetailedModel
    Inherits cBaseObject

    Protected mySubModels() As cDetailedSubModel
    Private myIsGenerated As Boolean

    Public Sub New()
        XMLTag = "DetailedModel"
        ReDim mySubModels(0)
    End Sub

#Region "Sub Models"

    ''' <summary>
    ''' The sub model in slot inType, or Nothing when the model has no such slot.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal inType As DetModelTypes) As cDetailedSubModel
        Get
            Return SubModel(inType)
        End Get
    End Property

    Public Function SubModel(ByVal inIndex As Integer) As cDetailedSubModel
        If mySubModels Is Nothing Then Return Nothing
        If inIndex < 0 Or inIndex > mySubModels.GetUpperBound(0) Then Return Nothing
        Return mySubModels(inIndex)
    End Function

    Public Function SubModelCount() As Integer
        If mySubModels Is Nothing Then Return 0
        Return mySubModels.Length
    End Function

    Public Function SubModelCaption(ByVal inType As DetModelTypes) As String
        Dim S As cDetailedSubModel = SubModel(inType)
        If S Is Nothing Then Return inType.ToString
        Return S.Caption
    End Function

    ''' <summary>
    ''' True when the slot holds a sub model with objects that is to be detailed.
    ''' </summary>
    Public Function IsSubModelActive(ByVal inType As DetModelTypes) As Boolean
        Dim S As cDetailedSubModel = SubModel(inType)
        If S Is Nothing Then Return False
        Return S.DetObjects.Count > 0 And S.ToBeDetailed
    End Function

    Public Property IsGenerated As Boolean
        Get
            Return myIsGenerated
        End Get
        Set(ByVal value As Boolean)
            myIsGenerated = value
        End Set
    End Property

#End Region

#Region "Overridables"

    Public Overridable Function CheckQuickDetailingNeeded() As Boolean
        Return False
    End Function

    Public Overridable Function GenerateMainModelFromFile(ByVal inFile As String) As FunctionResponse
        Return FunctionResponse.NotOK
    End Function

    ''' <summary>
    ''' Fills the model from a SAFE model held in memory (the host-DLL path).
    ''' </summary>
    Public Overridable Function GenerateMainModelDirectly(ByVal inModel As sSDModel) As FunctionResponse
        Return FunctionResponse.NotOK
    End Function

    Public Overridable Function GenerateAdditionalSDObjets() As FunctionResponse
        Return FunctionResponse.OK
    End Function

    Public Overridable Sub InitializeSubModels()
        ReDim mySubModels(0)
        mySubModels(DetModelTypes.Main) = New cDetailedSubModel("Main", DetModelTypes.Main)
    End Sub

    Public Overridable Sub GenerateSubModels()
    End Sub

    ''' <summary>
    ''' Clears the views and rebars of every sub model, so they are made again for the current
    ''' preferences.
    ''' </summary>
    Public Overridable Function UpdateForCurrentPrefs() As FunctionResponse
        For I As Integer = 0 To SubModelCount() - 1
            If mySubModels(I) IsNot Nothing Then
                mySubModels(I).ClearBaseViews()
                mySubModels(I).DetObjects.Clear()
                mySubModels(I).IsRebarGenerated = False
            End If
        Next
        Return FunctionResponse.OK
    End Function

    Public Overridable Function StoryElevation(ByVal inID As Integer) As Double
        Return 0
    End Function

    Public Overridable Function StoryName(ByVal inID As Integer) As String
        Return ""
    End Function

    Public Overridable Function Storys() As sEDStorys
        Return New sEDStorys
    End Function

    Public Overridable Function GetPlanGridSystems() As sGridSystems2D
        Return New sGridSystems2D
    End Function

    Public Overridable Function GetPlanGridLinesAccrossLine(ByVal inLine As sLine2D) As sGridLines2D
        Return GetPlanGridSystems().GetPlanGridLinesAccrossLine(inLine)
    End Function

    Public Overridable Function GenerateRebars() As FunctionResponse
        Dim Act As cActivity = cApp.ActivityLog.AddToCurrent("Generating Rebars")
        For I As Integer = 0 To SubModelCount() - 1
            cApp.ActivityLog.CurrentActivity = Act
            If mySubModels(I) IsNot Nothing Then mySubModels(I).GenerateRebars()
        Next
        Act.ChangeStatus(FunctionResponse.OK)
        Return FunctionResponse.OK
    End Function

    Public Overridable Function GetSDModel() As Object
        Return Nothing
    End Function

    Public Overridable Function GenerateNewGroup(ByVal inModelType As DetModelTypes, ByVal inCap As String, ByVal inObjList() As String) As FunctionResponse
        Return FunctionResponse.NotOK
    End Function

    Public Overridable Function GetLowestStoryID(ByVal inMembType As DetModelTypes, ByVal inObjSeqID As String) As Integer
        Return 0
    End Function

#End Region

#Region "Views, previous model, edits"

    ''' <summary>
    ''' The plan grid systems with at least two grid lines inside inBounds, each cut down to
    ''' those lines.
    ''' </summary>
    Public Function GetPlabGridSystems(ByVal inBounds As sBounds2D) As sGridSystems2D
        Dim All As sGridSystems2D = GetPlanGridSystems()
        Dim R As New sGridSystems2D(All.Count)
        Dim K As Integer = 0
        For I As Integer = 1 To All.Count
            Dim Lns As sGridLines2D = All.GridSys(I).GetPlanGridLinesInBounds(inBounds)
            If Lns.Count > 1 Then
                K += 1
                R.GridSys(K) = All.GridSys(I).Duplcate
                R.GridSys(K).SetGridLines(Lns)
                R.GridSys(K).GenerateLinesForGridLines()
            End If
        Next
        ReDim Preserve R.GridSys(K)
        Return R
    End Function

    Public Sub DefineDefaultViews()
        For I As Integer = 0 To SubModelCount() - 1
            If mySubModels(I) IsNot Nothing AndAlso mySubModels(I).IsDetailed Then mySubModels(I).DefineDefaultViews()
        Next
    End Sub

    ''' <summary>
    ''' The base views of every sub model and of all their objects.
    ''' </summary>
    Public Function GetBaseViews() As cDetBaseViews
        Dim R As New cDetBaseViews
        For I As Integer = 0 To SubModelCount() - 1
            If mySubModels(I) IsNot Nothing Then
                Dim V As cDetBaseViews = mySubModels(I).GetBaseViews()
                For K As Integer = 0 To V.Count - 1
                    R.Add(V.Item(K))
                Next
            End If
        Next
        Return R
    End Function

    ''' <summary>
    ''' Carries the views, groups and captions of the previous model over, sub model by sub model.
    ''' </summary>
    Public Function ConnectToPreviousModel(ByVal inModel As cDetailedModel) As FunctionResponse
        If inModel Is Nothing Then Return FunctionResponse.NotOK
        For I As Integer = 0 To SubModelCount() - 1
            Dim S As cDetailedSubModel = mySubModels(I)
            Dim P As cDetailedSubModel = inModel.SubModel(I)
            If S IsNot Nothing And P IsNot Nothing Then S.ConnectToPreviousModel(P)
        Next
        Return FunctionResponse.OK
    End Function

    Public Function ApplyEditedRebarsToCurrent() As FunctionResponse
        For I As Integer = 0 To SubModelCount() - 1
            If mySubModels(I) IsNot Nothing Then mySubModels(I).ApplyEditedRebarsToCurrent()
        Next
        Return FunctionResponse.OK
    End Function

#End Region

#Region "XML"

    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart(XMLTag, inTabs)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        For I As Integer = 0 To SubModelCount() - 1
            If mySubModels(I) IsNot Nothing Then mySubModels(I).WriteToXML(inFile, inTabs + 1)
        Next
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Each "DetSubModel(type)" node is read into the sub model of that slot (made when missing).
    ''' </summary>
    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Dim T As String = inFile.TagText
            Select Case T
                Case "IDName" : IDName = inFile.ValString
                Case "Caption" : Caption = inFile.ValString
                Case inEndTag, "/" & XMLTag
                    Exit Do
                Case Else
                    If T.StartsWith("DetSubModel") Then
                        Dim MT As DetModelTypes
                        If System.Enum.TryParse(T.Substring(11), True, MT) Then
                            If MT > mySubModels.GetUpperBound(0) Then ReDim Preserve mySubModels(MT)
                            If mySubModels(MT) Is Nothing Then mySubModels(MT) = New cDetailedSubModel(MT.ToString, MT)
                            mySubModels(MT).ReadFromXML(inFile, inFile.TagTextEnd)
                        End If
                    End If
            End Select
        Loop
        IsGenerated = True
        Return True
    End Function

#End Region

End Class
