Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' 1-based list of points: Points(0) is never used and Count is the upper bound. The default
''' property lets the list be indexed like the array it wraps, and an sPoint2D() converts to it.
''' </summary>
Public Structure sPoints2D
    Implements iGraphicEntities2D

    ''' <summary>
    ''' Keeps a 1-based list of 2D points and runs all list work through shared List* helpers. It
    ''' applies clean-up (dropping dead, near-duplicate or clipped points), sorting and transforms,
    ''' and converts the list for drawing and for XML and graphic files. Several operations work in
    ''' two steps: they first set each point's Alive flag, then Purge drops the points marked dead,
    ''' so Alive is shared state between them. The structure wraps one array, so a plain copy shares
    ''' that array with the original; Duplicate gives an independent copy.
    ''' </summary>
    Public Points() As sPoint2D
    Public XMLTag As String

    ''' <summary>
    ''' inCount + 1 slots: slot 0 is the unused one and slots 1 to inCount are marked alive with
    ''' default coordinates. A negative inCount gives a single-slot, empty list.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Points(Math.Max(inCount, 0))
        For i As Integer = 1 To inCount
            Points(i).Alive = True
        Next
    End Sub

    ''' <summary>
    ''' The incoming array is taken as 1-based and is cloned, so later element assignments in the
    ''' caller's array do not show here. Nothing gives an empty list with only slot 0.
    ''' </summary>
    Public Sub New(ByVal inPts() As sPoint2D)
        If inPts Is Nothing Then ReDim Points(0) Else Points = CType(inPts.Clone, sPoint2D())
    End Sub

    ''' <summary>
    ''' Lets a 1-based sPoint2D() be passed wherever an sPoints2D is expected, by cloning it through
    ''' the constructor above.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal inPts() As sPoint2D) As sPoints2D
        Return New sPoints2D(inPts)
    End Operator

    Public Function Count() As Integer Implements iGraphicEntities2D.Count
        Return ListCount(Points)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sPoint2D
        Get
            Return ListItem(Points, Index)
        End Get
        Set(ByVal value As sPoint2D)
            ListSetItem(Points, Index, value)
        End Set
    End Property

    Public Sub Add(ByVal inPt As sPoint2D)
        ListAdd(Points, inPt)
    End Sub

    Public Sub Add(ByVal inPts As sPoints2D)
        ListAddAll(Points, inPts.Points)
    End Sub

    ''' <summary>
    ''' The copy of Me would still point at the same array, so the array is cloned to keep edits on
    ''' the copy away from the original.
    ''' </summary>
    Public Function Duplicate() As sPoints2D
        Duplicate = Me
        If Points IsNot Nothing Then Duplicate.Points = CType(Points.Clone, sPoint2D())
    End Function

    ''' <summary>
    ''' Returns a 0-based PointF array for GDI drawing: point i goes to slot i - 1. An empty list
    ''' still gives a one-element array holding a default PointF.
    ''' </summary>
    Public Function PointsF() As PointF()
        Dim n As Integer = Count()
        Dim r(Math.Max(n - 1, 0)) As PointF
        For i As Integer = 1 To n
            r(i - 1) = Points(i).PtF
        Next
        Return r
    End Function

    ''' <summary>
    ''' "x,y;" for each point, in order.
    ''' </summary>
    Public Function PointCordList() As String
        ' Every point is followed by a semicolon, the last one included, so two points give
        ' "x1,y1;x2,y2;".
        Dim sb As New System.Text.StringBuilder
        For i As Integer = 1 To Count()
            sb.Append(cApp.DblToStr(Points(i).X)).Append(",").Append(cApp.DblToStr(Points(i).Y)).Append(";")
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Drops the points whose Alive is False.
    ''' </summary>
    Public Sub Purge()
        ListKeep(Points, Function(x As sPoint2D) x.Alive)
    End Sub

    ''' <summary>
    ''' Drops each point closer than inTol to the point kept before it.
    ''' </summary>
    Public Function RemoveDuplicates(ByVal inTol As Double) As FunctionResponse
        ' Lists with fewer than two points are returned untouched, and their Alive flags are left
        ' as they were.
        Dim n As Integer = Count()
        If n < 2 Then Return FunctionResponse.OK
        ' last is the index of the most recently kept point, so each point is tested against that
        ' point rather than its raw predecessor. With inTol 0.1 and x = 0, 0.06, 0.12: 0.06 is
        ' dropped, 0.12 is 0.12 from the kept 0 and stays. A gap of exactly inTol also counts as a
        ' duplicate.
        Dim last As Integer = 1
        For i As Integer = 2 To n
            If Points(i).DistanceFromPoint(Points(last)) <= inTol Then
                Points(i).Alive = False
            Else
                Points(i).Alive = True
                last = i
            End If
        Next
        ' The first point is always kept, whatever its flag was before. Every other flag has just
        ' been rewritten, so points marked dead earlier can come back.
        Points(1).Alive = True
        Purge()
        Return FunctionResponse.OK
    End Function

    Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
        Return RemoveDuplicates(cApp.Tol.PointMerge)
    End Function

    ''' <summary>
    ''' Sorts on "X" or "Y" (anything else sorts on X).
    ''' </summary>
    Public Sub SortByCordinate(ByVal inAxis As String, Optional ByVal inAscending As Boolean = True)
        Dim n As Integer = Count()
        If n < 2 Then Exit Sub
        Dim keys(n - 1) As Double
        Dim items(n - 1) As sPoint2D
        For i As Integer = 1 To n
            items(i - 1) = Points(i)
            ' Under Option Compare Text, "y" selects the Y axis as well as "Y".
            keys(i - 1) = If(inAxis = "Y", Points(i).Y, Points(i).X)
        Next
        ' Array.Sort reorders items by the matching keys. The sort is not stable, so points with
        ' equal keys may swap places, and reversing for descending order reverses them as well.
        Array.Sort(keys, items)
        If Not inAscending Then Array.Reverse(items)
        For i As Integer = 1 To n
            Points(i) = items(i - 1)
        Next
    End Sub

    ''' <summary>
    ''' Sets the weight W (the level) of every point.
    ''' </summary>
    Public Sub AssignW(ByVal inW As Double)
        For i As Integer = 1 To Count()
            Points(i).W = inW
        Next
    End Sub

    Public Sub FlipAboutX()
        For i As Integer = 1 To Count()
            Points(i).FlipAboutX()
        Next
    End Sub

    Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
        ListEach(Points, Sub(e) e.DisplayTag = inTag)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
        ListEach(Points, Sub(e) e.Move(inDx, inDy))
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
        ListEach(Points, Sub(e) e.Rotate(inAngle))
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
        ListEach(Points, Sub(e) e.Rotate(inCX, inCY))
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
        ListEach(Points, Sub(e) e.Scale(inDx, inDy))
    End Sub

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        ListEach(Points, Sub(e) e.FlipAboutAxis(inAxis))
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        ListEach(Points, Sub(e) e.FlipAboutLine(inLine))
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        ListUpdateBounds(Points, inBound)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    ''' <summary>
    ''' Keeps the points inside (Inside) or outside (Outside) the polygon.
    ''' </summary>
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        ' All and None leave the list as it is. Any other value except Outside acts as Inside.
        If inRetain = ClipReturnTypes.All Or inRetain = ClipReturnTypes.None Then Exit Sub
        For i As Integer = 1 To Count()
            Dim inside As Boolean = inPg.CheckPointInside(Points(i))
            ' Every Alive flag is overwritten here, so points that were dead before but lie on the
            ' kept side are revived before Purge.
            Points(i).Alive = (inside = (inRetain <> ClipReturnTypes.Outside))
        Next
        Purge()
    End Sub

    Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
        ' Index must lie in 1..Count; the array is indexed directly, so an index outside the array
        ' throws.
        Points(Index).DrawProps = inProps
    End Sub

    Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
    End Sub

    Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
    End Sub

    ''' <summary>
    ''' inVal must hold an sPoint2D, or the CType conversion throws InvalidCastException.
    ''' </summary>
    Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
        Me(Index) = CType(inVal, sPoint2D)
    End Sub

    Private Function EntityItem(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
        Return Me(Index)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntities2D.Draw2D
        For i As Integer = 1 To Count()
            ' Dead points stay in the list but are not drawn; the result is True even when nothing
            ' is drawn.
            If Points(i).Alive Then Points(i).Draw2D(inPaper, inViewer)
        Next
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntities2D.WriteToXML
        ' A missing tag is filled in on this instance, so later writes from the same variable
        ' reuse "Points2D".
        If XMLTag = "" Then XMLTag = "Points2D"
        Return ListWriteToXML(Points, inFile, inTabs, XMLTag)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntities2D.ReadFromXML
        ' Clears the list first, so reading replaces the points rather than adding to them.
        ReDim Points(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            ' Option Compare Text makes these tag matches case-insensitive. A Point2DFull block is
            ' read by sPoint2D up to its own end tag, while Pt/Point is a single line of
            ' comma-separated values. Reading stops at inEndTag, at "/Points2D" or at end of file,
            ' and True is returned in every case.
            Select Case inFile.TagText
                Case "Point2DFull"
                    Dim p As New sPoint2D(0, 0)
                    p.ReadFromXML(inFile, "/Point2DFull")
                    Add(p)
                Case "Pt", "Point" : Add(New sPoint2D(inFile.AttributesDouble(",")) With {.Alive = True})
                Case inEndTag, "/Points2D" : Exit While
            End Select
        End While
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        For i As Integer = 1 To Count()
            ' Only alive points are written, matching Draw2D.
            If Points(i).Alive Then Points(i).WriteToGraphicFile(inGRF)
        Next
        Return FunctionResponse.OK
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
    End Function

End Structure
