' Models a dimension line for the 2D drawing model: three points, a caption, and arrow, line and
' text styling, behind the shared graphic-entity interface. Draw2D measures the caption with the
' given Graphics and places the text relative to the line in the line's own rotated device frame.
' It draws the leader segments and the text under a translate-and-rotate transform, then resets
' the transform and draws the arrowheads and any ticks unrotated. Draw2D also records in DrawnRect
' where the caption landed. WriteToXML and ReadFromXML keep the same fields as tagged lines
' through cXMLFile, and the Pt*Prev/CapPrev snapshot from CopyCurrentToPrevious is written only
' when Edited is set.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Drawing

''' <summary>
''' As a Structure, a dim line fetched from a collection is a copy, so any change to it must be
''' written back to take effect.
''' </summary>
Public Structure sDimLine2D
    Implements iGraphicEntity2D
    Public IDName As String
    Public Caption As String
    ''' <summary>
    ''' Pt1 and Pt2 are the measured end points; Pt3 is carried along by every transform and saved,
    ''' but Draw2D and UpdateBounds use only Pt1 and Pt2.
    ''' </summary>
    Public Pt1 As sPoint2D
    Public Pt2 As sPoint2D
    Public Pt3 As sPoint2D
    ''' <summary>
    ''' Filled by Draw2D in projected coordinates: X1/Y1 hold the centre of the caption box, and
    ''' Width/Height hold its measured size.
    ''' </summary>
    Public DrawnRect As sRectangle2D

    '---Snapped dimension line properties:
    Public Arrow1 As sArrowHead
    Public Arrow2 As sArrowHead
    Public DrawProps As sDrawProperties
    Public TextProps As sTextProperties
    Public MembTag As String
    ''' <summary>
    ''' A non-empty DispTag marks a snapped dim line, and WriteToXML then saves only this tag in
    ''' place of the draw, text and arrow properties.
    ''' </summary>
    Public DispTag As String
    '---End snapped dimensions

    Public Alive As Boolean
    Public Tag As String
    Public XMLTag As String
    Public Edited As Boolean
    ''' <summary>
    ''' Snapshot of the geometry and caption taken by CopyCurrentToPrevious; it is saved to XML only
    ''' while Edited is True.
    ''' </summary>
    Public Pt1Prev As sPoint2D
    Public Pt2Prev As sPoint2D
    Public Pt3Prev As sPoint2D
    Public CapPrev As String

    ''' <summary>
    ''' Every constructor with arguments gives the same defaults: triangle arrowheads at both ends,
    ''' a black 1.0 pen, black Arial text at size 10, and Alive True. The parameterless form leaves
    ''' all of these at their zero values, including Alive False.
    ''' </summary>
    Public Sub New(ByVal inCap As String)
        Caption = inCap
        Arrow1 = New sArrowHead(ArrowHeadTypes.Triangle, 1.5, 1.0R)
        Arrow2 = New sArrowHead(ArrowHeadTypes.Triangle, 1.5, 1.0R)
        DrawProps = New sDrawProperties(Color.Black, 1.0R)
        TextProps = New sTextProperties(Color.Black, "Arial", 10.0R)
        Alive = True
    End Sub

    Public Sub New(ByVal inCap As String, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D)
        Caption = inCap
        Pt1 = inPt1
        Pt2 = inPt2
        Pt3 = inPt3
        Arrow1 = New sArrowHead(ArrowHeadTypes.Triangle, 1.5, 1.0R)
        Arrow2 = New sArrowHead(ArrowHeadTypes.Triangle, 1.5, 1.0R)
        DrawProps = New sDrawProperties(Color.Black, 1.0R)
        TextProps = New sTextProperties(Color.Black, "Arial", 10.0R)
        Alive = True
    End Sub

    Public Sub New(ByVal inCap As String, ByVal X1 As Double, ByVal Y1 As Double, _
                    ByVal X2 As Double, ByVal Y2 As Double)
        Caption = inCap
        Pt1.X = X1
        Pt1.Y = Y1
        Pt2.X = X2
        Pt2.Y = Y2
        ' With only two points supplied, Pt3 takes Pt1's value rather than staying at the origin.
        Pt3 = Pt1
        Arrow1 = New sArrowHead(ArrowHeadTypes.Triangle, 1.5, 1.0R)
        Arrow2 = New sArrowHead(ArrowHeadTypes.Triangle, 1.5, 1.0R)
        DrawProps = New sDrawProperties(Color.Black, 1.0R)
        TextProps = New sTextProperties(Color.Black, "Arial", 10.0R)
        Alive = True
    End Sub
    ''' <summary>
    ''' Bundles the four styling values so they can be copied between dim lines as one unit;
    ''' SetDimLineProperties applies such a bundle back without touching the points or the caption.
    ''' </summary>
    Public Function GetDimLineProperties() As sDimLineProps
        Dim lProps As New sDimLineProps
        lProps.Arrow1 = Arrow1
        lProps.Arrow2 = Arrow2
        lProps.TextProps = TextProps
        lProps.DrawProps = DrawProps
        Return lProps
    End Function
    Public Sub SetDimLineProperties(ByVal inVal As sDimLineProps)
        Arrow1 = inVal.Arrow1
        Arrow2 = inVal.Arrow2
        TextProps = inVal.TextProps
        DrawProps = inVal.DrawProps
    End Sub

    ''' <summary>
    ''' Writes a node named by XMLTag, assigning the default DimLine to the instance when the tag is
    ''' empty. Empty IDName, Caption, MembTag and Tag are skipped, while all three points are always
    ''' written through cApp.DblToStr.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML
        If XMLTag = "" Then XMLTag = "DimLine"
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
            If Caption <> "" Then .WriteValueLine("Caption", Caption, inTabs + 1)
            If MembTag <> "" Then .WriteValueLine("MembTag", MembTag, inTabs + 1)
            If Tag <> "" Then .WriteValueLine("Tag", Tag, inTabs + 1)
            .WriteAttributeLine("Pt1", inTabs + 1, _
                                "X", cApp.DblToStr(Pt1.X), _
                                "Y", cApp.DblToStr(Pt1.Y))
            .WriteAttributeLine("Pt2", inTabs + 1, _
                                "X", cApp.DblToStr(Pt2.X), _
                                "Y", cApp.DblToStr(Pt2.Y))
            .WriteAttributeLine("Pt3", inTabs + 1, _
                                "X", cApp.DblToStr(Pt3.X), _
                                "Y", cApp.DblToStr(Pt3.Y))
            ' When reloaded through sDimLines2D, a snapped line writes no styling here and so
            ' keeps the constructor defaults it is created with.
            If DispTag <> "" Then  'A snapped dim line
                .WriteValueLine("DispTag", DispTag, inTabs + 1)
            Else
                DrawProps.WriteToXML(inFile, inTabs + 1)
                TextProps.WriteToXML(inFile, inTabs + 1)
                Arrow1.WriteToXML("Arrow1", inFile, inTabs + 1)
                Arrow2.WriteToXML("Arrow2", inFile, inTabs + 1)
            End If
            ' The previous-state block is emitted only for edited lines; ReadFromXML restores
            ' Edited from the Edited value line when it is present.
            If Edited = True Then
                .WriteValueLine("Edited", Edited.ToString, inTabs + 1)
                .WriteAttributeLine("Pt1Prev", inTabs + 1, _
                                    "X", cApp.DblToStr(Pt1Prev.X), _
                                    "Y", cApp.DblToStr(Pt1Prev.Y))
                .WriteAttributeLine("Pt2Prev", inTabs + 1, _
                                    "X", cApp.DblToStr(Pt2Prev.X), _
                                    "Y", cApp.DblToStr(Pt2Prev.Y))
                .WriteAttributeLine("Pt3Prev", inTabs + 1, _
                                    "X", cApp.DblToStr(Pt3Prev.X), _
                                    "Y", cApp.DblToStr(Pt3Prev.Y))
                .WriteValueLine("CapPrev", CapPrev, inTabs + 1)
            End If
            .WriteNodeEnd(XMLTag, inTabs)
        End With
    End Function
    ''' <summary>
    ''' Reads lines one at a time and assigns each recognised tag to its field. Unrecognised tags
    ''' are skipped, and fields with no tag keep their current values, so the caller should start
    ''' from a constructed instance. Reading stops at /DimLine or at the caller's end tag; at end of
    ''' file it stops without touching Alive.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML
        With inFile
            Do Until .EOF
                .ReadNextLine()
                Select Case .TagText
                    Case "IDName" : IDName = .ValString
                    Case "Tag" : Tag = .ValString
                    Case "Caption" : Caption = .ValString
                    Case "DispTag" : DispTag = .ValString
                    Case "MembTag" : MembTag = .ValString
                    Case "Pt1" : Pt1 = New sPoint2D(.AttributesDouble(","))
                    Case "Pt2" : Pt2 = New sPoint2D(.AttributesDouble(","))
                    Case "Pt3" : Pt3 = New sPoint2D(.AttributesDouble(","))
                    Case "Arrow1" : Arrow1 = New sArrowHead(.AttributesString(","))
                    Case "Arrow2" : Arrow2 = New sArrowHead(.AttributesString(","))
                    Case "Edited" : Edited = CBool(.ValString)
                    Case "Pt1Prev" : Pt1Prev = New sPoint2D(.AttributesDouble(","))
                    Case "Pt2Prev" : Pt2Prev = New sPoint2D(.AttributesDouble(","))
                    Case "Pt3Prev" : Pt3Prev = New sPoint2D(.AttributesDouble(","))
                    Case "CapPrev" : CapPrev = .ValString
                    Case "DrawProperties" : DrawProperties = New sDrawProperties(.AttributesString(","))
                    Case "TextProperties" : TextProperties = New sTextProperties(.AttributesPairString(","))
                    ' Only reaching the closing tag marks the line Alive.
                    Case "/DimLine", inEndTag
                        Alive = True
                        Exit Do
                End Select
            Loop
        End With
    End Function
    ''' <summary>
    ''' Nothing is drawn, and DrawnRect is left as it was, when the caption is empty or the line is
    ''' not Alive.
    ''' </summary>
    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D
        If Caption <> "" And Alive = True Then
            'Specs:
            'Draw as a horizontal line, then rotate at the end
            Dim lTxt As String = Caption
            ' This writes to the stored TextProps of this instance, so AllCaps stays False after
            ' drawing.
            TextProps.AllCaps = False
            Dim lFont As Font = TextProps.GetFont
            Dim lMsrs As SizeF = inPaper.MeasureString(lTxt, lFont)
            Dim lMesrW As Double = lMsrs.Width
            Dim lMesrH As Double = lMsrs.Height
            Dim lLine As New sLine2D(Pt1, Pt2)
            Dim lAngleDeg As Double = lLine.AngleDeg

            Dim lPt1 As New sPoint2D
            Dim lPt2 As New sPoint2D
            ' Int floors the angle, and angles in these ranges swap the endpoints. For example, a
            ' line from (10,0) to (0,0) with an angle of 180 is drawn from (0,0) to (10,0), and
            ' lAngleDeg is then recomputed from the swapped line.
            Select Case Int(lAngleDeg)
                Case 100 To 280, -280 To -30
                    'Flip the line
                    lPt1 = Pt2
                    lPt2 = Pt1
                Case Else
                    lPt1 = Pt1
                    lPt2 = Pt2
            End Select
            lLine = New sLine2D(lPt1, lPt2)
            lAngleDeg = lLine.AngleDeg
            ' lDeviceDimLine supplies the device start point used as the transform origin and the
            ' device length lLineLen, so all the offsets below are in device units along the line.
            Dim lDeviceLine As sLine2D = lLine.GetOffsetLine(lLine.Pt1)
            Dim lDeviceDimLine As sLine2D = inViewer.DeviceLineFromLine2D(lDeviceLine)

            lMsrs = inPaper.MeasureString("X", lFont)
            Dim lCharW As Double = lMsrs.Width
            Dim lCharH As Double = lMsrs.Height

            '---Get the left extent of the text, in device coordinates
            ' (Assuming the text is centered):
            Dim lTextX As Double
            Dim lTextY As Double
            Dim lLineLen As Double = lDeviceDimLine.Length
            '---Determine arrow size:
            Dim lArrowSize As Double = 3 * Arrow1.ScaleX * cApp.GetBasicArrowSize()
            Dim lOutside As Boolean = False
            Dim lVAlign As VerAlignTypes = TextProps.VAlign
            'Decide if the text needs to be drawn outside:
            Select Case TextProps.HAlign
                ' FullAuto tries, in order: text plus arrows inside the line, bottom-outside text,
                ' arrows only, and finally everything outside. Example: lLineLen 200, text width
                ' 80 and arrow size 30 give 110 < 200, so lTextX = (200 - 80) / 2 = 60.
                Case HorAlignTypes.FullAuto
                    'First, try to draw it inside:
                    If lMesrW + lArrowSize < lLineLen Then
                        'If it fits inside:
                        lTextX = (lLineLen - lMesrW) / 2
                        If TextProps.VAlign = VerAlignTypes.OutBot Then
                            lTextY = -0.5R * lMesrH
                        End If
                    ElseIf TextProps.VAlign = VerAlignTypes.OutBot Then
                        lTextX = (lLineLen - lMesrW) / 2
                        lTextY = 0.2R * lMesrH
                    ElseIf lArrowSize < lLineLen Then 'Only the arrows will fit
                        lTextX = (lLineLen - lMesrW) / 2
                        lVAlign = VerAlignTypes.Top
                    ElseIf lArrowSize >= lLineLen Then 'Neither the text nor the arrows will fit,
                        lOutside = True 'so draw the leader line and the text outside
                        'Both arrows and text will draw outside:
                        lTextX = (lLineLen - lMesrW) / 2
                    End If
                ' Left starts the text half an arrow size from the start, and Right ends it a full
                ' arrow size before the end. Mid centres it, OutLeft ends it at the start point,
                ' and OutRight starts it at the end point.
                Case HorAlignTypes.Left
                    lTextX = lArrowSize / 2
                Case HorAlignTypes.Mid
                    lTextX = (lLineLen - lMesrW) / 2
                Case HorAlignTypes.OutLeft
                    lTextX = -lMesrW
                Case HorAlignTypes.OutRight
                    lTextX = lLineLen
                Case HorAlignTypes.Right
                    lTextX = lLineLen - lMesrW - lArrowSize
            End Select 'Horizontal alignment
            ' Y offsets are in the rotated frame where the line is y = 0 and y grows downward. Mid
            ' centres the text on the line, Top and OutTop put it fully above, and Bot and OutBot
            ' start it 0.1 of its height below. FullAuto centres it except in the outside case,
            ' where it goes above.
            Select Case lVAlign
                Case VerAlignTypes.FullAuto
                    If lTextX > 0 Then
                        lTextY = -0.5 * lMesrH
                    ElseIf lOutside Then
                        lTextY = -lMesrH
                    Else
                        lTextY = -0.5 * lMesrH
                    End If
                Case VerAlignTypes.Mid
                    lTextY = -0.5R * lMesrH
                Case VerAlignTypes.Bot, VerAlignTypes.OutBot
                    lTextY = 0.1R * lMesrH
                Case VerAlignTypes.Top, VerAlignTypes.OutTop
                    lTextY = -lMesrH
            End Select
            Dim lTextBox As sRectangle2D
            lTextBox = New sRectangle2D(lTextX, lTextY, lMesrW, lMesrH)
            Dim lArrowLead(0) As sLine2D 'Leader lines for the arrows
            ' When the text box straddles the line and lies between the ends, two segments leave a
            ' gap for the text; for example, lLineLen 200 with text from 60 to 140 gives 0-60 and
            ' 140-200. Element 0 of lArrowLead is never drawn, because the loop starts at 1.
            If lTextBox.Y1 < 0 And lTextBox.GetY2 > 0 And _
                lTextBox.X1 > 0 And lTextBox.GetX2 < lLineLen Then
                'Text is in the middle
                Dim lMax As Integer = 2
                ReDim lArrowLead(lMax)
                lArrowLead(1) = New sLine2D(0, 0, lTextBox.X1, 0)
                lArrowLead(2) = New sLine2D(lTextBox.GetX2, 0, lLineLen, 0)
            ElseIf lOutside Then 'Text is outside
                Dim lMax As Integer = 2
                ReDim lArrowLead(lMax)
                ' In the outside case, one stub of arrow-size length extends beyond each end.
                lArrowLead(1) = New sLine2D(-lArrowSize, 0, 0, 0)
                lArrowLead(2) = New sLine2D(lLineLen, 0, lLineLen + lArrowSize, 0)
            Else 'Text might be draw on top of the line
                Dim lMax As Integer = 1
                ReDim lArrowLead(lMax)
                ' Otherwise a single segment spans the whole line, with the text above or below
                ' it.
                lArrowLead(lMax) = New sLine2D(0, 0, lLineLen, 0)
            End If

            'Inverse the angle because the rotation will be counter clockwise
            lAngleDeg = -lAngleDeg
            ' Translate followed by Rotate makes a local point (x, y) land at the device start
            ' point plus (x, y) turned by the negated angle. The transform stays on inPaper until
            ' ResetTransform.
            Dim lMatrix As New Drawing2D.Matrix
            lMatrix.Translate(lDeviceDimLine.Pt1.X, lDeviceDimLine.Pt1.Y)
            lMatrix.Rotate(lAngleDeg)
            inPaper.Transform = lMatrix

            Dim lDimPen As Pen = DrawProps.GetPen()
            Dim lNum As Integer = UBound(lArrowLead)
            Dim lCnt As Integer
            For lCnt = 1 To lNum
                inPaper.DrawLine(lDimPen, lArrowLead(lCnt).Pt1F, lArrowLead(lCnt).Pt2F)
            Next lCnt

            Dim lBrush As Brush = TextProps.GetBrush()
            ' The origin is the text's top-left corner in the local frame. DrawString is skipped
            ' when TextProps.Visible is False, but the position is still recorded in DrawnRect.
            Dim lOrgin As New PointF(lTextX, lTextY)
            If TextProps.Visible Then
                inPaper.DrawString(lTxt, lFont, lBrush, lOrgin)
            End If
            ' The centre of the text box is mapped out of the local frame by rotating it and
            ' moving it to the device start, then converted to projected units through the viewer.
            Dim lPtCntr As New sPoint2D
            lPtCntr.X = lOrgin.X + lMesrW / 2
            lPtCntr.Y = lOrgin.Y + lMesrH / 2
            lPtCntr.Rotate(-lAngleDeg)
            lPtCntr.Move(lDeviceDimLine.Pt1.X, lDeviceDimLine.Pt1.Y)
            lPtCntr.X = inViewer.DeviceToProjectedX(lPtCntr.X)
            lPtCntr.Y = inViewer.DeviceToProjectedY(lPtCntr.Y)
            With DrawnRect
                .X1 = lPtCntr.X
                .Y1 = lPtCntr.Y
                .Width = inViewer.DeviceToProjectedW(lMesrW)
                .Height = inViewer.DeviceToProjectedH(lMesrH)
            End With
            ' The transform is cleared because the arrowheads are given the line's model points
            ' and the viewer, not local coordinates.
            inPaper.ResetTransform()

            'NOTE: Arrows have to be drawn outside the rotated rectangle
            lBrush.Dispose()
            ' Arrowheads are filled with the line colour, not the text brush.
            lBrush = New SolidBrush(DrawProps.LineColor)
            ' Outside placement inverts the Boolean passed to each arrowhead compared with the
            ' inside case; lAngleDeg is already negated at this point.
            If lOutside Then
                Arrow1.Draw2D(inPaper, inViewer, lPt1, False, lAngleDeg, DrawProps.LineColor, lDimPen, lBrush)
                Arrow2.Draw2D(inPaper, inViewer, lPt2, True, lAngleDeg, DrawProps.LineColor, lDimPen, lBrush)
            Else
                Arrow1.Draw2D(inPaper, inViewer, lPt1, True, lAngleDeg, DrawProps.LineColor, lDimPen, lBrush)
                Arrow2.Draw2D(inPaper, inViewer, lPt2, False, lAngleDeg, DrawProps.LineColor, lDimPen, lBrush)
            End If
            ' When an arrow's ShowLeader is set, a tick is also drawn at the original, unswapped
            ' Pt1 or Pt2.
            Dim lArrowTick As New sArrowHead(ArrowHeadTypes.Tick, 1.0R, 2)
            If Arrow1.ShowLeader Then lArrowTick.Draw2D(inPaper, inViewer, Pt1, True, lAngleDeg, DrawProps.LineColor, lDimPen, lBrush)
            If Arrow2.ShowLeader Then lArrowTick.Draw2D(inPaper, inViewer, Pt2, False, lAngleDeg, DrawProps.LineColor, lDimPen, lBrush)

            inPaper.ResetTransform()
            ' The pen, brush and font created in this call are disposed here; the structure keeps
            ' none of them.
            lDimPen.Dispose()
            lBrush.Dispose()
            lFont.Dispose()
        End If
    End Function

    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            DrawProperties = DrawProps
        End Get
        Set(ByVal value As sDrawProperties)
            DrawProps = value
        End Set
    End Property

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
    End Function

    ''' <summary>
    ''' Move, both Rotate overloads and Scale apply the same operation to all three points;
    ''' DrawnRect is only refreshed by the next Draw2D.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        Pt1.Move(inDx, inDy)
        Pt2.Move(inDx, inDy)
        Pt3.Move(inDx, inDy)

        'NOTE: If still snapped, then it should set its properties in the viewer object
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        Pt1.Rotate(inAngle)
        Pt2.Rotate(inAngle)
        Pt3.Rotate(inAngle)
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
        Pt1.Rotate(inCX, inCY)
        Pt2.Rotate(inCX, inCY)
        Pt3.Rotate(inCX, inCY)
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double) Implements iGraphicEntity2D.Scale
        Pt1.Scale(inSx, inSy)
        Pt2.Scale(inSx, inSy)
        Pt3.Scale(inSx, inSy)
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
    End Sub
    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean _
                                  Implements iGraphicEntity2D.SelectAtPoint

    End Function
    Public Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean _
                                       Implements iGraphicEntity2D.SelectInRectangle

    End Function
    ''' <summary>
    ''' Only Pt1 and Pt2 extend the bounds; Pt3 and the caption extent are not included.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        Pt1.UpdateBounds(inBound)
        Pt2.UpdateBounds(inBound)
    End Sub

    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            TextProperties = TextProps
        End Get
        Set(ByVal value As sTextProperties)
            TextProps = value
        End Set
    End Property

    Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
        Get
            DisplayTag = DispTag
        End Get
        Set(ByVal value As String)
            DispTag = value
        End Set
    End Property

    ''' <summary>
    ''' Hands this whole value to the writer, which produces the output.
    ''' </summary>
    Public Function WriteToGraphicFile(ByVal inDXF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        inDXF.WriteDimLine2D(Me)
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        EntityType = GrEntityTypes.sDimLine2D.ToString
    End Function

    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            IsAlive = Alive
        End Get
        Set(ByVal value As Boolean)
            Alive = value
        End Set
    End Property

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine

    End Sub

    Private Property Tag1() As String
        Get
            Tag1 = Tag
        End Get
        Set(ByVal value As String)
            Tag = value
        End Set
    End Property

    Private Property Edited1() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

    End Function

    ''' <summary>
    ''' Stores the current points and caption as the previous state, then offsets only the stored
    ''' points. For example, Pt1 (2,3) with inDx 1 and inDy 0 gives Pt1Prev (3,3).
    ''' </summary>
    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
        Pt1Prev = Pt1
        Pt2Prev = Pt2
        Pt3Prev = Pt3
        CapPrev = Caption
        Pt1Prev.Move(inDx, inDy)
        Pt2Prev.Move(inDx, inDy)
        Pt3Prev.Move(inDx, inDy)
    End Sub

    ''' <summary>
    ''' ArrowEnd and ArrowStart expose Arrow2 and Arrow1 through the interface.
    ''' </summary>
    Public Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get
            ArrowEnd = Arrow2
        End Get
        Set(ByVal value As sArrowHead)
            Arrow2 = value
        End Set
    End Property

    Public Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get
            ArrowStart = Arrow1
        End Get
        Set(ByVal value As sArrowHead)
            Arrow1 = value
        End Set
    End Property
End Structure
