' Holds one view of a detailed object, made of its view type, scale factors, 3D view line,
' direction and bounds, and a snapshot of the object's ID, type, caption and bounds taken when the
' view is built. A 2D view is attached through View2D or AddToView2D, and FinalizeView2D then
' reduces it by the scale factors and shifts it to the origin. GetViewCopy turns the finished 2D
' view and the live graphic entities into cGrView2D copies, which the copy list tracks by ID.
' WriteToXML and ReadFromXML persist the state, and the 2D view is written only while IsGenerated
' is set. Option Compare Text makes the string tests in this file case-insensitive, including the
' tag matching in ReadFromXML.
Option Compare Text
Public Class cDetBaseView
    Inherits cBaseObject

    ''' <summary>
    ''' The live object reference. The ID, caption, type and bounds fields below are copies taken
    ''' from it, so they still hold values after ReadFromXML, which never restores this reference.
    ''' </summary>
    Private myDetObj As cDetailedObject
    Private myDetObjID As String
    Private myDetObjCap As String
    Private myDetObjType As MemberTypes
    Private myDetModelType As DetModelTypes
    Private myViewType As MemberDetViewTypes
    Private myViewSubType As String
    Private myScaleX As Double
    Private myScaleY As Double
    Private myViewLine As sLine3D
    Private myViewDir As sPoint3D
    Private myViewBounds As sBounds3D
    Private myDetObjBounds As sBounds3D
    Private myIsGenerated As Boolean
    Private myIsCurrent As Boolean
    Private myIsModified As Boolean
    Private myIDTag As String
    Private myView2D As sView2D
    Private myGrEnts As cGraphicEntities
    ''' <summary>
    ''' No constructor creates this list. ClearViewCopyList or the ViewCopyList setter must run
    ''' before either AddToViewCopyList overload can add to it.
    ''' </summary>
    Private myCopies As sSelectableList
    Private myDescTarget As Control
    Private myImageTarget As Control
    ''' <summary>
    ''' Held for the overridable UpdateEditorGrid and UpdateFromEditorGrid. Here those methods only
    ''' return a new FunctionResponse, and derived classes can replace them.
    ''' </summary>
    Private WithEvents myPropGrid As CalvoNex.ZENLELIXGridEditor

    ''' <summary>
    ''' Used before ReadFromXML. It creates only the graphic entity list, so a GREntities node can
    ''' be read into it, and it leaves the detailed object unset.
    ''' </summary>
    Public Sub New()
        XMLTag = "DetBaseView"
        myGrEnts = New cGraphicEntities
    End Sub
    ''' <summary>
    ''' Reads ID, type, caption and bounds straight from inDetObj, so inDetObj must not be Nothing.
    ''' Clone builds its copy through this constructor.
    ''' </summary>
    Public Sub New(ByVal inID As String, ByVal inCap As String,
            ByVal inType As MemberDetViewTypes, ByVal inScaleX As Double, ByVal inScaleY As Double,
                   ByVal inViewBound As sBounds3D, ByVal inDetObj As cDetailedObject, ByVal inViewLine As sLine3D,
                   ByVal inViewDir As sPoint3D, Optional ByVal inSubType As String = "")
        myDetObj = inDetObj
        myDetObjID = inDetObj.IDName
        myDetObjType = inDetObj.MemberType
        myDetObjCap = inDetObj.Caption
        myDetObjBounds = inDetObj.Bounds
        IDName = inID
        Caption = inCap
        myViewType = inType
        myViewSubType = inSubType
        myScaleX = inScaleX
        myScaleY = inScaleY
        myViewBounds = inViewBound
        myViewLine = inViewLine
        myViewDir = inViewDir
        myGrEnts = New cGraphicEntities
        XMLTag = "DetBaseView"
    End Sub
    ''' <summary>
    ''' Leaves ViewLine and ViewDir at their defaults and sets an all-zero view box, so ViewDepth
    ''' reads 0 until the bounds are assigned.
    ''' </summary>
    Public Sub New(ByVal inID As String, ByVal inCap As String,
                   ByVal inType As MemberDetViewTypes, ByVal inScaleX As Double, ByVal inScaleY As Double,
                   ByVal inDetObj As cDetailedObject)
        myDetObj = inDetObj
        myDetObjID = inDetObj.IDName
        myDetObjType = inDetObj.MemberType
        myDetObjCap = inDetObj.Caption
        myDetObjBounds = inDetObj.Bounds
        IDName = inID
        Caption = inCap
        myViewType = inType
        myViewSubType = ""
        myScaleX = inScaleX
        myScaleY = inScaleY
        myViewBounds = New sBounds3D(0, 0, 0, 0, 0, 0)
        myGrEnts = New cGraphicEntities
        XMLTag = "DetBaseView"
    End Sub
    ''' <summary>
    ''' Merges inView into the current 2D view, so myView2D must already be assigned through View2D
    ''' or ReadFromXML.
    ''' </summary>
    Public Sub AddToView2D(inView As sView2D)
        myView2D.Add(inView)
    End Sub
    Public Property GrEntities As cGraphicEntities
        Get
            Return myGrEnts
        End Get
        Set(value As cGraphicEntities)
            myGrEnts = value
        End Set
    End Property
    Public Property ViewLine As sLine3D
        Get
            Return myViewLine
        End Get
        Set(value As sLine3D)
            myViewLine = value
        End Set
    End Property
    Public Property IsGenerated As Boolean
        Get
            Return myIsGenerated
        End Get
        Set(value As Boolean)
            myIsGenerated = value
        End Set
    End Property
    Public Property IsCurrent As Boolean
        Get
            Return myIsCurrent
        End Get
        Set(value As Boolean)
            myIsCurrent = value
        End Set
    End Property
    Public Property IsModified As Boolean
        Get
            Return myIsModified
        End Get
        Set(value As Boolean)
            myIsModified = value
        End Set
    End Property
    Public Property ViewType As MemberDetViewTypes
        Get
            Return myViewType
        End Get
        Set(value As MemberDetViewTypes)
            myViewType = value
        End Set
    End Property
    ''' <summary>
    ''' Maps to MaxZ of the view bounds, so setting it changes only the far Z limit and leaves the
    ''' other five bound values as they were.
    ''' </summary>
    Public Property ViewDepth As Double
        Get
            Return myViewBounds.MaxZ
        End Get
        Set(value As Double)
            myViewBounds.MaxZ = value
        End Set
    End Property
    Public ReadOnly Property DetObjType As MemberTypes
        Get
            Return myDetObjType
        End Get
    End Property
    Public ReadOnly Property DetObjCaption As String
        Get
            Return myDetObjCap
        End Get
    End Property
    Public Property DetModelType As DetModelTypes
        Get
            Return myDetModelType
        End Get
        Set(value As DetModelTypes)
            myDetModelType = value
        End Set
    End Property
    Public Property IDTag As String
        Get
            Return myIDTag
        End Get
        Set(value As String)
            myIDTag = value
        End Set
    End Property
    ''' <summary>
    ''' The setter refreshes only the cached ID and type. DetObjCaption and DetObjBounds keep the
    ''' values from construction or XML, and a Nothing value throws on the IDName read.
    ''' </summary>
    Public Property DetailedObject As cDetailedObject
        Get
            Return myDetObj
        End Get
        Set(value As cDetailedObject)
            'set the detailed object, ID and type
            myDetObj = value
            myDetObjID = myDetObj.IDName
            myDetObjType = myDetObj.MemberType
        End Set
    End Property
    ''' <summary>
    ''' Replaces every occurrence of inOldCap in both this caption and the 2D view's main caption
    ''' text, for example "Beam B1 Section" with B1 to B2 becomes "Beam B2 Section". String.Replace
    ''' matches by exact case whatever Option Compare says. Exceptions are swallowed, so if the 2D
    ''' view part fails, the change to Caption still stands and the response is the default.
    ''' </summary>
    Public Function ChnageCaption(ByVal inOldCap As String, ByVal inNewCap As String) As FunctionResponse
        Dim mResp As New FunctionResponse
        Try
            Dim mStr As String = Caption
            mStr = mStr.Replace(inOldCap, inNewCap)
            Caption = mStr
            myView2D.Caption.MainText = myView2D.Caption.MainText.Replace(inOldCap, inNewCap)
        Catch ex As Exception
        End Try
        Return mResp
    End Function
    Public Property View2D As sView2D
        Get
            Return myView2D
        End Get
        Set(value As sView2D)
            myView2D = value
        End Set
    End Property
    Public Property ViewBounds As sBounds3D
        Get
            Return myViewBounds
        End Get
        Set(value As sBounds3D)
            myViewBounds = value
        End Set
    End Property
    Public Property ScaleX As Double
        Get
            Return myScaleX
        End Get
        Set(value As Double)
            myScaleX = value
        End Set
    End Property
    Public Property ScaleY As Double
        Get
            Return myScaleY
        End Get
        Set(value As Double)
            myScaleY = value
        End Set
    End Property
    Public Property SubType As String
        Get
            Return myViewSubType
        End Get
        Set(value As String)
            myViewSubType = value
        End Set
    End Property
    Public Property ViewCopyList As sSelectableList
        Get
            Return myCopies
        End Get
        Set(value As sSelectableList)
            myCopies = value
        End Set
    End Property
    ''' <summary>
    ''' The entry is keyed by the copy's IDName and takes its IsCurrent flag and BaseViewID from the
    ''' copy.
    ''' </summary>
    Public Sub AddToViewCopyList(inView As cGrView2D)
        'this adds a reference in the detail to this list
        'this assumes IsCurrent is true, that is this list membership determines whether it is current or not
        myCopies.Add(inView.IDName, inView.IsCurrent, inView.BaseViewID)

    End Sub
    ''' <summary>
    ''' This overload always records the entry as current.
    ''' </summary>
    Public Sub AddToViewCopyList(inViewID As String, inDrgRef As String)
        'this adds a reference in the detail to this list
        'this assumes IsCurrent is true, that is this list membership determines whether it is current or not
        myCopies.Add(inViewID, True, inDrgRef)
    End Sub
    ''' <summary>
    ''' Pushes the view-option drawing and text settings into the attached 2D view. The response is
    ''' always a new default one.
    ''' </summary>
    Public Function AssignViewPropsFromViewOpts() As FunctionResponse
        myView2D.AssignDrawPropertiesFromViewOpts()
        myView2D.AssignTextPropertiesFromViewOpts()
        Dim mResp As New FunctionResponse
        Return mResp
    End Function

    Public Sub ClearViewCopyList()
        myCopies = New sSelectableList(0)
    End Sub
    Public ReadOnly Property DetObjBounds As sBounds3D
        Get
            Return myDetObjBounds
        End Get
    End Property
    ''' <summary>
    ''' Builds the copy from myView2D.Duplicate, so the copy's entities are added to the duplicate
    ''' rather than to this view's own 2D view. It reads myDetObj.MaterialType, so after a bare
    ''' constructor and ReadFromXML, DetailedObject must be set first.
    ''' </summary>
    Public Function GetViewCopy(inCap As String) As cGrView2D
        Dim mView As New cGrView2D
        mView.View2D = myView2D.Duplicate
        mView.BaseViewID = IDName
        mView.Caption = inCap
        With mView
            .View2D.AssignDrawPropertiesFromViewOpts()
            .View2D.AssignTextPropertiesFromViewOpts()
            .MemberType = myDetObjType
            .ViewType = myViewType
            .MemberMaterial = myDetObj.MaterialType
            .IsCurrent = True
            'need to do the same for the main or ghost entities list
            If Me.myGrEnts.Count > 0 Then
                ' Only entities marked Alive are cloned into the copy, the same filter WriteToXML
                ' uses.
                For mG As Integer = 0 To myGrEnts.Count - 1
                    If myGrEnts.Item(mG).Alive Then mView.DrawnEntities.Add(myGrEnts.Item(mG).Clone)
                Next
            End If
        End With
        Return mView
    End Function
    ''' <summary>
    ''' Order matters here. The entity list is refreshed, the view is duplicated and refreshed
    ''' again, and then it is reduced by the reciprocal of the stored scales. For example, with
    ''' ScaleX 48, a run 96 units long becomes 2 units.
    ''' </summary>
    Public Function FinalizeView2D() As FunctionResponse
        myView2D.UpdateEntitiesList()
        Dim mResp As New FunctionResponse
        Dim mBnd2 As sBounds2D
        With myViewBounds
            mBnd2.MinX = .MinX
            mBnd2.MinY = .MinY
            mBnd2.MaxX = .MaxX
            mBnd2.MaxY = .MaxY
        End With

        Select Case ViewType
            Case MemberDetViewTypes.icGeneralLongView, MemberDetViewTypes.icGeneralLongViewComputed
                myView2D = myView2D.Duplicate
            Case Else
                myView2D = myView2D.Duplicate
        End Select
        myView2D.UpdateEntitiesList()
        myView2D.Scale(1 / myScaleX, 1 / myScaleY)
        ' Bounds must be recomputed after scaling and before Move, because Move reads Bounds.MinX
        ' and MinY. If scaled bounds start at (3, 1.5), the move is (-3, -1.5), which puts the
        ' lower-left corner at 0,0.
        myView2D.ComputeBounds()
        myView2D.Move(-myView2D.Bounds.MinX, -myView2D.Bounds.MinY)
        ' Stores the factors on the 2D view, so its drawn size can be related back to model units.
        myView2D.ScaleX = myScaleX
        myView2D.ScaleY = myScaleY
        Return mResp

    End Function
    ''' <summary>
    ''' Same steps as the parameterless overload but with the given factors. myScaleX and myScaleY
    ''' are left unchanged, so this object's scales and View2D's scales can differ afterwards.
    ''' </summary>
    Public Function FinalizeView2D(ByVal inScaleX As Double, ByVal inScaleY As Double) As FunctionResponse
        myView2D.UpdateEntitiesList()
        Dim mResp As New FunctionResponse
        Dim mBnd2 As sBounds2D
        With myViewBounds
            mBnd2.MinX = .MinX
            mBnd2.MinY = .MinY
            mBnd2.MaxX = .MaxX
            mBnd2.MaxY = .MaxY
        End With

        Select Case ViewType
            Case MemberDetViewTypes.icGeneralLongView, MemberDetViewTypes.icGeneralLongViewComputed
                myView2D = myView2D.Duplicate
            Case Else
                myView2D = myView2D.Duplicate
        End Select
        myView2D.UpdateEntitiesList()
        myView2D.Scale(1 / inScaleX, 1 / inScaleY)
        myView2D.ComputeBounds()
        myView2D.Move(-myView2D.Bounds.MinX, -myView2D.Bounds.MinY)
        myView2D.ScaleX = inScaleX
        myView2D.ScaleY = inScaleY

        Return mResp

    End Function

    ''' <summary>
    ''' Built through the full constructor, so the object snapshot is re-read from myDetObj, which
    ''' must be set. Only IDTag is copied besides the constructor arguments, so subtype, flags,
    ''' model type, 2D view, graphic entities and the copy list start empty or default.
    ''' </summary>
    Public Overrides Function Clone() As cBaseObject
        Dim mClone As New cDetBaseView(IDName, Caption, ViewType, ScaleX, ScaleY, ViewBounds, myDetObj,
                                       ViewLine, myViewDir) With {.IDTag = IDTag}



        Return mClone
    End Function
    Public Overridable Property PropertyGrid As CalvoNex.ZENLELIXGridEditor
        Get
            Return myPropGrid
        End Get
        Set(ByVal value As CalvoNex.ZENLELIXGridEditor)
            myPropGrid = value
        End Set
    End Property
    Public Overridable Property DescriptionLabel As Control
        Get
            Return myDescTarget
        End Get
        Set(value As Control)
            myDescTarget = value
        End Set
    End Property

    Public Overridable Function UpdateEditorGrid() As FunctionResponse
        Return New FunctionResponse

    End Function
    Public Overridable Function UpdateFromEditorGrid() As FunctionResponse
        Dim mResp As New FunctionResponse
        Return mResp

    End Function
    ''' <summary>
    ''' Optional values are written only when non-empty or True, and ReadFromXML keeps defaults when
    ''' they are absent. Always returns True.
    ''' </summary>
    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) As Boolean
        inFile.WriteNodeStart(XMLTag, inTabs)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        inFile.WriteValueLine("DetObjID", myDetObjID, inTabs + 1)
        inFile.WriteValueLine("DetObjType", myDetObjType.ToString, inTabs + 1)
        ' DetObjCap is taken from the live object, not the cached caption, so myDetObj must be set
        ' before saving.
        inFile.WriteValueLine("DetObjCap", myDetObj.Caption, inTabs + 1)
        inFile.WriteValueLine("DetModelType", myDetModelType.ToString, inTabs + 1)
        inFile.WriteValueLine("ViewType", myViewType.ToString, inTabs + 1)
        inFile.WriteValueLine("ScaleX", cApp.DblToStr(myScaleX), inTabs + 1)
        inFile.WriteValueLine("ScaleY", cApp.DblToStr(myScaleY), inTabs + 1)
        ' Under VB string comparison Nothing equals "", so an unset IDTag is skipped as well.
        If IDTag <> "" Then inFile.WriteValueLine("IDTag", IDTag, inTabs + 1)
        If myViewSubType <> "" Then inFile.WriteValueLine("ViewSubType", myViewSubType, inTabs + 1)
        If myIsGenerated Then inFile.WriteValueLine("IsGenerated", myIsGenerated.ToString, inTabs + 1)
        If myIsCurrent Then inFile.WriteValueLine("IsCurrent", myIsCurrent.ToString, inTabs + 1)
        If myIsModified Then inFile.WriteValueLine("IsModified", myIsModified, inTabs + 1)
        If Tag IsNot Nothing Then inFile.WriteValueLine("Tag", CStr(Tag), inTabs + 1)
        myViewLine.WriteToXML(inFile, inTabs + 1, "ViewLine")
        myViewDir.WriteToXML(inFile, inTabs + 1, "ViewDir")
        myViewBounds.WriteToXML(inFile, inTabs + 1, "ViewBounds")
        myDetObjBounds.WriteToXML(inFile, inTabs + 1, "DetObjBounds")
        ' The 2D view is saved only when generated. Reading it back sets IsGenerated again, so the
        ' flag and the node stay in step across a save and load.
        If myIsGenerated Then myView2D.WriteToXML(inFile, inTabs + 1)
        If myGrEnts.Count > 0 Then
            inFile.WriteNodeStart("GREntities", inTabs + 1)
            For mF As Integer = 0 To myGrEnts.Count - 1
                If myGrEnts.Item(mF).Alive Then
                    myGrEnts.Item(mF).WriteToXML(inFile, inTabs + 2)
                End If
            Next
            inFile.WriteNodeEnd("GREntities", inTabs + 1)
        End If
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True

    End Function
    ''' <summary>
    ''' Reads line by line until end of file or a closing tag matching either inEndTag or "/" plus
    ''' XMLTag. Unknown tags are ignored, and tag names match regardless of case.
    ''' </summary>
    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName"
                    IDName = inFile.ValString
                Case "Caption"
                    Caption = inFile.ValString
                Case "IDTag"
                    IDTag = inFile.ValString
                Case "DetObjID"
                    myDetObjID = inFile.ValString
                Case "DetObjCap"
                    myDetObjCap = inFile.ValString
                Case "DetObjType"
                    Try
                        ' Enum.Parse here is case-sensitive and throws on an unknown name, so an
                        ' unrecognized member type falls back to User.
                        myDetObjType = System.Enum.Parse(GetType(MemberTypes), inFile.ValString)
                    Catch ex As Exception
                        myDetObjType = MemberTypes.User
                    End Try
                Case "DetModelType"
                    Try
                        myDetModelType = System.Enum.Parse(GetType(DetModelTypes), inFile.ValString)
                    Catch ex As Exception
                        myDetModelType = DetModelTypes.Main
                    End Try
                Case "ViewType"
                    Try
                        myViewType = System.Enum.Parse(GetType(MemberDetViewTypes), inFile.ValString)
                    Catch ex As Exception
                        myViewType = MemberDetViewTypes.General
                    End Try
                Case "ViewSubType"
                    myViewSubType = inFile.ValString
                Case "ScaleX"
                    myScaleX = inFile.ValDouble
                Case "ScaleY"
                    myScaleY = inFile.ValDouble
                Case "IsGenerated"
                    myIsGenerated = inFile.ValBool
                Case "IsCurrent"
                    myIsCurrent = inFile.ValBool
                Case "IsModified"
                    myIsModified = inFile.ValBool
                Case "Tag"
                    Tag = inFile.ValString
                Case "ViewLine"
                    ' The line, direction and both bound boxes are rebuilt from comma-separated
                    ' numeric attributes on the tag line.
                    myViewLine = New sLine3D(inFile.AttributesDouble(","))
                Case "ViewDir"
                    myViewDir = New sPoint3D(inFile.AttributesDouble(","))
                Case "ViewBounds"
                    myViewBounds = New sBounds3D(inFile.AttributesDouble(","))
                Case "DetObjBounds"
                    myDetObjBounds = New sBounds3D(inFile.AttributesDouble(","))
                Case "View2D"
                    ' The nested reader consumes lines up to the 2D view's own end tag, so the
                    ' outer loop resumes after it. IsGenerated is set even if the IsGenerated line
                    ' was absent.
                    myView2D = New sView2D("")
                    myView2D.ReadFromXML(inFile, inFile.TagTextEnd)
                    myIsGenerated = True
                Case "GREntities"
                    ' Reads into the existing list, which every constructor creates, so entities
                    ' are appended to whatever is already there.
                    myGrEnts.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag, "/" & XMLTag
                    Exit Do
            End Select
        Loop
    End Function
    ''' <summary>
    ''' Stores this view in the node's Tag, so the tree node can be mapped back to this view. Always
    ''' returns OK.
    ''' </summary>
    Public Overridable Function UpdateTreeNode(ByVal inNode As TreeNode) As FunctionResponse
        inNode.Text = Caption
        inNode.Tag = Me
        Return FunctionResponse.OK
    End Function
End Class
