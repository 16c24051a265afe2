Option Compare Text

''' <summary>
''' A rebar area profile along a strip or quad: the required / provided / minimum areas at
''' stations (Points, 1-based) and the peaks found in it, each with the bar extents laid out for it.
''' </summary>
Public Structure sSDAstProfile
    Public Points() As sSDAstPoint
    Public Peaks As sSDAstPeaks
    Public XMLTag As String

    Public Function Count() As Integer
        If Points Is Nothing Then Return 0
        Return Points.GetUpperBound(0)
    End Function

    Public Sub Move(ByVal inDx As Double)
        For I As Integer = 1 To Count()
            Points(I).Dist += inDx
        Next
    End Sub

    ''' <summary>
    ''' Shifts the stations so the first one is at 0.
    ''' </summary>
    Public Sub AlignWithOrigin()
        If Count() > 0 Then Move(-Points(1).Dist)
    End Sub

    Public Sub AddPointsAtEnd(ByVal inPts() As sSDAstPoint)
        If inPts Is Nothing Then Exit Sub
        Dim N As Integer = Count()
        ReDim Preserve Points(N + inPts.GetUpperBound(0))
        For I As Integer = 1 To inPts.GetUpperBound(0)
            Points(N + I) = inPts(I)
        Next
    End Sub

    ''' <summary>
    ''' The stations moved by -inX (the profile cut to start at inX), with the areas kept.
    ''' </summary>
    Public Function ExtractProfilePoints(ByVal inX As Double, ByVal inY As Double) As sSDAstPoint()
        Dim R(Count) As sSDAstPoint
        For I As Integer = 1 To Count()
            R(I) = Points(I)
            R(I).Dist = Points(I).Dist - inX
        Next
        Return R
    End Function

    Private Function Value(ByVal inPt As sSDAstPoint, ByVal inType As AstProfileTypes) As Double
        Select Case inType
            Case AstProfileTypes.Provided : Return inPt.Prov
            Case AstProfileTypes.Minimum : Return inPt.Min
            Case AstProfileTypes.ProvOverReq : Return inPt.Prov - inPt.Req
            Case AstProfileTypes.ProvOverMin : Return inPt.Prov - inPt.Min
            Case AstProfileTypes.ReqOverMin : Return inPt.Req - inPt.Min
            Case Else : Return inPt.Req
        End Select
    End Function

    ''' <summary>
    ''' The point at station inDist, interpolated linearly between the two stations around it
    ''' (the end value beyond the ends).
    ''' </summary>
    Public Function GetAstPointForDist(ByVal inDist As Double) As sSDAstPoint
        Dim N As Integer = Count()
        If N = 0 Then Return New sSDAstPoint(inDist, 0)
        If inDist <= Points(1).Dist Then Return Points(1)
        If inDist >= Points(N).Dist Then Return Points(N)
        For I As Integer = 2 To N
            If inDist <= Points(I).Dist Then
                Dim P1 As sSDAstPoint = Points(I - 1)
                Dim P2 As sSDAstPoint = Points(I)
                Dim F As Double = 0
                If P2.Dist > P1.Dist Then F = (inDist - P1.Dist) / (P2.Dist - P1.Dist)
                Dim R As New sSDAstPoint(inDist, P1.Req + F * (P2.Req - P1.Req), P1.Prov + F * (P2.Prov - P1.Prov))
                R.Min = P1.Min + F * (P2.Min - P1.Min)
                Return R
            End If
        Next
        Return Points(N)
    End Function

    ''' <summary>
    ''' Walking from inX1 towards inX2, the first station where the required area falls to inAst
    ''' (within inTol); inX2 when it never does.
    ''' </summary>
    Public Function GetDistForReqAst(ByVal inX1 As Double, ByVal inX2 As Double, ByVal inAst As Double, ByVal inTol As Double) As Double
        Dim Stp As Double = (inX2 - inX1) / 100
        If Stp = 0 Then Return inX2
        Dim X As Double = inX1
        For K As Integer = 0 To 100
            X = inX1 + K * Stp
            If GetAstPointForDist(X).Req <= inAst + inTol Then Return X
        Next
        Return inX2
    End Function

    ''' <summary>
    ''' The largest required area from station inX1 to inX2 (interpolated at the ends).
    ''' </summary>
    Public Function GetMaxReqAstForDistRange(ByVal inX1 As Double, ByVal inX2 As Double) As Double
        Dim M As Double = Math.Max(GetAstPointForDist(inX1).Req, GetAstPointForDist(inX2).Req)
        For I As Integer = 1 To Count()
            If Points(I).Dist >= inX1 And Points(I).Dist <= inX2 Then M = Math.Max(M, Points(I).Req)
        Next
        Return M
    End Function

    Public Function GetMaxMinAst(ByVal inType As AstProfileTypes) As sBounds1D
        Dim B As New sBounds1D(0)
        For I As Integer = 1 To Count()
            Dim V As Double = Value(Points(I), inType)
            If I = 1 Then B.Min = V : B.Max = V
            B.Min = Math.Min(B.Min, V)
            B.Max = Math.Max(B.Max, V)
        Next
        Return B
    End Function

    ''' <summary>
    ''' The profile as a closed area: stations along X, areas scaled by inScale along Y.
    ''' </summary>
    Public Function ToPolygon(ByVal inScale As Double, ByVal inType As AstProfileTypes) As sPolygon2D
        Dim N As Integer = Count()
        If N = 0 Then Return New sPolygon2D(0)
        Dim Pts(N + 2) As sPoint2D
        Pts(1) = New sPoint2D(Points(1).Dist, 0)
        For I As Integer = 1 To N
            Pts(I + 1) = New sPoint2D(Points(I).Dist, Value(Points(I), inType) * inScale)
        Next
        Pts(N + 2) = New sPoint2D(Points(N).Dist, 0)
        Return New sPolygon2D(Pts)
    End Function

    ''' <summary>
    ''' Keeps the bar extents of the previous detailing where its peaks match these.
    ''' </summary>
    Public Function SynchoriseWithPrevious(ByVal inPrev As sSDAstProfile) As FunctionResponse
        For I As Integer = 1 To Math.Min(Peaks.Count, inPrev.Peaks.Count)
            Peaks.Items(I).BarExts = inPrev.Peaks.Items(I).BarExts.Duplicate
        Next
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' The part of the profile from station inX1 to inX2 (end points interpolated), its stations
    ''' kept as they are.
    ''' </summary>
    Public Function GetPortion(ByVal inX1 As Double, ByVal inX2 As Double) As sSDAstProfile
        Dim L As New List(Of sSDAstPoint)
        L.Add(GetAstPointForDist(inX1))
        For I As Integer = 1 To Count()
            If Points(I).Dist > inX1 And Points(I).Dist < inX2 Then L.Add(Points(I))
        Next
        L.Add(GetAstPointForDist(inX2))
        Dim R As New sSDAstProfile
        ReDim R.Points(L.Count)
        For I As Integer = 1 To L.Count
            R.Points(I) = L(I - 1)
        Next
        R.ComputePeaks()
        Return R
    End Function

    ''' <summary>
    ''' One peak for each run of stations needing steel: its start and end, the highest point and
    ''' the first and last points at half the highest area or more. Each peak starts with no bar
    ''' extents.
    ''' </summary>
    Public Sub ComputePeaks()
        Dim L As New List(Of sSDAstPeak)
        Dim I As Integer = 1
        Dim N As Integer = Count()
        Do While I <= N
            If Points(I).Req > 0 Then
                Dim J As Integer = I
                Do While J < N AndAlso Points(J + 1).Req > 0
                    J += 1
                Loop
                Dim H As Integer = I
                For K As Integer = I To J
                    If Points(K).Req > Points(H).Req Then H = K
                Next
                Dim K1 As Integer = I
                Do While Points(K1).Req < 0.5 * Points(H).Req
                    K1 += 1
                Loop
                Dim K2 As Integer = J
                Do While Points(K2).Req < 0.5 * Points(H).Req
                    K2 -= 1
                Loop
                Dim P As sSDAstPeak
                P.AtStart = New sSDAstPointDesign(Points(I).Dist, Points(I).Req)
                P.LimitP1 = P.AtStart
                P.AtLeft50High = New sSDAstPointDesign(Points(K1).Dist, Points(K1).Req)
                P.High = New sSDAstPointDesign(Points(H).Dist, Points(H).Req)
                P.AtRight50High = New sSDAstPointDesign(Points(K2).Dist, Points(K2).Req)
                P.AtEnd = New sSDAstPointDesign(Points(J).Dist, Points(J).Req)
                P.LimitP2 = P.AtEnd
                P.BarExts = New sRebarExtents(0)
                L.Add(P)
                I = J + 1
            Else
                I += 1
            End If
        Loop
        Peaks = New sSDAstPeaks(L.Count)
        For K As Integer = 1 To L.Count
            Peaks.Items(K) = L(K - 1)
        Next
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart("SDAstProfile", inTabs)
        For I As Integer = 1 To Count()
            inFile.WriteAttributeLine("AstPoint", inTabs + 1, New String() {"", "Dist", "Req", "Prov", "Min"}, _
                                      New Double() {0, Points(I).Dist, Points(I).Req, Points(I).Prov, Points(I).Min})
        Next
        Peaks.WriteToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd("SDAstProfile", inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ReDim Points(0)
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "AstPoint"
                    Dim L() As String = inFile.AttributesPairString(",")
                    Dim P As New sSDAstPoint(cXMLFile.FindDblAttrFromPairList(L, "Dist", 0), cXMLFile.FindDblAttrFromPairList(L, "Req", 0), _
                                             cXMLFile.FindDblAttrFromPairList(L, "Prov", 0))
                    P.Min = cXMLFile.FindDblAttrFromPairList(L, "Min", 0)
                    AddPointsAtEnd(New sSDAstPoint() {P, P})
                Case "SDAstPeaks"
                    Peaks.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Return True
    End Function
End Structure
