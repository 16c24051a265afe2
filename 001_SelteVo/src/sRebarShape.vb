Option Compare Text

''' <summary>
''' One bar's shape: its size, mark, end codes and placement code and its centre line as points in
''' the bar's own plane (X along the bar, bends towards -Y). The Make* members build the standard
''' shapes; the length is the sum of the centre line's segments.
''' </summary>
Public Structure sRebarShape
    Public Desig As String
    Public Dia As Double
    Public Mark As String
    Public StartCode As RebarEndCodes
    Public EndCode As RebarEndCodes
    Public PlaceCode As RebarPlacementCodes
    Public ShapeCode As String
    Public Points() As sPoint2D

    Public Sub New(ByVal inDesig As String, ByVal inDia As Double)
        Desig = inDesig
        Dia = inDia
        ReDim Points(0)
    End Sub

    Private Sub SetPoints(ByVal inCode As String, ByVal ParamArray inXY() As Double)
        ShapeCode = inCode
        Dim N As Integer = inXY.Length \ 2
        ReDim Points(N)
        For I As Integer = 1 To N
            Points(I) = New sPoint2D(inXY(2 * I - 2), inXY(2 * I - 1))
        Next
    End Sub

    ''' <summary>
    ''' Length of the end leg for an end code: a 90 degree bend has a 12 bar-diameter leg, 135 and
    ''' 45 degree bends 6 diameters and a 180 degree hook 4 diameters; other ends none.
    ''' </summary>
    Private Function EndLeg(ByVal inCode As RebarEndCodes) As Double
        Select Case inCode
            Case RebarEndCodes.Bend90 : Return 12 * Dia
            Case RebarEndCodes.Bend45, RebarEndCodes.Bend135 : Return 6 * Dia
            Case RebarEndCodes.Bend180 : Return 4 * Dia
            Case Else : Return 0
        End Select
    End Function

    Public Sub MakeStraight(ByVal inStart As RebarEndCodes, ByVal inEnd As RebarEndCodes, ByVal inLength As Double)
        StartCode = inStart
        EndCode = inEnd
        Dim L1 As Double = EndLeg(inStart)
        Dim L2 As Double = EndLeg(inEnd)
        Dim P As New List(Of Double)
        If L1 > 0 Then P.AddRange(New Double() {0, -L1})
        P.AddRange(New Double() {0, 0, inLength, 0})
        If L2 > 0 Then P.AddRange(New Double() {inLength, -L2})
        SetPoints(If(L1 + L2 > 0, "Bent", "Straight"), P.ToArray)
    End Sub

    ''' <summary>
    ''' A closed rectangular tie inW by inH with two 45 degree end hooks of 6 diameters, inBend the
    ''' bend diameter (not drawn), inDia the bar diameter.
    ''' </summary>
    Public Sub MakeTieRect45End(ByVal inW As Double, ByVal inH As Double, ByVal inBend As Double, ByVal inDia As Double)
        If inDia > 0 Then Dia = inDia
        Dim H As Double = 6 * Dia * Math.Sqrt(0.5)
        SetPoints("Tie", H, inH - H, 0, inH, 0, 0, inW, 0, inW, inH, 0, inH, H, inH - H)
    End Sub

    ''' <summary>
    ''' A U bar: two legs of inLeg on a base of inW.
    ''' </summary>
    Public Sub MakeURoundLippedXY(ByVal inLeg As Double, ByVal inW As Double, ByVal inBend As Double, ByVal inDia As Double)
        If inDia > 0 Then Dia = inDia
        SetPoints("U", 0, inLeg, 0, 0, inW, 0, inW, inLeg)
    End Sub

    ''' <summary>
    ''' An L bar: a leg of inLeg and a base of inW.
    ''' </summary>
    Public Sub MakeLRoundLippedXY(ByVal inLeg As Double, ByVal inW As Double, ByVal inBend As Double, ByVal inDia As Double)
        If inDia > 0 Then Dia = inDia
        SetPoints("L", 0, inLeg, 0, 0, inW, 0)
    End Sub

    ''' <summary>
    ''' A circular ring (spiral turn) of radius inRad, as 24 chords.
    ''' </summary>
    Public Sub MakeRoundRing(ByVal inRad As Double)
        Dim XY(49) As Double
        For I As Integer = 0 To 24
            XY(2 * I) = inRad * Math.Cos(2 * Math.PI * I / 24)
            XY(2 * I + 1) = inRad * Math.Sin(2 * Math.PI * I / 24)
        Next
        SetPoints("Ring", XY)
    End Sub

    Public Function TotalLength() As Double
        Dim L As Double = 0
        If Points Is Nothing Then Return 0
        For I As Integer = 2 To Points.GetUpperBound(0)
            L += Points(I - 1).DistanceFromPoint(Points(I))
        Next
        Return L
    End Function

    ''' <summary>
    ''' The bar's centre line in its own plane.
    ''' </summary>
    Public Function GetElevationViewPline() As sPolyLine2D
        If Points Is Nothing Then Return New sPolyLine2D(0)
        Return New sPolyLine2D(Points)
    End Function

    ''' <summary>
    ''' The centre line flipped about inFlip, turned by inAngle degrees and moved by (inDx, inDy),
    ''' with display tag inTag.
    ''' </summary>
    Public Function GetElevationViewPline(ByVal inFlip As FlipAxisTypes, ByVal inAngle As Double, ByVal inDx As Double, ByVal inDy As Double, ByVal inTag As String) As sPolyLine2D
        Dim P As sPolyLine2D = GetElevationViewPline()
        Select Case inFlip
            Case FlipAxisTypes.GlobalX : P.MirrorAboutX()
            Case FlipAxisTypes.GlobalY : P.MirrorAboutY()
        End Select
        If inAngle <> 0 Then P.Rotate(inAngle)
        P.Move(inDx, inDy)
        P.DispTag = inTag
        Return P
    End Function

    ''' <summary>
    ''' The centre line as a 3D polyline in the XY plane.
    ''' </summary>
    Public ReadOnly Property Pline As sGMPline
        Get
            Return New sGMPline(GetElevationViewPline())
        End Get
    End Property
End Structure
