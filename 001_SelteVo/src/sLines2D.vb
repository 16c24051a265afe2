Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' 1-based list of lines: Lines(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sLines2D
    Implements iGraphicEntities2D

    Public Lines() As sLine2D
    Public XMLTag As String
    ''' <summary>
    ''' When set, dividing also drops the pieces that repeat one another, so overlapping lines along
    ''' one ray are left once.
    ''' </summary>
    Public MergeWithinLine As Boolean

    Public Sub New(ByVal inCount As Integer)
        ' Negative counts become 0, leaving at least the unused slot 0.
        ReDim Lines(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer Implements iGraphicEntities2D.Count
        Return ListCount(Lines)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sLine2D
        Get
            Return ListItem(Lines, Index)
        End Get
        Set(ByVal value As sLine2D)
            ListSetItem(Lines, Index, value)
        End Set
    End Property

    Public ReadOnly Property Items() As sLine2D()
        Get
            ' The Count() result is discarded. The array itself is returned, slot 0 included, and
            ' since arrays are references, writes through it change this list.
            Count()
            Return Lines
        End Get
    End Property

    Public Sub Add(ByVal inLine As sLine2D)
        ListAdd(Lines, inLine)
    End Sub

    Public Sub Add(ByVal inLines As sLines2D)
        ListAddAll(Lines, inLines.Lines)
    End Sub

    Public Function Duplicate() As sLines2D
        Duplicate = Me
        If Lines IsNot Nothing Then Duplicate.Lines = CType(Lines.Clone, sLine2D())
    End Function

    ''' <summary>
    ''' Drops the lines whose Alive is False.
    ''' </summary>
    Public Sub Purge()
        ListKeep(Lines, Function(x As sLine2D) x.Alive)
    End Sub

    ''' <summary>
    ''' Drops lines shorter than the merge tolerance or with coordinates that are not numbers.
    ''' </summary>
    Public Sub RemoveInvalid()
        For i As Integer = 1 To Count()
            With Lines(i)
                ' And evaluates both validity checks. A line with invalid ends, or a length at or
                ' below cApp.Tol.PointMerge, is marked dead, and Purge then drops it along with
                ' any lines already dead.
                If Not (.Pt1.IsValid And .Pt2.IsValid) OrElse .Length <= cApp.Tol.PointMerge Then .Alive = False
            End With
        Next
        Purge()
    End Sub

    ''' <summary>
    ''' Drops every line that repeats an earlier one (same ends in either direction).
    ''' </summary>
    Public Sub RemoveDuplicate()
        For i As Integer = 2 To Count()
            For j As Integer = 1 To i - 1
                If Lines(j).Alive AndAlso Lines(i).IsSameAsLine(Lines(j)) Then
                    Lines(i).Alive = False
                    Exit For
                End If
            Next
        Next
        Purge()
    End Sub

    Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
        RemoveDuplicate()
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Splits every line where the others cross it or where a collinear line ends on it. With
    ''' inSkipSameTag, lines sharing a non-empty Tag do not split one another.
    ''' </summary>
    Public Sub DevideForSelfIntersections(Optional ByVal inSkipSameTag As Boolean = False)
        ' The lines are split against a copy of themselves, so each line also meets its own copy.
        ' If that copy adds breaks at the line's own ends, they repeat 0 or 1 and leave
        ' zero-length gaps, which the length test skips.
        Dim other As sLines2D = Duplicate()
        DevideForLineIntersections(other, inSkipSameTag)
    End Sub

    ''' <summary>
    ''' Splits every line where a line of inLines crosses it or where a collinear line ends on it.
    ''' </summary>
    Public Sub DevideForLineIntersections(ByVal inLines As sLines2D, Optional ByVal inSkipSameTag As Boolean = False)
        ' Pieces go to a new list and replace Lines only at the end, so the loop always reads the
        ' original lines.
        Dim result As New sLines2D(0)
        For i As Integer = 1 To Count()
            Dim ln As sLine2D = Lines(i)
            Dim L As Double = ln.Length
            ' Break points are kept as fractions t of the length from Pt1, seeded with both ends
            ' so that an uncut line comes out whole.
            Dim ts As New List(Of Double) From {0.0#, 1.0#}
            ' A zero-length line gets no breaks, and its single gap of 0 fails the length test, so
            ' it is dropped from the result.
            If L > 0 Then
                For j As Integer = 1 To inLines.Count
                    Dim oth As sLine2D = inLines.Lines(j)
                    ' With inSkipSameTag, only a non-empty Tag shared by both lines skips the
                    ' pair; lines with empty tags still split one another. Option Compare Text
                    ' makes this tag match ignore case.
                    If inSkipSameTag AndAlso ln.Tag <> "" AndAlso ln.Tag = oth.Tag Then Continue For
                    Dim pts() As sPoint2D = Nothing
                    Select Case ln.CheckIntersectionWithLine(oth, pts)
                        Case LineLineChecks.Intersect
                            ' pts is 1-based, so pts(1) is the crossing point; its distance from
                            ' Pt1 divided by L gives t.
                            ts.Add(ln.Pt1.DistanceFromPoint(pts(1)) / L)
                        Case LineLineChecks.SameRay
                            ' For a collinear line, only those of its ends that lie on this line
                            ' become breaks; ends beyond it are ignored.
                            For Each p As sPoint2D In New sPoint2D() {oth.Pt1, oth.Pt2}
                                If ln.IsPointOnLine(p) Then ts.Add(ln.Pt1.DistanceFromPoint(p) / L)
                            Next
                    End Select
                Next
            End If
            ' Worked example: ln runs from (0,0) to (10,0). A line crossing at (4,0) and a
            ' collinear one from (7,0) to (15,0) give ts = 0, 0.4, 0.7, 1, which yields the pieces
            ' (0,0)-(4,0), (4,0)-(7,0) and (7,0)-(10,0).
            ts.Sort()
            For k As Integer = 1 To ts.Count - 1
                ' Neighbouring breaks closer than cApp.Tol.PointMerge, such as two lines crossing
                ' at one point, yield no piece, so repeated t values never create zero-length
                ' lines.
                If (ts(k) - ts(k - 1)) * L > cApp.Tol.PointMerge Then
                    Dim nl As sLine2D = ln
                    nl.Pt1 = ln.GetPointAtXFraction(ts(k - 1))
                    nl.Pt2 = ln.GetPointAtXFraction(ts(k))
                    result.Add(nl)
                End If
            Next
        Next
        Lines = result.Lines
        ' With MergeWithinLine, overlapping collinear lines leave identical pieces that
        ' RemoveDuplicate then drops. A from (0,0) to (10,0) and B from (5,0) to (15,0) both yield
        ' (5,0)-(10,0), which is kept once.
        If MergeWithinLine Then RemoveDuplicate()
    End Sub

    ''' <summary>
    ''' End points of all lines, each once.
    ''' </summary>
    Public Function GetUniquePoints() As sPoints2D
        ' Each end is tested with CheckOnPoint against the points collected so far. Of
        ' near-coincident ends, the first in line order is kept, with Pt1 taken before Pt2.
        GetUniquePoints = New sPoints2D(0)
        For i As Integer = 1 To Count()
            For Each p As sPoint2D In New sPoint2D() {Lines(i).Pt1, Lines(i).Pt2}
                Dim found As Boolean = False
                For k As Integer = 1 To GetUniquePoints.Count
                    If GetUniquePoints.Points(k).CheckOnPoint(p) Then found = True : Exit For
                Next
                If Not found Then GetUniquePoints.Add(p)
            Next
        Next
    End Function

    Private Sub SortBy(ByVal inKeys() As Double, ByVal inAscending As Boolean)
        Dim n As Integer = Count()
        If n < 2 Then Exit Sub
        ' The 1-based lines are copied into a 0-based array so Array.Sort can reorder them
        ' alongside inKeys, which is reordered too, and then copied back into slots 1 to n.
        ' Array.Sort is not stable, so lines with equal keys may change order. Descending order
        ' reverses the ascending result, ties included.
        Dim items(n - 1) As sLine2D
        Array.Copy(Lines, 1, items, 0, n)
        Array.Sort(inKeys, items)
        If Not inAscending Then Array.Reverse(items)
        Array.Copy(items, 0, Lines, 1, n)
    End Sub

    ''' <summary>
    ''' Sorts on the "X" or "Y" of Pt1.
    ''' </summary>
    Public Sub SortByStartPOint(ByVal inAxis As String, Optional ByVal inAscending As Boolean = True)
        Dim n As Integer = Count()
        If n < 2 Then Exit Sub
        Dim keys(n - 1) As Double
        For i As Integer = 1 To n
            ' Only "Y" selects the Y coordinate, matched without case under Option Compare Text;
            ' any other text sorts by X.
            keys(i - 1) = If(inAxis = "Y", Lines(i).Pt1.Y, Lines(i).Pt1.X)
        Next
        SortBy(keys, inAscending)
    End Sub

    ''' <summary>
    ''' Sorts on the "X" or "Y" of the mid point.
    ''' </summary>
    Public Sub SortByMidPOint(ByVal inAxis As String, Optional ByVal inAscending As Boolean = True)
        Dim n As Integer = Count()
        If n < 2 Then Exit Sub
        Dim keys(n - 1) As Double
        For i As Integer = 1 To n
            ' Same axis rule as SortByStartPOint, keyed on the mid point of each line.
            keys(i - 1) = If(inAxis = "Y", Lines(i).GetMidPoint.Y, Lines(i).GetMidPoint.X)
        Next
        SortBy(keys, inAscending)
    End Sub

    Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
        ListEach(Lines, Sub(e) e.DisplayTag = inTag)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
        ListEach(Lines, Sub(e) e.Move(inDx, inDy))
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
        ListEach(Lines, Sub(e) e.Rotate(inAngle))
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
        ListEach(Lines, Sub(e) e.Rotate(inCX, inCY))
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
        ListEach(Lines, Sub(e) e.Scale(inDx, inDy))
    End Sub

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        ' inFlipAsGroup is not passed on, so each line flips by itself, as in FlipAboutLine below.
        ListEach(Lines, Sub(e) e.FlipAboutAxis(inAxis))
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        ListEach(Lines, Sub(e) e.FlipAboutLine(inLine))
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        ListUpdateBounds(Lines, inBound)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    ''' <summary>
    ''' Replaces each line by its pieces inside (or outside) the polygon.
    ''' </summary>
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Dim r As New sLines2D(0)
        For i As Integer = 1 To Count()
            ' Results gather in a new list and replace Lines at the end, so the loop reads only
            ' the unclipped lines.
            r.Add(inPg.ClipLine(Lines(i), inRetain))
        Next
        Lines = r.Lines
    End Sub

    Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
        ' These write the array element directly, so Index must lie within the array.
        Lines(Index).DrawProps = inProps
    End Sub

    Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
        Lines(Index).TextProps = inProps
    End Sub

    Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
        ListSetItemArrows(Lines, Index, inAr1, inAr2)
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
    End Sub

    Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
        ' Under Option Strict Off, CType fails at run time when inVal is not an sLine2D.
        Me(Index) = CType(inVal, sLine2D)
    End Sub

    Private Function EntityItem(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
        Return Me(Index)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntities2D.Draw2D
        Return ListDraw2D(Lines, inPaper, inViewer)
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntities2D.WriteToXML
        If XMLTag = "" Then XMLTag = "Lines2D"
        inFile.WriteNodeStart(XMLTag, inTabs)
        For i As Integer = 1 To Count()
            ' Dead lines are left out. Each written line is given the tag "Line2D" that
            ' ReadFromXML looks for, and that tag is stored back into the list.
            If Lines(i).Alive Then
                Lines(i).XMLTag = "Line2D"
                Lines(i).WriteToXML(inFile, inTabs + 1)
            End If
        Next
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntities2D.ReadFromXML
        ' Existing lines are cleared first, so the list holds only what the file supplies. Each
        ' "Line2D" node is read into a fresh zero line and appended, until inEndTag or "/Lines2D".
        ReDim Lines(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Line2D"
                    Dim ln As New sLine2D(0, 0, 0, 0)
                    ln.ReadFromXML(inFile, "/Line2D")
                    Add(ln)
                Case inEndTag, "/Lines2D" : Exit While
            End Select
        End While
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        For i As Integer = 1 To Count()
            ' Dead or Hidden lines are not written; the result is OK either way.
            If Lines(i).Alive And Not Lines(i).Hidden Then Lines(i).WriteToGraphicFile(inGRF)
        Next
        Return FunctionResponse.OK
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
    End Function

End Structure
