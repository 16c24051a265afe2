' Defines one drawing symbol, such as a section line, north symbol, level mark, tendon jack or
' tendon anchor, placed by a single control line CLine and styled by draw and text properties.
' Draw2D picks a GDI+ routine by SymbType; each routine maps CLine into device coordinates, sets a
' translate-then-rotate transform at the line's start, draws in local coordinates and then resets
' the transform. WriteToGraphicFile builds the same shapes in model coordinates, rotating and
' moving each line or point itself before passing it to the graphic file writer. WriteToXML and
' ReadFromXML store the fields as tagged lines, and the reader restores the defaults the writer
' leaves out. The section-mark style and the north-symbol style come from the drawing preferences;
' the section style is looked up by the member tag.
Option Compare Text
Option Strict Off
Imports System.Math
Imports System.Drawing.Drawing2D
Imports SelteVo.cPrefMain
Imports SelteVo.cDrawing

''' <summary>
''' Because this is a Structure, assigning it copies every field, so a caller that changes a copy
''' (for example through Move, or through the myBounds update done while drawing) must store that
''' copy back to keep the change.
''' </summary>
Public Structure sSymbol2D
    Implements iGraphicEntity2D
    ''' <summary>
    ''' Written to XML only when not empty, and read back from the "IDName" tag.
    ''' </summary>
    Public IDName As String    'Part of an unique Identifier for program only
    Public Caption As String
    ''' <summary>
    ''' Control line: Pt1 is the anchor point of every symbol and the line's angle sets its
    ''' orientation. Move, Rotate and Scale change only this line.
    ''' </summary>
    Public CLine As sLine2D

    ''' <summary>
    ''' Selects both the draw routine and the graphic-file export routine. It is stored in XML by
    ''' its enum name.
    ''' </summary>
    Public SymbType As Symbol2DTypes 'Type of symbol (example SectionLine)

    Public DrawProps As sDrawProperties
    Public TextProps As sTextProperties

    ''' <summary>
    ''' ScaleX and ScaleY multiply the arrow size only for the tendon jack and anchor symbols. The
    ''' constructor sets both to 1, WriteToXML skips a value of 1, and ReadFromXML turns a missing
    ''' (zero) value back into 1.
    ''' </summary>
    Public ScaleX As Double
    Public ScaleY As Double

    'for tendons etc.
    Public MembTag As String 'Tag by plan Membber
    Public DispTag As String

    ''' <summary>
    ''' Set True by the constructor and at the closing tag in ReadFromXML, and exposed through
    ''' IsAlive.
    ''' </summary>
    Public Alive As Boolean  'flag used in editing

    ''' <summary>
    ''' Element name used by both XML routines. WriteToXML fills in "Symbol2D" when this is empty,
    ''' and ReadFromXML stops at "/" followed by this value.
    ''' </summary>
    Public XMLTag As String 'XML identifier tag
    Public Tag As String
    ''' <summary>
    ''' Set only by DrawNorthSymbol, as a square in model coordinates. UpdateBounds uses it for
    ''' north symbols, so those bounds reflect the CLine in effect at the last draw.
    ''' </summary>
    Public myBounds As sBounds2D 'only needed to keep bounds around for bounds calcs

    ''' <summary>
    ''' DrawProps and TextProps keep their default values here and must be set before drawing. The
    ''' scales start at 1 so the tendon symbols draw at the basic arrow size.
    ''' </summary>
    Sub New(ByVal inSymbType As Symbol2DTypes, _
        ByVal inCap As String, _
        ByVal inLine As sLine2D)
        Caption = inCap
        CLine = inLine
        SymbType = inSymbType
        ScaleX = 1.0
        ScaleY = 1.0
        Alive = True
    End Sub

    ''' <summary>
    ''' GridMarker and any other type not listed draw nothing. Every branch receives the same
    ''' Graphics object and viewer, and each sets and resets the Graphics transform itself.
    ''' </summary>
    Public Function Draw2D( _
        ByVal inPaper As System.Drawing.Graphics, _
        ByVal inViewer As cGraphicViewerGDI _
        ) As Boolean Implements iGraphicEntity2D.Draw2D

        Select Case SymbType
            Case Symbol2DTypes.SectionLine
                Call DrawSectionLine(inPaper, inViewer)
            Case Symbol2DTypes.NorthSymbol
                Call DrawNorthSymbol(inPaper, inViewer)
            Case Symbol2DTypes.LevelSymbol
                Call DrawLevelSymbol(inPaper, inViewer)
            Case Symbol2DTypes.TendonJack
                Call DrawTendonJackSymbol(inPaper, inViewer)
            Case Symbol2DTypes.TendonAnchor
                Call DrawTendonAnchorSymbol(inPaper, inViewer)
            Case Symbol2DTypes.GridMarker 'not programed yet...
        End Select
    End Function

    ''' <summary>
    ''' Draws the two end marks and the captions of a section cut, using the style chosen for the
    ''' member tag. Everything is laid out along the local X axis from 0 to the device length of
    ''' CLine, with marks extending toward local negative Y.
    ''' </summary>
    Private Function DrawSectionLine( _
        ByVal inPaper As System.Drawing.Graphics, _
        ByVal inViewer As cGraphicViewerGDI _
        ) As Boolean

        Dim tBounds As sBounds2D
        Dim tLine As sLine2D
        Dim tAngleDeg As Double
        Dim tArrowWidth As Double
        Dim tArrowLength As Double
        Dim tDeviceLine As sLine2D
        Dim tDeviceLength As Double
        Dim tLeftGripLoc As sPoint2D
        Dim tRightGripLoc As sPoint2D
        Dim tSizeF As System.Drawing.SizeF
        Dim tFont As System.Drawing.Font
        Dim tBrush As System.Drawing.Brush
        Dim tPen As System.Drawing.Pen
        Dim tMatrix As System.Drawing.Drawing2D.Matrix
        Dim tPF As System.Drawing.PointF
        Dim tNewCaption As String
        Dim tMemberTag As Integer
        Dim tSectMarkType As SectionMarkTypes

        tLine = CLine
        ' Int floors the angle to whole degrees (30.7 gives 30, -30.7 gives -31). The sign is then
        ' flipped for the rotation matrix; WriteSectionLineToGrFile repeats this so file output
        ' matches the screen.
        tAngleDeg = Int(tLine.AngleDeg())
        tAngleDeg = -tAngleDeg

        ' An invisible symbol returns at once: no GDI objects are created and the transform is
        ' left untouched.
        If DrawProps.Visible Then
            tDeviceLine = inViewer.DeviceLineFromLine2D(tLine)
            tArrowWidth = cApp.GetBasicArrowSize()
            tArrowLength = cApp.GetBasicArrowSize()
            tDeviceLength = tDeviceLine.Length()
            tFont = TextProps.GetFont()
            tBrush = TextProps.GetBrush()
            tPen = DrawProps.GetPen()
            tNewCaption = Caption
            If TextProps.AllCaps Then tNewCaption = tNewCaption.ToUpper
            ' Matrix.Translate followed by Matrix.Rotate uses the default Prepend order, so points
            ' are rotated first and then shifted. Local (0,0) therefore lands on the device Pt1
            ' and the local X axis runs along CLine.
            tMatrix = New Drawing2D.Matrix
            tMatrix.Translate(CSng(tDeviceLine.Pt1.X), _
                CSng(tDeviceLine.Pt1.Y))
            tMatrix.Rotate(CSng(tAngleDeg))
            inPaper.Transform = tMatrix
            If MembTag = "" Then
                tMemberTag = 0
            Else
                tMemberTag = MembTag
            End If
            ' SectSymbStart is indexed by the member number, so different members can use
            ' different section-mark styles.
            tSectMarkType = cAppDet.PrefMain.Drg.Symbols.SectSymbStart(tMemberTag)
            ' Only Simple and the two circle-triangle styles draw anything here; TriLine and any
            ' other style leave the section line blank.
            Select Case tSectMarkType
                Case SectionMarkTypes.Simple
                    Dim tNumLines, I As Integer
                    tNumLines = 5
                    Dim tLines As New sLines2D(tNumLines)
                    Dim tMarkSize As Double
                    ' Each tick sits one mark size from the line ends. Example: with an arrow size
                    ' of 8 the mark size is 2, the main line runs from -2 to L+2, and the ticks
                    ' stand at x = -2, 2, L-2 and L+2, each 16 long toward negative Y.
                    tMarkSize = tArrowWidth * 0.25
                    tLines(1) = New sLine2D(-tMarkSize, 0.0 _
                        , tDeviceLength + tMarkSize, 0)
                    tLines(2) = New sLine2D(-tMarkSize, 0.0 _
                        , -tMarkSize, -tArrowLength * 2.0)
                    tLines(3) = New sLine2D(tMarkSize, 0.0 _
                        , tMarkSize, -tArrowLength * 2.0)
                    tLines(4) = New sLine2D(tDeviceLength - tMarkSize, 0.0 _
                        , tDeviceLength - tMarkSize, -tArrowLength * 2.0)
                    tLines(5) = New sLine2D(tDeviceLength + tMarkSize, 0.0 _
                        , tDeviceLength + tMarkSize, -tArrowLength * 2.0)
                    For I = 1 To tNumLines
                        inPaper.DrawLine(tPen, tLines(I).Pt1F, tLines(I).Pt2F)
                    Next
                    Dim tPoint As System.Drawing.PointF
                    ' DrawString takes the top-left corner of the text, so a Y of -2.5 arrow
                    ' lengths places the captions half an arrow length beyond the tick ends.
                    Dim tTextY As Double = -tArrowLength * 2.5
                    tPoint = New System.Drawing.PointF( _
                        CSng(tMarkSize), CSng(tTextY))
                    inPaper.DrawString( _
                        tNewCaption, _
                        tFont, tBrush, tPoint)
                    ' The second caption is right-aligned to end at L minus the mark size.
                    ' Example: L = 100, mark 2 and a text width of 20 give a start X of 78.
                    tSizeF = inPaper.MeasureString _
                            (tNewCaption, tFont)
                    tPoint = New System.Drawing.PointF( _
                        CSng((tDeviceLength - tMarkSize) - tSizeF.Width), _
                        CSng(tTextY))
                    inPaper.DrawString( _
                        tNewCaption, _
                        tFont, tBrush, tPoint)
                ' Draws only the main line here. The two end stubs, each 2 arrow lengths long, are
                ' handed to DrawCicleTriangleTextMark, which builds the triangle, circle and
                ' caption on each stub.
                Case SectionMarkTypes.CircTriLine, SectionMarkTypes.CircTriangle
                    Dim tNumLines As Integer = 3
                    Dim tLines As New sLines2D(tNumLines)
                    Dim tY As Double = -tArrowLength * 2.0
                    tLines(1) = New sLine2D(0, 0 _
                        , tDeviceLength, 0)
                    tLines(2) = New sLine2D(0, 0 _
                        , 0, tY)
                    tLines(3) = New sLine2D(tDeviceLength, 0 _
                    , tDeviceLength, tY)
                    inPaper.DrawLine(tPen, tLines(1).Pt1F, tLines(1).Pt2F)
                    ' The main line has already used the configured pen width; setting the width
                    ' to 1 makes both end marks thin.
                    tPen.Width = 1.0
                    Call DrawCicleTriangleTextMark(inPaper, inViewer, tLines(2), _
                        tPen, tBrush, tFont, tArrowWidth, tSectMarkType)
                    Call DrawCicleTriangleTextMark(inPaper, inViewer, tLines(3), _
                        tPen, tBrush, tFont, tArrowWidth, tSectMarkType)
            End Select
            ' The font, pen and brush are created on every draw, so they are disposed here.
            ' ResetTransform returns the Graphics to identity before the next entity draws.
            tFont.Dispose()
            tPen.Dispose()
            tBrush.Dispose()
            inPaper.ResetTransform()
        End If
    End Function

    ''' <summary>
    ''' Draws the north symbol in the style chosen in the preferences, sized by the device length of
    ''' CLine and centred on the device Pt1. It also caches the model bounds used by UpdateBounds.
    ''' </summary>
    Private Function DrawNorthSymbol( _
        ByVal inPaper As System.Drawing.Graphics, _
        ByVal inViewer As cGraphicViewerGDI _
        ) As Boolean

        Dim tBounds As sBounds2D
        Dim tLine As sLine2D
        Dim tAngleDeg As Double
        Dim tArrowWidth As Double
        Dim tArrowLength As Double
        Dim tDeviceLine As sLine2D
        Dim tDeviceLength As Double
        Dim tSizeF As System.Drawing.SizeF
        Dim tFont As System.Drawing.Font
        Dim tBrush As System.Drawing.Brush
        Dim tPen As System.Drawing.Pen
        Dim tMatrix As System.Drawing.Drawing2D.Matrix
        Dim tPF As System.Drawing.PointF

        tLine = CLine
        tAngleDeg = Int(tLine.AngleDeg())
        tAngleDeg = -tAngleDeg

        If DrawProps.Visible Then

            Dim tDim As Double = CLine.Length()
            Dim tX, tY As Double
            tX = CLine.GetMidPoint.X
            tY = CLine.GetMidPoint.Y
            ' The bounds are a square with the length of CLine as its side, centred on the
            ' midpoint. Example: a line from (0,0) to (10,0) gives (0,-5) to (10,5).
            Me.myBounds = New sBounds2D(tX - tDim * 0.5, tY - tDim * 0.5, _
                                        tX + tDim * 0.5, tY + tDim * 0.5)

            tDeviceLine = inViewer.DeviceLineFromLine2D(tLine)
            tDeviceLength = tDeviceLine.Length()
            tArrowWidth = cApp.GetBasicArrowSize()
            tArrowLength = cApp.GetBasicArrowSize()
            tFont = TextProps.GetFont()
            tBrush = TextProps.GetBrush()
            tPen = DrawProps.GetPen()
            tMatrix = New Drawing2D.Matrix
            tMatrix.Translate(CSng(tDeviceLine.Pt1.X), _
                CSng(tDeviceLine.Pt1.Y))
            tMatrix.Rotate(CSng(tAngleDeg))
            inPaper.Transform = tMatrix
            Dim tNorthSymbol As NorthSymbolTypes = cAppDet.PrefMain.Drg.Symbols.NorthSymbol
            Select Case tNorthSymbol
                Case NorthSymbolTypes.Arrow
                    'just an arrow with 'North' text at top
                    Dim tPoints(2) As System.Drawing.PointF
                    ' Worked in local coordinates with a device length of 100: the head size is
                    ' 25, the tip is at (0,-50), the barbs are at (-25,-37.5) and (25,-37.5), and
                    ' the shaft runs from y = -50 to 50. The shaft lies along local Y, across the
                    ' direction of CLine.
                    Dim tArrowHeight As Double = tDeviceLength * 0.25
                    Dim tX1 As Double = -tDeviceLength * 0.5
                    tPoints(0) = New System.Drawing.PointF( _
                        CSng(-tArrowHeight), CSng(tX1 + 0.5 * tArrowHeight))
                    tPoints(1) = New System.Drawing.PointF(0, CSng(tX1))
                    tPoints(2) = New System.Drawing.PointF( _
                    CSng(tArrowHeight), CSng(tX1 + 0.5 * tArrowHeight))
                    inPaper.DrawLines(tPen, tPoints)
                    inPaper.DrawLine(tPen, 0, CSng(tX1), 0, CSng(-tX1))
                    tSizeF = inPaper.MeasureString(Caption, tFont)
                    ' GetTextStartPoint places the caption relative to the arrow tip, using the
                    ' measured size of the text.
                    Dim tPoint As System.Drawing.PointF = TextProps.GetTextStartPoint(tPoints(1), tSizeF)
                    inPaper.DrawString(Caption, tFont, tBrush, tPoint)
                Case NorthSymbolTypes.ArrowCircle
                    Dim tPoints(2) As System.Drawing.PointF
                    Dim tArrowHeight As Double = tDeviceLength * 0.25
                    Dim tX1 As Double = -tDeviceLength * 0.5
                    tPoints(0) = New System.Drawing.PointF( _
                        CSng(-tArrowHeight), CSng(tX1 + 0.5 * tArrowHeight))
                    tPoints(1) = New System.Drawing.PointF(0, CSng(tX1))
                    tPoints(2) = New System.Drawing.PointF( _
                        CSng(tArrowHeight), CSng(tX1 + 0.5 * tArrowHeight))
                    inPaper.DrawLines(tPen, tPoints)
                    inPaper.DrawLine(tPen, 0, CSng(tX1), 0, CSng(-tX1))
                    ' The bounding box starts at (-h, h) and is 2h square, so the circle is
                    ' centred at (0, 2h) with radius h. With a length of 100 that is (0,50), the
                    ' tail end of the shaft.
                    inPaper.DrawEllipse(tPen, CSng(-tArrowHeight), CSng(tArrowHeight), _
                                        CSng(2 * tArrowHeight), CSng(2 * tArrowHeight))
                    tSizeF = inPaper.MeasureString(Caption, tFont)
                    Dim tPoint As System.Drawing.PointF = TextProps.GetTextStartPoint(tPoints(1), tSizeF)
                    inPaper.DrawString(Caption, tFont, tBrush, tPoint)

                Case NorthSymbolTypes.Triangle
                    'makes an arrow out of a triangle
                    'just an arrow with 'North' text at top
                    Dim tPoints(3) As System.Drawing.PointF
                    Dim tArrowHeight As Double = tDeviceLength * 0.25
                    Dim tX1 As Double = -tDeviceLength * 0.5
                    ' The four points form a dart: base corners at (±h, 50), tip at (0,-50) and a
                    ' notch at (0,25) for a length of 100. The caption is drawn first, so the
                    ' filled polygon paints over any text it overlaps.
                    tPoints(0) = New System.Drawing.PointF( _
                        CSng(-tArrowHeight), CSng(-tX1))
                    tPoints(1) = New System.Drawing.PointF(0, CSng(tX1))
                    tPoints(2) = New System.Drawing.PointF( _
                        CSng(tArrowHeight), CSng(-tX1))
                    tPoints(3) = New System.Drawing.PointF( _
                        0, CSng(-tX1 - tArrowHeight))
                    tSizeF = inPaper.MeasureString(Caption, tFont)
                    Dim tPoint As System.Drawing.PointF = TextProps.GetTextStartPoint(tPoints(1), tSizeF)
                    inPaper.DrawString(Caption, tFont, tBrush, tPoint)

                    ' A light-gray brush is used for the fill whatever DrawProps says. It is
                    ' disposed right after the polygon is drawn.
                    Dim tBlush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(Color.LightGray)
                    inPaper.FillPolygon(tBlush, tPoints)
                    inPaper.DrawPolygon(tPen, tPoints)
                    tBlush.Dispose()

                Case NorthSymbolTypes.TriangleCircle
                    Dim tPoints(3) As System.Drawing.PointF
                    Dim tArrowHeight As Double = tDeviceLength * 0.25
                    Dim tX1 As Double = -tDeviceLength * 0.5
                    tPoints(0) = New System.Drawing.PointF( _
                        CSng(-tArrowHeight), CSng(-tX1))
                    tPoints(1) = New System.Drawing.PointF(0, CSng(tX1))
                    tPoints(2) = New System.Drawing.PointF( _
                        CSng(tArrowHeight), CSng(-tX1))
                    tPoints(3) = New System.Drawing.PointF( _
                        0, CSng(-tX1 - tArrowHeight))
                    tSizeF = inPaper.MeasureString(Caption, tFont)
                    Dim tPoint As System.Drawing.PointF = TextProps.GetTextStartPoint(tPoints(1), tSizeF)
                    inPaper.DrawString(Caption, tFont, tBrush, tPoint)
                    ' Here the box top is h + tX1/2, which is 0 for a length of 100, so the circle
                    ' of radius 25 is centred at (0,25), on the dart's notch.
                    inPaper.DrawEllipse(tPen, CSng(-tArrowHeight), CSng(tArrowHeight + tX1 * 0.5), _
                                        CSng(2 * tArrowHeight), CSng(2 * tArrowHeight))
                    Dim tBlush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(Color.LightGray)
                    inPaper.FillPolygon(tBlush, tPoints)
                    inPaper.DrawPolygon(tPen, tPoints)
                    tBlush.Dispose()
            End Select
            tFont.Dispose()
            tPen.Dispose()
            tBrush.Dispose()
            inPaper.ResetTransform()
        End If
    End Function

    ''' <summary>
    ''' Draws a circle with a diameter of two arrow widths on the device Pt1, with two opposite
    ''' quarters filled in the line colour.
    ''' </summary>
    Private Function DrawLevelSymbol( _
        ByVal inPaper As System.Drawing.Graphics, _
        ByVal inViewer As cGraphicViewerGDI _
        ) As Boolean

        Dim tBounds As sBounds2D
        Dim tLine As sLine2D
        Dim tAngleDeg As Double
        Dim tArrowWidth As Double
        Dim tDeviceLine As sLine2D
        Dim tDeviceLength As Double
        Dim tDrawProps As sDrawProperties
        Dim tBrush As System.Drawing.Brush
        Dim tPen As System.Drawing.Pen
        Dim tMatrix As System.Drawing.Drawing2D.Matrix
        Dim tPF As System.Drawing.PointF

        tLine = CLine
        tAngleDeg = Int(tLine.AngleDeg())
        tAngleDeg = -tAngleDeg

        If DrawProps.Visible Then
            tDeviceLine = inViewer.DeviceLineFromLine2D(tLine)
            tArrowWidth = cApp.GetBasicArrowSize()
            tDrawProps = DrawProps
            ' Filled is forced on and the fill colour is set to the line colour, so GetBrush
            ' returns a brush matching the outline.
            tDrawProps.Filled = True
            tDrawProps.FillColor1 = tDrawProps.LineColor
            tBrush = tDrawProps.GetBrush()
            tPen = tDrawProps.GetPen()
            tMatrix = New Drawing2D.Matrix
            tMatrix.Translate(CSng(tDeviceLine.Pt1.X), _
                CSng(tDeviceLine.Pt1.Y))
            tMatrix.Rotate(CSng(tAngleDeg))
            inPaper.Transform = tMatrix
            Dim tDim As Single = CSng(tArrowWidth * 2.0)
            Dim tCDim As Single = CSng(0.5 * tDim)
            ' In GDI+ both sweeps run clockwise for 90 degrees, starting at 0 and at 180, which
            ' fills diagonally opposite quarters. Example: an arrow size of 8 gives a 16 by 16 box
            ' from -8 to 8.
            inPaper.FillPie(tBrush, -tCDim, -tCDim, tDim, tDim, 0, 90)
            inPaper.FillPie(tBrush, -tCDim, -tCDim, tDim, tDim, 180, 90)
            inPaper.DrawEllipse(tPen, -tCDim, -tCDim, tDim, tDim)
            tPen.Dispose()
            tBrush.Dispose()
            inPaper.ResetTransform()
        End If
    End Function

    ''' <summary>
    ''' Draws an arrow starting at CLine.Pt1 and pointing away from Pt2, sized by the arrow size
    ''' times ScaleX (along the arrow) and ScaleY (across it).
    ''' </summary>
    Private Function DrawTendonJackSymbol( _
        ByVal inPaper As Graphics, _
        ByVal inViewer As cGraphicViewerGDI _
        ) As Boolean

        Dim tLine As sLine2D
        Dim tAngleDeg As Double
        Dim tArrowWidth As Single
        Dim tArrowLength As Single
        Dim tDeviceLine As sLine2D
        Dim tDeviceLength As Double
        Dim tDrawProps As sDrawProperties

        tLine = CLine
        ' Subtracting 180 turns the symbol to face back from the line's direction. Example: 30
        ' degrees becomes -150, which is negated to 150 for the matrix.
        tAngleDeg = Int(tLine.AngleDeg()) - 180
        tAngleDeg = -tAngleDeg

        If DrawProps.Visible Then
            tDeviceLine = inViewer.DeviceLineFromLine2D(tLine)
            tArrowWidth = CSng(cApp.GetBasicArrowSize() * ScaleX)
            tArrowLength = CSng(cApp.GetBasicArrowSize() * ScaleY)
            tDrawProps = DrawProps
            Dim tMatrix As New Drawing2D.Matrix
            tMatrix.Translate(CSng(tDeviceLine.Pt1.X), CSng(tDeviceLine.Pt1.Y))
            tMatrix.Rotate(CSng(tAngleDeg))
            inPaper.Transform = tMatrix
            Dim tPoints(7) As System.Drawing.PointF
            ' Example with a width and length of 10: the shaft spans x = 0 to 20 at half-height 5,
            ' the head widens to ±10 at x = 20, and the tip is at x = 30. The eighth array element
            ' stays at the origin, which lies on the closing edge between the first and seventh
            ' points, so the outline keeps the same shape.
            tPoints(0) = New System.Drawing.PointF(0, CSng(-0.5 * tArrowLength))
            tPoints(1) = New System.Drawing.PointF(2 * tArrowWidth, CSng(-0.5 * tArrowLength))
            tPoints(2) = New System.Drawing.PointF(2 * tArrowWidth, -tArrowLength)
            tPoints(3) = New System.Drawing.PointF(3 * tArrowWidth, 0)
            tPoints(4) = New System.Drawing.PointF(2 * tArrowWidth, tArrowLength)
            tPoints(5) = New System.Drawing.PointF(2 * tArrowWidth, CSng(0.5 * tArrowLength))
            tPoints(6) = New System.Drawing.PointF(0, CSng(0.5 * tArrowLength))
            ' Filling and outlining follow the Filled and Outlined flags independently, so a
            ' symbol can have either, both or neither.
            If tDrawProps.Filled Then
                Dim tBrush As System.Drawing.Brush = tDrawProps.GetBrush()
                inPaper.FillPolygon(tBrush, tPoints)
                tBrush.Dispose()
            End If
            If tDrawProps.Outlined Then
                Dim tPen As System.Drawing.Pen = tDrawProps.GetPen()
                inPaper.DrawPolygon(tPen, tPoints)
                tPen.Dispose()
            End If
            inPaper.ResetTransform()
        End If
    End Function

    ''' <summary>
    ''' Draws the anchor as a tall bar at Pt1 with a shorter block standing out from it, oriented
    ''' the same way as the jack symbol.
    ''' </summary>
    Private Function DrawTendonAnchorSymbol( _
        ByVal inPaper As Graphics, _
        ByVal inViewer As cGraphicViewerGDI _
        ) As Boolean

        Dim tLine As sLine2D
        Dim tAngleDeg As Double
        Dim tArrowWidth As Single
        Dim tArrowLength As Single
        Dim tDeviceLine As sLine2D
        Dim tDeviceLength As Double
        Dim tDrawProps As sDrawProperties

        tLine = CLine
        tAngleDeg = Int(tLine.AngleDeg()) - 180
        tAngleDeg = -tAngleDeg

        If DrawProps.Visible Then
            tDeviceLine = inViewer.DeviceLineFromLine2D(tLine)
            tArrowWidth = CSng(cApp.GetBasicArrowSize() * ScaleX)
            tArrowLength = CSng(cApp.GetBasicArrowSize() * ScaleY)
            tDrawProps = DrawProps
            Dim tMatrix As New Drawing2D.Matrix
            tMatrix.Translate(CSng(tDeviceLine.Pt1.X), CSng(tDeviceLine.Pt1.Y))
            tMatrix.Rotate(CSng(tAngleDeg))
            inPaper.Transform = tMatrix
            Dim tPoints(8) As System.Drawing.PointF
            ' Example with a width and length of 10: the bar spans x = 0 to 5 and y = -10 to 10,
            ' and the block spans x = 5 to 20 and y = -5 to 5. The ninth element stays at the
            ' origin, on the closing edge between (0,10) and (0,-10).
            tPoints(0) = New System.Drawing.PointF(0, -tArrowLength)
            tPoints(1) = New System.Drawing.PointF(CSng(0.5 * tArrowWidth), -tArrowLength)
            tPoints(2) = New System.Drawing.PointF(CSng(0.5 * tArrowWidth), CSng(-tArrowLength * 0.5))
            tPoints(3) = New System.Drawing.PointF(2 * tArrowWidth, CSng(-tArrowLength * 0.5))
            tPoints(4) = New System.Drawing.PointF(2 * tArrowWidth, CSng(tArrowLength * 0.5))
            tPoints(5) = New System.Drawing.PointF(CSng(0.5 * tArrowWidth), CSng(tArrowLength * 0.5))
            tPoints(6) = New System.Drawing.PointF(CSng(0.5 * tArrowWidth), tArrowLength)
            tPoints(7) = New System.Drawing.PointF(0, tArrowLength)

            If tDrawProps.Filled Then
                Dim tBrush As System.Drawing.Brush = tDrawProps.GetBrush()
                inPaper.FillPolygon(tBrush, tPoints)
                tBrush.Dispose()
            End If
            If tDrawProps.Outlined Then
                Dim tPen As System.Drawing.Pen = tDrawProps.GetPen()
                inPaper.DrawPolygon(tPen, tPoints)
                tPen.Dispose()
            End If
            inPaper.ResetTransform()
        End If

    End Function

    ''' <summary>
    ''' Draws one end mark of a section line in the local coordinates already set by
    ''' DrawSectionLine. inLine is the end stub and its Pt1 is the mark's origin. The mark is a
    ''' triangle on a base line, an optional stem, an optional circle, and the caption, all sized
    ''' from the measured letter "Z".
    ''' </summary>
    Public Function DrawCicleTriangleTextMark( _
        ByVal inPaper As System.Drawing.Graphics, _
        ByVal inViewer As cGraphicViewerGDI, _
        ByRef inLine As sLine2D, _
        ByVal inPen As System.Drawing.Pen, _
        ByVal inBr As System.Drawing.Brush, _
        ByVal inFont As System.Drawing.Font, _
        ByRef inMarkW As Double, _
        ByVal inType As SectionMarkTypes _
        ) As Boolean

        Dim tLine As sLine2D
        Dim tLines As sLines2D
        Dim tPoint As sPoint2D
        Dim tSizeF As System.Drawing.SizeF
        Dim tNumLines, I As Integer
        Dim tWidth, tHeight, tCHeight As Double
        Dim tPF As System.Drawing.PointF
        Dim tR, tMarkLen, tTriWidth, tLength As Double
        Dim tS, tT As Single
        ' Sizes come from one character so the circle fits a single-letter caption. Example: a "Z"
        ' measuring 10 by 20 gives tWidth 5 and tHeight 22.
        tSizeF = inPaper.MeasureString("Z", inFont)
        tWidth = 0.5 * tSizeF.Width
        tHeight = tSizeF.Height * 1.1
        tMarkLen = inMarkW * 0.25
        tLine = inLine
        tLength = tLine.Length()
        tNumLines = 6
        tLines = New sLines2D(tNumLines)
        ' Only CircTriLine, CircTriangle and TriLine set tR and tTriWidth; for any other type both stay 0.
        Select Case inType
            Case SectionMarkTypes.CircTriLine, SectionMarkTypes.CircTriangle
                ' The radius is the hypotenuse of half the character width and 1.1 times its
                ' height. Continuing the example: √(25 + 484) ≈ 22.56. With inMarkW = 8, tMarkLen
                ' = 2 and tTriWidth = √2 × 24.56 ≈ 34.73, so a 16-long stub is stretched to 34.73.
                tR = Sqrt(tWidth ^ 2 + tHeight ^ 2)
                tTriWidth = Sqrt(2 * (tR + tMarkLen) ^ 2)
                If tLength < tTriWidth Then
                    tLength = tTriWidth
                End If
                ' For CircTriLine the stem stops tR short of the base line, at the circle's edge.
                If inType = SectionMarkTypes.CircTriLine Then tLines(1) = New sLine2D(0, 0, 0, -(tLength - tR))
            Case SectionMarkTypes.TriLine
                tR = Sqrt(tWidth ^ 2 + tHeight ^ 2)
                tTriWidth = Sqrt(2 * (tR) ^ 2)
                ' TriLine uses a triangle half-width of √2 × tR with no mark allowance, and needs
                ' a stub only half that long.
                If tLength < (0.5 * tTriWidth) Then
                    tLength = 0.5 * tTriWidth
                End If
                tLines(1) = New sLine2D(0, 0, 0, -tLength)
            Case SectionMarkTypes.Simple
                'do nothing
        End Select
        tWidth = 0.5 * tSizeF.Width
        ' The base runs at y = -tLength from -tTriWidth to +tTriWidth, and the apex sits tTriWidth
        ' beyond it.
        tLines(2) = New sLine2D(-tTriWidth, -tLength, _
                tTriWidth, -tLength)
        tLines(3) = New sLine2D(-tTriWidth, -tLength, _
            0, -(tLength + tTriWidth))
        tLines(4) = New sLine2D(0, -(tLength + tTriWidth), _
            tTriWidth, -tLength)
        tLines(5) = New sLine2D(0, -tLength, _
            -tWidth, -(tLength + tHeight))
        tWidth = 0.5 * tSizeF.Width * 0.75
        tLines(6) = New sLine2D(-tWidth, tLength, _
            0, 0)
        ' Moving by the stub's start puts the mark at that end of the section line, still in the
        ' rotated local frame.
        tLines.Move(inLine.Pt1.X, inLine.Pt1.Y)
        For I = 1 To tNumLines - 2
            inPaper.DrawLine(inPen, tLines(I).Pt1F, tLines(I).Pt2F)
        Next
        If inType = SectionMarkTypes.CircTriLine OrElse inType = SectionMarkTypes.CircTriangle Then
            ' DrawEllipse takes the top-left corner of the bounding box, so the radius is
            ' subtracted from the centre.
            tS = CSng(tLines(tNumLines - 1).Pt1.X - tR)
            tT = CSng(tLines(tNumLines - 1).Pt1.Y - tR)
            inPaper.DrawEllipse(inPen, tS, tT, CSng(tR * 2.0), CSng(tR * 2.0))
        End If
        tS = CSng(tLines(tNumLines).Pt1.X)
        ' The stubs start at local Y = 0, so this becomes -tLength minus the text height. The
        ' caption's bottom then sits on the triangle base, slightly left of the axis.
        tT = CSng(-tLines(tNumLines).Pt1.Y - tSizeF.Height)
        tPF = New System.Drawing.PointF(tS, tT)
        inPaper.DrawString(Caption, inFont, inBr, tPF)
    End Function

    ''' <summary>
    ''' Exposes DrawProps for the interface; ReadFromXML assigns through this setter.
    ''' </summary>
    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            DrawProperties = DrawProps
        End Get
        Set(ByVal inDP As sDrawProperties)
            DrawProps = inDP
        End Set
    End Property

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds

    End Function

    ''' <summary>
    ''' Only CLine moves; the cached north-symbol bounds follow on the next draw.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        CLine.Move(inDx, inDy)
    End Sub

    ''' <summary>
    ''' Reads tagged lines until end of file, the element's closing tag, or inEndTag. Under Option
    ''' Compare Text the tag matching is case-insensitive, and unknown tags are skipped.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, _
                                ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML
        Dim tPoint As sPoint2D
        Do While Not (inFile.EOF)
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Caption"
                    Caption = inFile.ValString
                Case "IDName"
                    IDName = inFile.ValString
                Case "DispTag"
                    DispTag = inFile.ValString
                Case "MembTag"
                    MembTag = inFile.ValString
                Case "Tag"
                    Tag = inFile.ValString
                Case "ScaleX"
                    ScaleX = inFile.ValDouble
                Case "ScaleY"
                    ScaleY = inFile.ValDouble

                Case "SymbType"
                    ' Enum.Parse expects an enum member name (WriteToXML writes SymbType.ToString)
                    ' and raises ArgumentException for an unknown name.
                    SymbType = [Enum].Parse(GetType(Symbol2DTypes), inFile.ValString)
                Case "CLine"
                    ' The comma-separated attribute values are handed to the sLine2D constructor;
                    ' WriteToXML writes them in the order X1, Y1, X2, Y2.
                    CLine = New sLine2D(inFile.AttributesDouble(","))
                Case "DrawProperties"
                    DrawProperties = New sDrawProperties(inFile.AttributesString(","))
                Case "TextProperties"
                    TextProperties = New sTextProperties(inFile.AttributesPairString(","))

                Case "/" & XMLTag, inEndTag
                    ' WriteToXML leaves out scales equal to 1, so a scale still at zero means it
                    ' was absent and is restored to 1.
                    If ScaleX = 0 Then ScaleX = 1
                    If ScaleY = 0 Then ScaleY = 1
                    Alive = True
                    Exit Do
            End Select
        Loop

    End Function

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        CLine.Rotate(inAngle)
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
        CLine.Rotate(inCX, inCY)
    End Sub


    ''' <summary>
    ''' Scales only the control line; ScaleX and ScaleY, which size the tendon symbols, stay
    ''' unchanged.
    ''' </summary>
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        CLine.Scale(inDx, inDy)
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint

    End Function

    Public Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle

    End Function

    ''' <summary>
    ''' North symbols add the square cached by DrawNorthSymbol; every other type adds only the
    ''' extent of the control line, without ticks or caption.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        Select Case SymbType
            Case Symbol2DTypes.NorthSymbol
                Call inBound.Update(Me.myBounds)
            Case Else
                'for others do this
                CLine.UpdateBounds(inBound)
        End Select
    End Sub

    ''' <summary>
    ''' Writes the element with optional string fields, the scales when they differ from 1, the
    ''' symbol type, the control line as X1/Y1/X2/Y2 attributes, then the draw and text properties
    ''' nested one tab deeper.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, _
                               ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML

        ' The default tag is stored on this instance, so later reads and writes of the same value
        ' use it too.
        If XMLTag = "" Then XMLTag = "Symbol2D"

        With inFile
            .WriteNodeStart(XMLTag, inTabs)

            If Caption <> "" Then .WriteValueLine("Caption", Caption, inTabs + 1)
            If IDName <> "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
            If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
            If MembTag <> "" Then .WriteValueLine("MembTag", MembTag, inTabs + 1)
            If Tag <> "" Then .WriteValueLine("Tag", Tag, inTabs + 1)
            ' Paired with the zero-to-1 rule in ReadFromXML.
            If ScaleX <> 1 Then .WriteValueLine("ScaleX", cApp.DblToStr(ScaleX), inTabs + 1)
            If ScaleY <> 1 Then .WriteValueLine("ScaleY", cApp.DblToStr(ScaleY), inTabs + 1)

            .WriteValueLine("SymbType", SymbType.ToString, inTabs + 1)

            .WriteAttributeLine("CLine", inTabs + 1, "X1", cApp.DblToStr(CLine.Pt1.X), _
                "Y1", cApp.DblToStr(CLine.Pt1.Y), _
                "X2", cApp.DblToStr(CLine.Pt2.X), "Y2", cApp.DblToStr(CLine.Pt2.Y))
            DrawProps.WriteToXML(inFile, inTabs + 1)
            TextProps.WriteToXML(inFile, inTabs + 1)

            .WriteNodeEnd(XMLTag, inTabs)
        End With
    End Function

    ''' <summary>
    ''' Exposes TextProps for the interface; ReadFromXML assigns through this setter.
    ''' </summary>
    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            TextProperties = TextProps
        End Get
        Set(ByVal inTP As sTextProperties)
            TextProps = inTP
        End Set
    End Property

    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

    End Function

    Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
        Get
            DisplayTag = DispTag
        End Get
        Set(ByVal Value As String)
            DispTag = Value
        End Set
    End Property

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function

    ''' <summary>
    ''' Only section lines and the two tendon symbols are exported; north, level and grid-marker
    ''' symbols write nothing to the graphic file.
    ''' </summary>
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        'changed, from just adding it to the file
        Select Case SymbType
            Case Symbol2DTypes.SectionLine
                Call WriteSectionLineToGrFile(inGRF)
            Case Symbol2DTypes.TendonJack
                Call WriteTendonJackSymbolToGrFile(inGRF)
            Case Symbol2DTypes.TendonAnchor
                Call WriteTendonAnchorSymbolToGrFile(inGRF)
            Case Symbol2DTypes.GridMarker
        End Select
    End Function

    ''' <summary>
    ''' Builds the same section-line geometry as DrawSectionLine, but in model coordinates: each
    ''' local line is rotated by the negated whole-degree angle and moved to CLine.Pt1, in the same
    ''' rotate-then-translate order as the draw matrix.
    ''' </summary>
    Private Function WriteSectionLineToGrFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        Dim tLine As sLine2D
        Dim tAngleDeg As Double
        Dim tArrowWidth As Double
        Dim tArrowLength As Double
        Dim tDeviceLine As sLine2D
        Dim tLength As Double
        Dim tNewCaption As String
        Dim tMemberTag As Integer
        Dim tSectMarkType As SectionMarkTypes

        tLine = CLine
        tAngleDeg = Int(tLine.AngleDeg())
        tAngleDeg = -tAngleDeg

        If DrawProps.Visible Then
            tDeviceLine = tLine
            tArrowWidth = cApp.GetBasicArrowSize()
            tArrowLength = cApp.GetBasicArrowSize()
            tLength = tDeviceLine.Length()
            tNewCaption = Caption
            If TextProps.AllCaps Then tNewCaption = tNewCaption.ToUpper
            If MembTag = "" Then
                tMemberTag = 0
            Else
                tMemberTag = MembTag
            End If
            tSectMarkType = cAppDet.PrefMain.Drg.Symbols.SectSymbStart(tMemberTag)
            Select Case tSectMarkType
                Case SectionMarkTypes.Simple
                    Dim tNumLines, I As Integer
                    tNumLines = 5
                    Dim tLines As New sLines2D(tNumLines)
                    Dim tMarkSize As Double
                    tMarkSize = tArrowWidth * 0.25
                    tLines(1) = New sLine2D(-tMarkSize, 0.0 _
                        , tLength + tMarkSize, 0)
                    tLines(2) = New sLine2D(-tMarkSize, 0.0 _
                        , -tMarkSize, -tArrowLength * 2.0)
                    tLines(3) = New sLine2D(tMarkSize, 0.0 _
                        , tMarkSize, -tArrowLength * 2.0)
                    tLines(4) = New sLine2D(tLength - tMarkSize, 0.0 _
                        , tLength - tMarkSize, -tArrowLength * 2.0)
                    tLines(5) = New sLine2D(tLength + tMarkSize, 0.0 _
                        , tLength + tMarkSize, -tArrowLength * 2.0)
                    For I = 1 To tNumLines
                        ' Each line is rotated and moved, then stored back so that tLines holds
                        ' the placed line before it is written.
                        Dim tRotLine As sLine2D = tLines(I)
                        tRotLine.Rotate(tAngleDeg)
                        tRotLine.Move(tLine.Pt1.X, tLine.Pt1.Y)
                        tLines(I) = tRotLine

                        inGRF.WriteLine2D(tLines(I))
                    Next
                    Dim tPoint As sPoint2D
                    Dim tTextY As Double = -tArrowLength * 2.5
                    tPoint = New sPoint2D(tMarkSize, tTextY)
                    tPoint.Rotate(tAngleDeg)
                    tPoint.Move(tLine.Pt1.X, tLine.Pt1.Y)
                    ' Text boxes carry the angle and TextProps instead of a transform. The caption
                    ' is the AllCaps-adjusted text.
                    Dim tTB As New sTextBox(tNewCaption, tPoint, tAngleDeg)
                    tTB.TextProps = TextProps
                    inGRF.WriteTextBox2D(tTB)
                    ' Right-alignment uses TextProps.GetTextWidth, because no Graphics object is
                    ' available to measure with here.
                    Dim tTextWidth As Double = TextProps.GetTextWidth(tNewCaption)
                    tPoint = New sPoint2D((tLength - tMarkSize) - tTextWidth, tTextY)
                    tPoint.Rotate(tAngleDeg)
                    tPoint.Move(tLine.Pt1.X, tLine.Pt1.Y)
                    tTB = New sTextBox(tNewCaption, tPoint, tAngleDeg)
                    tTB.TextProps = TextProps
                    inGRF.WriteTextBox2D(tTB)
                Case SectionMarkTypes.CircTriLine, SectionMarkTypes.CircTriangle
                    Dim tNumLines As Integer = 3
                    Dim tLines As New sLines2D(tNumLines)
                    Dim tY As Double = -tArrowLength * 2.0
                    tLines(1) = New sLine2D(0, 0 _
                        , tLength, 0)
                    tLines(2) = New sLine2D(0, 0 _
                        , 0, tY)
                    tLines(3) = New sLine2D(tLength, 0 _
                    , tLength, tY)
                    Dim I As Integer
                    For I = 1 To 3
                        Dim tRotLine As sLine2D = tLines(I)
                        tRotLine.Rotate(tAngleDeg)
                        ' tDeviceLine equals CLine here, so these lines are placed at the model
                        ' Pt1.
                        tRotLine.Move(tDeviceLine.Pt1.X, tDeviceLine.Pt1.Y)
                        tLines(I) = tRotLine
                    Next
                    'one line is not nec. filled so do it by itself
                    inGRF.WriteLine2D(tLines(1))

                    ' The stubs passed in are already rotated and placed, and each one anchors one
                    ' end mark.
                    Call WriteCicleTriangleTextMarkToGrFile(inGRF, tLines(2), tArrowWidth, tSectMarkType)
                    Call WriteCicleTriangleTextMarkToGrFile(inGRF, tLines(3), tArrowWidth, tSectMarkType)

            End Select
        End If
    End Function


    ''' <summary>
    ''' Mirrors DrawCicleTriangleTextMark with the same geometry, except that sizes come from
    ''' TextProps instead of a measured string, and the lines are rotated explicitly by the
    ''' whole-degree angle of CLine before being moved to the already placed stub's start.
    ''' </summary>
    Private Function WriteCicleTriangleTextMarkToGrFile(ByVal inGRF As cGraphicFileWriter, _
                                                   ByRef inLine As sLine2D, _
                                                   ByRef inMarkW As Double, _
                                                   ByVal inType As SectionMarkTypes _
                                                   ) As Boolean

        Dim tLine As sLine2D
        Dim tLines As sLines2D
        Dim tPoint As sPoint2D
        Dim tNumLines, I As Integer
        Dim tAngleDeg As Double

        Dim tTextWidth, tWidth, tHeight, tCHeight, tLength As Double
        Dim tR, tMarkLen, tTriWidth As Double
        Dim tS, tT As Single

        ' The text width of "Z" and 1.1 times the text height feed the same radius formula as the
        ' draw routine.
        tTextWidth = TextProps.GetTextWidth("Z")
        tHeight = TextProps.GetTextHeight()
        tWidth = 0.5 * tTextWidth
        tHeight = tHeight * 1.1
        tMarkLen = inMarkW * 0.25
        tLine = inLine
        tLength = tLine.Length()
        tNumLines = 6
        tLines = New sLines2D(tNumLines)
        Select Case inType
            Case SectionMarkTypes.CircTriLine, SectionMarkTypes.CircTriangle
                tR = Sqrt(tWidth ^ 2 + tHeight ^ 2)
                tTriWidth = Sqrt(2 * (tR + tMarkLen) ^ 2)
                If tLength < tTriWidth Then
                    tLength = tTriWidth
                End If
                If inType = SectionMarkTypes.CircTriLine Then tLines(1) = New sLine2D(0, 0, 0, -(tLength - tR))
            Case SectionMarkTypes.TriLine
                tR = Sqrt(tWidth ^ 2 + tHeight ^ 2)
                tTriWidth = Sqrt(2 * (tR) ^ 2)
                If tLength < (0.5 * tTriWidth) Then
                    tLength = 0.5 * tTriWidth
                End If
                tLines(1) = New sLine2D(0, 0, 0, -tLength)
            Case SectionMarkTypes.Simple
                'do nothing
        End Select
        tWidth = 0.5 * tTextWidth
        tLines(2) = New sLine2D(-tTriWidth, -tLength, _
                tTriWidth, -tLength)
        tLines(3) = New sLine2D(-tTriWidth, -tLength, _
           0, -(tLength + tTriWidth))
        tLines(4) = New sLine2D(0, -(tLength + tTriWidth), _
           tTriWidth, -tLength)
        tLines(5) = New sLine2D(0, -tLength, _
            -tWidth, -(tLength + tHeight))
        tWidth = 0.5 * tTextWidth * 0.75
        tLines(6) = New sLine2D(-tWidth, -(tLength + TextProps.GetTextHeight()), _
           0, 0)
        ' The caption angle follows the stub's own angle, while the geometry uses the negated
        ' whole-degree angle of CLine.
        tAngleDeg = inLine.AngleDeg
        tLines.Rotate(-Int(CLine.AngleDeg()))
        tLines.Move(inLine.Pt1.X, inLine.Pt1.Y)
        For I = 1 To tNumLines - 2
            inGRF.WriteLine2D(tLines(I))
        Next
        If inType = SectionMarkTypes.CircTriLine OrElse inType = SectionMarkTypes.CircTriangle Then
            ' WriteCircle2D takes the centre directly, so no radius offset is applied here. tS and
            ' tT are Single, so these coordinates pass through single precision.
            tS = CSng(tLines(tNumLines - 1).Pt1.X)
            tT = CSng(tLines(tNumLines - 1).Pt1.Y)
            Dim tPoint2 As New sPoint2D(tS, tT)
            inGRF.WriteCircle2D(tPoint2, tR, DrawProps)
        End If
        tS = CSng(tLines(tNumLines).Pt1.X)
        tT = CSng(tLines(tNumLines).Pt1.Y)
        Dim tPoint3 As New sPoint2D(tS, tT)
        Dim tTB As New sTextBox(Caption, tPoint3, tAngleDeg)
        inGRF.WriteTextBox2D(tTB)
    End Function

    ''' <summary>
    ''' Exports the anchor outline as one polygon using the same shape as DrawTendonAnchorSymbol,
    ''' but sized by CurrentArrowSizeInInch. The points fill indices 1 to 8, and each is rotated by
    ''' the reversed angle and moved to CLine.Pt1.
    ''' </summary>
    Private Function WriteTendonAnchorSymbolToGrFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse

        Dim tLine As sLine2D
        Dim tAngleDeg As Double
        Dim tLength As Double
        Dim tDrawProps As sDrawProperties

        tLine = CLine
        tAngleDeg = Int(tLine.AngleDeg()) - 180
        tAngleDeg = -tAngleDeg

        If DrawProps.Visible Then
            Dim tW As Double = cApp.CurrentArrowSizeInInch * ScaleX
            Dim tH As Double = cApp.CurrentArrowSizeInInch * ScaleY
            tDrawProps = DrawProps
            Dim tPoints(8) As sPoint2D
            tPoints(1) = New sPoint2D(0, -tH)
            tPoints(2) = New sPoint2D(0.5 * tW, -tH)
            tPoints(3) = New sPoint2D(0.5 * tW, -tH * 0.5)
            tPoints(4) = New sPoint2D(2 * tW, -tH * 0.5)
            tPoints(5) = New sPoint2D(2 * tW, tH * 0.5)
            tPoints(6) = New sPoint2D(0.5 * tW, tH * 0.5)
            tPoints(7) = New sPoint2D(0.5 * tW, tH)
            tPoints(8) = New sPoint2D(0, tH)
            Dim I As Integer
            For I = 1 To 8
                tPoints(I).Rotate(tAngleDeg)
                tPoints(I).Move(tLine.Pt1.X, tLine.Pt1.Y)
            Next
            Dim tP As New sPolygon2D(tPoints)
            tP.DrawProps = DrawProps
            inGRF.WritePolygon2D(tP)
        End If
    End Function

    ''' <summary>
    ''' Exports the jack arrow the same way, with points in indices 1 to 7 sized by
    ''' CurrentArrowSizeInInch and the scales.
    ''' </summary>
    Private Function WriteTendonJackSymbolToGrFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        'writes the tendon jack symbol to a graphics file
        'this is so any change in the arrowsymbol algorithm is automatically written to the graphic file.
        'whereas before it was fixed.
        'See the Draw routine above for details.
        Dim tLine As sLine2D
        Dim tAngleDeg As Double
        Dim tLength As Double
        Dim tDrawProps As sDrawProperties

        tLine = CLine
        tAngleDeg = Int(tLine.AngleDeg()) - 180
        tAngleDeg = -tAngleDeg

        If DrawProps.Visible Then
            Dim tW As Double = cApp.CurrentArrowSizeInInch * ScaleX
            Dim tH As Double = cApp.CurrentArrowSizeInInch * ScaleY
            tDrawProps = DrawProps
            Dim tPoints(7) As sPoint2D
            tPoints(1) = New sPoint2D(0, -0.5 * tH)
            tPoints(2) = New sPoint2D(2 * tW, -0.5 * tH)
            tPoints(3) = New sPoint2D(2 * tW, -tH)
            tPoints(4) = New sPoint2D(3 * tW, 0)
            tPoints(5) = New sPoint2D(2 * tW, tH)
            tPoints(6) = New sPoint2D(2 * tW, 0.5 * tH)
            tPoints(7) = New sPoint2D(0, 0.5 * tH)
            Dim I As Integer
            For I = 1 To 7
                tPoints(I).Rotate(tAngleDeg)
                tPoints(I).Move(tLine.Pt1.X, tLine.Pt1.Y)
            Next
            Dim tP As New sPolygon2D(tPoints)
            tP.DrawProps = DrawProps
            inGRF.WritePolygon2D(tP)
        End If
    End Function

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    ''' <summary>
    ''' Returns the enum member's name as the entity type string.
    ''' </summary>
    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        EntityType = GrEntityTypes.sSymbol2D.ToString
    End Function

    ''' <summary>
    ''' Exposes Alive for the interface.
    ''' </summary>
    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            IsAlive = Alive
        End Get
        Set(ByVal inAlive As Boolean)
            Alive = inAlive
        End Set
    End Property

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine

    End Sub

    ''' <summary>
    ''' Always reads False, and assignments are discarded.
    ''' </summary>
    Property Edited() As Boolean
        Get
            Edited = False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

    End Sub

    ''' <summary>
    ''' Always returns Nothing, and the setter discards the value.
    ''' </summary>
    Public Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get
            Return Nothing
        End Get
        Set(ByVal value As sArrowHead)
        End Set
    End Property

    ''' <summary>
    ''' Always returns Nothing, and the setter discards the value.
    ''' </summary>
    Public Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get
            Return Nothing
        End Get
        Set(ByVal value As sArrowHead)
        End Set
    End Property
End Structure
