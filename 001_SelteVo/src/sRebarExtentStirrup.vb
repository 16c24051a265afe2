Option Compare Text

''' <summary>
''' Ties or stirrups of Rebar at Spacing along CLine (from its start), placed at Origin.
''' </summary>
Public Structure sRebarExtentStirrup
    Implements iRebarExtent

    Public Rebar As sRebarShape
    ''' <summary>
    ''' CLine holds the tie line in the coordinates that Bounds, selection and the plan callout
    ''' report; Origin enters none of them.
    ''' </summary>
    Public CLine As sLine3D
    ''' <summary>
    ''' Distance between ties along CLine. Zero or less counts as a single tie.
    ''' </summary>
    Public Spacing As Double

    ''' <summary>
    ''' Origin is left at its default; Rebar, Spacing and CLine are taken as given.
    ''' </summary>
    Public Sub New(ByVal inRebar As sRebarShape, ByVal inSpacing As Double, ByVal inLine As sLine3D)
        Rebar = inRebar
        Spacing = inSpacing
        CLine = inLine
        XMLTag = "RebarExtentStirrup"
        ExtType = "Stirrup"
        Alive = True
    End Sub

    Public Property IDName As String Implements iRebarExtent.IDName
    Public Property FlipX As Boolean Implements iRebarExtent.FlipX
    Public Property FlipY As Boolean Implements iRebarExtent.FlipY
    Public Property Alive As Boolean Implements iRebarExtent.Alive
    Public Property HideInExtents As Boolean Implements iRebarExtent.HideInExtents
    Public Property Origin As sOriginPoint Implements iRebarExtent.Origin
    Public Property LevelID As Integer Implements iRebarExtent.LevelID
    Public Property BarMark As String Implements iRebarExtent.BarMark
    Public Property BarPlace As RebarPlacementCodes Implements iRebarExtent.BarPlace
    Public Property BarMark2 As String Implements iRebarExtent.BarMark2
    Public Property BarPlace2 As RebarPlacementCodes Implements iRebarExtent.BarPlace2
    Public Property XMLTag As String Implements iRebarExtent.XMLTag
    Public Property Tag As String Implements iRebarExtent.Tag
    Public Property ParentTag As String Implements iRebarExtent.ParentTag
    Public Property ExtType As String Implements iRebarExtent.ExtType

    Public Property BarDesig As String Implements iRebarExtent.BarDesig
        Get
            Return Rebar.Desig
        End Get
        Set(ByVal value As String)
            Rebar.Desig = value
        End Set
    End Property

    Public Property BarDia As Double Implements iRebarExtent.BarDia
        Get
            Return Rebar.Dia
        End Get
        Set(ByVal value As Double)
            Rebar.Dia = value
        End Set
    End Property

    Public Sub SetDistances(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double) Implements iRebarExtent.SetDistances
        ' OriginMovedTo's result is assigned back to the property, so the move takes effect on
        ' this extent.
        Origin = OriginMovedTo(Origin, inX, inY, inZ)
    End Sub

    Public Sub SetDistances(ByVal inX As Double, ByVal inY As Double) Implements iRebarExtent.SetDistances
        SetDistances(inX, inY, Origin.Point.Z)
    End Sub

    Public Sub SetDistances(ByVal inX As Double) Implements iRebarExtent.SetDistances
        SetDistances(inX, Origin.Point.Y, Origin.Point.Z)
    End Sub

    Public Sub SetRotations(ByVal inRx As Double, ByVal inRy As Double, ByVal inRz As Double) Implements iRebarExtent.SetRotations
        Origin = OriginTurnedTo(Origin, inRx, inRy, inRz)
    End Sub

    Public Sub Move(ByVal inDX As Double, ByVal inDY As Double, ByVal inDZ As Double) Implements iRebarExtent.Move
        ' Move changes only Origin, so Bounds, callouts and selection, which read CLine, stay
        ' where they were.
        SetDistances(Origin.Point.X + inDX, Origin.Point.Y + inDY, Origin.Point.Z + inDZ)
    End Sub

    Public Sub RotateZ(ByVal inRz As Double) Implements iRebarExtent.RotateZ
        ' Adds to the Z rotation only, keeping the X and Y rotations.
        SetRotations(Origin.Rot.X, Origin.Rot.Y, Origin.Rot.Z + inRz)
    End Sub

    Public Function Duplicate() As iRebarExtent Implements iRebarExtent.Duplicate
        ' Boxes a copy of this structure; any reference held in a field stays shared with the
        ' original.
        Return Me
    End Function

    Public Function LocateInGlobal() As FunctionResponse Implements iRebarExtent.LocateInGlobal
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Enters the bar in the rebar schedule of inDetObj (inNos sets of it) and keeps the mark.
    ''' </summary>
    Public Function AssignBarMark(ByVal inDetObj As cDetailedObject, ByVal inNos As Integer) As String Implements iRebarExtent.AssignBarMark
        ' Without a detailed object, the mark stays unchanged. Otherwise the schedule quantity is
        ' the tie count times inNos: 7 ties in 2 sets enter 14.
        If inDetObj Is Nothing Then Return BarMark
        BarMark = inDetObj.RebarSchedule.AddBar(inDetObj.Caption, Rebar.Desig, BarCount() * inNos, Rebar)
        ' The mark is copied onto Rebar, so the shape and the extent carry the same mark.
        Rebar.Mark = BarMark
        Return BarMark
    End Function

    Public Function SynchoriseWithPrevious(ByVal inPrev As iRebarExtent) As FunctionResponse Implements iRebarExtent.SynchoriseWithPrevious
        Return SynchoriseRebarExtent(inPrev, BarMark, BarMark2, FlipX, FlipY, HideInExtents)
    End Function

    Private Function CallText(ByVal inMark As String, ByVal inPlace As RebarPlacementCodes) As String
        ' Starts with the tie count and a dash, for example "7-".
        Return BarCount().ToString & "-" & cAppDet.GenerateRebarCall(inMark, BarDesig, inPlace)
    End Function

    Public Function GetCalloutInElevation(ByVal inCallX As Double, ByVal inDx As Double, ByVal inDy As Double, ByVal inLocation As SurfaceLocations) As sLineDotCall Implements iRebarExtent.GetCalloutInElevation
        Dim B As sBounds3D = Bounds
        ' The elevation callout spans the X range of CLine's bounding box at its lowest Z.
        Return RebarLineCall(CallText(BarMark, BarPlace), B.MinX, B.MaxX, B.MinZ, inDx, inDy, ParentTag)
    End Function

    Public Function GetCalloutInSection(ByVal inVPlane As sPlane, ByVal inVDepth As Double, ByVal inCallX As Double, ByVal inDx As Double, ByVal inDy As Double) As sLineDotCall Implements iRebarExtent.GetCalloutInSection
        Dim B As sBounds3D = Bounds
        ' The section callout spans the Y range of CLine's bounding box, so a line along X gives
        ' no length here.
        Return RebarLineCall(CallText(BarMark, BarPlace), B.MinY, B.MaxY, B.MinZ, inDx, inDy, ParentTag)
    End Function

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iRebarExtent.SelectAtPoint
        Dim B As sBounds3D = Bounds
        ' Tests the XY box of CLine; for a line along X the box has no Y extent, so inY must match
        ' exactly.
        Return inX >= B.MinX And inX <= B.MaxX And inY >= B.MinY And inY <= B.MaxY
    End Function

    ''' <summary>
    ''' Ties along the line at Spacing, both ends included.
    ''' </summary>
    Private Function BarCount() As Integer
        ' Uses the length of CLine.ToLine2D. With L = 1000 and Spacing = 150, Floor(6.67) = 6,
        ' plus one for the starting tie, gives 7; any leftover shorter than one spacing gets no
        ' tie.
        Dim L As Double = CLine.ToLine2D.Length
        ' Guards the division: zero or negative spacing gives one tie.
        If Spacing <= 0 Then Return 1
        Return CInt(Math.Floor(L / Spacing)) + 1
    End Function

    Public Function AssignBarMark2(ByVal inDetObj As cDetailedObject, ByVal inNos As Integer) As String Implements iRebarExtent.AssignBarMark2
        ' Returns the stored second mark without adding anything to a schedule.
        Return BarMark2
    End Function

    Public ReadOnly Property Bounds As sBounds3D Implements iRebarExtent.Bounds
        Get
            ' Taking the minimum and maximum on each axis makes the box the same whichever end is
            ' Pt1.
            Return New sBounds3D(Math.Min(CLine.Pt1.X, CLine.Pt2.X), Math.Min(CLine.Pt1.Y, CLine.Pt2.Y), Math.Min(CLine.Pt1.Z, CLine.Pt2.Z), _
                                 Math.Max(CLine.Pt1.X, CLine.Pt2.X), Math.Max(CLine.Pt1.Y, CLine.Pt2.Y), Math.Max(CLine.Pt1.Z, CLine.Pt2.Z))
        End Get
    End Property

    Public Function GetCalloutInPlan(ByVal inCallX As Double, ByVal inBarY As Double, ByVal inDy As Double, ByVal inLocation As SurfaceLocations, _
                                     ByVal inLayerID As RebarStripLayerTypes) As sLineDotCall Implements iRebarExtent.GetCalloutInPlan
        Dim L As sLine2D = CLine.ToLine2D
        ' The text adds " @ " and the spacing. The span runs from Pt1.X to Pt2.X at Pt1.Y, so for
        ' a line not parallel to X only its X extent is shown.
        Return RebarLineCall(CallText(BarMark, BarPlace) & " @ " & cApp.DblToStr(Spacing), L.Pt1.X, L.Pt2.X, L.Pt1.Y, 0, inDy, ParentTag)
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iRebarExtent.WriteToXML
        WriteRebarExtentHead(inFile, inTabs, "RebarExtentStirrup", Me)
        ' Only Spacing goes into the Dims line.
        inFile.WriteAttributeLine("Dims", inTabs + 1, New String() {"", "Spacing"}, New Double() {0, Spacing})
        inFile.WriteNodeEnd("RebarExtentStirrup", inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iRebarExtent.ReadFromXML
        XMLTag = "RebarExtentStirrup"
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            ' Lines holding the common extent fields are consumed by ReadRebarExtentLine; only the
            ' rest reach the Select below.
            If ReadRebarExtentLine(inFile, IDName, BarMark, BarPlace, FlipX, FlipY, ParentTag, Rebar, Origin) Then Continue Do
            Select Case inFile.TagText
                Case "Dims"
                    Dim L() As String = inFile.AttributesPairString(",")
                    ' An absent attribute reads as 0, which BarCount then treats as a single tie.
                    Spacing = cXMLFile.FindDblAttrFromPairList(L, "Spacing", 0)
                ' Option Compare Text makes this tag match ignore case.
                Case inEndTag
                    Exit Do
            End Select
        Loop
        ' Alive is set even when the file ends before inEndTag is found.
        Alive = True
        Return True
    End Function
End Structure
