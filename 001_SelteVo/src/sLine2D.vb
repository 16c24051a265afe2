Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' Straight segment from Pt1 to Pt2. Angles are counter-clockwise from +X; Rotate follows
''' sPoint2D.Rotate, so Move(-Pt1) then Rotate(AngleDeg) lays the line along +X.
''' </summary>
Public Structure sLine2D
    Implements iGraphicEntity2D

    Public IDName As String
    Public Pt1 As sPoint2D
    Public Pt2 As sPoint2D
    Public DrawProps As sDrawProperties
    Public TextProps As sTextProperties
    Public DispTag As String
    Public Tag As String
    Public Alive As Boolean
    Public Hidden As Boolean
    Public LevelZ As Double
    Public XMLTag As String
    Public Curve As sCurveSegment2D

    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double)
        Me.New(New sPoint2D(inX1, inY1), New sPoint2D(inX2, inY2))
    End Sub

    Public Sub New(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D)
        Pt1 = inPt1
        Pt2 = inPt2
        Alive = True
        DrawProps = New sDrawProperties(Color.Black)
    End Sub

    ''' <summary>
    ''' From inPt, inLength long at inAngleDeg (counter-clockwise from +X).
    ''' </summary>
    Public Sub New(ByVal inPt As sPoint2D, ByVal inAngleDeg As Double, ByVal inLength As Double)
        Me.New(inPt, New sPoint2D(inPt.X + inLength * Math.Cos(inAngleDeg / cApp.PI180), inPt.Y + inLength * Math.Sin(inAngleDeg / cApp.PI180)))
    End Sub

    ''' <summary>
    ''' Index 0 is skipped, as in sPoint2D: {0, x1, y1, x2, y2}.
    ''' </summary>
    Public Sub New(ByVal inVars() As Double)
        Me.New(0, 0, 0, 0)
        Dim u As Integer = inVars.GetUpperBound(0)
        If u > 0 Then Pt1.X = inVars(1)
        If u > 1 Then Pt1.Y = inVars(2)
        If u > 2 Then Pt2.X = inVars(3)
        If u > 3 Then Pt2.Y = inVars(4)
    End Sub

    Public Function Duplicate() As sLine2D
        Duplicate = Me
    End Function

    Public Function GetDx() As Double
        Return Pt2.X - Pt1.X
    End Function

    Public Function GetDy() As Double
        Return Pt2.Y - Pt1.Y
    End Function

    Public Function Length() As Double
        Return Pt1.DistanceFromPoint(Pt2)
    End Function

    Public Function AngleRad() As Double
        Return Math.Atan2(GetDy, GetDx)
    End Function

    Public Function AngleDeg() As Double
        Return AngleRad() * cApp.PI180
    End Function

    ''' <summary>
    ''' Turn from this line to inLine in degrees, in -180..180.
    ''' </summary>
    Public Function AngleToLineDeflected(ByVal inLine As sLine2D) As Double
        Dim a As Double = inLine.AngleDeg - AngleDeg()
        While a > 180 : a -= 360 : End While
        While a <= -180 : a += 360 : End While
        Return a
    End Function

    Public Property Pt1F() As PointF
        Get
            Return Pt1.PtF
        End Get
        Set(ByVal value As PointF)
            Pt1.PtF = value
        End Set
    End Property

    Public Property Pt2F() As PointF
        Get
            Return Pt2.PtF
        End Get
        Set(ByVal value As PointF)
            Pt2.PtF = value
        End Set
    End Property

    Public Function GetMidPoint() As sPoint2D
        Return New sPoint2D((Pt1.X + Pt2.X) / 2, (Pt1.Y + Pt2.Y) / 2)
    End Function

    ''' <summary>
    ''' inFraction 0 gives Pt1, 1 gives Pt2.
    ''' </summary>
    Public Function GetPointAtXFraction(ByVal inFraction As Double) As sPoint2D
        Return New sPoint2D(Pt1.X + GetDx() * inFraction, Pt1.Y + GetDy() * inFraction)
    End Function

    ''' <summary>
    ''' The point inDist from Pt1 towards Pt2 (beyond either end when outside 0..Length).
    ''' </summary>
    Public Function GetPointAtDist(ByVal inDist As Double) As sPoint2D
        Dim L As Double = Length()
        If L = 0 Then Return Pt1
        Return GetPointAtXFraction(inDist / L)
    End Function

    ''' <summary>
    ''' Foot of the perpendicular from inPt on the line through Pt1 and Pt2.
    ''' </summary>
    Public Function GetNormalProjectionPoint(ByVal inPt As sPoint2D) As sPoint2D
        Dim L2 As Double = GetDx() ^ 2 + GetDy() ^ 2
        If L2 = 0 Then Return Pt1
        Return GetPointAtXFraction(((inPt.X - Pt1.X) * GetDx() + (inPt.Y - Pt1.Y) * GetDy()) / L2)
    End Function

    Public Function IsAlongPositiveX() As Boolean
        Return Pt2.X >= Pt1.X
    End Function

    Public Sub Reverse()
        Dim t As sPoint2D = Pt1
        Pt1 = Pt2
        Pt2 = t
    End Sub

    Public Function HasCurve() As Boolean
        Return Curve IsNot Nothing AndAlso Curve.Points.Count > 1
    End Function

    ''' <summary>
    ''' The curve is created on first use, so the readers can fill it in place.
    ''' </summary>
    Public ReadOnly Property CurveSegment() As sCurveSegment2D
        Get
            If Curve Is Nothing Then Curve = New sCurveSegment2D
            Return Curve
        End Get
    End Property

    ''' <summary>
    ''' Lengthens (positive) or shortens (negative) the line by inD1 at Pt1 and inD2 at Pt2. With
    ''' inAsFraction the values are fractions of the present length.
    ''' </summary>
    Public Sub ExpandShrink(ByVal inD1 As Double, ByVal inD2 As Double, ByVal inAsFraction As Boolean)
        Dim L As Double = Length()
        If L = 0 Then Exit Sub
        If inAsFraction Then
            inD1 *= L
            inD2 *= L
        End If
        Dim ux As Double = GetDx() / L, uy As Double = GetDy() / L
        Pt1.Move(-ux * inD1, -uy * inD1)
        Pt2.Move(ux * inD2, uy * inD2)
    End Sub

    ''' <summary>
    ''' Parallel line at inDist to the left of the direction Pt1 to Pt2 (right when negative).
    ''' </summary>
    Public Function GetOffsetLine(ByVal inDist As Double) As sLine2D
        GetOffsetLine = Me
        Dim L As Double = Length()
        If L = 0 Then Exit Function
        Dim nx As Double = -GetDy() / L * inDist, ny As Double = GetDx() / L * inDist
        GetOffsetLine.Pt1.Move(nx, ny)
        GetOffsetLine.Pt2.Move(nx, ny)
    End Function

    ''' <summary>
    ''' Parallel line through inPt.
    ''' </summary>
    Public Function GetOffsetLine(ByVal inPt As sPoint2D) As sLine2D
        Dim L As Double = Length()
        If L = 0 Then Return Me
        Dim d As Double = (-(inPt.X - Pt1.X) * GetDy() + (inPt.Y - Pt1.Y) * GetDx()) / L
        Return GetOffsetLine(d)
    End Function

    ''' <summary>
    ''' inVal is a count of points when inBySpacing is False, else the spacing; the spacing is
    ''' evened out so the first point is Pt1 and the last Pt2.
    ''' </summary>
    Public Function GetPointsAlongLength(ByVal inVal As Double, ByVal inBySpacing As Boolean) As sPoints2D
        Dim L As Double = Length()
        Dim n As Integer
        If inBySpacing Then
            If inVal <= 0 Then n = 1 Else n = Math.Max(1, CInt(Math.Ceiling(L / inVal - cApp.Tol.PointMerge)))
        Else
            n = Math.Max(1, CInt(inVal) - 1)
        End If
        GetPointsAlongLength = New sPoints2D(n + 1)
        For i As Integer = 0 To n
            GetPointsAlongLength.Points(i + 1) = GetPointAtXFraction(i / n)
        Next
    End Function

    Public Function IsPointOnLine(ByVal inPt As sPoint2D, Optional ByVal inTol As Double = -1) As Boolean
        If inTol < 0 Then inTol = cApp.Tol.PointMerge
        Return mVectors.PointDistFromLineSegment2D(inPt, Pt1, Pt2) <= inTol
    End Function

    ''' <summary>
    ''' True when both ends of inLine lie on the infinite line through this one.
    ''' </summary>
    Public Function IsSameRayAsLine(ByVal inLine As sLine2D, Optional ByVal inTol As Double = -1) As Boolean
        If inTol < 0 Then inTol = cApp.Tol.PointMerge
        Return mVectors.PointDistFromRay2D(inLine.Pt1, Pt1, Pt2) <= inTol AndAlso mVectors.PointDistFromRay2D(inLine.Pt2, Pt1, Pt2) <= inTol
    End Function

    ''' <summary>
    ''' Same end points in either direction.
    ''' </summary>
    Public Function IsSameAsLine(ByVal inLine As sLine2D, Optional ByVal inTol As Double = -1) As Boolean
        If inTol < 0 Then inTol = cApp.Tol.PointMerge
        Return (Pt1.DistanceFromPoint(inLine.Pt1) <= inTol And Pt2.DistanceFromPoint(inLine.Pt2) <= inTol) Or
               (Pt1.DistanceFromPoint(inLine.Pt2) <= inTol And Pt2.DistanceFromPoint(inLine.Pt1) <= inTol)
    End Function

    ''' <summary>
    ''' Intersect (0) when the segments cross or touch, with the point in outPts(1); SameRay when
    ''' collinear, Parallel, or OutofSegment when only the extended lines meet (point still given).
    ''' </summary>
    Public Function CheckIntersectionWithLine(ByVal inLine As sLine2D, Optional ByRef outPts() As sPoint2D = Nothing) As LineLineChecks
        Return mVectors.SegmentIntersection2D(Me, inLine, outPts)
    End Function

    ''' <summary>
    ''' Moves the end nearer to the crossing of the two extended lines onto it.
    ''' </summary>
    Public Sub ExtendToMeet(ByVal inLine As sLine2D)
        Dim pts() As sPoint2D = Nothing
        Dim r As LineLineChecks = mVectors.SegmentIntersection2D(Me, inLine, pts)
        If r <> LineLineChecks.Intersect And r <> LineLineChecks.OutofSegment Then Exit Sub
        If Pt1.DistanceFromPoint(pts(1)) <= Pt2.DistanceFromPoint(pts(1)) Then
            Pt1.X = pts(1).X : Pt1.Y = pts(1).Y
        Else
            Pt2.X = pts(1).X : Pt2.Y = pts(1).Y
        End If
    End Sub

    ''' <summary>
    ''' Splits the line where inLines cross it; the pieces run from Pt1 to Pt2.
    ''' </summary>
    Public Function DevideByLines(ByVal inLines As sLines2D) As sLines2D
        Dim L As Double = Length()
        Dim ts As New List(Of Double) From {0.0#, 1.0#}
        For i As Integer = 1 To inLines.Count
            Dim pts() As sPoint2D = Nothing
            If CheckIntersectionWithLine(inLines.Lines(i), pts) = LineLineChecks.Intersect AndAlso L > 0 Then
                ts.Add(Pt1.DistanceFromPoint(pts(1)) / L)
            End If
        Next
        ts.Sort()
        DevideByLines = New sLines2D(0)
        For i As Integer = 1 To ts.Count - 1
            If (ts(i) - ts(i - 1)) * L > cApp.Tol.PointMerge Then
                Dim nl As sLine2D = Me
                nl.Pt1 = GetPointAtXFraction(ts(i - 1))
                nl.Pt2 = GetPointAtXFraction(ts(i))
                DevideByLines.Add(nl)
            End If
        Next
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        Pt1.Move(inDx, inDy)
        Pt2.Move(inDx, inDy)
        If Curve IsNot Nothing Then Curve.Points.Move(inDx, inDy)
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        Pt1.Rotate(inAngle)
        Pt2.Rotate(inAngle)
        If Curve IsNot Nothing Then Curve.Points.Rotate(inAngle)
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
        Pt1.Rotate(inCX, inCY)
        Pt2.Rotate(inCX, inCY)
        If Curve IsNot Nothing Then Curve.Points.Rotate(inCX, inCY)
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        Pt1.Scale(inDx, inDy)
        Pt2.Scale(inDx, inDy)
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        Pt1.UpdateBounds(inBound)
        Pt2.UpdateBounds(inBound)
    End Sub

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
        GetBounds = New sBounds2D(0)
        UpdateBounds(GetBounds)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D
        If Not Alive Or Hidden Then Return False
        inViewer.DrawLine(inPaper, DrawProps, Pt1.X, Pt1.Y, Pt2.X, Pt2.Y)
        Return True
    End Function

    ''' <summary>
    ''' Picked when the point is within twice the merge tolerance of the segment.
    ''' </summary>
    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        Return IsPointOnLine(New sPoint2D(inX, inY), 2 * cApp.Tol.PointMerge)
    End Function

    Public Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        Return inRect.CheckPointInside(Pt1) And inRect.CheckPointInside(Pt2)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName", "Caption" : IDName = inFile.ValString
                Case "Pt1" : Pt1 = New sPoint2D(inFile.AttributesDouble(","))
                Case "Pt2" : Pt2 = New sPoint2D(inFile.AttributesDouble(","))
                Case "LevelZ" : LevelZ = inFile.ValDouble
                Case "DispTag" : DispTag = inFile.ValString
                Case "Tag" : Tag = inFile.ValString
                Case "Hidden" : Hidden = inFile.ValBool
                Case "CurveSegment" : CurveSegment.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag, "/Line2D" : Exit While
            End Select
        End While
        Alive = True
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML
        If XMLTag = "" Then XMLTag = "Line2D"
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
            Pt1.WriteAttributesToXML(inFile, inTabs + 1, "Pt1")
            Pt2.WriteAttributesToXML(inFile, inTabs + 1, "Pt2")
            If LevelZ <> 0 Then .WriteValueLine("LevelZ", cApp.DblToStr(LevelZ), inTabs + 1)
            If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
            If Tag <> "" Then .WriteValueLine("Tag", Tag, inTabs + 1)
            If Hidden Then .WriteValueLine("Hidden", "True", inTabs + 1)
            If HasCurve() Then Curve.WriteToXML(inFile, inTabs + 1, "CurveSegment")
            .WriteNodeEnd(XMLTag, inTabs)
        End With
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        inGRF.WriteLine2D(Me)
        Return FunctionResponse.OK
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
        Pt1.FlipAboutAxis(inAxis)
        Pt2.FlipAboutAxis(inAxis)
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine
        Pt1.FlipAboutLine(inLine)
        Pt2.FlipAboutLine(inLine)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    ''' <summary>
    ''' A single line can hold one piece only: it keeps the longest retained piece, or dies.
    ''' </summary>
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        Dim lns As sLines2D = inPg.ClipLine(Me, inRetain)
        If lns.Count = 0 Then
            Alive = False
            Exit Sub
        End If
        Dim best As Integer = 1
        For i As Integer = 2 To lns.Count
            If lns.Lines(i).Length > lns.Lines(best).Length Then best = i
        Next
        Pt1 = lns.Lines(best).Pt1
        Pt2 = lns.Lines(best).Pt2
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
    End Sub

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        Return GrEntityTypes.sLine2D.ToString
    End Function

    ''' <summary>
    ''' PartailMatch when both ends match in either direction, else None.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf obj Is sLine2D AndAlso IsSameAsLine(CType(obj, sLine2D)) Then Return ObjectCompareResults.PartailMatch
        Return ObjectCompareResults.None
    End Function

End Structure

''' <summary>
''' Curved centre line of a beam, as a run of points from Pt1 to Pt2.
''' </summary>
Public Class sCurveSegment2D
    Public Points As New sPoints2D(0)

    ''' <summary>
    ''' Points along the curve at about inSpacing apart, ends included.
    ''' </summary>
    Public Function GetGeneratedPoints(ByVal inSpacing As Double) As sPoints2D
        Dim pl As New sPolyLine2D(Points.Points)
        Return pl.GetPointsAlongBoundary(Math.Max(1, CInt(Math.Ceiling(pl.Length / Math.Max(inSpacing, cApp.Tol.PointMerge)))) + 1, True)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Points = New sPoints2D(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Pt", "Point" : Points.Add(New sPoint2D(inFile.AttributesDouble(",")))
                Case inEndTag, "/CurveSegment" : Exit While
            End Select
        End While
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteNodeStart(inTag, inTabs)
        For i As Integer = 1 To Points.Count
            Points.Points(i).WriteAttributesToXML(inFile, inTabs + 1, "Pt")
        Next
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function
End Class
