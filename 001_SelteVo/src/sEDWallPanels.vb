Option Compare Text

''' <summary>
''' Wall panels of the model. Items are 1-based; slot 0 is not used.
''' </summary>
Public Structure sEDWallPanels
    Public Items() As sEDWallPanel

    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub

    Public Function Count() As Integer
        If Items Is Nothing Then Return 0
        Return Items.GetUpperBound(0)
    End Function

    ''' <summary>
    ''' An index outside 1 to Count reads a default item, and a write there is ignored.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sEDWallPanel
        Get
            Dim R As sEDWallPanel
            If Index > 0 And Index <= Count() Then R = Items(Index)
            Return R
        End Get
        Set(ByVal value As sEDWallPanel)
            If Index > 0 And Index <= Count() Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sEDWallPanel)
        Dim N As Integer = Count() + 1
        ReDim Preserve Items(N)
        Items(N) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sEDWallPanels)
        For I As Integer = 1 To inItems.Count
            Add(inItems.Items(I))
        Next
    End Sub

    Private Function Near(ByVal inA As sPoint2D, ByVal inB As sPoint2D) As Boolean
        Return inA.DistanceFromPoint(inB) <= Math.Max(cApp.Tol.PointMerge * 10, 0.01)
    End Function

    Private Function EndPoint(ByVal inP As sEDWallPanel, ByVal inLoc As WallEdgeLocations) As sPoint2D
        If inLoc = WallEdgeLocations.AtStart Then Return inP.CLine.Pt1
        Return inP.CLine.Pt2
    End Function

    ''' <summary>
    ''' Sets each panel's start and end edges from the panels of its story meeting it there (in
    ''' line: Continuous, at an angle: Junction, none: Closed) and its edges above and below from
    ''' the panels with the same centre line on the stories next to it.
    ''' </summary>
    Public Sub EstablishEdgeConnectivity()
        For I As Integer = 1 To Count()
            Dim E As New sEDWallPanelEdges(4)
            For Each Loc As WallEdgeLocations In New WallEdgeLocations() {WallEdgeLocations.AtStart, WallEdgeLocations.AtEnd}
                Dim P As sPoint2D = EndPoint(Items(I), Loc)
                For J As Integer = 1 To Count()
                    If J <> I AndAlso Items(J).StoryID = Items(I).StoryID AndAlso (Near(P, Items(J).CLine.Pt1) Or Near(P, Items(J).CLine.Pt2)) Then
                        Dim D As Double = Math.Abs(Math.Sin((Items(J).CLine.AngleDeg - Items(I).CLine.AngleDeg) * Math.PI / 180))
                        Dim T As WallPanelEdgeTypes = If(D < 0.01, WallPanelEdgeTypes.Continuous, WallPanelEdgeTypes.Junction)
                        E(Loc) = New sEDWallPanelEdge(T, Items(J).IDName, Items(J).CLine, Items(J).MaxThickness, Items(J).TOffset)
                        Exit For
                    End If
                Next
            Next
            For J As Integer = 1 To Count()
                If J <> I AndAlso Items(J).CLine.IsSameAsLine(Items(I).CLine) Then
                    Dim Loc As WallEdgeLocations = WallEdgeLocations.None
                    If Items(J).StoryID = Items(I).StoryID - 1 Then Loc = WallEdgeLocations.Above
                    If Items(J).StoryID = Items(I).StoryID + 1 Then Loc = WallEdgeLocations.Below
                    If Loc <> WallEdgeLocations.None Then E(Loc) = New sEDWallPanelEdge(WallPanelEdgeTypes.Continuous, Items(J).IDName, Items(J).CLine, Items(J).MaxThickness, Items(J).TOffset)
                End If
            Next
            Items(I).Edges = E
        Next
    End Sub

    ''' <summary>
    ''' Records for each panel the panels of its story that cross its centre line between its
    ''' ends, with the crossing's distance from the panel's start.
    ''' </summary>
    Public Sub GenerateConnectivityForCrossPanels()
        For I As Integer = 1 To Count()
            Dim X As New sEDWallPanelCrossings(0)
            For J As Integer = 1 To Count()
                If J <> I AndAlso Items(J).StoryID = Items(I).StoryID Then
                    Dim Pts() As sPoint2D = Nothing
                    If Items(I).CLine.CheckIntersectionWithLine(Items(J).CLine, Pts) = LineLineChecks.Intersect Then
                        Dim D As Double = Items(I).CLine.Pt1.DistanceFromPoint(Pts(1))
                        If D > 0.01 And D < Items(I).CLine.Length - 0.01 Then
                            X.Add(New sEDWallPanelCross(Items(J).IDName, Items(J).CLine, Items(J).MaxThickness, Items(J).ZOffset, Items(J).ZOffset + Items(J).Height, D))
                        End If
                    End If
                End If
            Next
            Items(I).CrossPanels = X
        Next
    End Sub

    ''' <summary>
    ''' One group per set of panels of a story joined at their ends (inJoinConnected), else one
    ''' group per panel; numbered in panel order.
    ''' </summary>
    Public Function GenerateWallGroups(ByVal inJoinConnected As Boolean) As sEDWallGroups
        Dim N As Integer = Count()
        Dim Grp(N) As Integer
        Dim G As Integer = 0
        For I As Integer = 1 To N
            If Grp(I) = 0 Then
                G += 1
                Grp(I) = G
                Dim Changed As Boolean = inJoinConnected
                Do While Changed
                    Changed = False
                    For J As Integer = 1 To N
                        If Grp(J) = 0 AndAlso Items(J).StoryID = Items(I).StoryID Then
                            For K As Integer = 1 To N
                                If Grp(K) = G AndAlso (Near(Items(J).CLine.Pt1, Items(K).CLine.Pt1) Or Near(Items(J).CLine.Pt1, Items(K).CLine.Pt2) _
                                    Or Near(Items(J).CLine.Pt2, Items(K).CLine.Pt1) Or Near(Items(J).CLine.Pt2, Items(K).CLine.Pt2)) Then
                                    Grp(J) = G
                                    Changed = True
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                Loop
            End If
        Next
        Dim R As New sEDWallGroups(G)
        For K As Integer = 1 To G
            R.Items(K).IDName = K.ToString
            R.Items(K).MasterID = K.ToString
            R.Items(K).Caption = "WG" & K.ToString
            R.Items(K).IsMaster = True
            R.Items(K).Panels = New sEDWallPanels(0)
            For I As Integer = 1 To N
                If Grp(I) = K Then
                    R.Items(K).Panels.Add(Items(I))
                    R.Items(K).StoryID = Items(I).StoryID
                End If
            Next
        Next
        Return R
    End Function

    ''' <summary>
    ''' One stack per plan position: the panels with the same centre line on every story, lowest
    ''' story first.
    ''' </summary>
    Public Function GenerateWallStacks() As sEDWallPanelStacks
        Dim N As Integer = Count()
        Dim Used(N) As Boolean
        Dim L As New List(Of sEDWallPanelStack)
        For I As Integer = 1 To N
            If Not Used(I) Then
                Dim Ps As New List(Of sEDWallPanel)
                For J As Integer = I To N
                    If Not Used(J) AndAlso Items(J).CLine.IsSameAsLine(Items(I).CLine) Then
                        Used(J) = True
                        Ps.Add(Items(J))
                    End If
                Next
                Ps.Sort(Function(A, B) B.StoryID.CompareTo(A.StoryID))
                Dim S As sEDWallPanelStack
                S.IDName = (L.Count + 1).ToString
                S.Caption = "WS" & S.IDName
                S.Panels = New sEDWallPanels(Ps.Count)
                For K As Integer = 1 To Ps.Count
                    S.Panels.Items(K) = Ps(K - 1)
                Next
                L.Add(S)
            End If
        Next
        Dim R As New sEDWallPanelStacks(L.Count)
        For K As Integer = 1 To L.Count
            R.Items(K) = L(K - 1)
        Next
        Return R
    End Function
End Structure
