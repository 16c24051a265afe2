Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' Open run of points (1-based in Points); distances are measured along it from the first point.
''' </summary>
Public Structure sPolyLine2D
    Implements iGraphicEntity2D

    ''' <summary>
    ''' Holds an open polyline as an sPoints2D together with the display attributes that each
    ''' derived segment inherits. GetLines splits the run into segments, which drawing, picking,
    ''' graphic-file output and offsetting all use. Length and GetPointAtDistance measure along the
    ''' run, and GetPointsAlongBoundary spaces points from them. GetOffsetPLine builds a parallel
    ''' run, and GetDoubleOffsetPLine joins two of those into a band outline. Transforms pass
    ''' straight to Points, while XML reading and writing use one "Pt" line per point, matched
    ''' without regard to case.
    ''' </summary>
    Public IDName As String
    ''' <summary>
    ''' sPoints2D wraps an array, so a plain copy of this structure shares its points with the
    ''' original; use Duplicate for an independent copy.
    ''' </summary>
    Public Points As sPoints2D
    Public DrawProps As sDrawProperties
    Public TextProps As sTextProperties
    Public DispTag As String
    Public Tag As String
    Public Alive As Boolean
    Public LevelZ As Double
    Public XMLTag As String

    Public Sub New(ByVal inCount As Integer)
        Points = New sPoints2D(inCount)
        Alive = True
        DrawProps = New sDrawProperties(Color.Black)
    End Sub

    ''' <summary>
    ''' inPts is 1-based, as sPoints2D.Points.
    ''' </summary>
    Public Sub New(ByVal inPts() As sPoint2D)
        Points = New sPoints2D(inPts)
        Alive = True
        DrawProps = New sDrawProperties(Color.Black)
    End Sub

    Public Sub New(ByVal inLine As sLine2D)
        ' Slot 0 is the unused placeholder of the 1-based list, so the line becomes a two-point
        ' run. The line's draw properties then replace the black default.
        Me.New(New sPoint2D() {New sPoint2D, inLine.Pt1, inLine.Pt2})
        DispTag = inLine.DispTag
        LevelZ = inLine.LevelZ
        DrawProps = inLine.DrawProps
    End Sub

    Public Function Duplicate() As sPolyLine2D
        Duplicate = Me
        ' Without this the copy and the original would share one point array.
        Duplicate.Points = Points.Duplicate
    End Function

    Public Function GetLines() As sLines2D
        ' n points give n - 1 segments, each taking this run's DispTag, LevelZ and DrawProps.
        ' Fewer than two points give an empty list.
        GetLines = New sLines2D(0)
        For i As Integer = 1 To Points.Count - 1
            Dim ln As New sLine2D(Points.Points(i), Points.Points(i + 1))
            ln.DispTag = DispTag
            ln.LevelZ = LevelZ
            ln.DrawProps = DrawProps
            GetLines.Add(ln)
        Next
    End Function

    Public Function Length() As Double
        ' The function variable starts at 0, so a run of fewer than two points has length 0.
        For i As Integer = 1 To Points.Count - 1
            Length += Points.Points(i).DistanceFromPoint(Points.Points(i + 1))
        Next
    End Function

    ''' <summary>
    ''' The point at inDist along the run; beyond either end the end segment is extended.
    ''' </summary>
    Public Function GetPointAtDistance(ByVal inDist As Double) As sPoint2D
        Dim n As Integer = Points.Count
        If n = 0 Then Return New sPoint2D(0, 0)
        If n = 1 Then Return Points.Points(1)
        Dim run As Double = 0
        For i As Integer = 1 To n - 1
            Dim seg As New sLine2D(Points.Points(i), Points.Points(i + 1))
            Dim L As Double = seg.Length
            ' Zero-length segments are skipped. The last real segment also takes any distance
            ' beyond the run, so its fraction goes above 1. For (0,0),(3,0),(3,4) and inDist 5:
            ' the first segment (L 3) is passed with run 3, then the second gives fraction (5 - 3)
            ' / 4 = 0.5. A negative inDist lands on the first segment with a negative fraction.
            If (inDist <= run + L Or i = n - 1) And L > 0 Then Return seg.GetPointAtXFraction((inDist - run) / L)
            run += L
        Next
        ' Reached only when no later segment has length, so the last point stands in.
        Return Points.Points(n)
    End Function

    ''' <summary>
    ''' Distance along the run to the foot of inPt on the nearest segment.
    ''' </summary>
    Public Function GetDistAtPoint(ByVal inPt As sPoint2D) As Double
        Dim best As Double = Double.MaxValue, run As Double = 0
        For i As Integer = 1 To Points.Count - 1
            Dim a As sPoint2D = Points.Points(i), b As sPoint2D = Points.Points(i + 1)
            Dim L As Double = a.DistanceFromPoint(b)
            Dim d As Double = mVectors.PointDistFromLineSegment2D(inPt, a, b)
            ' A strict < keeps the earlier segment on ties. Runs with fewer than two points return
            ' 0.
            If d < best Then
                best = d
                Dim t As Double = 0
                ' t is the projection of inPt onto the segment, clamped to 0..L. For
                ' (0,0),(4,0),(4,4) and inPt (5,2): the second segment is nearest (distance 1,
                ' against about 2.24), run is 4 and t = (1*0 + 2*4) / 4 = 2, giving 6.
                If L > 0 Then t = Math.Max(0, Math.Min(L, ((inPt.X - a.X) * (b.X - a.X) + (inPt.Y - a.Y) * (b.Y - a.Y)) / L))
                GetDistAtPoint = run + t
            End If
            run += L
        Next
    End Function

    ''' <summary>
    ''' inCount points spread evenly along the run, the two ends included (with inIncludeEnds
    ''' False they sit in the middle of equal parts).
    ''' </summary>
    Public Function GetPointsAlongBoundary(ByVal inCount As Integer, ByVal inIncludeEnds As Boolean) As sPoints2D
        GetPointsAlongBoundary = New sPoints2D(Math.Max(inCount, 0))
        Dim L As Double = Length()
        For i As Integer = 1 To inCount
            Dim d As Double
            If inIncludeEnds Then
                ' With L = 10 and inCount 3 the distances are 0, 5 and 10; a single point goes to
                ' the start.
                d = If(inCount = 1, 0, L * (i - 1) / (inCount - 1))
            Else
                ' With L = 10 and inCount 3 the distances are about 1.67, 5 and 8.33. An inCount
                ' of 0 or less gives an empty list.
                d = L * (i - 0.5) / inCount
            End If
            GetPointsAlongBoundary.Points(i) = GetPointAtDistance(d)
            GetPointsAlongBoundary.Points(i).Alive = True
        Next
    End Function

    ''' <summary>
    ''' Parallel run at inDist to the left (right when negative), corners mitred.
    ''' </summary>
    Public Function GetOffsetPLine(ByVal inDist As Double) As sPolyLine2D
        ' Starting from a copy keeps the point count and every attribute. A run of fewer than two
        ' points is returned unchanged.
        GetOffsetPLine = Duplicate()
        Dim segs As sLines2D = GetLines()
        Dim n As Integer = segs.Count
        If n = 0 Then Exit Function
        For i As Integer = 1 To n
            segs.Lines(i) = segs.Lines(i).GetOffsetLine(inDist)
        Next
        GetOffsetPLine.Points.Points(1) = segs.Lines(1).Pt1
        For i As Integer = 1 To n - 1
            Dim pts() As sPoint2D = Nothing
            ' Each inner corner is where neighbouring offset segments meet, even beyond their ends
            ' (the mitre). When they have no usable crossing, for example when they are parallel,
            ' the end of the earlier offset segment is used.
            Dim r As LineLineChecks = segs.Lines(i).CheckIntersectionWithLine(segs.Lines(i + 1), pts)
            If r = LineLineChecks.Intersect Or r = LineLineChecks.OutofSegment Then
                GetOffsetPLine.Points.Points(i + 1) = pts(1)
            Else
                GetOffsetPLine.Points.Points(i + 1) = segs.Lines(i).Pt2
            End If
        Next
        GetOffsetPLine.Points.Points(n + 1) = segs.Lines(n).Pt2
    End Function

    ''' <summary>
    ''' Closed outline of a band inWidth wide centred on the run: the left side forwards, then the
    ''' right side backwards, back to the start.
    ''' </summary>
    Public Function GetDoubleOffsetPLine(ByVal inWidth As Double) As sPolyLine2D
        Dim lft As sPolyLine2D = GetOffsetPLine(inWidth / 2), rgt As sPolyLine2D = GetOffsetPLine(-inWidth / 2)
        GetDoubleOffsetPLine = Duplicate()
        ' The duplicate keeps the result from sharing its point array with lft.
        GetDoubleOffsetPLine.Points = lft.Points.Duplicate
        For i As Integer = rgt.Points.Count To 1 Step -1
            GetDoubleOffsetPLine.Points.Add(rgt.Points.Points(i))
        Next
        ' n points give 2n + 1 points: n on the left side, n on the right side reversed, and the
        ' first left point again to close the band. An empty run gets no closing point.
        If lft.Points.Count > 0 Then GetDoubleOffsetPLine.Points.Add(lft.Points.Points(1))
    End Function

    ''' <summary>
    ''' Drops repeated points and points on a straight run between their neighbours.
    ''' </summary>
    Public Sub RemoveIntermediatePoints()
        Dim n As Integer = Points.Count
        ' Runs of fewer than three points are left as they are.
        If n < 3 Then Exit Sub
        Dim keep As New sPoints2D(0)
        keep.Add(Points.Points(1))
        For i As Integer = 2 To n - 1
            ' a is the last kept point, so after a point is dropped the next one is still tested
            ' against the same anchor.
            Dim a As sPoint2D = keep.Points(keep.Count), b As sPoint2D = Points.Points(i), c As sPoint2D = Points.Points(i + 1)
            If b.CheckOnPoint(a) Then Continue For
            ' b is dropped only when it lies on the line from a to c and the direction does not
            ' reverse there (dot product at least 0); a turn-back point is kept. For
            ' (0,0),(1,0),(2,0),(2,1): (1,0) is dropped, and (2,0) stays because it is not on the
            ' line from (0,0) to (2,1).
            If CheckThreePointsColinear2D(a, b, c) AndAlso ((b.X - a.X) * (c.X - b.X) + (b.Y - a.Y) * (c.Y - b.Y)) >= 0 Then Continue For
            keep.Add(b)
        Next
        ' The first and last points are always kept, even if the last one equals the point kept
        ' before it.
        keep.Add(Points.Points(n))
        Points = keep
    End Sub

    Public Sub MirrorAboutX()
        Points.FlipAboutAxis(FlipAxisTypes.GlobalX, False)
    End Sub

    Public Sub MirrorAboutY()
        Points.FlipAboutAxis(FlipAxisTypes.GlobalY, False)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        Points.Move(inDx, inDy)
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        Points.Rotate(inAngle)
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
        Points.Rotate(inCX, inCY)
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        Points.Scale(inDx, inDy)
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        Points.UpdateBounds(inBound)
    End Sub

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
        ' The result is built by folding every point into freshly created bounds.
        GetBounds = New sBounds2D(0)
        UpdateBounds(GetBounds)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D
        ' A dead polyline draws nothing and returns False. The Alive flags of single points are
        ' not checked here, and every segment uses the one DrawProps.
        If Not Alive Then Return False
        For i As Integer = 1 To Points.Count - 1
            inViewer.DrawLine(inPaper, DrawProps, Points.Points(i).X, Points.Points(i).Y, Points.Points(i + 1).X, Points.Points(i + 1).Y)
        Next
        Return True
    End Function

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        ' A hit on any segment selects the whole run; runs of fewer than two points are never hit.
        Dim lns As sLines2D = GetLines()
        For i As Integer = 1 To lns.Count
            If lns.Lines(i).SelectAtPoint(inX, inY) Then Return True
        Next
        Return False
    End Function

    Public Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        For i As Integer = 1 To Points.Count
            If Not inRect.CheckPointInside(Points.Points(i)) Then Return False
        Next
        ' Every point must lie inside the rectangle, and an empty run is never selected.
        Return Points.Count > 0
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML
        ' Points and Alive are reset, while fields with no tag in the file keep their values.
        ' "Caption" is read into IDName as well.
        Points = New sPoints2D(0)
        Alive = True
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName", "Caption" : IDName = inFile.ValString
                Case "LevelZ" : LevelZ = inFile.ValDouble
                Case "DispTag" : DispTag = inFile.ValString
                Case "Tag" : Tag = inFile.ValString
                Case "Pt", "Point" : Points.Add(New sPoint2D(inFile.AttributesDouble(",")) With {.Alive = True})
                Case inEndTag, "/PolyLine2D" : Exit While
            End Select
        End While
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML
        ' A missing tag is filled in on this instance for later writes.
        If XMLTag = "" Then XMLTag = "PolyLine2D"
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            ' Only non-empty text and a nonzero LevelZ are written. DrawProps and TextProps are
            ' not written.
            If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
            If LevelZ <> 0 Then .WriteValueLine("LevelZ", cApp.DblToStr(LevelZ), inTabs + 1)
            If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
            If Tag <> "" Then .WriteValueLine("Tag", Tag, inTabs + 1)
            For i As Integer = 1 To Points.Count
                Points.Points(i).WriteAttributesToXML(inFile, inTabs + 1, "Pt")
            Next
            .WriteNodeEnd(XMLTag, inTabs)
        End With
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        ' The run is written as its separate segments, not as one polyline.
        Return GetLines.WriteToGraphicFile(inGRF)
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
    End Function

    Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
        Get
            Return DispTag
        End Get
        Set(ByVal value As String)
            DispTag = value
        End Set
    End Property

    Public Property DrawProperties As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            Return DrawProps
        End Get
        Set(ByVal value As sDrawProperties)
            DrawProps = value
        End Set
    End Property

    Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            Return TextProps
        End Get
        Set(ByVal value As sTextProperties)
            TextProps = value
        End Set
    End Property

    ''' <summary>
    ''' Stored only to satisfy the interface; Draw2D does not draw arrows.
    ''' </summary>
    Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
    Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd

    Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            Return Alive
        End Get
        Set(ByVal value As Boolean)
            Alive = value
        End Set
    End Property

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
        Points.FlipAboutAxis(inAxis, False)
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine
        Points.FlipAboutLine(inLine, False)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub

    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
    End Sub

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        Return GrEntityTypes.sPolyline2D.ToString
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return ObjectCompareResults.None
    End Function

End Structure
