Option Compare Text

''' <summary>
''' The part of a slab system inside one strip: clipped outlines, openings and waffles.
''' </summary>
Public Structure sSDSlabPortion
    Public Slabs As sSDSlabOutlines
    Public Openings As sSDOpeningOutlines
    Public Waffles As sSDWaffleOutlines
    Public CLine As sLine2D

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        For I As Integer = 1 To Slabs.Count
            Slabs.Items(I).MidPlane.Move(inDx, inDy)
        Next
        For I As Integer = 1 To Openings.Count
            Openings.Items(I).MidPlane.Move(inDx, inDy)
        Next
        For I As Integer = 1 To Waffles.Count
            Waffles.Items(I).MidPlane.Move(inDx, inDy)
        Next
        CLine.Move(inDx, inDy)
    End Sub

    Public Sub Rotate(ByVal inAngle As Double)
        For I As Integer = 1 To Slabs.Count
            Slabs.Items(I).MidPlane.Rotate(inAngle)
        Next
        For I As Integer = 1 To Openings.Count
            Openings.Items(I).MidPlane.Rotate(inAngle)
        Next
        For I As Integer = 1 To Waffles.Count
            Waffles.Items(I).MidPlane.Rotate(inAngle)
        Next
        CLine.Rotate(inAngle)
    End Sub

    ''' <summary>
    ''' Where outlines overlap, the one drawn on top (higher TopOrder) keeps the overlap and the
    ''' others lose it.
    ''' </summary>
    Public Sub CleanForOverlaps()
        Dim R As New sSDSlabOutlines(0)
        For I As Integer = 1 To Slabs.Count
            Dim Parts As New sPolygons2D(0)
            Parts.Add(Slabs.Items(I).MidPlane)
            For J As Integer = 1 To Slabs.Count
                If J <> I AndAlso Slabs.Items(J).MidPlane.TopOrder > Slabs.Items(I).MidPlane.TopOrder Then
                    Dim Nw As New sPolygons2D(0)
                    For K As Integer = 1 To Parts.Count
                        Nw.Add(Parts.Polygons(K).Subtract(Slabs.Items(J).MidPlane))
                    Next
                    Parts = Nw
                End If
            Next
            For K As Integer = 1 To Parts.Count
                Dim OL As sSDSlabOutline = Slabs.Items(I).Duplicate
                OL.MidPlane = Parts.Polygons(K)
                R.Add(OL)
            Next
        Next
        Slabs = R
    End Sub

    ''' <summary>
    ''' The top surface of the portion cut into pieces at every inDx along the strip; inZ are the
    ''' slab levels present.
    ''' </summary>
    Public Function GetTopSurfaceStripMesh(ByVal inDx As Double, ByVal inZ() As Double) As sPolygons2D
        Return GetSurfaceStripMesh(inDx, SurfaceLocations.Top)
    End Function

    Public Function GetBotSurfaceStripMesh(ByVal inDx As Double, ByVal inZ() As Double) As sPolygons2D
        Return GetSurfaceStripMesh(inDx, SurfaceLocations.Bottom)
    End Function

    ''' <summary>
    ''' Each slab's surface cut into pieces inDx long along X, each piece at the surface's level.
    ''' </summary>
    Private Function GetSurfaceStripMesh(ByVal inDx As Double, ByVal inLoc As SurfaceLocations) As sPolygons2D
        Dim R As New sPolygons2D(0)
        For I As Integer = 1 To Slabs.Count
            Dim S As sPolygon2D = Slabs.Items(I).GetSurfaceInPlan(inLoc)
            Dim B As New sBounds2D(0)
            S.UpdateBounds(B)
            Dim X As Double = B.MinX
            Do While X < B.MaxX - 0.000001
                Dim X2 As Double = If(inDx > 0, Math.Min(X + inDx, B.MaxX), B.MaxX)
                Dim Cut As New sPolygon2D(New sRectangle2D(X, B.MinY, X2 - X, B.Height))
                Dim Pcs As sPolygons2D = Cut.ClipPolygon(S)
                For K As Integer = 1 To Pcs.Count
                    Pcs.Polygons(K).LevelZ = S.LevelZ
                    R.Add(Pcs.Polygons(K))
                Next
                X = X2
            Loop
        Next
        Return R
    End Function
End Structure
