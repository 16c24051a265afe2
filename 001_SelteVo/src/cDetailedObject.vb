Option Compare Text

Imports System.Windows.Forms

''' <summary>
''' Base of every detailed member (slabs, mats, footings, beams, column stacks, walls, frames,
''' tendons) and of the sub models. It holds the member's identity and state, its base views, its
''' rebar schedule and 3D mesh, and the members each kind overrides to make rebars and views.
''' </summary>
Public Class cDetailedObject
    Inherits cBaseObject

    Private myMemberType As MemberTypes
    Private myMaterialType As DetMaterialTypes
    Private myIsMaster As Boolean = True
    Private myIsDetailed As Boolean
    Private myIsRebarGenerated As Boolean
    Private myToBeDetailed As Boolean = True
    Private mySelected As Boolean
    Private myParent As cDetailedObject
    Private mySequenceID As String = ""
    Private myStoryID As Integer
    Private myProjBounds As sBounds2D
    Private myPrevBounds As sBounds3D
    Private myPrevSimBounds As sBounds3DList

    Protected myBaseViews As New cDetBaseViews
    Protected myRebarSched As New cRebarSchedule
    Protected myMatProps As sMatPropRC
    Protected myHas3DView As Boolean
    Protected myMeshLocal As sGMMesh
    Protected myMeshGlobal As sGMMesh
    Protected my3DModelScale As Double = 1
    Protected myBOQRC As cRebarSchedule

    Public Sub New()
        myBOQRC = myRebarSched
        myMeshLocal.Initialize()
        myMeshGlobal.Initialize()
    End Sub

#Region "Properties"

    Public Property MemberType As MemberTypes
        Get
            Return myMemberType
        End Get
        Set(ByVal value As MemberTypes)
            myMemberType = value
        End Set
    End Property

    Public Property MaterialType As DetMaterialTypes
        Get
            Return myMaterialType
        End Get
        Set(ByVal value As DetMaterialTypes)
            myMaterialType = value
        End Set
    End Property

    Public Property IsMaster As Boolean
        Get
            Return myIsMaster
        End Get
        Set(ByVal value As Boolean)
            myIsMaster = value
        End Set
    End Property

    Public Property IsRebarGenerated As Boolean
        Get
            Return myIsRebarGenerated
        End Get
        Set(ByVal value As Boolean)
            myIsRebarGenerated = value
        End Set
    End Property

    Public Property ToBeDetailed As Boolean
        Get
            Return myToBeDetailed
        End Get
        Set(ByVal value As Boolean)
            myToBeDetailed = value
        End Set
    End Property

    ''' <summary>
    ''' The sub model (or parent slab) the object belongs to.
    ''' </summary>
    Public Property Parent As cDetailedObject
        Get
            Return myParent
        End Get
        Set(ByVal value As cDetailedObject)
            myParent = value
        End Set
    End Property

    ''' <summary>
    ''' The ID of the structural object in the host model (e.g. the continuous beam's IDName).
    ''' </summary>
    Public Property SequenceID As String
        Get
            Return mySequenceID
        End Get
        Set(ByVal value As String)
            mySequenceID = value
        End Set
    End Property

    Public Property StoryID As Integer
        Get
            Return myStoryID
        End Get
        Set(ByVal value As Integer)
            myStoryID = value
        End Set
    End Property

    Public Property BaseViews As cDetBaseViews
        Get
            Return myBaseViews
        End Get
        Set(ByVal value As cDetBaseViews)
            myBaseViews = value
        End Set
    End Property

    Public ReadOnly Property RebarSchedule As cRebarSchedule
        Get
            Return myRebarSched
        End Get
    End Property

    ''' <summary>
    ''' Bounds of the view the object is being edited in.
    ''' </summary>
    Public Property ProjectedBounds As sBounds2D
        Get
            Return myProjBounds
        End Get
        Set(ByVal value As sBounds2D)
            myProjBounds = value
        End Set
    End Property

    ''' <summary>
    ''' Bounds the object had in the previous detailing (read from "ObjectBounds").
    ''' </summary>
    Public Property PreviousBounds As sBounds3D
        Get
            Return myPrevBounds
        End Get
        Set(ByVal value As sBounds3D)
            myPrevBounds = value
        End Set
    End Property

    ''' <summary>
    ''' Bounds of the objects that were similar to this one in the previous detailing.
    ''' </summary>
    Public Function GetPreviousSimilarObjBoundsList() As sBounds3DList
        If myPrevSimBounds.Items Is Nothing Then ReDim myPrevSimBounds.Items(0)
        Return myPrevSimBounds
    End Function

#End Region

#Region "Overridables"

    Public Overridable Property IsDetailed As Boolean
        Get
            Return myIsDetailed
        End Get
        Set(ByVal value As Boolean)
            myIsDetailed = value
        End Set
    End Property

    Public Overridable Property Selected As Boolean
        Get
            Return mySelected
        End Get
        Set(ByVal value As Boolean)
            mySelected = value
        End Set
    End Property

    Public Overridable Function Bounds() As sBounds3D
        Return New sBounds3D(0, 0, 0, 0, 0, 0)
    End Function

    Public Overridable Function PlaneBounds() As sBounds2D
        Dim B As sBounds3D = Bounds()
        Dim R As New sBounds2D(0)
        R.MinX = B.MinX : R.MinY = B.MinY : R.MaxX = B.MaxX : R.MaxY = B.MaxY
        Return R
    End Function

    Public Overridable Function GetMatProps() As sMatPropRC
        Return myMatProps
    End Function

    Public Overridable Function GenerateRebars() As FunctionResponse
        Return FunctionResponse.OK
    End Function

    Public Overridable Function GenerateNewView(ByRef inView As cDetBaseView) As FunctionResponse
        Return FunctionResponse.NotOK
    End Function

    Public Overridable Function GenerateRebarCage() As FunctionResponse
        Return FunctionResponse.OK
    End Function

    Public Overridable Function GetRebarCage() As sRebarPlines3D
        Return myMeshGlobal.Rebars
    End Function

    Public Overridable Function GetConcreteSurfaces() As sGMAreas
        Return myMeshGlobal.Quads
    End Function

    Public Overridable Function RenderOnOGL(ByVal inViewer As cGraphicViewrOGL) As FunctionResponse
        Return FunctionResponse.NotOK
    End Function

    Public Overridable Function ApplyEditedRebarsToCurrent() As FunctionResponse
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' IDs (SequenceID) of the objects this master stands for; the base object has none.
    ''' </summary>
    Public Overridable Function GetSimilarDetObjIDs(ByVal inZeroBased As Boolean, Optional ByVal inIncludeSelf As Boolean = False) As String()
        If inIncludeSelf Then
            If inZeroBased Then Return New String() {SequenceID}
            Return New String() {"", SequenceID}
        End If
        Return New String(0) {}
    End Function

    Public Overridable Sub ResetBaseViewsForUpdating()
        For I As Integer = 0 To myBaseViews.Count - 1
            myBaseViews.Item(I).IsGenerated = False
        Next
    End Sub

    Public Overridable Function AddNewBaseView(ByVal inID As String, ByVal inCap As String, ByVal inType As MemberDetViewTypes, _
                                               ByVal inScaleX As Double, ByVal inScaleY As Double, ByVal inViewBound As sBounds3D, _
                                               ByVal inViewLine As sLine3D, ByVal inViewDir As sPoint3D, _
                                               Optional ByVal inSubType As String = "") As cDetBaseView
        Dim V As New cDetBaseView(inID, inCap, inType, inScaleX, inScaleY, inViewBound, Me, inViewLine, inViewDir, inSubType)
        myBaseViews.Add(V)
        Return V
    End Function

    Public Overridable Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Return False
    End Function

    Public Overridable Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        Return False
    End Function

    Public Overridable Sub OnMouseHover(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
    End Sub

    ''' <summary>
    ''' Puts the object's caption on the node, and its live base views under it.
    ''' </summary>
    Public Overridable Function UpdateTreeNode(ByVal inNode As TreeNode, Optional ByVal inAddBaseViews As Boolean = True) As FunctionResponse
        inNode.Text = Caption
        inNode.Tag = Me
        If inAddBaseViews Then
            For I As Integer = 0 To myBaseViews.Count - 1
                If myBaseViews.Item(I).Alive Then
                    Dim K As TreeNode = inNode.Nodes.Add(myBaseViews.Item(I).Caption)
                    K.Name = inNode.Name & "_BV" & I
                    myBaseViews.Item(I).UpdateTreeNode(K)
                End If
            Next
        End If
        Return FunctionResponse.OK
    End Function

    Protected Overridable Sub WriteLocalObjectsToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
    End Sub

    ''' <summary>
    ''' Reads the object's own data up to inEndTag; the base object has none.
    ''' </summary>
    Protected Overridable Sub ReadLocalObjectsFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Do Until inFile.EOF
            inFile.ReadNextLine()
            If inFile.TagText = inEndTag Then Exit Sub
        Loop
    End Sub

    ''' <summary>
    ''' Writes the common fields, the bounds (read back as PreviousBounds), the bounds of the
    ''' similar objects, the base views and the object's own data under "LocalObjects".
    ''' </summary>
    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart(XMLTag, inTabs)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        inFile.WriteValueLine("MemberType", myMemberType.ToString, inTabs + 1)
        inFile.WriteValueLine("MaterialType", myMaterialType.ToString, inTabs + 1)
        inFile.WriteValueLine("IsMaster", myIsMaster.ToString, inTabs + 1)
        inFile.WriteValueLine("IsDetailed", IsDetailed.ToString, inTabs + 1)
        inFile.WriteValueLine("ToBeDetailed", myToBeDetailed.ToString, inTabs + 1)
        inFile.WriteValueLine("SequenceID", mySequenceID, inTabs + 1)
        inFile.WriteValueLine("StoryID", myStoryID.ToString, inTabs + 1)
        Bounds().WriteToXML(inFile, inTabs + 1, "ObjectBounds")
        Dim Sim() As String = GetSimilarDetObjIDs(True)
        If Parent IsNot Nothing AndAlso TypeOf Parent Is cDetailedSubModel AndAlso Sim IsNot Nothing Then
            Dim Objs As cDetailedObjects = CType(Parent, cDetailedSubModel).GetObjectsForSeqIDList(Sim)
            For I As Integer = 0 To Objs.Count - 1
                If Objs.Item(I) IsNot Me Then Objs.Item(I).Bounds().WriteToXML(inFile, inTabs + 1, "SimilarObjBounds")
            Next
        End If
        myBaseViews.WriteToXML(inFile, inTabs + 1)
        inFile.WriteNodeStart("LocalObjects", inTabs + 1)
        WriteLocalObjectsToXML(inFile, inTabs + 2)
        inFile.WriteNodeEnd("LocalObjects", inTabs + 1)
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName" : IDName = inFile.ValString
                Case "Caption" : Caption = inFile.ValString
                Case "MemberType"
                    Try
                        myMemberType = CType(System.Enum.Parse(GetType(MemberTypes), inFile.ValString), MemberTypes)
                    Catch ex As Exception
                    End Try
                Case "MaterialType"
                    Try
                        myMaterialType = CType(System.Enum.Parse(GetType(DetMaterialTypes), inFile.ValString), DetMaterialTypes)
                    Catch ex As Exception
                    End Try
                Case "IsMaster" : myIsMaster = inFile.ValBool
                Case "IsDetailed" : myIsDetailed = inFile.ValBool
                Case "ToBeDetailed" : myToBeDetailed = inFile.ValBool
                Case "SequenceID" : mySequenceID = inFile.ValString
                Case "StoryID" : myStoryID = inFile.ValInteger
                Case "ObjectBounds" : myPrevBounds = New sBounds3D(inFile.AttributesDouble(","))
                Case "SimilarObjBounds"
                    Dim L As sBounds3DList = GetPreviousSimilarObjBoundsList()
                    L.Add(New sBounds3D(inFile.AttributesDouble(",")))
                    myPrevSimBounds = L
                Case "DetBaseViews"
                    myBaseViews.ReadFromXML(inFile, inFile.TagTextEnd)
                    myBaseViews.SetDetObject(Me)
                Case "LocalObjects"
                    ReadLocalObjectsFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag, "/" & XMLTag
                    Exit Do
            End Select
        Loop
        Return True
    End Function

#End Region

#Region "Views"

    ''' <summary>
    ''' A drawing copy of base view inID: the view is generated first when it is not yet, and the
    ''' copy is recorded in the view's copy list.
    ''' </summary>
    Public Function GetNewViewCopy(ByVal inID As String, ByVal inCap As String) As cGrView2D
        Dim BV As cDetBaseView = myBaseViews.GetBaseView(inID)
        If BV Is Nothing Then Return Nothing
        If Not BV.IsGenerated Then
            If Not MakeView(BV) Then Return Nothing
        End If
        Dim GV As cGrView2D = BV.GetViewCopy(inCap)
        BV.AddToViewCopyList(GV)
        Return GV
    End Function

    ''' <summary>
    ''' Regenerates the base view a drawing copy was made from and puts the new 2D view in it.
    ''' </summary>
    Public Function GetUpdatedViewCopy(ByVal inView As cGrView2D) As FunctionResponse
        Dim BV As cDetBaseView = myBaseViews.GetBaseView(inView.BaseViewID)
        If BV Is Nothing Then Return FunctionResponse.NotOK
        If Not MakeView(BV) Then Return FunctionResponse.NotOK
        ' The new view takes the scale and place the old one has on its drawing.
        Dim V As cGrView2D = BV.GetViewCopy(inView.Caption)
        If inView.ScaleFactor > 0 Then V.Scale(V.ScaleFactor / inView.ScaleFactor)
        V.ComputeBounds()
        V.Move(inView.Outline.X1 - V.Outline.X1, inView.Outline.Y1 - V.Outline.Y1)
        inView.View2D = V.View2D
        inView.IsCurrent = True
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Generates and finalizes the 2D view of inView. Many view makers return no status or
    ''' NotOK after filling the view, so a view counts as made unless the maker failed and left
    ''' the empty view it was given.
    ''' </summary>
    Private Function MakeView(ByVal inView As cDetBaseView) As Boolean
        Dim V As New sView2D(inView.Caption)
        V.Tag = "NotGenerated"
        inView.View2D = V
        Dim Rs As FunctionResponse = GenerateNewView(inView)
        If Rs > FunctionResponse.OK AndAlso inView.View2D.Tag = "NotGenerated" Then Return False
        V = inView.View2D
        If V.Tag = "NotGenerated" Then V.Tag = ""
        inView.View2D = V
        inView.FinalizeView2D()
        inView.IsGenerated = True
        Return True
    End Function

#End Region

#Region "Rebars and 3D"

    Public Sub InitializeRebarSchedule()
        myRebarSched = New cRebarSchedule(Caption)
        myBOQRC = myRebarSched
    End Sub

    ''' <summary>
    ''' Puts the local mesh (built at the 3D model scale) into the global mesh that is drawn.
    ''' </summary>
    Protected Sub Transform()
        myMeshGlobal = myMeshLocal.Duplicate
    End Sub

#End Region

End Class
