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
    ''' The quad's bars (along Angle) as one extent and its callout, in the elevation.
    ''' </summary>
    Public Function GenerateRebarCallsInElevation(ByVal inYBar As Double) As sEDRebarExtCall
        Dim B As New sBounds2D(0)
        Quad.UpdateBounds(B)
        Dim R As sEDRebarExtCall
        R.Exts = New sRebarExtents(0)
        R.Calls = New sLineDotCalls(0)
        Dim E As New sRebarExtentStirrup
        E.Rebar = New sRebarShape(BarDesig, cApp.RebarSet.Dia(BarDesig))
        E.Spacing = Spacing()
        E.Alive = True
        Dim L As Double
        If Angle = 0 Then
            E.CLine = New sLine3D(B.MinX, B.MinY, 0, B.MinX, B.MaxY, 0)
            L = B.Width
        Else
            E.CLine = New sLine3D(B.MinX, B.MinY, 0, B.MaxX, B.MinY, 0)
            L = B.Height
        End If
        E.Rebar.MakeStraight(RebarEndCodes.Cut, RebarEndCodes.Cut, L)
        R.Exts.Add(E)
        Dim C As sLineDotCall = E.GetCalloutInPlan(0.5, inYBar, 0, SurfaceLocations.Middle, RebarStripLayerTypes.StripA)
        R.Calls = New sLineDotCalls(1)
        R.Calls.Items(1) = C
        Return R
    End Function

    ''' <summary>
    ''' The edge bars (BarsEdge1 / BarsEdge2) as callouts in plan.
    ''' </summary>
    Public Function GenerateRebarCallsInPlan() As sEDRebarExtCall
        Dim R As sEDRebarExtCall
        R.Exts = New sRebarExtents(0)
        Dim L As New List(Of sLineDotCall)
        Dim B As New sBounds2D(0)
        Quad.UpdateBounds(B)
        If BarsEdge1 <> "" Then L.Add(New sLineDotCall(New sCallOut2D(BarsEdge1, B.MinX, 0, 6, 6), New sPolyLines2D(0)))
        If BarsEdge2 <> "" Then L.Add(New sLineDotCall(New sCallOut2D(BarsEdge2, B.MaxX, 0, 6, 6), New sPolyLines2D(0)))
        R.Calls = New sLineDotCalls(L.Count)
        For I As Integer = 1 To L.Count
            R.Calls.Items(I) = L(I - 1)
        Next
        Return R
    End Function
End Structure
