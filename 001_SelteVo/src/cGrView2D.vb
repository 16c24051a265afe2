Option Compare Text
Imports System.Drawing

''' <summary>
''' A 2D view placed on a drawing or page: the view's entities (View2D, in drawing units) plus the
''' entities drawn on it by the user (DrawnEntities).
''' </summary>
Public Class cGrView2D
    Inherits cGraphicEntity

    ''' <summary>
    ''' The view being shown; the View2D setter and ReadFromXML replace it, and Clone gives each
    ''' copy its own duplicate.
    ''' </summary>
    Private myView2D As sView2D
    ''' <summary>
    ''' A duplicate of myView2D with ghost properties, built on the first ghost draw; it holds
    ''' meaning only while myHasGhost is True.
    ''' </summary>
    Private myGhostView As sView2D
    ''' <summary>
    ''' Cleared by View2D, Ghost, Scale, UpdateViewEntities and Clone so the next ghost draw
    ''' rebuilds the duplicate; Move instead shifts the existing ghost along with the view.
    ''' </summary>
    Private myHasGhost As Boolean
    ''' <summary>
    ''' Entities added on top of the view: drawn after it, moved and scaled with it, counted in its
    ''' bounds and written after it.
    ''' </summary>
    Private myDrawnEnts As New cGraphicEntities
    Private myIsCurrent As Boolean
    Private myViewType As MemberDetViewTypes
    Private myMemberType As MemberTypes
    Private myMaterial As Integer
    Private myBaseViewID As String = ""
    Private myDrawViewFirst As Boolean = True

    Public Sub New()
        MyBase.New()
        myView2D = New sView2D("")
        XMLTag = "GrView2D"
    End Sub

    Public Property View2D As sView2D
        Get
            Return myView2D
        End Get
        Set(value As sView2D)
            myView2D = value
            ' A new view gets its entity list refreshed when it has one, and any ghost built from
            ' the old view is dropped.
            If myView2D.Entities IsNot Nothing Then myView2D.UpdateEntitiesList()
            myHasGhost = False
        End Set
    End Property
    Public Property DrawnEntities As cGraphicEntities
        Get
            Return myDrawnEnts
        End Get
        Set(value As cGraphicEntities)
            myDrawnEnts = value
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
    Public Property ViewType As MemberDetViewTypes
        Get
            Return myViewType
        End Get
        Set(value As MemberDetViewTypes)
            myViewType = value
        End Set
    End Property
    Public Property MemberType As MemberTypes
        Get
            Return myMemberType
        End Get
        Set(value As MemberTypes)
            myMemberType = value
        End Set
    End Property
    Public Property MemberMaterial As Integer
        Get
            Return myMaterial
        End Get
        Set(value As Integer)
            myMaterial = value
        End Set
    End Property
    Public Property BaseViewID As String
        Get
            Return myBaseViewID
        End Get
        Set(value As String)
            myBaseViewID = value
        End Set
    End Property
    Public Property DrawViewFirst As Boolean
        Get
            Return myDrawViewFirst
        End Get
        Set(value As Boolean)
            myDrawViewFirst = value
        End Set
    End Property
    ''' <summary>
    ''' The view's drawing scale (View2D.ScaleX).
    ''' </summary>
    Public Overrides Property ScaleFactor As Double
        Get
            ' Only ScaleX is exposed; the setter leaves ScaleY as it was.
            Return myView2D.ScaleX
        End Get
        Set(value As Double)
            myView2D.ScaleX = value
        End Set
    End Property
    Public Overrides Property Ghost As Boolean
        Get
            Return myGhost
        End Get
        Set(value As Boolean)
            ' Turning ghosting on or off drops the cached ghost, so it is rebuilt from the current
            ' view on the next ghost draw.
            myGhost = value
            myHasGhost = False
        End Set
    End Property
    Public ReadOnly Property Outline As sRectangle2D
        Get
            Return myView2D.Outline
        End Get
    End Property
    ''' <summary>
    ''' Bounds of the view's entities and of the live drawn entities, in drawing units.
    ''' </summary>
    Public ReadOnly Property ProjectedBounds As sBounds2D
        Get
            Dim B As sBounds2D = myView2D.Bounds
            ' Bounds are recomputed here only when invalid or zero by zero; valid but out-of-date
            ' bounds are used as they are, which is why ScaleToFitRectangle calls ComputeBounds
            ' first.
            If Not B.IsValid Or (B.Width = 0 And B.Height = 0) Then
                ComputeBounds()
                B = myView2D.Bounds
            End If
            For I As Integer = 0 To myDrawnEnts.Count - 1
                ' Dead drawn entities and entities without valid bounds add nothing.
                If myDrawnEnts(I).Alive Then
                    Dim E As sBounds2D = myDrawnEnts(I).GetBounds
                    If E.IsValid Then B.Update(E)
                End If
            Next
            ' A view with nothing in it (the drawings' "Temp" placeholder) takes no room.
            If Not B.IsValid Then Return New sBounds2D(0, 0, 0, 0)
            Return B
        End Get
    End Property
    Public Overrides Function GetBounds() As sBounds2D
        Return ProjectedBounds
    End Function
    Public Sub ComputeBounds()
        If myView2D.Entities Is Nothing Then Exit Sub
        myView2D.UpdateEntitiesList()
        myView2D.ComputeBounds()
    End Sub
    Public Function AssignViewPropsFromViewOpts() As FunctionResponse
        myView2D.AssignDrawPropertiesFromViewOpts()
        myView2D.AssignTextPropertiesFromViewOpts()
        Return FunctionResponse.OK
    End Function

    Public Overrides Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        myView2D.Move(inDx, inDy)
        ' The ghost is moved with the view instead of being rebuilt, so it stays under the view.
        If myHasGhost Then myGhostView.Move(inDx, inDy)
        For I As Integer = 0 To myDrawnEnts.Count - 1
            myDrawnEnts(I).Move(inDx, inDy)
        Next
    End Sub
    ''' <summary>
    ''' Scales about the origin; the drawing scale grows by the inverse, so a view halved in size
    ''' at 1:50 becomes 1:100.
    ''' </summary>
    Public Sub Scale(ByVal inS As Double)
        ' Zero or negative factors are ignored, which also keeps the scale divisions below from
        ' dividing by zero.
        If inS <= 0 Then Exit Sub
        myView2D.Scale(inS, inS)
        If myView2D.ScaleX <> 0 Then myView2D.ScaleX /= inS
        If myView2D.ScaleY <> 0 Then myView2D.ScaleY /= inS
        For I As Integer = 0 To myDrawnEnts.Count - 1
            ' Only the drawn entities' geometry is scaled; their own ScaleFactor is left as it
            ' was, and entries with no Entity are skipped.
            If myDrawnEnts(I).Entity IsNot Nothing Then myDrawnEnts(I).Entity.Scale(inS, inS)
        Next
        myHasGhost = False
        ' Scaling changes every entity's size, so the bounds are measured again here rather than
        ' left for ProjectedBounds.
        ComputeBounds()
    End Sub
    ''' <summary>
    ''' Shrinks or grows the view about the origin so it fits the size of inRect; the view is not
    ''' moved (views are laid out from an origin corner).
    ''' </summary>
    Public Sub FitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean)
        Dim B As sBounds2D = ProjectedBounds
        If Not B.IsValid Or B.Width <= 0 Or B.Height <= 0 Then Exit Sub
        ' Example: bounds 200 by 100 and a 100 by 100 rectangle give S = Min(0.5, 1.0) = 0.5, a
        ' 100 by 50 view; as scaling is about the origin, a view away from it also moves toward
        ' it.
        Dim S As Double = Math.Min(inRect.Width / B.Width, inRect.Height / B.Height)
        Scale(S)
    End Sub
    ''' <summary>
    ''' Scales and moves the view so its bounds fill inRect, centred; with inKeepAspect False the
    ''' smaller factor is still used, so the view keeps its shape.
    ''' </summary>
    Public Sub ScaleToFitRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean)
        ComputeBounds()
        Dim B As sBounds2D = ProjectedBounds
        If Not B.IsValid Or B.Width <= 0 Or B.Height <= 0 Then Exit Sub
        ' Moving the lower-left corner to the origin first keeps Scale, which works about the
        ' origin, from shifting the view.
        Move(-B.MinX, -B.MinY)
        Dim S As Double = Math.Min(inRect.Width / B.Width, inRect.Height / B.Height)
        Scale(S)
        ' B still holds the unscaled bounds, so B.Width * S is the new width. Example: inRect at
        ' (10, 20), 100 by 100, with bounds 200 by 100 gives S = 0.5, a 100 by 50 view and a move
        ' of (10, 45), leaving 25 above and below.
        Move(inRect.X1 + (inRect.Width - B.Width * S) / 2, inRect.Y1 + (inRect.Height - B.Height * S) / 2)
        ComputeBounds()
    End Sub

    Public Overrides Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        If Not Alive Then Return False
        If myGhost Then
            If Not myHasGhost Then
                ' Built once and kept; later ghost draws reuse it until myHasGhost is cleared.
                myGhostView = myView2D.Duplicate
                myGhostView.AssignGhostProperties()
                ' The editor draws the dimension lines, text boxes and callouts (GetViewEntities)
                ' itself, so the ghost leaves them out rather than drawing each a second time.
                For Each Slot As Integer In New Integer() {6, 8}
                    Dim Es As iGraphicEntities2D = myGhostView.Entities(Slot)
                    For I As Integer = 1 To Es.Count
                        Dim E As iGraphicEntity2D = Es.Item(I)
                        ' The change is made on a local and stored back with SetItem into the
                        ' ghost's own list.
                        If TypeOf E Is sDimLine2D Or TypeOf E Is sTextBox Or TypeOf E Is sCallOut2D Then E.IsAlive = False : Es.SetItem(I, E)
                    Next
                Next
                myHasGhost = True
            End If
            myGhostView.Draw2D(inPaper, inViewer)
        Else
            myView2D.Draw2D(inPaper, inViewer)
        End If
        ' Drawn entities are never ghosted and always go on top of the view.
        For I As Integer = 0 To myDrawnEnts.Count - 1
            myDrawnEnts(I).Draw2D(inPaper, inViewer)
        Next
        ' The results of the individual draws are not checked; any live view reports True.
        Return True
    End Function
    Public Overrides Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        ' The view is written first and the drawn entities after it; the ghost is not written.
        myView2D.WriteToGraphicFile(inGRF)
        For I As Integer = 0 To myDrawnEnts.Count - 1
            myDrawnEnts(I).WriteToGraphicFile(inGRF)
        Next
        Return FunctionResponse.OK
    End Function
    Public Overrides Function GetSnapLines() As sLines2D
        ' Snapping uses only the view's own geometry; drawn entities add no snap lines or points.
        Return myView2D.GetSnapLines()
    End Function
    Public Overrides Function GetSnapPoints() As sPoints2D
        Return myView2D.GetSnapPoints()
    End Function

    ''' <summary>
    ''' The view's dimension lines and annotations (text boxes, callouts) as editable entities.
    ''' Each is tagged "slot:index" so UpdateViewEntities can write it back in place.
    ''' </summary>
    Public Function GetViewEntities() As cGraphicEntities
        Dim L As New cGraphicEntities
        ' A view without entity lists yields an empty list rather than Nothing.
        If myView2D.Entities Is Nothing Then Return L
        myView2D.UpdateEntitiesList()
        For Each Slot As Integer In New Integer() {6, 8}
            Dim Es As iGraphicEntities2D = myView2D.Entities(Slot)
            ' Missing slot lists and empty items are skipped.
            If Es Is Nothing Then Continue For
            For I As Integer = 1 To Es.Count
                Dim E As iGraphicEntity2D = Es.Item(I)
                If E Is Nothing Then Continue For
                Dim G As cGraphicEntity = Nothing
                If TypeOf E Is sDimLine2D Then
                    G = New cGrEntDimLine(CType(E, sDimLine2D))
                ElseIf TypeOf E Is sTextBox Then
                    G = New cGrEntTextInRect(CType(E, sTextBox))
                ElseIf TypeOf E Is sCallOut2D Then
                    Dim C As sCallOut2D = CType(E, sCallOut2D)
                    ' Two-dot callouts keep view-local coordinates (PointsGlobal False); every
                    ' other callout type is edited as a text pointer.
                    If C.COType = CallOutTypes.TwoDotCall Then G = New cGrEntCOTwoDotCall(C, False) Else G = New cGrEntCOTextPointer(C)
                End If
                If G IsNot Nothing Then
                    ' For example "8:3" is the third item of slot 8; UpdateViewEntities splits
                    ' this tag to find where to store the entity again.
                    G.Tag = Slot.ToString & ":" & I.ToString
                    ' Dead items are still listed with their state, so an edit can bring them
                    ' back.
                    G.Alive = E.IsAlive
                    ' A two-dot callout with AutoDimension multiplies its measured distance by
                    ' this, so its text shows the distance at the view's scale.
                    G.ScaleFactor = myView2D.ScaleX
                    L.Add(G)
                End If
            Next
        Next
        Return L
    End Function
    ''' <summary>
    ''' Writes edited entities from GetViewEntities back to their slots; a dead entity is stored
    ''' with IsAlive False, so the view stops drawing it.
    ''' </summary>
    Public Function UpdateViewEntities(ByVal inList As cGraphicEntities) As FunctionResponse
        If myView2D.Entities Is Nothing Then Return FunctionResponse.NotOK
        myView2D.UpdateEntitiesList()
        For I As Integer = 0 To inList.Count - 1
            Dim G As cGraphicEntity = inList(I)
            Dim T() As String = CStr(G.Tag).Split(":"c)
            ' Entities without a two-part tag or without an Entity are skipped; a tag whose parts
            ' are not numbers makes CInt throw.
            If T.Length <> 2 OrElse G.Entity Is Nothing Then Continue For
            Dim E As iGraphicEntity2D = G.Entity
            E.IsAlive = G.Alive
            Dim Es As iGraphicEntities2D = myView2D.Entities(CInt(T(0)))
            ' Items are replaced in place by index, so the slot lists keep their length and the
            ' tags stay valid across repeated edits.
            If Es IsNot Nothing Then Es.SetItem(CInt(T(1)), E)
        Next
        ' The ghost predates these edits, so it is dropped and rebuilt on the next ghost draw.
        myHasGhost = False
        Return FunctionResponse.OK
    End Function

    Public Overrides Function Clone() As cBaseObject
        ' MemberwiseClone is shallow, so the view is duplicated and each drawn entity cloned into
        ' a new list; the clone's ghost flag is cleared so it builds its own.
        Dim C As cGrView2D = CType(Me.MemberwiseClone, cGrView2D)
        C.myView2D = myView2D.Duplicate
        C.myHasGhost = False
        C.myDrawnEnts = New cGraphicEntities
        For I As Integer = 0 To myDrawnEnts.Count - 1
            C.myDrawnEnts.Add(myDrawnEnts(I).Clone)
        Next
        Return C
    End Function

    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        ' Order: the scalar values, then the View2D node, then a GREntities node only when there
        ' are drawn entities; ReadFromXML accepts the tags in any order.
        inFile.WriteNodeStart("GrView2D", inTabs)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        inFile.WriteValueLine("BaseViewID", myBaseViewID, inTabs + 1)
        inFile.WriteValueLine("ViewType", myViewType.ToString, inTabs + 1)
        inFile.WriteValueLine("MemberType", myMemberType.ToString, inTabs + 1)
        inFile.WriteValueLine("MemberMaterial", myMaterial.ToString, inTabs + 1)
        inFile.WriteValueLine("IsCurrent", myIsCurrent.ToString, inTabs + 1)
        inFile.WriteValueLine("DrawViewFirst", myDrawViewFirst.ToString, inTabs + 1)
        myView2D.WriteToXML(inFile, inTabs + 1)
        If myDrawnEnts.Count > 0 Then
            inFile.WriteNodeStart("GREntities", inTabs + 1)
            myDrawnEnts.WriteToXML(inFile, inTabs + 2)
            inFile.WriteNodeEnd("GREntities", inTabs + 1)
        End If
        inFile.WriteNodeEnd("GrView2D", inTabs)
        Return True
    End Function
    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' Reads line by line until an end tag or the end of file; unknown tags are passed over.
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName" : IDName = inFile.ValString
                Case "Caption" : Caption = inFile.ValString
                Case "BaseViewID" : myBaseViewID = inFile.ValString
                Case "ViewType"
                    ' A missing or unknown name falls back to General, and for MemberType to User,
                    ' so the file still loads.
                    Try : myViewType = [Enum].Parse(GetType(MemberDetViewTypes), inFile.ValString)
                    Catch ex As Exception : myViewType = MemberDetViewTypes.General
                    End Try
                Case "MemberType"
                    Try : myMemberType = [Enum].Parse(GetType(MemberTypes), inFile.ValString)
                    Catch ex As Exception : myMemberType = MemberTypes.User
                    End Try
                Case "MemberMaterial" : myMaterial = inFile.ValInteger
                Case "IsCurrent" : myIsCurrent = inFile.ValBool
                Case "DrawViewFirst" : myDrawViewFirst = inFile.ValBool
                Case "View2D"
                    ' A fresh view replaces the old one before reading, then its entity list is
                    ' refreshed as the View2D setter does.
                    myView2D = New sView2D("")
                    myView2D.ReadFromXML(inFile, inFile.TagTextEnd)
                    myView2D.UpdateEntitiesList()
                Case "GREntities"
                    myDrawnEnts.ReadFromXML(inFile, inFile.TagTextEnd)
                ' Either the caller's end tag or this node's own closing tag ends the read.
                Case inEndTag, "/GrView2D"
                    Exit Do
            End Select
        Loop
        Return True
    End Function
End Class
