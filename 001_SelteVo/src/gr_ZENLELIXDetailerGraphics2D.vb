' Defines a rotatable text label (sTextBox) that draws itself with GDI+ through a viewer, and the
' axis-aligned rectangle (sRectangle2D) it can be fitted into. When FitInRect is set, a text box
' draws wrapped and aligned inside its Rectangle. Otherwise it draws as one line rotated about
' RefPoint and records the drawn box in DrawnRect, which SelectAtPoint later uses for hit-testing.
' Coordinates go from projected space to device pixels through cGraphicViewerGDI and back again.
' WriteToXML and ReadFromXML share tag names, and Option Compare Text makes every string equality
' and tag Select Case in this file case-insensitive.
Option Compare Text
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Structure sTextBox
    Implements iGraphicEntity2D
    Public Text As String                      'Text to be drawn
    Public Angle As Double                     'Angle of horizontal (whole string) [in degrees]
    Public RefPoint As sPoint2D                'What point on Rectangle is this referenced to??
    Public LToR As Boolean                     'Should the text be read left to right
    Public MembTag As String                   'Member tag
    Public DispTag As String                   'Display character (A,B,ect...)
    Public TextProps As sTextProperties        'Structure which holds all the text properties
    Public DrawProps As sDrawProperties        'Structure which holds borders ect
    ''' <summary>
    ''' When True, Draw2D wraps the text inside Rectangle and ignores RefPoint and Angle, and
    ''' WriteToXML saves Rectangle instead of RefPoint.
    ''' </summary>
    Public FitInRect As Boolean                'Flag that states whether to refpoint is left/right
    Public Rectangle As sRectangle2D           'Rectangle to fit in
    Public Outline As BasicShapeTypes          'What shape the outline is
    Public XMLTag As String
    Public Alive As Boolean                    'Should this object be displayed

    Public Tag As String                       'User Tag
    ''' <summary>
    ''' RefPtPrev and TextPrev hold the snapshot taken by CopyCurrentToPrevious, and they are saved
    ''' only while Edited is True.
    ''' </summary>
    Public RefPtPrev As sPoint2D
    Public TextPrev As String
    ''' <summary>
    ''' Filled only by Draw2D's single-line branch: X1 and Y1 hold the centre of the drawn box, not
    ''' a corner, and Width and Height are in projected units. SelectAtPoint depends on that centred
    ''' layout.
    ''' </summary>
    Public DrawnRect As sRectangle2D
    Private myEdited As Boolean
#Region "Constructors"
    ''' <summary>
    ''' Every constructor sets Alive, because Draw2D draws nothing while Alive is False.
    ''' </summary>
    Public Sub New(ByVal inTxt As String)
        Text = inTxt
        XMLTag = "TextBox"
        Alive = True
    End Sub
    Public Sub New(ByVal inTxt As String, ByVal inPt As sPoint2D, ByVal inAngle As Double)
        Text = inTxt
        RefPoint = inPt
        Angle = inAngle
        XMLTag = "TextBox"
        Alive = True

    End Sub
    Public Sub New(ByVal inTxt As String, ByVal inPt As sPoint2D, ByVal inAngle As Double, ByVal inDispTag As String)
        Text = inTxt
        RefPoint = inPt
        Angle = inAngle
        XMLTag = "TextBox"
        DispTag = inDispTag
        Alive = True
    End Sub
#End Region
    Public Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D
        ' Empty text, a non-positive size or a dead box draws nothing, and the function returns
        ' its default False.
        If Text = "" Then Exit Function
        If TextProps.Size <= 0 Then Exit Function
        If Not Alive Then Exit Function

        Dim TxtPt2D As PointF
        Dim DrawRot As Double
        Dim DrawMtrx As Drawing2D.Matrix
        Dim LText As String
        Dim TxtPen As System.Drawing.Pen
        Dim TxtBrsh As Brush

        'Determine refence point for draw
        Dim TxtFactor As Double
        TxtFactor = TextProps.Size

        'Check if Text Goes to the order of writing change
        '!!Hack!!
        'Its just cheaasy ment to fit in Rectangle
        If FitInRect Then
            Dim TestFactor As Double = 1
            DrawTextInRectangle(inPaper, inViewer, Text, TextProps, Rectangle, TextProps.Size * TestFactor)
        Else
            '   Determine what rotation the text should be drawn at
            Select Case Int(Angle)
                Case 100 To 280
                    DrawRot = Angle - 180
                Case Else
                    DrawRot = Angle
            End Select

            TxtPt2D = inViewer.ProjectedToDevice(RefPoint)

            ' Translate followed by a prepended Rotate turns the text about the reference point's
            ' device position. The angle is negated so that positive angles turn the other way
            ' from GDI+'s default on a Y-down surface.
            DrawMtrx = New Drawing2D.Matrix
            Try
                DrawMtrx.Translate(TxtPt2D.X, TxtPt2D.Y)
                DrawMtrx.Rotate(-DrawRot)
                inPaper.Transform = DrawMtrx
            Catch ex As Exception
                ' If the transform can't be built, the text is skipped. The matrix is still
                ' disposed in Finally.
                Exit Function
            Finally
                DrawMtrx.Dispose()
            End Try

            LText = Text
            If TextProps.AllCaps Then LText = LText.ToUpper
            'Set Text Properties Text for drawing
            TxtPen = TextProps.GetPen()
            TxtBrsh = TextProps.GetBrush()
            Dim myFont As Font = TextProps.GetFont()
            Dim tSize As SizeF
            ' The measured box is padded by two characters' width, and a leading space is added
            ' before drawing, so the text sits inside the box used for the outline and DrawnRect.
            tSize = inPaper.MeasureString(LText & "XX", myFont)
            'Get the drawing point of the text
            Dim drawLoc As PointF
            drawLoc = New PointF(0, 0)
            LText = " " & LText
            ' The start point is worked out from the local origin, which is now the reference
            ' point, and the padded size, using the text properties' placement rules.
            drawLoc = TextProps.GetTextStartPoint(drawLoc, tSize)

            inPaper.DrawString(LText, myFont, TxtBrsh, drawLoc)

            '----------DRAW THE TEXT OUTLINE--------------
            If Outline <> 0 Then
                Dim XAdd As Double
                Dim YAdd As Double
                XAdd = tSize.Width / 10
                YAdd = tSize.Height / 10
                drawLoc.X -= XAdd / 2
                drawLoc.Y -= YAdd / 2
                tSize.Width += XAdd
                tSize.Height += YAdd
                TxtPen.Dispose()
                ' The outline uses the pen from Rectangle's draw properties, not from this box's
                ' DrawProps. The text pen is disposed first so it isn't leaked when replaced.
                TxtPen = Rectangle.DrawProps.GetPen()
                ' Hexagon and Rectangle both draw a rectangle, Ellipse draws an ellipse inscribed
                ' in the box, and None, Triangle and Diamond draw nothing.
                Select Case Outline
                    Case BasicShapeTypes.None
                    Case BasicShapeTypes.Triangle
                    Case BasicShapeTypes.Diamond
                    Case BasicShapeTypes.Hexagon
                        inPaper.DrawRectangle(TxtPen, drawLoc.X, drawLoc.Y, tSize.Width, tSize.Height)
                    Case BasicShapeTypes.Rectangle
                        inPaper.DrawRectangle(TxtPen, drawLoc.X, drawLoc.Y, tSize.Width, tSize.Height)
                    Case BasicShapeTypes.Ellipse
                        Dim myRect As RectangleF
                        myRect = New RectangleF(drawLoc, tSize)
                        inPaper.DrawEllipse(TxtPen, myRect)
                End Select
            End If

            '----------DRAW THE REFERENCE PT--------------------
            Dim DrPt As sPoint2D

            ' The centre of the box, in local coordinates, is rotated by the same DrawRot and
            ' moved to the device reference point. This gives the on-screen centre, which is then
            ' turned back into projected coordinates.
            DrPt = New sPoint2D
            DrPt.X = drawLoc.X + tSize.Width / 2
            DrPt.Y = drawLoc.Y + tSize.Height / 2

            DrPt.Rotate(DrawRot)
            DrPt.Move(TxtPt2D.X, TxtPt2D.Y)
            DrPt.X = inViewer.DeviceToProjectedX(DrPt.X)
            DrPt.Y = inViewer.DeviceToProjectedY(DrPt.Y)

            'Rotate about refpoint
            With DrawnRect
                .X1 = DrPt.X
                .Y1 = DrPt.Y
                .Width = inViewer.DeviceToProjectedW(tSize.Width)
                .Height = inViewer.DeviceToProjectedH(tSize.Height)
            End With
            'Move back to 0,0
            inPaper.ResetTransform()

            TxtPen.Dispose()
            TxtBrsh.Dispose()
            myFont.Dispose()
        End If
    End Function
    ''' <summary>
    ''' Draws the text wrapped inside the device form of inRect, with inFact passed as the font
    ''' size, and always returns 0.
    ''' </summary>
    Private Function DrawTextInRectangle(ByVal inPaper As System.Drawing.Graphics,
                                 ByVal inViewer As cGraphicViewerGDI,
                                 ByVal inText As String,
                                 ByVal inTProps As sTextProperties,
                                 ByVal inRect As sRectangle2D,
                                 ByVal inFact As Double) As Double

        Dim iString As String      'String to be drawn
        Dim myFont As Font
        Dim myASize As SizeF
        Dim isBold As Boolean
        Dim isItalic As Boolean
        Dim Pt2D As RectangleF
        Dim myBrsh As System.Drawing.Brush
        Dim mySFmt As StringFormat

        'These need to setup with text props
        myFont = inTProps.GetFont(inFact)
        isBold = inTProps.Bold
        isItalic = inTProps.Italic

        Pt2D = inViewer.DeviceRectFromRect2D(inRect)
        myBrsh = New SolidBrush(inTProps.Color)
        mySFmt = New System.Drawing.StringFormat
        ' TabWidths is read as 1-based. Element 0 is skipped and elements 1 to UBound fill the tab
        ' array. For example, an upper bound of 3 gives three stops, taken from TabWidths(1..3).
        If Not inTProps.TabWidths Is Nothing Then
            Dim tabCnt As Integer
            tabCnt = inTProps.TabWidths.GetUpperBound(0) - 1
            Dim iTabsW(tabCnt) As Single
            Dim tIndex As Integer
            For tIndex = 0 To tabCnt
                iTabsW(tIndex) = inTProps.TabWidths(tIndex + 1)
            Next
            mySFmt.SetTabStops(inTProps.FirstTab, iTabsW)
        End If

        ' Unknown vertical alignments fall back to centred, and unknown horizontal ones fall back
        ' to left (Near).
        Select Case inTProps.VAlign
            Case VerAlignTypes.Mid
                mySFmt.LineAlignment = StringAlignment.Center
            Case VerAlignTypes.Top
                mySFmt.LineAlignment = StringAlignment.Near
            Case VerAlignTypes.Bot
                mySFmt.LineAlignment = StringAlignment.Far
            Case Else
                mySFmt.LineAlignment = StringAlignment.Center
        End Select
        Select Case inTProps.HAlign
            Case HorAlignTypes.Mid
                mySFmt.Alignment = StringAlignment.Center
            Case HorAlignTypes.Left
                mySFmt.Alignment = StringAlignment.Near
            Case HorAlignTypes.Right
                mySFmt.Alignment = StringAlignment.Far
            Case Else
                mySFmt.Alignment = StringAlignment.Near
        End Select


        iString = inText
        If inTProps.AllCaps Then iString = iString.ToUpper
        ' Drawing errors, such as from a degenerate rectangle, are swallowed so the brush, font
        ' and format below are still disposed.
        Try
            inPaper.DrawString(iString, myFont, myBrsh, Pt2D, mySFmt)
        Catch ex As Exception

        End Try

        myBrsh.Dispose()
        myFont.Dispose()
        mySFmt.Dispose()
        Return 0
    End Function
    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            Return DrawProps
        End Get
        Set(ByVal Value As sDrawProperties)
            DrawProps = Value
        End Set
    End Property

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
        Dim myRounds As sBounds2D

        Return myRounds
    End Function

    ''' <summary>
    ''' Translates both anchors. Angle is unchanged, so the text keeps its orientation.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        Rectangle.Move(inDx, inDy)
        RefPoint.Move(inDx, inDy)
    End Sub

    ''' <summary>
    ''' Returns PartailMatch only when the reference points match under cApp.CompareObjectsMatch and
    ''' the texts are equal, ignoring case. Otherwise it returns None, including when obj isn't a
    ''' text box.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim inText As sTextBox
        Dim myMatch As ObjectCompareResults
        myMatch = ObjectCompareResults.None

        Try
            inText = CType(obj, sTextBox)
            If cApp.CompareObjectsMatch(RefPoint, inText.RefPoint, False) Then
                If Text = inText.Text Then myMatch = ObjectCompareResults.PartailMatch
            End If

        Catch ex As Exception

        End Try

        Return myMatch
    End Function

    ''' <summary>
    ''' Reads lines until EOF or a closing tag. Both "Caption" and "Text" fill Text, and fields
    ''' whose tags are absent keep their current values.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML
        While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Caption", "Text"
                    Text = inFile.ValString
                Case "Rectangle"
                    Rectangle = New sRectangle2D(inFile.AttributesDouble(","))
                Case "RefPoint"
                    RefPoint = New sPoint2D(inFile.AttributesDouble(","))
                Case "OutlineStyle"
                    ' An outline name that isn't a BasicShapeTypes member makes Enum.Parse throw,
                    ' and that exception leaves this method.
                    Outline = CType(System.Enum.Parse(GetType(BasicShapeTypes), inFile.ValString), BasicShapeTypes)
                Case "DispTag"
                    DispTag = inFile.ValString
                Case "Angle"
                    Angle = inFile.ValDouble
                Case "FitInRect"
                    FitInRect = inFile.ValBool
                Case "Edited"
                    Edited = inFile.ValBool
                Case "CaptionPrev"
                    TextPrev = inFile.ValString
                Case "RefPointPrev"
                    RefPtPrev = New sPoint2D(inFile.AttributesDouble(","))
                Case "DrawProperties"
                    ' Assigning through the DrawProperties property sets DrawProps.
                    DrawProperties = New sDrawProperties(inFile.AttributesString(","))
                Case "TextProperties"
                    TextProps.FromAttrPairList(inFile.AttributesPairString(","))
                ' Reading stops at "/TextBox" or at the caller's end tag, so a box written under a
                ' different XMLTag needs that tag passed in. Alive is set only when a closing tag
                ' is reached.
                Case "/TextBox", inEndTag
                    Alive = True
                    Exit While
            End Select
        End While

    End Function

    ''' <summary>
    ''' Only the text angle changes; RefPoint and Rectangle stay where they are.
    ''' </summary>
    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        Angle += inAngle
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate

    End Sub

    ''' <summary>
    ''' Scales about the origin, so positions move as well as the rectangle's size.
    ''' </summary>
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        Rectangle.Scale(inDx, inDy)
        RefPoint.Scale(inDx, inDy)
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        Dim sPts As sPolygon2D
        With DrawnRect
            Dim X1, Y1 As Double
            X1 = .Width
            Y1 = .Height
            ' The box is centred on the origin before being rotated and moved to the stored
            ' centre. Because a centred rectangle looks the same after a 180-degree turn, rotating
            ' by Angle matches the flipped DrawRot used while drawing.
            sPts = New sPolygon2D(New sRectangle2D(-X1 / 2, -Y1 / 2, X1, Y1))
            sPts.Rotate(-angle)
            sPts.Move(.X1, .Y1)
            If sPts.SelectAtPoint(inX, inY) Then Return True
        End With

    End Function

    Public Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        ' Only the reference point is tested, not the text's extent.
        Return RefPoint.SelectInRectangle(inRect)
    End Function
    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            Return TextProps
        End Get
        Set(ByVal Value As sTextProperties)
            TextProps = Value
        End Set
    End Property

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        ' Bounds grow only when both coordinates of RefPoint are non-zero. A point lying on either
        ' axis adds nothing, not even its text extent.
        If RefPoint.X <> 0 And RefPoint.Y <> 0 Then
            RefPoint.UpdateBounds(inBound)
            inBound.Update(TextProps.GetTextBounds(RefPoint, Text, Angle))
        End If
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML
        ' An empty XMLTag, as from the default structure, falls back to "TextBox" so the reader's
        ' closing case still matches.
        If XMLTag = "" Then XMLTag = "TextBox"
        With inFile
            .WriteNodeStart(XMLTag, inTabs)

            If Text <> "" Then .WriteValueLine("Caption", Text, inTabs + 1)
            ' Only one anchor is saved: Rectangle for fitted text, otherwise RefPoint.
            If FitInRect Then
                .WriteValueLine("FitInRect", FitInRect.ToString, inTabs + 1)
                Rectangle.WriteAttributesToXML(inFile, inTabs + 1, "Rectangle")
            Else
                RefPoint.WriteAttributesToXML(inFile, inTabs + 1, "RefPoint")
            End If
            ' A display tag replaces the text properties in the output, so a box with a DispTag is
            ' saved without TextProperties.
            If DispTag <> "" Then
                .WriteValueLine("DispTag", DispTag, inTabs + 1)
            Else
                ' Setting the tag makes the block open with the "TextProperties" name that
                ' ReadFromXML matches.
                TextProps.XMLTag = "TextProperties"
                TextProps.WriteToXML(inFile, inTabs + 1)
            End If
            ' Zero angle and zero outline are left out, since a reader that starts from a default
            ' structure already gets zero for both.
            If Angle <> 0 Then .WriteValueLine("Angle", cApp.DblToStr(Angle), inTabs + 1)
            If Outline <> 0 Then .WriteValueLine("OutlineStyle", Outline.ToString, inTabs + 1)

            ' Previous caption and point are written only for edited boxes, matching the
            ' CaptionPrev and RefPointPrev cases in ReadFromXML.
            If Edited Then
                .WriteValueLine("Edited", Edited.ToString, inTabs + 1)
                .WriteValueLine("CaptionPrev", TextPrev, inTabs + 1)
                RefPtPrev.WriteAttributesToXML(inFile, inTabs + 1, "RefPointPrev")
            End If

            .WriteNodeEnd(XMLTag, inTabs)
        End With
    End Function

    Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
        Get
            Return DispTag
        End Get
        Set(ByVal Value As String)
            DispTag = Value
        End Set
    End Property

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        inGRF.WriteTextBox2D(Me)
    End Function

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        Return GrEntityTypes.sTextBox.ToString
    End Function

    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            Return (Alive)
        End Get
        Set(ByVal Value As Boolean)
            Alive = Value
        End Set
    End Property

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine

    End Sub
    Private Property iGraphicEntity2D_Tag As String
        Get
            Return Tag
        End Get
        Set(ByVal Value As String)
            Tag = Value
        End Set
    End Property

    Public Property Edited As Boolean
        Get
            Return myEdited
        End Get
        Set(ByVal Value As Boolean)
            myEdited = Value
        End Set
    End Property

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
        ' The snapshot is taken before the offset, so only the previous point moves by (inDx,inDy)
        ' and the current RefPoint stays where it is.
        RefPtPrev = RefPoint
        TextPrev = Text
        RefPtPrev.Move(inDx, inDy)
    End Sub
    Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get
            Return Nothing
        End Get
        Set(value As sArrowHead)

        End Set
    End Property

    Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get
            Return Nothing
        End Get
        Set(value As sArrowHead)

        End Set
    End Property

End Structure

Public Structure sRectangle2D
    Public IDName As String
    Public Width As Double           'Width of the rectangle along X Axis
    Public Height As Double          'Height of the rectangle along the Y Axis
    Public X1 As Double
    Public Y1 As Double
    Public DrawProps As sDrawProperties

    ''' <summary>
    ''' Negative sizes are normalised so that X1 and Y1 are always the minimum corner. For example,
    ''' (10,5,-4,3) gives X1 6 and Width 4. A zero size keeps the given corner.
    ''' </summary>
    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inW As Double, ByVal inH As Double)
        If inW > 0 Then
            X1 = inX1
            Width = inW
        Else
            X1 = inX1 + inW
            Width = Math.Abs(inW)
        End If

        If inH > 0 Then
            Y1 = inY1
            Height = inH
        Else
            Y1 = inY1 + inH
            Height = Math.Abs(inH)
        End If

    End Sub
    ''' <summary>
    ''' The array is read from index 1: 1 to 4 fill X1, Y1, Width and Height, index 0 is ignored,
    ''' and fields past the upper bound stay 0. This matches the X1, Y1, W, H order written by
    ''' WriteAttributesToXML.
    ''' </summary>
    Public Sub New(ByVal inVars() As Double)
        Dim uB As Double
        uB = inVars.GetUpperBound(0)
        If uB > 0 Then X1 = inVars(1)
        If uB > 1 Then Y1 = inVars(2)
        If uB > 2 Then Width = inVars(3)
        If uB > 3 Then Height = inVars(4)
    End Sub
    Public Sub New(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D)
        X1 = Math.Min(inPt1.X, inPt2.X)
        Y1 = Math.Min(inPt1.Y, inPt2.Y)
        Width = Math.Abs(inPt2.X - inPt1.X)
        Height = Math.Abs(inPt2.Y - inPt1.Y)
    End Sub
    Public Function GetX2() As Double
        Return X1 + Width
    End Function
    Public Function GetY2() As Double
        Return Y1 + Height
    End Function
    Public Function GetMidX() As Double
        Return X1 + Width / 2
    End Function
    Public Function GetMidY() As Double
        Return Y1 + Height / 2
    End Function
    Public Function GetMidPoint() As sPoint2D
        Return New sPoint2D(GetMidX(), GetMidY())
    End Function
    ''' <summary>
    ''' In relative mode inDx and inDy are fractions, and the rectangle grows about its centre. For
    ''' example, Width 100 with inDx 0.2 moves X1 left by 10 and gives Width 120. In absolute mode
    ''' each side moves out by inDx or inDy.
    ''' </summary>
    Public Sub Inflate(ByVal inDx As Double, ByVal inDy As Double, Optional ByVal IsRelative As Boolean = True)
        If IsRelative Then
            'inDx = x%, inDy = Y%
            X1 -= Width * inDx / 2
            Y1 -= Height * inDy / 2
            Width *= (1 + inDx)
            Height *= (1 + inDy)
        Else
            X1 -= inDx
            Y1 -= inDy
            Width += 2 * inDx
            Height += 2 * inDy
        End If
    End Sub
    ''' <summary>
    ''' Left and Bottom move the origin, which treats Y1 as the bottom edge. In relative mode the
    ''' fractions apply to the size before shrinking. For example, Width 200 with Left 0.1 and Right
    ''' 0.05 adds 20 to X1 and leaves Width 170.
    ''' </summary>
    Public Sub AdjustByMargins(ByVal inMargins As sMargins2D)
        If inMargins.Absolute Then
            X1 += inMargins.Left
            Y1 += inMargins.Bottom
            Width -= inMargins.Left + inMargins.Right
            Height -= inMargins.Top + inMargins.Bottom
        Else
            X1 += inMargins.Left * Width
            Y1 += inMargins.Bottom * Height
            Width -= (inMargins.Left + inMargins.Right) * Width
            Height -= (inMargins.Top + inMargins.Bottom) * Height
        End If
    End Sub
    ''' <summary>
    ''' The comparisons are strict, so points on an edge count as outside. The other overloads apply
    ''' the same test to other point types.
    ''' </summary>
    Public Function CheckPointInside(ByVal inPt As sPoint3D) As Boolean
        If inPt.X > X1 And inPt.X < GetX2() And inPt.Y > Y1 And inPt.Y < GetY2() Then
            CheckPointInside = True
        Else
            CheckPointInside = False
        End If
    End Function
    'X, Y in rectangle form
    Public Function CheckPointInside(ByVal inPt As sPoint2D) As Boolean
        If inPt.X > X1 And inPt.X < GetX2() And inPt.Y > Y1 And inPt.Y < GetY2() Then
            CheckPointInside = True
        Else
            CheckPointInside = False
        End If
    End Function
    'X,Y in GDI form
    Public Function CheckPointInside(ByVal inPt As PointF) As Boolean
        If inPt.X > X1 And inPt.X < GetX2() And inPt.Y > Y1 And inPt.Y < GetY2() Then
            CheckPointInside = True
        Else
            CheckPointInside = False
        End If
    End Function
    ''' <summary>
    ''' True only when this rectangle lies strictly inside the given corners, with edges not
    ''' touching. It expects inX1 &lt; inX2 and inY1 &lt; inY2.
    ''' </summary>
    Public Function CheckInsideRectangle(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Boolean
        If X1 > inX1 And Y1 > inY1 And GetX2() < inX2 And GetY2() < inY2 Then
            CheckInsideRectangle = True
        Else
            CheckInsideRectangle = False
        End If
    End Function
    ''' <summary>
    ''' All returns a copy, while None and OnBoudary return an empty set. Inside intersects each
    ''' polygon with this rectangle and Outside subtracts the rectangle from each, and both keep
    ''' each source polygon's DispTag on its pieces.
    ''' </summary>
    Public Function GetClip(ByVal inPgs As sPolygons2D, ByVal inReturn As ClipReturnTypes) As sPolygons2D
        Dim myPg As New sPolygon2D(Me)
        Dim outPg, myPgs, aPgs As sPolygons2D
        Dim cnt As Integer

        cnt = inPgs.Count
        Select Case inReturn
            Case ClipReturnTypes.All
                GetClip = inPgs.Duplicate
            Case ClipReturnTypes.None, ClipReturnTypes.OnBoudary
                GetClip = New sPolygons2D(0)
            Case ClipReturnTypes.Inside
                For i As Integer = 1 To cnt
                    aPgs = myPg.ClipPolygon(inPgs(i))
                    aPgs.AssignDispTag(inPgs.Item(i).DispTag)
                    myPgs.Add(aPgs)
                Next
                GetClip = myPgs
            Case ClipReturnTypes.Outside
                For i As Integer = 1 To cnt
                    aPgs = inPgs(i).Subtract(myPg)
                    aPgs.AssignDispTag(inPgs.Item(i).DispTag)
                    myPgs.Add(aPgs)
                Next
                GetClip = myPgs
            Case Else
                GetClip = myPgs
        End Select
    End Function
    'Drawing functions
    Public Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        inViewer.DrawRectangle(inPaper, Me, DrawProps)
    End Function
    Public Sub Move(ByVal Dx As Double, ByVal Dy As Double)
        X1 += Dx
        Y1 += Dy
    End Sub
    ''' <summary>
    ''' Scaling is about the origin, so the corner moves as well as the size.
    ''' </summary>
    Public Sub Scale(ByVal Sx As Double, ByVal Sy As Double)
        X1 *= Sx
        Y1 *= Sy
        Width *= Sx
        Height *= Sy
    End Sub
    ''' <summary>
    ''' Expands inB just enough to include this rectangle; an existing larger extent is kept.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inB As sBounds2D)
        inB.MinX = Math.Min(inB.MinX, X1)
        inB.MinY = Math.Min(inB.MinY, Y1)
        inB.MaxX = Math.Max(inB.MaxX, GetX2)
        inB.MaxY = Math.Max(inB.MaxY, GetY2)
    End Sub
    Public Function WriteAttributesToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteAttributeLine(inTag, inTabs, "X1", cApp.DblToStr(X1), "Y1", cApp.DblToStr(Y1), _
                                  "W", cApp.DblToStr(Width), "H", cApp.DblToStr(Height))

    End Function

End Structure
