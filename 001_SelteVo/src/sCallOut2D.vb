' Holds a 2D callout, which is caption text tied to drawing points by leaders, arrows, extent
' lines or a dimension line, and renders it either to a GDI+ Graphics through a viewer or to a
' graphic-file writer. COType picks the geometry: Draw2D and WriteToGraphicFile each dispatch to
' one private routine per callout type, and the extent routines share a text-with-leader helper
' that places the caption from TextOffset. The constructors and MakeTwoDotCall set COType, the
' arrows and the point layout those routines expect, and ReadFromXML and WriteToXML persist the
' same fields as tagged lines. Move, Rotate and Scale always transform MarkPt but touch Points
' only when PointsGlobal is set. The render routines rewrite TextPt angle, alignment and reference
' point on every pass, so those values reflect the last render.
Option Compare Text
Option Strict On

Imports System.Drawing

Public Structure sCallOut2D
    Implements iGraphicEntity2D
    Public IDName As String 'Identifying name for the callout ...
    'Like a Tag, but more permanant ...
    Public MarkPt As sPoint2D
    Public TextPt As sTextBox
    ''' <summary>
    ''' One-based point list whose meaning depends on COType: for TextPointer, 1 is the caption
    ''' anchor, 2 the elbow and 3 the marked point; for TwoDotCall, 1 and 2 are the spec points and
    ''' 3 and 4 the dimension line ends; for the extent types, 1 and 2 define the line and any
    ''' further points become dots or extra ticks.
    ''' </summary>
    Public Points As sPoints2D
    Public COType As CallOutTypes
    Public Arrow1 As sArrowHead
    Public Arrow2 As sArrowHead
    Public DrawProps As sDrawProperties
    Public DispTag As String
    Public MembTag As String
    ''' <summary>
    ''' When False, Move, Rotate, Scale and UpdateBounds leave Points untouched; only MarkPt follows
    ''' the transform. It is written to XML only when True.
    ''' </summary>
    Public PointsGlobal As Boolean
    ''' <summary>
    ''' Caption placement as fractions of the reference line length in that line's own frame: X
    ''' along the line from Pt1, Y across it. An X of zero is read as 0.5, the midpoint.
    ''' </summary>
    Public TextOffset As sPoint2D
    Public Alive As Boolean
    Public Tag As String 'modified 3/2019 - for inheriting from iGraphicEntity2D
    Public XMLTag As String
    'Tracking for edited callouts ...
    Public Edited As Boolean
    Public PtsPrev As sPoints2D
    Public TextPrev As String
    Public MarkPtPrev As sPoint2D
    Public TextOffsetPrev As sPoint2D

    ''' <summary>
    ''' Builds a text pointer whose Points(1) keeps its default value and whose points are not
    ''' global, so later transforms move only MarkPt.
    ''' </summary>
    Public Sub New(ByVal inCap As String)
        Arrow1 = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
        Arrow2 = New sArrowHead(ArrowHeadTypes.None, 1.0, 0.75)
        COType = CallOutTypes.TextPointer
        TextPt = New sTextBox(inCap)
        TextPt.Alive = True
        PointsGlobal = False
        Alive = True
        ' Points 2 and 3 form a unit elbow; Points(1), the caption anchor, is left at the
        ' structure default.
        Points = New sPoints2D(3)
        Points(2) = New sPoint2D(1.0, 0.0)
        Points(3) = New sPoint2D(1.0, 1.0)
        DrawProps = New sDrawProperties(System.Drawing.Color.Green)
    End Sub

    ''' <summary>
    ''' Builds a text pointer in global coordinates: the mark sits at (inX0, inY0), the elbow is
    ''' straight above or below it by inDy, and the caption anchor is offset by both deltas.
    ''' </summary>
    Public Sub New(ByVal inCap As String, ByVal inX0 As Double, ByVal inY0 As Double, ByVal inDx As Double, ByVal inDy As Double)
        Arrow1 = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
        Arrow2 = New sArrowHead(ArrowHeadTypes.None, 1.0, 0.75)
        COType = CallOutTypes.TextPointer
        TextPt = New sTextBox(inCap)
        PointsGlobal = True
        Alive = True
        TextPt.Alive = True
        MarkPt = New sPoint2D(inX0, inY0)
        Points = New sPoints2D(3)
        ' Example: X0=2, Y0=3, Dx=4, Dy=1 gives anchor (6,4), elbow (2,4) and mark (2,3), so
        ' Points(3) coincides with MarkPt.
        Points(1) = New sPoint2D(inX0 + inDx, inY0 + inDy)
        Points(2) = New sPoint2D(inX0, inY0 + inDy)
        Points(3) = New sPoint2D(inX0, inY0)
    End Sub

    ''' <summary>
    ''' Same shape as the previous constructor, but built about the origin and then turned so the
    ''' whole callout and its caption follow inAngle.
    ''' </summary>
    Public Sub New(ByVal inCap As String, ByVal inX0 As Double, ByVal inY0 As Double, ByVal inDx As Double, ByVal inDy As Double, ByVal inAngle As Double)
        Arrow1 = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
        Arrow2 = New sArrowHead(ArrowHeadTypes.None, 1.0, 0.75)
        COType = CallOutTypes.TextPointer
        TextPt = New sTextBox(inCap)
        PointsGlobal = True
        Alive = True
        TextPt.Alive = True
        MarkPt = New sPoint2D(inX0, inY0)
        Points = New sPoints2D(3)
        Points(1) = New sPoint2D(inDx, inDy)
        Points(2) = New sPoint2D(0.0, inDy)
        Points(3) = New sPoint2D(0.0, 0.0)
        ' The rotation is applied before the move, while the shape still sits about the origin, so
        ' the mark point ends at (inX0, inY0) once moved; swapping these two calls would rotate
        ' the already placed points instead.
        Points.Rotate(-inAngle)
        Points.Move(inX0, inY0)
        TextPt.Angle = inAngle
    End Sub

    ''' <summary>
    ''' Multi-point callout: Points(1) anchors the caption, Points 2 and 3 form the lead line and
    ''' tick, and each extra point receives its own tick.
    ''' </summary>
    Public Sub New(ByVal inCap As String, ByVal inPts As sPoints2D)
        Arrow1 = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
        Arrow2 = New sArrowHead(ArrowHeadTypes.None, 1.0, 0.75)
        COType = CallOutTypes.MultiPoint
        TextPt = New sTextBox(inCap)
        TextPt.Alive = True
        PointsGlobal = True
        Alive = True
        Points = inPts
    End Sub

    'ADDED - 1/2016 -----------------------------------------------------
    Public Sub MakeTwoDotCall(ByVal inCap As String, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inCallPt1 As sPoint2D, ByVal inCallPt2 As sPoint2D)
        ' The caption is not placed here; DrawTwoDotCall and WriteTwoDotCallToFile hand it to a
        ' dimension line drawn between Points 3 and 4.
        COType = CallOutTypes.TwoDotCall
        TextPt = New sTextBox(inCap)
        Arrow1 = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
        ' Both ends carry simple arrows, unlike the other constructors, because the dimension line
        ' is capped at both ends.
        Arrow2 = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
        Points = New sPoints2D(4)
        Points(1) = inPt1
        Points(2) = inPt2
        Points(3) = inCallPt1
        Points(4) = inCallPt2
        PointsGlobal = True
        Alive = True
        TextPt.Alive = True
    End Sub
    ''' <summary>
    ''' Variant that derives the dimension line ends by offsetting both spec points by the same
    ''' (inDx, inDy), keeping the line parallel to them; e.g. spec points (0,0) and (4,0) with an
    ''' offset of (0,2) give ends (0,2) and (4,2).
    ''' </summary>
    Public Sub MakeTwoDotCall(ByVal inCap As String, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inDx As Double, ByVal inDy As Double)
        COType = CallOutTypes.TwoDotCall
        TextPt = New sTextBox(inCap)
        Arrow1 = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
        Arrow2 = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
        Points = New sPoints2D(4)
        Points(1) = inPt1
        Points(2) = inPt2
        Points(3) = inPt1
        Points(4) = inPt2
        ' Points 3 and 4 start as copies of the spec points and are shifted in place through the
        ' backing array.
        Points.Points(3).Move(inDx, inDy)
        Points.Points(4).Move(inDx, inDy)
        PointsGlobal = True
        Alive = True
        TextPt.Alive = True
        ' Only this overload sets a text offset; the other one leaves TextOffset as it was.
        TextOffset = New sPoint2D(0.3, 0.0)
    End Sub

    ''' <summary>
    ''' Dispatches on COType when the callout is alive; an unknown type draws nothing.
    ''' </summary>
    Public Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D
        If Alive Then
            Select Case (COType)
                Case CallOutTypes.TextPointer
                    DrawSimpleTextPointer(inPaper, inViewer)
                    Exit Select
                Case CallOutTypes.ExtentWithDots
                    DrawExtentsWithDots(inPaper, inViewer)
                    Exit Select
                Case CallOutTypes.Extents
                    DrawExtents(inPaper, inViewer)
                    Exit Select
                Case CallOutTypes.MultiPoint
                    DrawNPointTextPointer(inPaper, inViewer)
                    Exit Select
                Case CallOutTypes.TwoDotCall
                    DrawTwoDotCall(inPaper, inViewer)
                    Exit Select
                Case Else
                    Exit Select
            End Select
        End If
    End Function

    ''' <summary>
    ''' Draws the three-point pointer and turns the caption along the Points(1) to Points(2) leg so
    ''' that it stays upright.
    ''' </summary>
    Private Function DrawSimpleTextPointer(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Dim indx As Integer = Points.Count
        Dim LeftJust As Boolean = False
        Dim txtAngle As Double
        ' Fewer than three points draws nothing, because DrawArrow needs the anchor, the elbow and
        ' the tip.
        If indx > 2 Then
            Dim lpn As System.Drawing.Pen = DrawProps.GetPen
            Dim lpbr As System.Drawing.Brush = New SolidBrush(DrawProps.LineColor)
            Call inViewer.DrawArrow(inPaper, lpn, lpbr, Points(1), Points(2), Points(3), Arrow1)
            'Rotate text to correct orientation
            Dim Aline As sLine2D = New sLine2D(Points(1), Points(2))
            txtAngle = Aline.AngleDeg
            ' Leg angles from 120 to 290 degrees put the caption on the left; the ranges overlap
            ' at 120, and Select Case takes the first match.
            Select Case (txtAngle)
                Case 120 To 290
                    LeftJust = True
            End Select
            ' Angles from 120 to 315 are turned half a circle so the text is not upside down; e.g.
            ' 200 becomes 20 and 300 becomes 120, while 330 or any negative angle falls to Case
            ' Else and is kept.
            Select Case (txtAngle)
                Case 0 To 120
                    'Keep as is
                Case 120 To 315
                    txtAngle -= 180
                Case Else
            End Select
            With TextPt
                ' Inside this With block, Alive without a leading dot is the callout's own flag,
                ' not TextPt.Alive.
                If Alive Then
                    .Angle = txtAngle
                    .RefPoint = Points(1)
                    .TextProps.AllCaps = False
                    If LeftJust Then
                        .TextProps.HAlign = HorAlignTypes.Left
                    Else
                        .TextProps.HAlign = HorAlignTypes.Right
                    End If
                    .Draw2D(inPaper, inViewer)
                End If
            End With
            ' The pen and brush are created on each call and released here; an early exit between
            ' creation and this point would leak them.
            lpn.Dispose()
            lpbr.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Draws the lead line without an arrowhead, then one tick per point beyond the third, each
    ''' parallel to the Points(2)-Points(3) tick and stretched back to the lead line.
    ''' </summary>
    Private Function DrawNPointTextPointer(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Dim indx As Integer = Points.Count
        Dim Cnt As Integer

        If indx > 2 Then
            Dim lpn As System.Drawing.Pen = DrawProps.GetPen
            Dim lpbr As System.Drawing.Brush = New SolidBrush(DrawProps.LineColor)

            ' This assignment changes the stored Arrow1, so a later WriteToXML records ArrowType
            ' None for this callout.
            Arrow1.HeadType = ArrowHeadTypes.None
            Call inViewer.DrawArrow(inPaper, lpn, lpbr, Points(1), Points(2), Points(3), Arrow1)

            If indx > 3 Then
                Dim ALine As sLine2D = New sLine2D(Points(1), Points(2))
                Dim TKLine As sLine2D = New sLine2D(Points(2), Points(3))
                Dim PLine As sLine2D
                ' Each extra tick is a copy of the base tick shifted so that its end at Points(3)
                ' lands on Points(Cnt), then extended to the lead line; e.g. tick (5,0)-(6,-1)
                ' with Points(Cnt)=(8,-1) shifts by (2,0) to (7,0)-(8,-1).
                For Cnt = 4 To indx
                    PLine = TKLine.Duplicate
                    PLine.Move(Points(Cnt).X - Points(3).X, Points(Cnt).Y - Points(3).Y)
                    PLine.ExtendToMeet(ALine)
                    Call inViewer.DrawArrow(inPaper, lpn, lpbr, PLine.Pt1, PLine.Pt2, Arrow1)
                Next Cnt
            End If
            'Text ...

            With TextPt
                If Alive Then
                    .RefPoint = Points(1)
                    .TextProps.HAlign = HorAlignTypes.Left
                    .TextProps.AllCaps = False
                    .Draw2D(inPaper, inViewer)
                End If
            End With
            lpn.Dispose()
            lpbr.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Draws an extent line between Points 1 and 2 in device space, with dots for the later points,
    ''' arrowheads and ticks at both ends, and then the caption with its leader.
    ''' </summary>
    Private Function DrawExtentsWithDots(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Dim indx As Integer = Points.Count
        Dim Cnt As Integer

        If indx >= 2 Then
            ' Indexed from 1 like Points; slot 0 goes unused.
            Dim DevPts(indx) As PointF
            Dim DevLine As sLine2D
            Dim OrigLine As sLine2D
            Dim Ang1 As Double
            Dim Len As Double
            Dim perpHeight As Single
            For Cnt = 1 To indx
                DevPts(Cnt) = inViewer.DevicePointFromPoint2D(Points(Cnt))
            Next
            OrigLine = New sLine2D(Points(1), Points(2))
            Ang1 = -OrigLine.AngleDeg
            ' The line is drawn in a frame translated to its device start and turned by the
            ' negated world angle, so it lies along local X from 0 to its device length.
            DevLine = inViewer.DeviceLineFromLine2D(OrigLine)
            Len = DevLine.Length
            Dim CurMat As New System.Drawing.Drawing2D.Matrix
            Call CurMat.Translate(CType(DevLine.Pt1.X, Single), CType(DevLine.Pt1.Y, Single))
            Call CurMat.Rotate(CType(Ang1, Single))
            inPaper.Transform = CurMat
            Dim lpn As System.Drawing.Pen = DrawProps.GetPen
            Dim rct As System.Drawing.RectangleF
            Call inPaper.DrawLine(lpn, 0, 0, CType(Len, Single), 0)
            ' The dot size comes straight from the basic arrow size and is drawn under the device
            ' transform, so it is in device units.
            perpHeight = CSng(cApp.GetBasicArrowSize)
            If indx > 2 Then
                Dim PDist As Double
                For Cnt = 3 To indx
                    ' Each dot sits on the line at the dot's straight-line device distance from
                    ' Points(1), whether or not the point lies on the line; e.g. device points
                    ' (100,100) and (130,140) give a dot centered at local X=50.
                    PDist = Math.Sqrt(Math.Pow((DevPts(1).X - DevPts(Cnt).X), 2) + Math.Pow((DevPts(1).Y - DevPts(Cnt).Y), 2))
                    rct = New System.Drawing.RectangleF(CType(PDist - perpHeight / 2.0F, Single), -perpHeight / 2.0F, perpHeight, perpHeight)
                    inPaper.DrawEllipse(lpn, rct)
                Next Cnt
            End If
            ' The transform is reset before the arrowheads and text are drawn, because they place
            ' themselves in plain device coordinates.
            inPaper.ResetTransform()
            CurMat.Dispose()
            'Color arrows
            Dim lpbr As System.Drawing.Brush = DrawProps.GetBrush
            Dim ArrowTail As sArrowHead
            Dim lhd As sArrowHead = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
            ' Ang1 is already negated, so the heads are told the same screen rotation used for the
            ' line.
            lhd.Draw2D(inPaper, inViewer, OrigLine.Pt1, True, Ang1, DrawProps.LineColor, lpn, lpbr)
            Call lhd.Draw2D(inPaper, inViewer, OrigLine.Pt2, False, Ang1, DrawProps.LineColor, lpn, lpbr)

            ' The tick is drawn over the simple head at each end.
            ArrowTail = New sArrowHead(ArrowHeadTypes.Tick, 1.0, 2.0)
            Call ArrowTail.Draw2D(inPaper, inViewer, OrigLine.Pt1, True, Ang1, DrawProps.LineColor, lpn, lpbr)
            Call ArrowTail.Draw2D(inPaper, inViewer, OrigLine.Pt2, False, Ang1, DrawProps.LineColor, lpn, lpbr)

            Call DrawTextWithLeader(inPaper, inViewer, OrigLine)
            lpn.Dispose()
            lpbr.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Draws only when there are exactly two points: a device-space line with the caption and its
    ''' leader, and simple arrowheads at both ends.
    ''' </summary>
    Private Function DrawExtents(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Dim indx As Integer = Points.Count

        If indx = 2 Then
            Dim ln As sLine2D = New sLine2D(Points(1), Points(2))
            Dim Aorig As Double = -ln.AngleDeg
            Dim ndLine As sLine2D = inViewer.DeviceLineFromLine2D(ln)
            Dim ndLen As Double = ndLine.Length()
            Dim CurMat As New System.Drawing.Drawing2D.Matrix
            Call CurMat.Translate(CType(ndLine.Pt1.X, Single), CType(ndLine.Pt1.Y, Single))
            ' Same local frame as the dotted extent: the origin at the device start point and X
            ' along the line.
            Call CurMat.Rotate(CType(Aorig, Single))
            inPaper.Transform = CurMat
            Dim lpn As System.Drawing.Pen = DrawProps.GetPen
            Call inPaper.DrawLine(lpn, 0, 0, CType(ndLen, Single), 0)
            inPaper.ResetTransform()
            CurMat.Dispose()
            ' The caption and leader are drawn before the arrowheads, so the heads paint over any
            ' leader that reaches the line ends.
            Call DrawTextWithLeader(inPaper, inViewer, ln)
            Dim lpbr As System.Drawing.Brush = New SolidBrush(DrawProps.LineColor)

            Dim lhd As sArrowHead = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
            Call lhd.Draw2D(inPaper, inViewer, ln.Pt1, True, Aorig, DrawProps.LineColor, lpn, lpbr)
            Call lhd.Draw2D(inPaper, inViewer, ln.Pt2, False, Aorig, DrawProps.LineColor, lpn, lpbr)
            lpn.Dispose()
            lpbr.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Delegates the line between Points 3 and 4 and the caption to a dimension line, then draws
    ''' short lines from each spec point to its dimension line end.
    ''' </summary>
    Private Function DrawTwoDotCall(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        'Calling points(3) & (4) with text (1) & (2)
        Dim ldm As sDimLine2D = New sDimLine2D(TextPt.Text, Points(3), Points(4), Points(1))
        ldm.Arrow1 = Arrow1
        ldm.Arrow2 = Arrow2
        ldm.Arrow1.ShowLeader = False 'Arrows always point to dimension line ...
        ldm.Arrow2.ShowLeader = False
        ldm.DrawProps = DrawProps
        ' Passes the callout's text properties to the dimension line, so caption styling follows
        ' TextPt.
        ldm.TextProps = TextProperties
        ldm.Draw2D(inPaper, inViewer)
        ' Copies where the dimension line placed the caption back onto TextPt after drawing.
        TextPt.DrawnRect = ldm.DrawnRect

        'Now dots at spec points ...
        Dim indcator As Double = cApp.GetBasicArrowSize
        ' The arrow size is converted from device units to drawing units, because the extension
        ' lines are adjusted in drawing coordinates.
        indcator = inViewer.DeviceToProjectedH(CType(indcator, Single))
        Dim pline As sLine2D
        pline = New sLine2D()
        pline.Alive = True
        pline.DrawProps = Me.DrawProps
        pline.Pt1 = Points(1)
        pline.Pt2 = Points(3)
        ' Both extension lines get the same adjustment derived from the converted arrow size.
        pline.ExpandShrink(-2 * indcator, indcator, False)
        pline.Draw2D(inPaper, inViewer)
        pline.Pt1 = Points(2)
        pline.Pt2 = Points(4)
        pline.ExpandShrink(-2 * indcator, indcator, False)
        pline.Draw2D(inPaper, inViewer)
    End Function

    ''' <summary>
    ''' Places the caption against a reference line by TextOffset, drawing a straight or L-shaped
    ''' leader back to the line and keeping the text upright.
    ''' </summary>
    Private Function DrawTextWithLeader(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI, ByVal inRefLine As sLine2D) As FunctionResponse
        Dim ref As sLine2D = inRefLine
        Dim AngRef As Double = ref.AngleDeg
        Dim Arot As Double = -AngRef
        ' After these two negations Arot equals the reference line's own angle.
        Arot = -Arot
        Dim FlippedText As Boolean = False
        ' Angles from 120 to 315 are turned half a circle and marked as flipped; e.g. 180 becomes
        ' 0.
        Select Case (Arot)
            Case 0 To 120
                'Do nothing
            Case 120 To 315
                Arot -= 180.0
                FlippedText = True
            Case Else
                'Keep as is
        End Select
        Dim tmpln As sLine2D = ref
        tmpln.Move(-ref.Pt1.X, -ref.Pt1.Y)
        tmpln.Rotate(ref.AngleDeg)
        ' The offset is in line-relative fractions; e.g. a length of 10 and an offset of (0.5,
        ' 0.3) puts the caption at 5 along and 3 across.
        Dim X0 As Double = TextOffset.X
        Dim Y0 As Double = TextOffset.Y
        If X0 = 0.0 Then
            X0 = 0.5
        End If
        Dim RefLen As Double = ref.Length
        With TextPt
            If .Alive Then
                .Angle = Arot
                .TextProps.HAlign = HorAlignTypes.Mid
                .TextProps.VAlign = VerAlignTypes.Top
                .TextProps.AllCaps = False
                Dim LineDrawn As Boolean = False
                Dim LeadPts(1) As sPoint2D
                LeadPts(1).X = X0 * RefLen
                LeadPts(1).Y = Y0 * RefLen
                ' A zero Y offset keeps the caption on the line itself, and no leader is drawn.
                If Y0 <> 0.0 Then 'We need to build a leader ...
                    If Y0 > 0 Then 'Text above line ...
                        ' Mid-span offsets get a single leader dropped straight to the line;
                        ' offsets near an end get an L shape whose foot is held to 20% or 80% of
                        ' the length.
                        If X0 > 0.2 And X0 < 0.8 Then 'Build a vertical leader ...
                            ReDim Preserve LeadPts(2)
                            LeadPts(2).X = LeadPts(1).X
                            LeadPts(2).Y = 0.0
                        Else 'buil an L shaped leader ...
                            ReDim Preserve LeadPts(3)
                            .TextProps.VAlign = VerAlignTypes.Mid
                            ' Example with length 10 and offset (0.1, 0.3): the caption is at
                            ' (1,3), the foot at (2,0) and the corner at (2,3), and right
                            ' alignment makes the text end at the leader.
                            If X0 <= 0.2 Then
                                LeadPts(3).X = 0.2 * RefLen
                                LeadPts(3).Y = 0.0
                                .TextProps.HAlign = HorAlignTypes.Right
                            ElseIf X0 >= 0.8 Then
                                LeadPts(3).X = 0.8 * RefLen
                                LeadPts(3).Y = 0.0
                                .TextProps.HAlign = HorAlignTypes.Left
                            End If
                            LeadPts(2).X = LeadPts(3).X
                            LeadPts(2).Y = LeadPts(1).Y
                        End If
                        LineDrawn = True
                    Else 'Text below line ...
                        ' Below the line a vertical leader needs the text bottom-aligned so it
                        ' hangs under the leader end.
                        If X0 > 0.2 And X0 < 0.8 Then 'Build a vertical leader ...
                            ReDim Preserve LeadPts(2)
                            LeadPts(2).X = LeadPts(1).X
                            LeadPts(2).Y = 0.0
                            .TextProps.VAlign = VerAlignTypes.Bot
                        Else 'buil an L shaped leader ...
                            ReDim Preserve LeadPts(3)
                            .TextProps.VAlign = VerAlignTypes.Mid
                            ' TextOffset.X differs from X0 only when it is zero; X0 is then 0.5,
                            ' which already took the vertical branch, so this test sees the same
                            ' value.
                            If TextOffset.X <= 0.2 Then
                                LeadPts(3).X = 0.2 * RefLen
                                LeadPts(3).Y = 0.0
                                .TextProps.HAlign = HorAlignTypes.Right
                            ElseIf X0 >= 0.8 Then
                                LeadPts(3).X = 0.8 * RefLen
                                LeadPts(3).Y = 0.0
                                .TextProps.HAlign = HorAlignTypes.Left
                            End If
                            LeadPts(2).X = LeadPts(3).X
                            LeadPts(2).Y = LeadPts(1).Y
                        End If
                        LineDrawn = True
                    End If
                Else
                    ' Only the alignment changes here: beyond either end, the text is aligned away
                    ' from the line. LineDrawn stays False, so the second point is not drawn.
                    ReDim Preserve LeadPts(2)
                    If X0 < 0.0 Then
                        LeadPts(2).X = 0.0
                        .TextProps.HAlign = HorAlignTypes.Right
                        .TextProps.VAlign = VerAlignTypes.Mid
                    ElseIf X0 > 1.0 Then
                        LeadPts(2).X = RefLen
                        .TextProps.HAlign = HorAlignTypes.Left
                        .TextProps.VAlign = VerAlignTypes.Mid
                    End If
                End If
                Dim Cnt As Integer
                ' The upper bound is 1, 2 or 3 depending on the branch taken, and every point is
                ' taken from the line's frame back into drawing coordinates.
                Dim indx As Integer = LeadPts.GetUpperBound(0)
                For Cnt = 1 To indx
                    ' Rotating by the negated line angle and then moving by Pt1 takes each point
                    ' from the line-local frame back to world space.
                    LeadPts(Cnt).Rotate(-ref.AngleDeg)
                    LeadPts(Cnt).Move(ref.Pt1.X, ref.Pt1.Y)
                Next Cnt
                If LineDrawn Then
                    If indx > 1 Then
                        Dim LNew As sLine2D
                        For Cnt = 1 To indx - 1
                            LNew = New sLine2D(LeadPts(Cnt), LeadPts(Cnt + 1))
                            LNew.DrawProps = DrawProps
                            Call LNew.Draw2D(inPaper, inViewer)
                        Next
                    End If
                End If
                ' A text turned half a circle reads mirrored, so left/right and top/bottom
                ' alignment swap; this happens only when a leader was built, since the on-line
                ' case sets its own alignment.
                If FlippedText And LineDrawn Then
                    If (TextPt.TextProps.HAlign = HorAlignTypes.Left) Then
                        TextPt.TextProps.HAlign = HorAlignTypes.Right
                    ElseIf (TextPt.TextProps.HAlign = HorAlignTypes.Right) Then
                        TextPt.TextProps.HAlign = HorAlignTypes.Left
                    End If
                    If (TextPt.TextProps.VAlign = VerAlignTypes.Bot) Then
                        TextPt.TextProps.VAlign = VerAlignTypes.Top
                    ElseIf (TextPt.TextProps.VAlign = VerAlignTypes.Top) Then
                        TextPt.TextProps.VAlign = VerAlignTypes.Bot
                    End If
                End If
                ' The caption always anchors at the first leader point, which is the offset
                ' position itself.
                .RefPoint = LeadPts(1)
                .Draw2D(inPaper, inViewer)
            End If
        End With
    End Function

    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            DrawProperties = DrawProps
        End Get
        Set(ByVal toProp As sDrawProperties)
            DrawProps = toProp
        End Set
    End Property

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
    End Function

    ''' <summary>
    ''' MarkPt always moves; Points moves only when PointsGlobal is set.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        MarkPt.Move(inDx, inDy)
        If PointsGlobal Then
            Points.Move(inDx, inDy)
        End If
    End Sub


    ''' <summary>
    ''' Reads tagged lines until the callout's end tag or the end of the file, filling fields by tag
    ''' name; Option Compare Text makes these tag matches case-insensitive.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML
        Dim POcnt As Integer
        ' Both point lists start empty and grow as point lines arrive.
        Points = New sPoints2D(POcnt)
        Dim PrevPts As Integer
        PtsPrev = New sPoints2D(PrevPts)
        Arrow1 = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)

        Do Until inFile.EOF
            Call inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "ArrowType"
                    ' No fallback here: an unknown arrow name raises the Enum.Parse exception to
                    ' the caller, unlike CoType below.
                    Arrow1.HeadType = CType([Enum].Parse(GetType(ArrowHeadTypes), inFile.ValString), ArrowHeadTypes)
                Case "CoType"
                    Try
                        COType = CType([Enum].Parse(GetType(CallOutTypes), inFile.ValString), CallOutTypes)
                    Catch ex As Exception
                        COType = CallOutTypes.TextPointer
                    End Try
                Case "Caption"
                    TextPt.Text = inFile.ValString
                Case "MarkPoint"
                    MarkPt = New sPoint2D(inFile.AttributesDouble(","))
                Case "TextOffset"
                    TextOffset = New sPoint2D(inFile.AttributesDouble(","))
                Case "Point2D"
                    POcnt += 1
                    ' The array grows ten slots past the new index, so a run of point lines does
                    ' not reallocate on every line; the end tag trims it to the exact count read.
                    If POcnt > Points.Count Then
                        ReDim Preserve Points.Points(POcnt + 10)
                    End If
                    Points(POcnt) = New sPoint2D(inFile.AttributesDouble(","))
                Case "PointsGlobal"
                    PointsGlobal = CType(inFile.ValString, Boolean)
                Case "DispTag"
                    DispTag = inFile.ValString
                Case "MembTag"
                    MembTag = inFile.ValString
                Case "IDName"
                    IDName = inFile.ValString
                Case "Tag"
                    Tag = inFile.ValString
                Case "Edited"
                    Edited = inFile.ValBool
                Case "CaptionPrev"
                    TextPrev = inFile.ValString
                Case "MarkPointPrev"
                    MarkPtPrev = New sPoint2D(inFile.AttributesDouble(","))
                Case "Point2DPrev"
                    PrevPts += 1
                    If PrevPts > PtsPrev.Count Then
                        ReDim Preserve PtsPrev.Points(PrevPts + 10)
                    End If
                    PtsPrev(PrevPts) = New sPoint2D(inFile.AttributesDouble(","))
                Case "DrawProperties"
                    ' Assigning through the property has the same effect as setting DrawProps
                    ' directly.
                    DrawProperties = New sDrawProperties(inFile.AttributesString(","))
                Case "TextProperties"
                    TextPt.TextProps.FromAttrPairList(inFile.AttributesPairString(","))
                Case "Arrow1"
                    ' A full Arrow1 line replaces the arrow, including any head type read from
                    ' ArrowType; WriteToXML writes ArrowType first, so this line wins when both
                    ' are present.
                    Arrow1 = New sArrowHead(inFile.AttributesString(","))
                Case "Arrow2"
                    Arrow2 = New sArrowHead(inFile.AttributesString(","))
                ' Either the fixed closing tag or the caller's end tag stops the loop; reaching
                ' the end of the file first leaves the arrays untrimmed and Alive unchanged.
                Case "/Callout", inEndTag
                    Alive = True
                    TextPt.Alive = True
                    ReDim Preserve Points.Points(POcnt)
                    ReDim Preserve PtsPrev.Points(PrevPts)
                    Exit Do
                Case Else

            End Select
        Loop
    End Function

    ''' <summary>
    ''' MarkPt always turns; the points follow only when they are global.
    ''' </summary>
    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        MarkPt.Rotate(inAngle)
        If PointsGlobal Then
            Call Points.Rotate(inAngle)
        End If
    End Sub

    ''' <summary>
    ''' Same PointsGlobal rule as the single-angle overload.
    ''' </summary>
    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
        MarkPt.Rotate(inCX, inCY)
        If PointsGlobal Then
            Call Points.Rotate(inCX, inCY)
        End If
    End Sub

    ''' <summary>
    ''' Scales MarkPt, and Points when global, by separate X and Y factors.
    ''' </summary>
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        MarkPt.Scale(inDx, inDy)
        If PointsGlobal Then
            Call Points.Scale(inDx, inDy)
        End If
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub

    ''' <summary>
    ''' Reports a partial match when both the mark point and the text box match; any other case,
    ''' including an exception from the cast, yields None.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim Answer As ObjectCompareResults
        Answer = ObjectCompareResults.None
        Try
            Dim objt As sCallOut2D = CType(obj, sCallOut2D)
            If cApp.CompareObjectsMatch(Me.MarkPt, objt.MarkPt, False) Then
                If cApp.CompareObjectsMatch(Me.TextPt, objt.TextPt, False) Then
                    Answer = ObjectCompareResults.PartailMatch
                    'Continue compares ...
                End If
            End If
        Catch ex As Exception

        End Try
        CompareTo = Answer
    End Function

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        ' N is the number of segments between consecutive points.
        Dim N As Integer = Points.Count - 1
        Select Case COType
            Case CallOutTypes.TwoDotCall
                ' A two-dot call is hit-tested on its two extension lines and the dimension line,
                ' not on consecutive points; with four points N is 3, so all three are checked.
                Dim LN(3) As sLine2D
                LN(1) = New sLine2D(Points(1), Points(3))
                LN(2) = New sLine2D(Points(2), Points(4))
                LN(3) = New sLine2D(Points(3), Points(4))
                Dim Cnt As Integer
                For Cnt = 1 To N
                    If LN(Cnt).SelectAtPoint(inX, inY) Then
                        Return True
                    End If
                Next Cnt
            Case Else
                Dim ln As sLine2D
                Dim Cnt As Integer
                For Cnt = 1 To N
                    ln = New sLine2D(Points(Cnt), Points(Cnt + 1))
                    If ln.SelectAtPoint(inX, inY) Then
                        Return True
                    End If
                Next Cnt
        End Select
        ' The caption box is tested last, after all line segments miss.
        If TextPt.SelectAtPoint(inX, inY) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only when every point lies in the rectangle; the caption is not considered, and an
    ''' empty point list counts as selected because 0 equals 0.
    ''' </summary>
    Public Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        Dim N As Integer = Points.Count
        Dim Cnt As Integer
        Dim SelCnt As Integer = 0
        For Cnt = 1 To N
            If Points(Cnt).SelectInRectangle(inRect) Then
                SelCnt += 1
            End If
        Next Cnt
        If SelCnt = N Then
            SelectInRectangle = True
        Else
            SelectInRectangle = False
        End If
    End Function

    ''' <summary>
    ''' Non-global points do not widen the bounds, and MarkPt is not added here.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        If PointsGlobal Then
            Points.UpdateBounds(inBound)
        End If
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML
        ' A blank tag defaults to Callout and is stored back on the field.
        If XMLTag = "" Then
            XMLTag = "Callout"
        End If
        With inFile
            Dim N As Integer = Points.Count
            Call .WriteNodeStart(XMLTag, inTabs)
            ' Empty strings are skipped so the reader keeps its defaults; PointsGlobal is written
            ' only when True, because a freshly read callout starts with it False.
            Call .WriteValueLine("CoType", COType.ToString, inTabs + 1)
            If TextPt.Text <> "" Then
                Call .WriteValueLine("Caption", TextPt.Text, inTabs + 1)
            End If
            If IDName <> "" Then
                Call .WriteValueLine("IDName", IDName, inTabs + 1)
            End If
            If PointsGlobal Then
                Call .WriteValueLine("PointsGlobal", PointsGlobal.ToString, inTabs + 1)
            End If
            If MembTag <> "" Then
                Call .WriteValueLine("MembTag", MembTag, inTabs + 1)
            End If

            'Added 3/2019
            If Tag <> "" Then
                Call .WriteValueLine("Tag", Tag, inTabs + 1)
            End If
            ' ArrowType precedes the full Arrow1 line written further down, so on reading, Arrow1
            ' overrides it.
            Call .WriteValueLine("ArrowType", Arrow1.HeadType.ToString, inTabs + 1)
            Call .WriteAttributeLine("MarkPoint", inTabs + 1, "X", cApp.DblToStr(MarkPt.X), "Y", cApp.DblToStr(MarkPt.Y))
            Call .WriteAttributeLine("TextOffset", inTabs + 1, "X", cApp.DblToStr(TextOffset.X), "Y", cApp.DblToStr(TextOffset.Y))

            Dim cnt As Integer
            For cnt = 1 To N
                Call .WriteAttributeLine("Point2D", inTabs + 1, "X", cApp.DblToStr(Points(cnt).X), "Y", cApp.DblToStr(Points(cnt).Y))
            Next cnt
            ' The Prev snapshot is written only for edited callouts.
            If Edited = True Then
                Call .WriteValueLine("Edited", Edited.ToString, inTabs + 1)
                Call .WriteValueLine("CaptionPrev", TextPrev, inTabs + 1)
                Call .WriteAttributeLine("MarkPointPrev", inTabs + 1, "X", cApp.DblToStr(MarkPtPrev.X), "Y", cApp.DblToStr(MarkPtPrev.Y))
                N = PtsPrev.Count
                For cnt = 1 To N
                    Call .WriteAttributeLine("Point2DPrev", inTabs + 1, "X", cApp.DblToStr(PtsPrev(cnt).X), "Y", cApp.DblToStr(PtsPrev(cnt).Y))
                Next cnt
            End If
            ' With a display tag set, draw, text and arrow properties are not written; only the
            ' tag is stored.
            If DispTag <> "" Then
                Call .WriteValueLine("DispTag", DispTag, inTabs + 1)
            Else
                DrawProps.WriteToXML(inFile, inTabs + 1)
                TextPt.TextProps.WriteToXML(inFile, inTabs + 1)
                Arrow1.WriteToXML("Arrow1", inFile, inTabs + 1)
                Arrow2.WriteToXML("Arrow2", inFile, inTabs + 1)
            End If
            ' The closing tag uses the same XMLTag; with a custom tag, ReadFromXML stops only when
            ' the caller's end tag matches it.
            .WriteNodeEnd(XMLTag, inTabs)
        End With
    End Function

    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            TextProperties = TextPt.TextProps
        End Get
        Set(ByVal inVal As sTextProperties)
            TextPt.TextProps = inVal
        End Set
    End Property

    Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
        Get
            DisplayTag = DispTag
        End Get
        Set(ByVal inTag As String)
            DispTag = inTag
        End Set
    End Property

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function

    ''' <summary>
    ''' Writes the callout to a graphic file by type, mirroring Draw2D's dispatch.
    ''' </summary>
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        If Alive Then
            Select Case (COType)
                Case CallOutTypes.TextPointer
                    WriteTextPointerToFile(inGRF)
                    Exit Select
                Case CallOutTypes.ExtentWithDots
                    WriteExtentWithDotsToFile(inGRF)
                    Exit Select
                Case CallOutTypes.Extents
                    WriteExtentsToFile(inGRF)
                    Exit Select
                Case CallOutTypes.MultiPoint
                    WriteMultiPointToFile(inGRF)
                    Exit Select
                Case CallOutTypes.TwoDotCall
                    WriteTwoDotCallToFile(inGRF)
                    Exit Select
                Case Else
                    Exit Select
            End Select
        End If
    End Function

    ''' <summary>
    ''' File version of the text pointer: the leg direction, not an angle range, picks the
    ''' alignment, and the leg is reversed so the text reads left to right.
    ''' </summary>
    Private Function WriteTextPointerToFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        Dim indx As Integer = Points.Count
        Dim LeftJust As Boolean = False
        Dim txtAngle As Double
        If indx > 2 Then


            inGRF.WriteArrowPointer(Points(1), Points(2), Points(3), Arrow1, DrawProps)
            'Rotate text to correct orientation
            Dim Aline As sLine2D = New sLine2D(Points(1), Points(2))
            ' A leg already running toward positive X keeps its angle and right-aligns the caption
            ' at Points(1); otherwise the leg is reversed and the caption left-aligned.
            If Aline.IsAlongPositiveX Then
                LeftJust = True
            Else
                LeftJust = False
                Aline.Reverse()
            End If
            txtAngle = Aline.AngleDeg
            With TextPt
                ' This sets TextPt.Alive, and the value stays True after the call.
                .Alive = True 'There is no way to turn off a text pointer
                .Angle = txtAngle
                .RefPoint = Points(1)
                If LeftJust Then
                    .TextProps.HAlign = HorAlignTypes.Right
                Else
                    .TextProps.HAlign = HorAlignTypes.Left
                End If
                .WriteToGraphicFile(inGRF)
            End With
        End If
    End Function

    ''' <summary>
    ''' File version of the dotted extent: the line is reversed if needed so its angle points toward
    ''' positive X, and the dots sit at the points' real positions rather than projected along the
    ''' line.
    ''' </summary>
    Private Function WriteExtentWithDotsToFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        Dim indx As Integer = Points.Count
        If indx >= 2 Then
            Dim OrigLine As sLine2D = New sLine2D(Points(1), Points(2))
            If OrigLine.IsAlongPositiveX Then
            Else
                OrigLine.Reverse()
            End If
            Dim Ang1 As Double = OrigLine.AngleDeg
            Call inGRF.WriteLine2D(OrigLine)
            ' The dot diameter is the current arrow size in inches, written as a circle of half
            ' that radius.
            Dim perpHeight As Single = CSng(cApp.CurrentArrowSizeInInch)
            If indx > 2 Then
                Dim Cnt As Integer
                For Cnt = 3 To indx
                    Call inGRF.WriteCircle2D(Points(Cnt), perpHeight / 2.0F, DrawProps)
                Next Cnt
            End If
            'Color arrows
            Dim ArrowTail As sArrowHead
            Dim lhd As sArrowHead = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
            inGRF.WriteArrowHead(lhd, OrigLine.Pt1, True, Ang1, DrawProps)
            inGRF.WriteArrowHead(lhd, OrigLine.Pt2, False, Ang1, DrawProps)

            ArrowTail = New sArrowHead(ArrowHeadTypes.Tick, 1.0, 2.0)
            inGRF.WriteArrowHead(ArrowTail, OrigLine.Pt1, True, Ang1, DrawProps)
            inGRF.WriteArrowHead(ArrowTail, OrigLine.Pt2, False, Ang1, DrawProps)

            Select Case Ang1
                Case 0 To 120
                    'Do nothing
                Case 120 To 315
                    Ang1 -= 180.0
                Case Else
                    'Keep as is
            End Select
            With TextPt
                .Alive = True
                .Angle = Ang1
                .RefPoint = OrigLine.GetMidPoint
                .TextProps.HAlign = HorAlignTypes.Mid
                .TextProps.VAlign = VerAlignTypes.Top
            End With
            ' The leader is built from the original, unreversed points, so TextOffset keeps its
            ' sense relative to Points(1).
            Dim ln As sLine2D = New sLine2D(Points(1), Points(2))
            Call WriteTextWithLeaderToFile(inGRF, ln)
        End If
    End Function

    ''' <summary>
    ''' File version of the plain extent; like the screen version it acts only on exactly two
    ''' points.
    ''' </summary>
    Private Function WriteExtentsToFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        Dim indx As Integer = Points.Count

        If indx = 2 Then
            Dim ln As sLine2D = New sLine2D(Points(1), Points(2))
            Dim Aorig As Double = ln.AngleDeg
            Dim ndLen As Double = ln.Length
            Call inGRF.WriteLine2D(ln)
            With TextPt
                .Alive = True
                .Angle = Aorig
                .RefPoint = ln.GetMidPoint
                .TextProps.HAlign = HorAlignTypes.Mid
                .TextProps.VAlign = VerAlignTypes.Top
            End With
            Call WriteTextWithLeaderToFile(inGRF, ln)
            Dim lhd As sArrowHead = New sArrowHead(ArrowHeadTypes.Simple, 1.0, 0.75)
            Call inGRF.WriteArrowHead(lhd, ln.Pt1, True, Aorig, DrawProps)
            Call inGRF.WriteArrowHead(lhd, ln.Pt2, False, Aorig, DrawProps)
        End If
    End Function

    ''' <summary>
    ''' File counterpart of DrawTextWithLeader with the same leader rules; segments and caption go
    ''' to the writer instead of the viewer.
    ''' </summary>
    Private Function WriteTextWithLeaderToFile(ByVal inGRF As cGraphicFileWriter, _
                                               ByVal inRefLine As sLine2D) As FunctionResponse

        Dim ref As sLine2D = inRefLine
        Dim AngRef As Double = ref.AngleDeg
        Dim FlippedText As Boolean = False
        Select Case (AngRef)
            Case 0 To 120
                'Do nothing
            Case 120 To 315
                AngRef -= 180.0
                FlippedText = True
            Case Else
                'Keep as is
        End Select
        Dim tmpln As sLine2D = ref
        tmpln.Move(-ref.Pt1.X, -ref.Pt1.Y)
        tmpln.Rotate(ref.AngleDeg)
        Dim X0 As Double = TextOffset.X
        Dim Y0 As Double = TextOffset.Y
        If X0 = 0.0 Then
            X0 = 0.5
        End If
        Dim RefLen As Double = ref.Length
        ' Both factors are 1.0, so leader points are just offset fractions times the line length.
        Dim TextBlockMX As Double = 1.0
        Dim TextBlockMY As Double = 1.0
        With TextPt
            If .Alive Then
                .Angle = AngRef
                .TextProps.HAlign = HorAlignTypes.Mid
                .TextProps.VAlign = VerAlignTypes.Top
                .TextProps.AllCaps = False
                Dim LineDrawn As Boolean = False
                Dim LeadPts(1) As sPoint2D
                LeadPts(1).X = TextBlockMX * X0 * RefLen
                LeadPts(1).Y = TextBlockMY * Y0 * RefLen
                If Y0 <> 0.0 Then 'We need to build a leader ...
                    If Y0 > 0 Then 'Text above line ...
                        If X0 > 0.2 And X0 < 0.8 Then 'Build a vertical leader ...
                            ReDim Preserve LeadPts(2)
                            LeadPts(2).X = LeadPts(1).X
                            LeadPts(2).Y = 0.0
                        Else 'buil an L shaped leader ...
                            ReDim Preserve LeadPts(3)
                            .TextProps.VAlign = VerAlignTypes.Mid
                            If X0 <= 0.2 Then
                                LeadPts(3).X = TextBlockMX * 0.2 * RefLen
                                LeadPts(3).Y = 0.0
                                .TextProps.HAlign = HorAlignTypes.Right
                            ElseIf X0 >= 0.8 Then
                                LeadPts(3).X = TextBlockMX * 0.8 * RefLen
                                LeadPts(3).Y = 0.0
                                .TextProps.HAlign = HorAlignTypes.Left
                            End If
                            LeadPts(2).X = LeadPts(3).X
                            LeadPts(2).Y = LeadPts(1).Y
                        End If
                        LineDrawn = True
                    Else 'Text below line ...
                        If X0 > 0.2 And X0 < 0.8 Then 'Build a vertical leader ...
                            ReDim Preserve LeadPts(2)
                            LeadPts(2).X = TextBlockMX * LeadPts(1).X
                            LeadPts(2).Y = 0.0
                            .TextProps.VAlign = VerAlignTypes.Bot
                        Else 'buil an L shaped leader ...
                            ReDim Preserve LeadPts(3)
                            .TextProps.VAlign = VerAlignTypes.Mid
                            ' As in the screen version, TextOffset.X and X0 differ only at zero,
                            ' where the vertical branch is taken instead.
                            If TextOffset.X <= 0.2 Then
                                LeadPts(3).X = TextBlockMX * 0.2 * RefLen
                                LeadPts(3).Y = 0.0
                                .TextProps.HAlign = HorAlignTypes.Right
                            ElseIf X0 >= 0.8 Then
                                LeadPts(3).X = TextBlockMX * 0.8 * RefLen
                                LeadPts(3).Y = 0.0
                                .TextProps.HAlign = HorAlignTypes.Left
                            End If
                            LeadPts(2).X = LeadPts(3).X
                            LeadPts(2).Y = LeadPts(1).Y
                        End If
                        LineDrawn = True
                    End If
                Else
                    ReDim Preserve LeadPts(2)
                    If X0 < 0.0 Then
                        LeadPts(2).X = 0.0
                        .TextProps.HAlign = HorAlignTypes.Right
                        .TextProps.VAlign = VerAlignTypes.Mid
                    ElseIf X0 > 1.0 Then
                        LeadPts(2).X = RefLen
                        .TextProps.HAlign = HorAlignTypes.Left
                        .TextProps.VAlign = VerAlignTypes.Mid
                    End If
                End If
                Dim Cnt As Integer
                Dim indx As Integer = LeadPts.GetUpperBound(0)
                For Cnt = 1 To indx
                    LeadPts(Cnt).Rotate(-ref.AngleDeg)
                    LeadPts(Cnt).Move(ref.Pt1.X, ref.Pt1.Y)
                Next Cnt
                If LineDrawn Then
                    If indx > 1 Then
                        Dim LNew As sLine2D
                        For Cnt = 1 To indx - 1
                            LNew = New sLine2D(LeadPts(Cnt), LeadPts(Cnt + 1))
                            LNew.DrawProps = DrawProps
                            Call LNew.WriteToGraphicFile(inGRF)
                        Next
                    End If
                End If
                If FlippedText And LineDrawn Then
                    If (TextPt.TextProps.HAlign = HorAlignTypes.Left) Then
                        TextPt.TextProps.HAlign = HorAlignTypes.Right
                    ElseIf (TextPt.TextProps.HAlign = HorAlignTypes.Right) Then
                        TextPt.TextProps.HAlign = HorAlignTypes.Left
                    End If
                    If (TextPt.TextProps.VAlign = VerAlignTypes.Bot) Then
                        TextPt.TextProps.VAlign = VerAlignTypes.Top
                    ElseIf (TextPt.TextProps.VAlign = VerAlignTypes.Top) Then
                        TextPt.TextProps.VAlign = VerAlignTypes.Bot
                    End If
                End If
                .RefPoint = LeadPts(1)
                .WriteToGraphicFile(inGRF)
            End If
        End With
    End Function

    ''' <summary>
    ''' File version of the multi-point pointer, with the same head-type change to Arrow1 and the
    ''' same extended ticks.
    ''' </summary>
    Private Function WriteMultiPointToFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        Dim indx As Integer = Points.Count

        If indx > 2 Then
            Arrow1.HeadType = ArrowHeadTypes.None
            inGRF.WriteArrowPointer(Points(1), Points(2), Points(3), Arrow1, DrawProps)
            If indx > 3 Then
                Dim ALine As sLine2D = New sLine2D(Points(1), Points(2))
                Dim TKLine As sLine2D = New sLine2D(Points(2), Points(3))
                Dim PLine As sLine2D
                Dim Cnt As Integer
                For Cnt = 4 To indx
                    PLine = TKLine.Duplicate
                    PLine.Move(Points(Cnt).X - Points(3).X, Points(Cnt).Y - Points(3).Y)
                    PLine.ExtendToMeet(ALine)
                    ' A tick is a two-point segment, so its end point fills both the elbow and tip
                    ' arguments.
                    inGRF.WriteArrowPointer(PLine.Pt1, PLine.Pt2, PLine.Pt2, Arrow1, DrawProps)
                Next Cnt
            End If
            'Text ...
            With TextPt
                .Alive = True 'no way to turn off a textpointer
                .RefPoint = Points(1)
                .TextProps.HAlign = HorAlignTypes.Left
                .WriteToGraphicFile(inGRF)
            End With
        End If
    End Function

    ''' <summary>
    ''' File version of the two-dot call: the dimension line is written through the writer, then the
    ''' two extension lines.
    ''' </summary>
    Private Function WriteTwoDotCallToFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        'Calling points(3) & (4) with text (1) & (2)
        Dim ldm As sDimLine2D = New sDimLine2D(TextPt.Text, Points(3), Points(4), Points(1))
        ldm.Arrow1 = Arrow1
        ldm.Arrow2 = Arrow2
        ldm.Arrow1.ShowLeader = False 'Arrows always point to dimension line ...
        ldm.Arrow2.ShowLeader = False
        ldm.DrawProps = DrawProps
        ldm.TextProps = TextProperties
        ' The drawn rectangle is copied before writing, so it comes from the newly constructed
        ' dimension line.
        TextPt.DrawnRect = ldm.DrawnRect 'Make certain the drawn rect carries over ...
        Call inGRF.WriteDimLine2D(ldm)

        'Now dots at spec points ...
        Dim indcator As Double = cApp.CurrentArrowSizeInInch
        Dim pline As sLine2D
        pline = New sLine2D()
        pline.Alive = True
        pline.DrawProps = Me.DrawProps
        pline.Pt1 = Points(1)
        pline.Pt2 = Points(3)
        pline.ExpandShrink(-2 * indcator, indcator, False)
        Call inGRF.WriteLine2D(pline)
        pline.Pt1 = Points(2)
        pline.Pt2 = Points(4)
        pline.ExpandShrink(-2 * indcator, indcator, False)
        Call inGRF.WriteLine2D(pline)
    End Function

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub

    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        EntityType = GrEntityTypes.sCallout2D.ToString
    End Function


    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            Return Alive
        End Get
        Set(ByVal inVal As Boolean)
            Alive = inVal
        End Set
    End Property

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine

    End Sub

    Private Property Tag1() As String
        Get
            Return Tag
        End Get
        Set(ByVal inVal As String)
            Tag = inVal
        End Set
    End Property


    Private Property Edited1() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Snapshots the current points and caption as the Prev state, shifted by (inDx, inDy); e.g. a
    ''' point (1,1) with (2,0) becomes (3,1). MarkPtPrev and Edited are left as they were.
    ''' </summary>
    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
        PtsPrev = Points.Duplicate
        TextPrev = TextPt.Text
        PtsPrev.Move(inDx, inDy)
    End Sub

    ''' <summary>
    ''' The end arrow is Arrow2 and the start arrow is Arrow1.
    ''' </summary>
    Public Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get
            Return Arrow2
        End Get
        Set(ByVal inVal As sArrowHead)
            Arrow2 = inVal
        End Set
    End Property

    Public Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get
            Return Arrow1
        End Get
        Set(ByVal inVal As sArrowHead)
            Arrow1 = inVal
        End Set
    End Property

End Structure
