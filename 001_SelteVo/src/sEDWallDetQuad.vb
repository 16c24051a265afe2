Option Compare Text

''' <summary>
''' A detailing quad of a wall panel (pier or spandrel part) in the panel's elevation: its area,
''' edges, thickness, the required steel per length and the bars chosen for it.
''' </summary>
Public Structure sEDWallDetQuad
    Public Quad As sPolygon2D
    Public Bounds As sBounds2D
    Public Edges As sEDWallPanelEdges
    Public Thickness As Double
    Public PanelCL As sLine2D
    Public DetType As WallDetQuadTypes
    Public DesignType As WallDesignTypes
    Public WallSectID As String
    Public AstPerLength As Double
    Public BarDesig As String
    Public BarArea As Double
    Public Angle As Double
    Public BarsEdge1 As String
    Public BarsEdge2 As String
    ''' <summary>The mark GenerateRebars gave the quad's bars in the schedule.</summary>
    Public BarMark As String

    ''' <summary>
    ''' inAst the steel needed per unit length, inDesig / inArea the bar used, inAngle the bar
    ''' direction in the elevation (0 horizontal, 90 vertical).
    ''' </summary>
    Public Sub New(ByVal inAst As Double, ByVal inDesig As String, ByVal inArea As Double, ByVal inAngle As Double)
        AstPerLength = inAst
        BarDesig = inDesig
        BarArea = inArea
        Angle = inAngle
        Edges = New sEDWallPanelEdges(4)
    End Sub

    ''' <summary>
    ''' Bar spacing (two faces) for the required steel; 12 when no steel is needed.
    ''' </summary>
    Public Function Spacing() As Double
        If AstPerLength <= 0 Or BarArea <= 0 Then Return 12
        Return 2 * BarArea / AstPerLength
    End Function

    ''' <summary>
    ''' Bars across the quad on each face: at Spacing from its bottom (horizontal bars) or start
    ''' (vertical bars), both ends included.
    ''' </summary>
    Public Function BarsPerFace() As Integer
        Dim B As New sBounds2D(0)
        Quad.UpdateBounds(B)
        Return CInt(Math.Floor(If(Angle = 0, B.Height, B.Width) / Spacing())) + 1
    End Function

    ''' <summary>
    ''' The call of the quad's bars as the schedule holds them: number (both faces), mark, size and
    ''' spacing, e.g. "50-W-1-2 #5 @ 10".
    ''' </summary>
    Private Function CallText() As String
        Return (2 * BarsPerFace()).ToString & "-" & cAppDet.GenerateRebarCall(BarMark, BarDesig, RebarPlacementCodes.None) & " @ " & _
            cApp.WorkUnits.ConvertUnitAndFormatNumber(Spacing(), DataTypes.RebarSpacing)
    End Function

    ''' <summary>
    ''' The quad's bars (along Angle) as lines in the elevation, with an extents call across them,
    ''' from the first to the last, at inYBar of their length.
    ''' </summary>
    Public Function GenerateRebarCallsInElevation(ByVal inYBar As Double) As sEDRebarExtCall
        Dim B As New sBounds2D(0)
        Quad.UpdateBounds(B)
        Dim R As sEDRebarExtCall
        R.Calls = New sLineDotCalls(0)
        If BarDesig = "" Then Return R
        Dim S As Double = Spacing(), H As Boolean = (Angle = 0)
        Dim Bar = Function(K As Integer) If(H, New sLine2D(B.MinX, B.MinY + K * S, B.MaxX, B.MinY + K * S), New sLine2D(B.MinX + K * S, B.MinY, B.MinX + K * S, B.MaxY))
        Dim N As Integer = BarsPerFace()
        Dim Bars As New sPolyLines2D(0)
        For K As Integer = 0 To N - 1
            Bars.Add(New sPolyLine2D(Bar(K)) With {.DispTag = RCDetViewItems.RebarWallXSEle.ToString})
        Next
        Dim C As New sCallOut2D(CallText())
        C.COType = CallOutTypes.Extents
        C.Points = New sPoints2D(2)
        C.Points.Item(1) = Bar(0).GetPointAtXFraction(inYBar)
        C.Points.Item(2) = Bar(N - 1).GetPointAtXFraction(inYBar)
        C.PointsGlobal = True
        C.TextPt.RefPoint = New sLine2D(C.Points.Item(1), C.Points.Item(2)).GetMidPoint
        C.DisplayTag = RCDetViewItems.RebarWallEleCall.ToString
        R.Calls.Add(New sLineDotCall(C, Bars))
        Return R
    End Function

    ''' <summary>
    ''' The quad's bars in plan, in its panel's frame (along the panel from its start, across it
    ''' from a face): vertical bars 2 inside each face as dots at Spacing with a call of the first
    ''' face's below, horizontal bars 1 inside each face as lines with a call above; and the edge
    ''' bars (BarsEdge1 / BarsEdge2) as calls.
    ''' </summary>
    Public Function GenerateRebarCallsInPlan() As sEDRebarExtCall
        Dim R As sEDRebarExtCall
        R.Exts = New sRebarExtents(0)
        Dim L As New List(Of sLineDotCall)
        Dim B As New sBounds2D(0)
        Quad.UpdateBounds(B)
        If BarDesig <> "" Then
            Dim Dots As New sPoints2D(0), Bars As New sPolyLines2D(0)
            Dim Ys() As Double = If(Angle = 0, {1, Thickness - 1}, {2, Thickness - 2})
            For Each Y As Double In Ys
                If Angle = 0 Then Bars.Add(New sPolyLine2D(New sLine2D(B.MinX, Y, B.MaxX, Y)) With {.DispTag = RCDetViewItems.RebarWallXSEle.ToString})
                For K As Integer = 0 To If(Angle = 0, -1, BarsPerFace() - 1)
                    Dots.Add(New sPoint2D(B.MinX + K * Spacing(), Y) With {.Dia = cApp.RebarSet.Dia(BarDesig), .DispTag = RCDetViewItems.RebarWallXSXs.ToString})
                Next
            Next
            Dim C As New sCallOut2D(CallText(), B.MinX + B.Width / 2, Ys(1), 0, 12)
            If Angle <> 0 Then C.MakeTwoDotCall(CallText(), Dots(1), Dots(BarsPerFace()), 0, -12)
            C.DisplayTag = RCDetViewItems.RebarWallXSCall.ToString
            L.Add(New sLineDotCall(C, Bars) With {.Dots = Dots})
        End If
        If BarsEdge1 <> "" Then L.Add(New sLineDotCall(New sCallOut2D(BarsEdge1, B.MinX, 0, 6, 6), New sPolyLines2D(0)))
        If BarsEdge2 <> "" Then L.Add(New sLineDotCall(New sCallOut2D(BarsEdge2, B.MaxX, 0, 6, 6), New sPolyLines2D(0)))
        R.Calls = New sLineDotCalls(L.Count)
        For I As Integer = 1 To L.Count
            R.Calls.Items(I) = L(I - 1)
        Next
        Return R
    End Function
End Structure
