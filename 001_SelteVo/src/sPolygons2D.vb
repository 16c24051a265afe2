Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports Clipper2Lib

''' <summary>
''' 1-based set of polygons: Polygons(0) is never used and Count is the upper bound. Polygons with
''' IsHole cut the others when the set is merged or meshed.
''' </summary>
Public Structure sPolygons2D
    Implements iGraphicEntities2D

    ''' <summary>
    ''' Assigning one sPolygons2D to another copies only this array reference, so both share the
    ''' same polygons until one side replaces the array; Duplicate gives an independent copy.
    ''' </summary>
    Public Polygons() As sPolygon2D
    ''' <summary>
    ''' Element name used by WriteToXML; an empty value is replaced by "Polygons2D" the first time
    ''' the set is written.
    ''' </summary>
    Public XMLTag As String

    ''' <summary>
    ''' Number of decimal places handed to Clipper2, which scales coordinates by 10^4 internally, so
    ''' detail finer than 0.0001 is rounded away in Merge and GetNetStripMesh.
    ''' </summary>
    Private Const ClipPrecision As Integer = 4

    ''' <summary>
    ''' Allocates slots 0 to inCount. A negative count is clamped to zero, which leaves only the
    ''' unused slot 0.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Polygons(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer Implements iGraphicEntities2D.Count
        Return ListCount(Polygons)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sPolygon2D
        Get
            ' An index of 0 or above Count reads as a fresh empty polygon rather than raising an
            ' error, so a miss looks like an empty entry.
            If Index > 0 And Index <= Count() Then Return Polygons(Index)
            Return New sPolygon2D(0)
        End Get
        Set(ByVal value As sPolygon2D)
            ListSetItem(Polygons, Index, value)
        End Set
    End Property

    Public Sub Add(ByVal inPg As sPolygon2D)
        ListAdd(Polygons, inPg)
    End Sub

    Public Sub Add(ByVal inPgs As sPolygons2D)
        ListAddAll(Polygons, inPgs.Polygons)
    End Sub

    Public Function Duplicate() As sPolygons2D
        ' Copying Me carries over XMLTag. The ReDim then gives the copy its own array, and each
        ' polygon is duplicated so later edits to its points do not reach the original.
        Duplicate = Me
        Dim n As Integer = Count()
        ReDim Duplicate.Polygons(n)
        For i As Integer = 1 To n
            Duplicate.Polygons(i) = Polygons(i).Duplicate
        Next
    End Function

    ''' <summary>
    ''' Drops dead polygons and those with fewer than three corners or no area.
    ''' </summary>
    Public Sub RemoveInvalid()
        ' The area limit is the square of the point-merge tolerance: with a tolerance of 0.001 a
        ' polygon must cover more than 0.000001 to stay.
        ListKeep(Polygons, Function(x As sPolygon2D) x.Alive AndAlso x.Points.Count >= 3 AndAlso x.ComputeArea > cApp.Tol.PointMerge ^ 2)
    End Sub

    Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
        Dim keep As New List(Of sPolygon2D)
        ' Each polygon is compared with those already kept, so the first of any matching group
        ' survives and the order is kept. Any result other than NoMatch counts as a duplicate, and
        ' the work grows with the square of Count.
        For i As Integer = 1 To Count()
            Dim dup As Boolean = False
            For Each k As sPolygon2D In keep
                If k.CompareTo(Polygons(i)) <> ObjectCompareResults.NoMatch Then dup = True : Exit For
            Next
            If Not dup Then keep.Add(Polygons(i))
        Next
        ' Rebuilds the array 1-based, with slot 0 again left unused.
        ReDim Polygons(keep.Count)
        For i As Integer = 1 To keep.Count
            Polygons(i) = keep(i - 1)
        Next
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' The edges of every polygon.
    ''' </summary>
    Public Function GetLines() As sLines2D
        GetLines = New sLines2D(0)
        For i As Integer = 1 To Count()
            ' Dead polygons give no edges, which also keeps them out of GetUniquePoints and of the
            ' splitting done by MarkHiddenLines.
            If Polygons(i).Alive Then GetLines.Add(Polygons(i).GetLines)
        Next
    End Function

    Public Function GetUniquePoints() As sPoints2D
        Return GetLines.GetUniquePoints
    End Function

    ''' <summary>
    ''' The pieces of inLines that lie outside every (non-hole) polygon of the set.
    ''' </summary>
    Public Function GetLinesOutside(ByVal inLines As sLines2D) As sLines2D
        ' Works on a copy so inLines is not changed. Each live solid polygon trims the pieces left
        ' by the ones before it: a line from X 0 to 10 crossing a polygon that spans X 3 to 5
        ' becomes pieces 0 to 3 and 5 to 10, and the next polygon clips each of those. Holes are
        ' skipped, so they never give a piece back.
        Dim cur As sLines2D = inLines.Duplicate
        For i As Integer = 1 To Count()
            If Polygons(i).IsHole Or Not Polygons(i).Alive Then Continue For
            Dim nxt As New sLines2D(0)
            For j As Integer = 1 To cur.Count
                nxt.Add(Polygons(i).ClipLine(cur.Lines(j), ClipReturnTypes.Outside))
            Next
            cur = nxt
        Next
        Return cur
    End Function

    ''' <summary>
    ''' Splits inLines at the polygon outlines and marks Hidden the pieces covered by a polygon (on
    ''' its outline counts as covered only with inOnEdgeHidden).
    ''' </summary>
    Public Function MarkHiddenLines(ByVal inLines As sLines2D, Optional ByVal inOnEdgeHidden As Boolean = False) As sLines2D
        Dim cur As sLines2D = inLines.Duplicate
        ' Splitting at every live polygon edge first means no piece crosses an outline, so testing
        ' one point of a piece decides for the whole piece.
        cur.DevideForLineIntersections(GetLines)
        For j As Integer = 1 To cur.Count
            Dim mid As sPoint2D = cur.Lines(j).GetMidPoint
            For i As Integer = 1 To Count()
                If Polygons(i).IsHole Or Not Polygons(i).Alive Then Continue For
                ' A piece lying along an outline has its midpoint on the boundary. Unless
                ' inOnEdgeHidden is set, such a piece stays visible even where CheckPointInside
                ' accepts the point. The first covering polygon settles it.
                If Polygons(i).CheckPointInside(mid) AndAlso (inOnEdgeHidden OrElse Not Polygons(i).CheckPointOnBoundary(mid)) Then
                    cur.Lines(j).Hidden = True
                    Exit For
                End If
            Next
        Next
        Return cur
    End Function

    '---------------------------------------------------------------- Clipper2 hand-over
    Private Function SolidAndHoles(ByRef outHoles As PathsD) As PathsD
        Dim solid As New PathsD
        outHoles = New PathsD
        For i As Integer = 1 To Count()
            If Not Polygons(i).Alive OrElse Polygons(i).Points.Count < 3 Then Continue For
            If Polygons(i).IsHole Then outHoles.Add(Polygons(i).ToPathD) Else solid.Add(Polygons(i).ToPathD)
        Next
        Return solid
    End Function

    ''' <summary>
    ''' The area covered by the solid polygons less the holes.
    ''' </summary>
    Private Function NetArea() As PathsD
        Dim holes As PathsD = Nothing
        Dim solid As PathsD = SolidAndHoles(holes)
        ' A union of the solids alone merges overlapping ones. With NonZero, an area covered twice
        ' still counts once.
        Dim u As PathsD = Clipper.Union(solid, Nothing, FillRule.NonZero, ClipPrecision)
        ' Without holes the difference step is skipped. If the set holds only holes, the union is
        ' empty and so is the result.
        If holes.Count = 0 Then Return u
        Return Clipper.Difference(u, holes, FillRule.NonZero, ClipPrecision)
    End Function

    ''' <summary>
    ''' Turns Clipper paths into polygons; each takes tags, drawing and level from the first input
    ''' polygon with a corner inside it.
    ''' </summary>
    Private Function FromPaths(ByVal inPaths As PathsD) As sPolygons2D
        FromPaths = New sPolygons2D(0)
        ' Polygons(1) is needed both to convert paths and as a source of attributes, so an empty
        ' set yields an empty result.
        If Count() = 0 Then Exit Function
        For Each path As PathD In inPaths
            ' Each path is converted on its own, so every Clipper path gives at most one polygon.
            ' A path that converts to nothing is dropped.
            Dim one As sPolygons2D = Polygons(1).FromPathsD(New PathsD From {path})
            If one.Count = 0 Then Continue For
            Dim pg As sPolygon2D = one.Polygons(1)
            For i As Integer = 1 To Count()
                If Polygons(i).IsHole Or Polygons(i).Points.Count = 0 Then Continue For
                ' The source is the first solid input polygon whose first corner lies inside the
                ' new piece. The piece keeps its own points and hole flag, takes every other field
                ' from the source and is marked alive. With no such source, it keeps what the
                ' conversion gave it.
                If pg.CheckPointInside(Polygons(i).Points.Points(1)) Then
                    Dim isHole As Boolean = pg.IsHole
                    Dim pts As sPoints2D = pg.Points
                    pg = Polygons(i)
                    pg.Points = pts
                    pg.IsHole = isHole
                    pg.Alive = True
                    Exit For
                End If
            Next
            FromPaths.Add(pg)
        Next
    End Function

    ''' <summary>
    ''' Replaces the set by the union of its solid polygons less its holes: overlapping polygons
    ''' become one, disjoint ones stay apart, and holes left inside come back with IsHole.
    ''' </summary>
    Public Sub Merge()
        ' An empty set is left as it is. Otherwise the array is replaced wholesale, so polygon
        ' indexes held elsewhere no longer apply.
        If Count() < 1 Then Exit Sub
        Polygons = FromPaths(NetArea()).Polygons
    End Sub

    ''' <summary>
    ''' Merges polygon by polygon; the union does not depend on the order, so this is Merge.
    ''' </summary>
    Public Sub MergeOneByOne()
        Merge()
    End Sub

    Public Sub MergeOneByOneNew()
        Merge()
    End Sub

    ''' <summary>
    ''' Merges inParts polygons at a time, then the parts together; the result is that of Merge.
    ''' </summary>
    Public Sub MergeByParts(ByVal inParts As Double)
        Merge()
    End Sub

    ''' <summary>
    ''' Cuts the net area (solids less holes) into vertical strips at every corner's X, so each
    ''' piece is a trapezoid (or triangle) with two vertical sides.
    ''' </summary>
    Public Function GetNetStripMesh() As sPolygons2D
        ' Cut positions come from every corner X of the net area, sorted and thinned so that each
        ' is more than the point-merge tolerance past the last one kept. With a tolerance of
        ' 0.001, corners at X 0, 0.0005, 5 and 10 give cuts 0, 5 and 10, and so two strips.
        Dim net As PathsD = NetArea()
        Dim xs As New List(Of Double)
        Dim minY As Double = Double.MaxValue, maxY As Double = -Double.MaxValue
        For Each path As PathD In net
            For Each pt As PointD In path
                xs.Add(pt.x)
                minY = Math.Min(minY, pt.y) : maxY = Math.Max(maxY, pt.y)
            Next
        Next
        xs.Sort()
        GetNetStripMesh = New sPolygons2D(0)
        ' No corners means no net area, and the empty set is returned.
        If xs.Count = 0 Then Exit Function
        Dim cuts As New List(Of Double) From {xs(0)}
        For Each x As Double In xs
            If x - cuts(cuts.Count - 1) > cApp.Tol.PointMerge Then cuts.Add(x)
        Next
        For k As Integer = 1 To cuts.Count - 1
            ' The strip reaches one unit beyond the Y range of the net area, so only the net
            ' area's own outline bounds each piece at top and bottom.
            Dim strip As New PathD From {New PointD(cuts(k - 1), minY - 1), New PointD(cuts(k), minY - 1), New PointD(cuts(k), maxY + 1), New PointD(cuts(k - 1), maxY + 1)}
            Dim pieces As PathsD = Clipper.Intersect(net, New PathsD From {strip}, FillRule.NonZero, ClipPrecision)
            ' Converting through FromPaths of this set lets each piece inherit tags, drawing and
            ' level from an input polygon with a corner inside it. Hole pieces are left out of the
            ' mesh.
            Dim pgs As sPolygons2D = FromPaths(pieces)
            For i As Integer = 1 To pgs.Count
                pgs.Polygons(i).RemoveIntermediatePoints()
                If Not pgs.Polygons(i).IsHole Then GetNetStripMesh.Add(pgs.Polygons(i))
            Next
        Next
    End Function

    Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
        ListEach(Polygons, Sub(e) e.DisplayTag = inTag)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
        ListEach(Polygons, Sub(e) e.Move(inDx, inDy))
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
        ListEach(Polygons, Sub(e) e.Rotate(inAngle))
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
        ListEach(Polygons, Sub(e) e.Rotate(inCX, inCY))
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
        ListEach(Polygons, Sub(e) e.Scale(inDx, inDy))
    End Sub

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        ListEach(Polygons, Sub(e) e.FlipAboutAxis(inAxis))
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        ListEach(Polygons, Sub(e) e.FlipAboutLine(inLine))
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        ListUpdateBounds(Polygons, inBound)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        ' The bounds become a rectangle polygon and follow the polygon overload below.
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    ''' <summary>
    ''' Replaces each polygon by its pieces inside (Inside) or outside (Outside) inPg.
    ''' </summary>
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        ' All keeps everything, so the set is left untouched.
        If inRetain = ClipReturnTypes.All Then Exit Sub
        Dim r As New sPolygons2D(0)
        For i As Integer = 1 To Count()
            ' Each polygon may give several pieces or none. A value other than Inside or Outside
            ' adds nothing, and the set ends up empty.
            Select Case inRetain
                Case ClipReturnTypes.Inside : r.Add(Polygons(i).ClipPolygon(inPg))
                Case ClipReturnTypes.Outside : r.Add(Polygons(i).Subtract(inPg))
            End Select
        Next
        ' The result replaces the array, so indexes taken before the call no longer apply.
        Polygons = r.Polygons
    End Sub

    Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
        ' Unlike Item, this writes straight into the array: index 0 writes the unused slot, and an
        ' index outside the array raises IndexOutOfRangeException.
        Polygons(Index).DrawProps = inProps
    End Sub

    Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
        Polygons(Index).TextProps = inProps
    End Sub

    Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
        ListSetItemArrows(Polygons, Index, inAr1, inAr2)
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
    End Sub

    Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
        ' The cast raises InvalidCastException when inVal is not an sPolygon2D; the write then
        ' goes through Item's setter.
        Me(Index) = CType(inVal, sPolygon2D)
    End Sub

    Private Function EntityItem(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
        ' Reads through Item, so an out-of-range index gives an empty polygon.
        Return Me(Index)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntities2D.Draw2D
        Return ListDraw2D(Polygons, inPaper, inViewer)
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntities2D.WriteToXML
        If XMLTag = "" Then XMLTag = "Polygons2D"
        inFile.WriteNodeStart(XMLTag, inTabs)
        For i As Integer = 1 To Count()
            ' Dead polygons are not written. Each live one has its tag forced to "Polygon2D", the
            ' name ReadFromXML looks for.
            If Polygons(i).Alive Then
                Polygons(i).XMLTag = "Polygon2D"
                Polygons(i).WriteToXML(inFile, inTabs + 1)
            End If
        Next
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntities2D.ReadFromXML
        ' Existing polygons are discarded first. Reading stops at inEndTag, at "/Polygons2D" or at
        ' the end of the file. Option Compare Text makes tag matching ignore case.
        ReDim Polygons(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Polygon2D"
                    Dim pg As New sPolygon2D(0)
                    pg.ReadFromXML(inFile, "/Polygon2D")
                    Add(pg)
                Case inEndTag, "/Polygons2D" : Exit While
            End Select
        End While
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        For i As Integer = 1 To Count()
            ' Only live polygons are written, each through its own writer.
            If Polygons(i).Alive Then Polygons(i).WriteToGraphicFile(inGRF)
        Next
        Return FunctionResponse.OK
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
    End Function

End Structure
