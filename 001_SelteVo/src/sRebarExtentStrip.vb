Option Compare Text

''' <summary>
''' The bars laid for one Ast peak of a slab strip quad: Rebar1 from Bar1X1 to Bar1X2 and, where
''' bars are curtailed, every other bar as Rebar2 from Bar2X1 to Bar2X2; NumbBarsTot bars spread
''' over YRight below and YLeft above the quad centre line (distances along the quad from its
''' centre line start).
''' </summary>
Public Structure sRebarExtentStrip
    Implements iRebarExtent

    ''' <summary>
    ''' Shape of the main bars. BarDesig, BarDia and the AssignBarMark schedule entry come from it,
    ''' and so do the odd-numbered lines from GenerateAllBarsAsLines.
    ''' </summary>
    Public Rebar1 As sRebarShape
    ''' <summary>
    ''' Shape of the curtailed bars. It is used only where HasBar2 holds, is scheduled by
    ''' AssignBarMark2 and is drawn for the even-numbered bars.
    ''' </summary>
    Public Rebar2 As sRebarShape
    Public NumbBarsTot As Integer
    ''' <summary>
    ''' Only Pt1 is read here. Its X and Y are the zero point for the Bar*X* distances and for YLeft
    ''' and YRight, and its Z is the bars' level.
    ''' </summary>
    Public CLine As sLine3D
    Public YLeft As Double
    Public YRight As Double
    Public Bar1X1 As Double
    Public Bar1X2 As Double
    Public Bar2X1 As Double
    Public Bar2X2 As Double
    ''' <summary>
    ''' The constructor sets this to 100, and Rebar2 is used only when it is below 100 and Bar2X2
    ''' exceeds Bar2X1.
    ''' </summary>
    Public Bar1Perc As Double
    ''' <summary>
    ''' A fraction along bar 1 that places the callout point; any value outside 0 to 1 is treated as
    ''' 0.5.
    ''' </summary>
    Public CallX As Double
    Public BarY As Double
    Public BarDy As Double
    Public AstLimitCheck As RebarAstSelectionChecks

    ''' <summary>
    ''' Bar2X1 and Bar2X2 are left at 0 and Bar1Perc is set to 100, so a new extent has no curtailed
    ''' bars until those are set.
    ''' </summary>
    Public Sub New(ByVal inID As String, ByVal inRebar As sRebarShape, ByVal inNos As Integer, ByVal inCLine As sLine2D, ByVal inYLeft As Double, ByVal inYRight As Double, _
                   ByVal inX1 As Double, ByVal inX2 As Double, Optional ByVal inCallX As Double = 0.5, Optional ByVal inBarY As Double = 0, Optional ByVal inBarDy As Double = 0)
        IDName = inID
        XMLTag = "RebarExtentStrip"
        ExtType = "Strip"
        Alive = True
        Rebar1 = inRebar
        NumbBarsTot = inNos
        CLine = New sLine3D(inCLine)
        YLeft = inYLeft
        YRight = inYRight
        Bar1X1 = inX1
        Bar1X2 = inX2
        Bar1Perc = 100
        CallX = inCallX
        BarY = inBarY
        BarDy = inBarDy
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
            Return Rebar1.Desig
        End Get
        Set(ByVal value As String)
            Rebar1.Desig = value
        End Set
    End Property

    Public Property BarDia As Double Implements iRebarExtent.BarDia
        Get
            Return Rebar1.Dia
        End Get
        Set(ByVal value As Double)
            Rebar1.Dia = value
        End Set
    End Property

    Public Sub SetDistances(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double) Implements iRebarExtent.SetDistances
        Origin = OriginMovedTo(Origin, inX, inY, inZ)
    End Sub

    ''' <summary>
    ''' Keeps the current Z; the one-argument overload below keeps both Y and Z.
    ''' </summary>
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
        ' Adds the deltas to the current origin point, so repeated moves accumulate.
        SetDistances(Origin.Point.X + inDX, Origin.Point.Y + inDY, Origin.Point.Z + inDZ)
    End Sub

    Public Sub RotateZ(ByVal inRz As Double) Implements iRebarExtent.RotateZ
        ' Adds to the existing Z rotation and keeps the X and Y rotations as they are.
        SetRotations(Origin.Rot.X, Origin.Rot.Y, Origin.Rot.Z + inRz)
    End Sub

    Public Function Duplicate() As iRebarExtent Implements iRebarExtent.Duplicate
        ' As this is a structure, returning Me through the interface boxes a copy of its fields.
        ' Array fields, such as the Points of Rebar1 and Rebar2, are shared with that copy rather
        ' than duplicated.
        Return Me
    End Function

    Public Function LocateInGlobal() As FunctionResponse Implements iRebarExtent.LocateInGlobal
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Enters the bar in the rebar schedule of inDetObj (inNos sets of it) and keeps the mark.
    ''' </summary>
    Public Function AssignBarMark(ByVal inDetObj As cDetailedObject, ByVal inNos As Integer) As String Implements iRebarExtent.AssignBarMark
        ' With no detailed object, the current mark is returned and nothing is scheduled.
        If inDetObj Is Nothing Then Return BarMark
        ' The scheduled quantity is the bar count times the number of sets, so 12 bars in 2 sets
        ' adds 24. The mark is then copied into Rebar1, so bar lines generated afterwards carry
        ' it.
        BarMark = inDetObj.RebarSchedule.AddBar(inDetObj.Caption, Rebar1.Desig, BarCount() * inNos, Rebar1)
        Rebar1.Mark = BarMark
        Return BarMark
    End Function

    Public Function SynchoriseWithPrevious(ByVal inPrev As iRebarExtent) As FunctionResponse Implements iRebarExtent.SynchoriseWithPrevious
        Return SynchoriseRebarExtent(inPrev, BarMark, BarMark2, FlipX, FlipY, HideInExtents)
    End Function

    Private Function CallText(ByVal inMark As String, ByVal inPlace As RebarPlacementCodes) As String
        ' The count leads the text: 12 bars give "12-" followed by the call built from the mark,
        ' BarDesig and placement.
        Return BarCount().ToString & "-" & cAppDet.GenerateRebarCall(inMark, BarDesig, inPlace)
    End Function

    Public Function GetCalloutInElevation(ByVal inCallX As Double, ByVal inDx As Double, ByVal inDy As Double, ByVal inLocation As SurfaceLocations) As sLineDotCall Implements iRebarExtent.GetCalloutInElevation
        ' Bounds are in the quad's own frame, so this line runs from the lowest to the highest X
        ' covered by either bar set, at the bars' level.
        Dim B As sBounds3D = Bounds
        Return RebarLineCall(CallText(BarMark, BarPlace), B.MinX, B.MaxX, B.MinZ, inDx, inDy, ParentTag)
    End Function

    Public Function GetCalloutInSection(ByVal inVPlane As sPlane, ByVal inVDepth As Double, ByVal inCallX As Double, ByVal inDx As Double, ByVal inDy As Double) As sLineDotCall Implements iRebarExtent.GetCalloutInSection
        Dim B As sBounds3D = Bounds
        Return RebarLineCall(CallText(BarMark, BarPlace), B.MinY, B.MaxY, B.MinZ, inDx, inDy, ParentTag)
    End Function

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iRebarExtent.SelectAtPoint
        Dim B As sBounds3D = Bounds
        ' The point must be given in the same local frame as Bounds, because Origin is not applied
        ' here.
        Return inX >= B.MinX And inX <= B.MaxX And inY >= B.MinY And inY <= B.MaxY
    End Function

    Private Function BarCount() As Integer
        Return NumbBarsTot
    End Function

    Private Function HasBar2() As Boolean
        ' Both conditions are needed, since a positive Bar2 range alone gives no curtailed bars
        ' while Bar1Perc is 100.
        Return Bar2X2 > Bar2X1 And Bar1Perc < 100
    End Function

    Public Function AssignBarMark2(ByVal inDetObj As cDetailedObject, ByVal inNos As Integer) As String Implements iRebarExtent.AssignBarMark2
        If inDetObj Is Nothing Or Not HasBar2() Then Return BarMark2
        ' Integer division gives the number of even-numbered bars that GenerateAllBarsAsLines
        ' draws as Rebar2, so 13 bars give 6.
        BarMark2 = inDetObj.RebarSchedule.AddBar(inDetObj.Caption, Rebar2.Desig, (NumbBarsTot \ 2) * inNos, Rebar2)
        Rebar2.Mark = BarMark2
        Return BarMark2
    End Function

    Public ReadOnly Property Bounds As sBounds3D Implements iRebarExtent.Bounds
        Get
            Dim X0 As Double = CLine.Pt1.X
            Dim Y0 As Double = CLine.Pt1.Y
            ' The X range covers both bar sets. With Bar2X1 and Bar2X2 left at 0 it always
            ' includes X0: bar 1 from 500 to 3000 gives X0 to X0 + 3000.
            Return New sBounds3D(X0 + Math.Min(Bar1X1, Bar2X1), Y0 - YRight, CLine.Pt1.Z, X0 + Math.Max(Bar1X2, Bar2X2), Y0 + YLeft, CLine.Pt1.Z)
        End Get
    End Property

    ''' <summary>
    ''' The middle bar of the extent in the quad's frame.
    ''' </summary>
    Public Function GetPlanCLine() As sLine2D
        Return New sLine2D(CLine.Pt1.X + Bar1X1, CLine.Pt1.Y, CLine.Pt1.X + Bar1X2, CLine.Pt1.Y)
    End Function

    ''' <summary>
    ''' Where the callout meets the bars: CallX along bar 1 (a fraction of its length when at
    ''' most 1), BarY across.
    ''' </summary>
    Public Function GetCallOutPlanLocationLocal() As sPoint2D
        Dim F As Double = CallX
        ' Values above 1 are not taken as a distance but reset to the midpoint. Bar 1 from 500 to
        ' 3000 with CallX 0.4 puts the point at X0 + 1500.
        If F > 1 Or F < 0 Then F = 0.5
        Return New sPoint2D(CLine.Pt1.X + Bar1X1 + F * (Bar1X2 - Bar1X1), CLine.Pt1.Y + BarY)
    End Function

    ''' <summary>
    ''' The callout in plan: the bar's extent line across the strip at the call point and the
    ''' call text (count, mark, size, placement), turned and moved by Origin into plan. Negative
    ''' inputs keep the stored offsets.
    ''' </summary>
    Public Function GetCalloutInPlan(ByVal inCallX As Double, ByVal inBarY As Double, ByVal inDy As Double, ByVal inLocation As SurfaceLocations, _
                                     ByVal inLayerID As RebarStripLayerTypes) As sLineDotCall Implements iRebarExtent.GetCalloutInPlan
        ' Non-negative inputs overwrite the stored CallX and BarY, so they carry over to later
        ' calls. BarDy is replaced only for this call.
        If inCallX >= 0 Then CallX = inCallX
        If inBarY >= 0 Then BarY = inBarY
        Dim P As sPoint2D = GetCallOutPlanLocationLocal()
        Dim C As New sCallOut2D(CallText(BarMark, BarPlace), P.X, P.Y, 0, If(inDy >= 0, inDy, BarDy))
        Dim L As New sPolyLines2D(2)
        L.Item(1) = New sPolyLine2D(GetPlanCLine())
        ' The second line crosses the whole strip width, from YRight below to YLeft above the
        ' centre line, at the call point's X.
        L.Item(2) = New sPolyLine2D(New sLine2D(P.X, CLine.Pt1.Y - YRight, P.X, CLine.Pt1.Y + YLeft))
        Dim R As New sLineDotCall(C, L)
        R.ParentTag = ParentTag
        ' Turning and then moving places the drawing, which is built in the quad's frame, at
        ' Origin's rotation and point.
        R.Rotate(Origin.Rot.Z)
        R.Move(Origin.Point.X, Origin.Point.Y)
        Return R
    End Function

    ''' <summary>
    ''' Every bar of the extent as a centre line in the quad's frame, spaced evenly across the
    ''' strip; with curtailment every second bar is a Rebar2.
    ''' </summary>
    Public Function GenerateAllBarsAsLines(ByVal inQuad As sDetailTrapezoid) As sRebarShapeClines
        ' A negative bar count is treated as zero, which skips the loop and so never divides by
        ' zero.
        Dim N As Integer = Math.Max(NumbBarsTot, 0)
        Dim R As New sRebarShapeClines(N)
        Dim W As Double = YLeft + YRight
        For K As Integer = 1 To N
            ' Bars sit at the middles of N equal bands across the width. YRight 600, YLeft 400 and
            ' 5 bars give a spacing of 200, with bars at Y0 - 500, -300, -100, +100 and +300.
            Dim Y As Double = CLine.Pt1.Y - YRight + (K - 0.5) * W / N
            ' Even-numbered bars become Rebar2 only when curtailment is on, which matches the
            ' NumbBarsTot \ 2 count scheduled by AssignBarMark2.
            Dim UseBar2 As Boolean = HasBar2() And K Mod 2 = 0
            Dim X1 As Double = CLine.Pt1.X + If(UseBar2, Bar2X1, Bar1X1)
            Dim X2 As Double = CLine.Pt1.X + If(UseBar2, Bar2X2, Bar1X2)
            Dim L As New sLine2D(X1, Y, X2, Y)
            L.LevelZ = CLine.Pt1.Z
            R.Items(K) = New sRebarShapeCline(L, If(UseBar2, Rebar2, Rebar1))
        Next
        Return R
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iRebarExtent.WriteToXML
        WriteRebarExtentHead(inFile, inTabs, "RebarExtentStrip", Me)
        ' Names and values pair by position, so a new dimension must be added to both arrays at
        ' the same index. NumbBarsTot is written as a Double.
        inFile.WriteAttributeLine("Dims", inTabs + 1, New String() {"", "Bar1X1", "Bar1X2", "Bar2X1", "Bar2X2", "Bar1Perc", "YLeft", "YRight", "CallX", "BarY", "BarDy", "NumbBarsTot"}, New Double() {0, Bar1X1, Bar1X2, Bar2X1, Bar2X2, Bar1Perc, YLeft, YRight, CallX, BarY, BarDy, NumbBarsTot})
        inFile.WriteNodeEnd("RebarExtentStrip", inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iRebarExtent.ReadFromXML
        XMLTag = "RebarExtentStrip"
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            ' Shared extent lines (ID, mark, placement, flips, parent tag, Rebar1, Origin) are
            ' consumed here first, and only the other lines reach the Select.
            If ReadRebarExtentLine(inFile, IDName, BarMark, BarPlace, FlipX, FlipY, ParentTag, Rebar1, Origin) Then Continue Do
            Select Case inFile.TagText
                Case "Dims"
                    Dim L() As String = inFile.AttributesPairString(",")
                    Bar1X1 = cXMLFile.FindDblAttrFromPairList(L, "Bar1X1", 0)
                    Bar1X2 = cXMLFile.FindDblAttrFromPairList(L, "Bar1X2", 0)
                    Bar2X1 = cXMLFile.FindDblAttrFromPairList(L, "Bar2X1", 0)
                    Bar2X2 = cXMLFile.FindDblAttrFromPairList(L, "Bar2X2", 0)
                    ' A missing attribute reads as 0, unlike the constructor's 100. A file without
                    ' Bar1Perc therefore turns curtailment on whenever Bar2X2 exceeds Bar2X1.
                    Bar1Perc = cXMLFile.FindDblAttrFromPairList(L, "Bar1Perc", 0)
                    YLeft = cXMLFile.FindDblAttrFromPairList(L, "YLeft", 0)
                    YRight = cXMLFile.FindDblAttrFromPairList(L, "YRight", 0)
                    CallX = cXMLFile.FindDblAttrFromPairList(L, "CallX", 0)
                    BarY = cXMLFile.FindDblAttrFromPairList(L, "BarY", 0)
                    BarDy = cXMLFile.FindDblAttrFromPairList(L, "BarDy", 0)
                    ' The Double read here is converted to the Integer field by rounding.
                    NumbBarsTot = cXMLFile.FindDblAttrFromPairList(L, "NumbBarsTot", 0)
                ' Tags are matched without regard to case under Option Compare Text. Reaching EOF
                ' without finding the end tag also ends the loop.
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Alive = True
        Return True
    End Function
End Structure
