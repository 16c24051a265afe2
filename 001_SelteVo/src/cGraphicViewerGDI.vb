Option Compare Text
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' GDI+ canvas on a PictureBox that shows a cGraphicModel. Projected (drawing) coordinates have Y
''' up; device coordinates are pixels with Y down: devX = X * Scale + Dx, devY = Dy - Y * Scale.
''' Handles zoom and pan, the paper grid and snaps, selection with hover, point-by-point drawing
''' (DrawEnded), moving the selection by dragging and in-place text editing.
''' </summary>
Public Class cGraphicViewerGDI

    ''' <summary>
    ''' Raised only from EndDraw, with a copy of the clicked points. By then the viewer's own path
    ''' is empty and the object being drawn has been let go, so a handler can start a new drawing
    ''' straight away.
    ''' </summary>
    Public Event DrawEnded(ByVal sender As cGraphicViewerGDI, ByVal Path As sPath2D)
    ''' <summary>
    ''' Raised at the end of every MouseUp in every mode. This happens after any pan, drag-move,
    ''' zoom window or rubber-band selection has been finished and the canvas redrawn.
    ''' </summary>
    Public Event MouseMoveEnded(ByVal sender As cGraphicViewerGDI, ByVal e As MouseEventArgs)
    ''' <summary>
    ''' Raised after each click or rubber-band selection with the model's SelectedObjects list. It
    ''' is raised even when the selection did not change.
    ''' </summary>
    Public Event ObjectsSelected(ByVal sender As cGraphicViewerGDI, ByVal SelList As cGraphicObjects)

    ''' <summary>
    ''' Declared WithEvents so the Resize, mouse and double-click handlers below attach to whatever
    ''' box is assigned through PicBox.
    ''' </summary>
    Private WithEvents myPic As PictureBox
    ''' <summary>
    ''' Declared WithEvents so its KeyDown handler can commit the edit on Enter or drop it on Esc.
    ''' </summary>
    Private WithEvents myTextBox As TextBox
    Private myModel As cGraphicModel

    ''' <summary>
    ''' Device units per drawing unit. ZoomToBounds, ZoomAbout, ZoomPrevious, ResetView and
    ''' DrawModelTo are the only places that set it.
    ''' </summary>
    Private myScale As Double = 1
    ''' <summary>
    ''' Device X of the drawing origin. Example: with scale 2, DX 10 and DY 300, the drawing point
    ''' (5, 20) lands at device (20, 260).
    ''' </summary>
    Private myDX As Double
    ''' <summary>
    ''' Device Y of the drawing origin, measured down from the top. Drawing Y is subtracted from it,
    ''' so points with larger Y appear higher on screen.
    ''' </summary>
    Private myDY As Double
    ''' <summary>
    ''' Each entry holds {scale, DX, DY}. PushView adds an entry before every zoom, pan or reset,
    ''' and ZoomPrevious takes the newest one back.
    ''' </summary>
    Private myPrevViews As New Stack(Of Double())

    Private myMode As GrViewerModes = GrViewerModes.SelectGen
    Private myEndMode As GrDrawEndModes = GrDrawEndModes.OneClick
    ''' <summary>
    ''' The points clicked so far in a draw mode, indexed from 1 to Count. Changing the mode,
    ''' pressing Esc, right-clicking or EndDraw empties it.
    ''' </summary>
    Private myPath As sPath2D
    ''' <summary>
    ''' Set only through SetDrawObjectMode. While it is set, the object draws its own preview and
    ''' the dashed path preview is skipped.
    ''' </summary>
    Private myDrawObj As cGraphicEntity
    ''' <summary>
    ''' The last cursor position in drawing units. It is snapped in draw modes and raw otherwise,
    ''' and it feeds the previews and the coordinate label.
    ''' </summary>
    Private myCursorPt As sPoint2D
    ''' <summary>
    ''' False until the first mouse move over the box. Nothing shown here sets it back to False.
    ''' </summary>
    Private myHasCursor As Boolean

    ''' <summary>
    ''' Where the button went down and where the mouse was last seen, both in device pixels.
    ''' RubberRect spans the two; pan and drag deltas are taken from the last position.
    ''' </summary>
    Private myDownDev As Point
    Private myLastDev As Point
    ''' <summary>
    ''' Gesture flags set in MouseDown. A press starts a pan, a drag-move or a rubber band, and
    ''' MouseUp checks the flags in that order.
    ''' </summary>
    Private myRubber As Boolean
    Private myDragMove As Boolean
    Private myPanning As Boolean
    ''' <summary>
    ''' The total drag offset in drawing units. MouseUp stores it in the "Move" undo entry.
    ''' </summary>
    Private myMoveDx As Double
    Private myMoveDy As Double
    ''' <summary>
    ''' The object under the cursor that gets a hover frame. It is cleared when the model changes or
    ''' hover is switched off, because it may not belong to the current model.
    ''' </summary>
    Private myHoverObj As cGraphicObject
    ''' <summary>
    ''' Not Nothing while the text box is open. The canvas key handlers return early while it is
    ''' set, so keys reach the text box only.
    ''' </summary>
    Private myEditText As cGrEntTextInRect

    ''' <summary>
    ''' Grid spacing in drawing units, set by SetPaperGrid. DrawGrid and grid snapping do nothing
    ''' while a spacing is zero or below.
    ''' </summary>
    Private myGridX As Double = 1
    Private myGridY As Double = 1
    ''' <summary>
    ''' Every Nth grid line is drawn in the major colour. A value of zero or below gives minor lines
    ''' only.
    ''' </summary>
    Private myGridNX As Integer = 1
    Private myGridNY As Integer = 1
    Private myShowGrid As Boolean
    Private mySnapGrid As Boolean
    Private mySnapLineMids As Boolean
    Private mySnapPoints As Boolean
    Private mySnapLines As Boolean
    Private mySnapIntersections As Boolean
    ''' <summary>
    ''' A cache of the model's snap lines and points, filled by SnapPoint on first need. Setting
    ''' myHasSnapData to False after a model, mode, draw or move change forces a reload.
    ''' </summary>
    Private mySnapLns As sLines2D
    Private mySnapPts As sPoints2D
    Private myHasSnapData As Boolean

    Private myDimScale As Double = 1
    Private myAllowMultiSelect As Boolean = True
    Private myAllowSelect As Boolean = True
    Private mySelListForm As Form
    ''' <summary>
    ''' FormatNum uses this as a number of decimal places, clamped to 0..15.
    ''' </summary>
    Private mySigDigits As Integer = 4
    Private myShowSelCords As Boolean
    Private myShowHover As Boolean = True
    Private myBackColor As Color = UIColors.Background

    ''' <summary>
    ''' The pick tolerance is converted to drawing units at each use. Picking therefore stays 5
    ''' screen pixels wide at every zoom.
    ''' </summary>
    Private Const PickPixels As Single = 5

    Public Sub New()
        ' The viewer starts with no clicked points.
        myPath.Clear()
    End Sub
    Public Sub New(ByVal inPic As PictureBox)
        Me.New()
        ' Assigning through the property attaches the WithEvents handlers to the box.
        PicBox = inPic
    End Sub

#Region "Properties"
    Public Property PicBox As PictureBox
        Get
            Return myPic
        End Get
        Set(value As PictureBox)
            myPic = value
        End Set
    End Property
    Public Property GraphicModel As cGraphicModel
        Get
            Return myModel
        End Get
        Set(value As cGraphicModel)
            myModel = value
            ' The hover object and the cached snap geometry came from the previous model. Left in
            ' place, they would be framed or snapped to although they are no longer shown.
            myHoverObj = Nothing
            myHasSnapData = False
        End Set
    End Property
    ''' <summary>
    ''' The text box used for in-place editing; it is kept hidden until editing starts.
    ''' </summary>
    Public Property TextBox As TextBox
        Get
            Return myTextBox
        End Get
        Set(value As TextBox)
            myTextBox = value
            ' The box stays hidden until ActivateTextBoxEditing shows it.
            If myTextBox IsNot Nothing Then myTextBox.Visible = False
        End Set
    End Property
    ''' <summary>
    ''' Setting a mode drops any half-drawn path; only DrawObject keeps the object to draw.
    ''' </summary>
    Public Property DrawMode As GrViewerModes
        Get
            Return myMode
        End Get
        Set(value As GrViewerModes)
            myMode = value
            ' Any half-drawn path, rubber band or drag belongs to the old mode and is dropped.
            myPath.Clear()
            myRubber = False
            myDragMove = False
            ' In DrawObject mode the draw object is kept. This lets SetDrawObjectMode set the mode
            ' first and assign its object afterwards.
            If value <> GrViewerModes.DrawObject Then myDrawObj = Nothing
            ' Snap data is reloaded on the next snap, so geometry added meanwhile can be snapped
            ' to.
            myHasSnapData = False
            ' Redraws at once so previews from the old mode disappear.
            RefreshDisplay()
        End Set
    End Property
    Public Property ObjectDrawEndMode As GrDrawEndModes
        Get
            Return myEndMode
        End Get
        Set(value As GrDrawEndModes)
            myEndMode = value
        End Set
    End Property
    Public Property ShowGrid As Boolean
        Get
            Return myShowGrid
        End Get
        Set(value As Boolean)
            myShowGrid = value
        End Set
    End Property
    Public Property SnapGrid As Boolean
        Get
            Return mySnapGrid
        End Get
        Set(value As Boolean)
            mySnapGrid = value
        End Set
    End Property
    Public Property SnapLineMids As Boolean
        Get
            Return mySnapLineMids
        End Get
        Set(value As Boolean)
            mySnapLineMids = value
        End Set
    End Property
    Public Property SnapPoints As Boolean
        Get
            Return mySnapPoints
        End Get
        Set(value As Boolean)
            mySnapPoints = value
        End Set
    End Property
    Public Property SnapLines As Boolean
        Get
            Return mySnapLines
        End Get
        Set(value As Boolean)
            mySnapLines = value
        End Set
    End Property
    Public Property SnapIntersections As Boolean
        Get
            Return mySnapIntersections
        End Get
        Set(value As Boolean)
            mySnapIntersections = value
        End Set
    End Property
    ''' <summary>
    ''' Lengths measured while drawing are shown multiplied by this (the view scale).
    ''' </summary>
    Public Property DimensionScale As Double
        Get
            Return myDimScale
        End Get
        Set(value As Double)
            myDimScale = value
        End Set
    End Property
    Public Property AllowMultiSelect As Boolean
        Get
            Return myAllowMultiSelect
        End Get
        Set(value As Boolean)
            myAllowMultiSelect = value
        End Set
    End Property
    Public Property AllowSelect As Boolean
        Get
            Return myAllowSelect
        End Get
        Set(value As Boolean)
            myAllowSelect = value
        End Set
    End Property
    Public Property SelectionListForm As Form
        Get
            Return mySelListForm
        End Get
        Set(value As Form)
            mySelListForm = value
        End Set
    End Property
    Public Property SignificantDigits As Integer
        Get
            Return mySigDigits
        End Get
        Set(value As Integer)
            mySigDigits = value
        End Set
    End Property
    ''' <summary>
    ''' Shows the cursor's projected coordinates next to it.
    ''' </summary>
    Public Property ShowSelObjectCords As Boolean
        Get
            Return myShowSelCords
        End Get
        Set(value As Boolean)
            myShowSelCords = value
        End Set
    End Property
    Public Property ShowHover As Boolean
        Get
            Return myShowHover
        End Get
        Set(value As Boolean)
            myShowHover = value
            If Not value Then myHoverObj = Nothing
        End Set
    End Property
    Public Property BackColor As Color
        Get
            Return myBackColor
        End Get
        Set(value As Color)
            myBackColor = value
        End Set
    End Property
    ''' <summary>
    ''' Device units per drawing unit at the current zoom.
    ''' </summary>
    Public ReadOnly Property ZoomScale As Double
        Get
            Return myScale
        End Get
    End Property
#End Region

#Region "Transforms"
    Public Function ProjectedToDeviceX(ByVal inX As Double) As Single
        ' Scale, then shift. Example: scale 2 and DX 10 map drawing X 5 to device 20.
        Return CSng(inX * myScale + myDX)
    End Function
    Public Function ProjectedToDeviceY(ByVal inY As Double) As Single
        ' Y is flipped. Example: DY 300 and scale 2 map drawing Y 20 to device 280 - 20... i.e.
        ' 300 - 40 = 260, so larger Y moves up the screen.
        Return CSng(myDY - inY * myScale)
    End Function
    Public Function ProjectedToDeviceW(ByVal inW As Double) As Single
        ' Widths and heights are only scaled, never shifted or flipped, so they stay positive for
        ' positive input.
        Return CSng(inW * myScale)
    End Function
    Public Function ProjectedToDeviceH(ByVal inH As Double) As Single
        Return CSng(inH * myScale)
    End Function
    Public Function ProjectedToDevice(ByVal inPt As sPoint2D) As PointF
        Return New PointF(ProjectedToDeviceX(inPt.X), ProjectedToDeviceY(inPt.Y))
    End Function
    Public Function DevicePointFromPoint2D(ByVal inPt As sPoint2D) As PointF
        Return ProjectedToDevice(inPt)
    End Function
    Public Function DeviceToProjectedX(ByVal inX As Single) As Double
        ' The inverse of ProjectedToDeviceX. Example: scale 2 and DX 10 map device 20 back to
        ' drawing 5.
        Return (inX - myDX) / myScale
    End Function
    Public Function DeviceToProjectedY(ByVal inY As Single) As Double
        ' The inverse of ProjectedToDeviceY, with the same flip.
        Return (myDY - inY) / myScale
    End Function
    Public Function DeviceToProjectedW(ByVal inW As Single) As Double
        Return inW / myScale
    End Function
    Public Function DeviceToProjectedH(ByVal inH As Single) As Double
        Return inH / myScale
    End Function
    ''' <summary>
    ''' Converts a mouse location into drawing coordinates with no snapping.
    ''' </summary>
    Public Function DeviceToProjected(ByVal inPt As Point) As sPoint2D
        Return New sPoint2D(DeviceToProjectedX(inPt.X), DeviceToProjectedY(inPt.Y))
    End Function
    ''' <summary>
    ''' The same line with both ends in device coordinates (its other fields are kept).
    ''' </summary>
    Public Function DeviceLineFromLine2D(ByVal inLine As sLine2D) As sLine2D
        Dim R As sLine2D = inLine
        ' Only the two ends are replaced; the other fields of the copy stay as they were in
        ' inLine.
        R.Pt1 = New sPoint2D(ProjectedToDeviceX(inLine.Pt1.X), ProjectedToDeviceY(inLine.Pt1.Y))
        R.Pt2 = New sPoint2D(ProjectedToDeviceX(inLine.Pt2.X), ProjectedToDeviceY(inLine.Pt2.Y))
        Return R
    End Function
    ''' <summary>
    ''' Device rectangle of a projected rectangle (X1, Y1 is its lower-left corner).
    ''' </summary>
    Public Function DeviceRectFromRect2D(ByVal inRect As sRectangle2D) As RectangleF
        ' The device top-left corner comes from the upper edge Y1 + Height, because Y flips.
        ' Example: a rectangle at 0,0 sized 10 by 5, at scale 2 with DX 0 and DY 100, becomes
        ' device (0, 90, 20, 10).
        Return New RectangleF(ProjectedToDeviceX(inRect.X1), ProjectedToDeviceY(inRect.Y1 + inRect.Height),
                              ProjectedToDeviceW(inRect.Width), ProjectedToDeviceH(inRect.Height))
    End Function
    Private Function DeviceRectFromBounds(ByVal inB As sBounds2D) As RectangleF
        ' MaxY gives the device top edge for the same reason, so the result has a positive width
        ' and height.
        Return New RectangleF(ProjectedToDeviceX(inB.MinX), ProjectedToDeviceY(inB.MaxY),
                              ProjectedToDeviceW(inB.MaxX - inB.MinX), ProjectedToDeviceH(inB.MaxY - inB.MinY))
    End Function
#End Region

#Region "Drawing helpers used by entities"
    Public Sub DrawLine(ByVal inPaper As Graphics, ByVal inProps As sDrawProperties, ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double)
        ' With no outline nothing is drawn. The pen from the properties is disposed after the
        ' single line.
        If Not inProps.Outlined Then Exit Sub
        Using P As Pen = inProps.GetPen()
            inPaper.DrawLine(P, ProjectedToDeviceX(inX1), ProjectedToDeviceY(inY1), ProjectedToDeviceX(inX2), ProjectedToDeviceY(inY2))
        End Using
    End Sub
    ''' <summary>
    ''' Fills (when Filled) and outlines (when Outlined) the box between two corners in any order.
    ''' </summary>
    Public Sub DrawRectangle(ByVal inPaper As Graphics, ByVal inProps As sDrawProperties, ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double)
        ' Min X and max Y give the device top-left corner whatever the order of the corners. The
        ' absolute differences keep the size positive.
        Dim R As New RectangleF(ProjectedToDeviceX(Math.Min(inX1, inX2)), ProjectedToDeviceY(Math.Max(inY1, inY2)),
                                ProjectedToDeviceW(Math.Abs(inX2 - inX1)), ProjectedToDeviceH(Math.Abs(inY2 - inY1)))
        If inProps.Filled Then
            Using B As Brush = inProps.GetBrush()
                inPaper.FillRectangle(B, R)
            End Using
        End If
        If inProps.Outlined Then
            Using P As Pen = inProps.GetPen()
                inPaper.DrawRectangle(P, R.X, R.Y, R.Width, R.Height)
            End Using
        End If
    End Sub
    Public Sub DrawRectangle(ByVal inPaper As Graphics, ByVal inRect As sRectangle2D, ByVal inProps As sDrawProperties)
        ' Turns the rectangle into its two opposite corners for the overload above.
        DrawRectangle(inPaper, inProps, inRect.X1, inRect.Y1, inRect.X1 + inRect.Width, inRect.Y1 + inRect.Height)
    End Sub
    ''' <summary>
    ''' Leader from inPt1 (the text end) through inPt2 to inPt3, with the arrow head on inPt3,
    ''' the point pointed at.
    ''' </summary>
    Public Sub DrawArrow(ByVal inPaper As Graphics, ByVal inPen As Pen, ByVal inBrush As Brush, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D, ByVal inArrow As sArrowHead)
        ' All three points go to device pixels first, so the lines and the head angle are worked
        ' out on screen.
        Dim D1 As PointF = ProjectedToDevice(inPt1), D2 As PointF = ProjectedToDevice(inPt2), D3 As PointF = ProjectedToDevice(inPt3)
        inPaper.DrawLine(inPen, D1, D2)
        inPaper.DrawLine(inPen, D2, D3)
        ' The head sits on the third point and faces back toward the bend point D2.
        DrawArrowHead(inPaper, inPen, inBrush, inPt3, D3, D2, inArrow)
    End Sub
    ''' <summary>
    ''' Line from inPt1 to inPt2 with the arrow head on inPt2.
    ''' </summary>
    Public Sub DrawArrow(ByVal inPaper As Graphics, ByVal inPen As Pen, ByVal inBrush As Brush, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inArrow As sArrowHead)
        Dim D1 As PointF = ProjectedToDevice(inPt1), D2 As PointF = ProjectedToDevice(inPt2)
        inPaper.DrawLine(inPen, D1, D2)
        DrawArrowHead(inPaper, inPen, inBrush, inPt2, D2, D1, inArrow)
    End Sub
    Private Sub DrawArrowHead(ByVal inPaper As Graphics, ByVal inPen As Pen, ByVal inBrush As Brush, ByVal inTip As sPoint2D, ByVal inDTip As PointF, ByVal inDBack As PointF, ByVal inArrow As sArrowHead)
        ' A head that is not alive, or has no type, draws nothing. The leader lines are drawn
        ' either way.
        If Not inArrow.Alive Or inArrow.HeadType = ArrowHeadTypes.None Then Exit Sub
        ' The head is built along +X from its tip, so it is turned onto the device direction
        ' from the tip back along the leader.
        Dim Ang As Double = Math.Atan2(inDBack.Y - inDTip.Y, inDBack.X - inDTip.X) * 180 / Math.PI
        inArrow.Draw2D(inPaper, Me, inTip, True, Ang, inPen.Color, inPen, inBrush)
    End Sub
    ''' <summary>
    ''' A point is a circle of its diameter (Dia, drawing units), or a small cross when Dia is 0.
    ''' </summary>
    Public Sub DrawPoint(ByVal inPaper As Graphics, ByVal inPt As sPoint2D)
        If Not inPt.Alive Then Exit Sub
        Dim D As PointF = ProjectedToDevice(inPt)
        Dim C As Color = inPt.DrawProps.LineColor
        ' A fully transparent line colour is replaced by black so the point still shows.
        If C.A = 0 Then C = Color.Black
        Using P As New Pen(C, 1)
            If inPt.Dia > 0 Then
                ' The radius is half the diameter in device pixels. Example: Dia 2 at scale 5
                ' gives R = 5 px.
                Dim R As Single = ProjectedToDeviceW(inPt.Dia) / 2
                If inPt.DrawProps.Filled Then
                    Using B As New SolidBrush(C)
                        inPaper.FillEllipse(B, D.X - R, D.Y - R, 2 * R, 2 * R)
                    End Using
                End If
                inPaper.DrawEllipse(P, D.X - R, D.Y - R, 2 * R, 2 * R)
            Else
                ' The cross reaches a fixed 3 pixels each way, so it keeps the same size at every
                ' zoom.
                inPaper.DrawLine(P, D.X - 3, D.Y, D.X + 3, D.Y)
                inPaper.DrawLine(P, D.X, D.Y - 3, D.X, D.Y + 3)
            End If
        End Using
    End Sub
#End Region

#Region "Display"
    ''' <summary>
    ''' Redraws the whole model into a new image on the picture box: background, grid, objects,
    ''' selection and hover frames, then the object or path being drawn and any rubber band.
    ''' </summary>
    Public Sub RefreshDisplay()
        If myPic Is Nothing Then Exit Sub
        ' Clamped to at least 1 pixel because a Bitmap cannot be created with zero width or
        ' height, for example while the box is minimised.
        Dim W As Integer = Math.Max(myPic.ClientSize.Width, 1), H As Integer = Math.Max(myPic.ClientSize.Height, 1)
        Dim Bmp As New Bitmap(W, H)
        Using G As Graphics = Graphics.FromImage(Bmp)
            ' Every refresh paints a new bitmap from scratch, so nothing from an earlier frame
            ' remains.
            G.Clear(myBackColor)
            G.SmoothingMode = SmoothingMode.AntiAlias
            G.TextRenderingHint = Text.TextRenderingHint.AntiAlias
            DrawOn(G, W, H)
        End Using
        ' The old image is disposed only after the new one is assigned, so the box never shows a
        ' disposed image.
        Dim Old As Image = myPic.Image
        myPic.Image = Bmp
        If Old IsNot Nothing Then Old.Dispose()
    End Sub
    ''' <summary>
    ''' Draws the model on any Graphics (e.g. a printer page) at the given transform, without
    ''' grid, selection or hover marks. inPointsPerDevice is 72 over the Graphics' device units
    ''' per inch.
    ''' </summary>
    Public Sub DrawModelTo(ByVal inPaper As Graphics, ByVal inScale As Double, ByVal inDx As Double, ByVal inDy As Double, ByVal inPointsPerDevice As Double)
        ' The viewer's own transform fields are replaced by the given ones. Later screen drawing
        ' uses them until a zoom, pan or reset sets new values.
        myScale = inScale : myDX = inDx : myDY = inDy
        ' Set on cApp before the model draws, for the device being drawn on.
        cApp.CurrDeviceScale = myScale
        cApp.CurrFontPointsPerDevice = inPointsPerDevice
        If myModel IsNot Nothing Then myModel.Draw2D(inPaper, Me)
        ' Clears any transform the model's drawing left on the target Graphics.
        inPaper.ResetTransform()
    End Sub
    Private Sub DrawOn(ByVal G As Graphics, ByVal W As Integer, ByVal H As Integer)
        cApp.CurrDeviceScale = myScale
        ' Points per device pixel for this screen. Example: at 96 dpi this is 0.75.
        cApp.CurrFontPointsPerDevice = 72.0 / G.DpiY
        If myShowGrid Then DrawGrid(G, W, H)
        If myModel IsNot Nothing Then
            myModel.Draw2D(G, Me)
            ' Removes any transform left by the model's drawing, so the frames drawn next land in
            ' plain device pixels.
            G.ResetTransform()
            Dim L As cGraphicObjects = myModel.GetDisplayObjects()
            Using SelPen As New Pen(UIColors.Selection, 1) With {.DashStyle = DashStyle.Dash}
                For I As Integer = 0 To L.Count - 1
                    ' Only alive and selected display objects get the dashed frame with handles.
                    If L(I).Alive And L(I).Selected Then DrawFrame(G, SelPen, L(I).GetBounds, True)
                Next
            End Using
            ' Selected objects already have a frame, so the hover frame is drawn only for an
            ' unselected, alive object.
            If myShowHover AndAlso myHoverObj IsNot Nothing AndAlso myHoverObj.Alive AndAlso Not myHoverObj.Selected Then
                Using HovPen As New Pen(UIColors.Hover, 1)
                    DrawFrame(G, HovPen, myHoverObj.GetBounds, False)
                End Using
            End If
        End If
        If myDrawObj IsNot Nothing Then
            ' Errors while drawing a half-built object are swallowed. A path the object cannot
            ' draw yet therefore does not stop the rest of the repaint.
            Try
                myDrawObj.Draw2D(G, Me)
            Catch ex As Exception
            End Try
            G.ResetTransform()
        End If
        ' Drawn after the model and frames so the preview lies on top. It draws nothing while a
        ' draw object shows its own preview.
        DrawPathPreview(G)
        If myRubber Then
            Using P As New Pen(UIColors.Rubber, 1) With {.DashStyle = DashStyle.Dot}
                Dim R As Rectangle = RubberRect()
                G.DrawRectangle(P, R)
            End Using
        End If
        ' The coordinates are written 8 pixels right of and below the cursor.
        If myShowSelCords And myHasCursor Then
            Dim D As PointF = ProjectedToDevice(myCursorPt)
            Using F As New Font("Arial", 8), B As New SolidBrush(UIColors.Rubber)
                G.DrawString(FormatNum(myCursorPt.X) & ", " & FormatNum(myCursorPt.Y), F, B, D.X + 8, D.Y + 8)
            End Using
        End If
    End Sub
    Private Sub DrawFrame(ByVal G As Graphics, ByVal inPen As Pen, ByVal inB As sBounds2D, ByVal inHandles As Boolean)
        ' Objects with invalid bounds get no frame.
        If Not inB.IsValid Then Exit Sub
        Dim R As RectangleF = DeviceRectFromBounds(inB)
        ' Growing the frame by 2 pixels keeps it off the object's own lines.
        R.Inflate(2, 2)
        G.DrawRectangle(inPen, R.X, R.Y, R.Width, R.Height)
        If inHandles Then
            Dim S As Single = 6
            ' The handle is 6 pixels by default. With a positive SizingHandleSize (in drawing
            ' units), it is that size on screen clamped to 4..12 px. Example: 0.5 at scale 40 is
            ' 20 px, clamped to 12.
            If cApp.SizingHandleSize > 0 Then S = Math.Max(4, Math.Min(12, ProjectedToDeviceW(cApp.SizingHandleSize)))
            Using B As New SolidBrush(inPen.Color)
                ' One handle is drawn on each of the four corners of the grown frame.
                For Each P As PointF In New PointF() {R.Location, New PointF(R.Right, R.Top), New PointF(R.Left, R.Bottom), New PointF(R.Right, R.Bottom)}
                    G.FillRectangle(B, P.X - S / 2, P.Y - S / 2, S, S)
                Next
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Grid lines every GridX/GridY drawing units, every GridNX-th/GridNY-th line darker; skipped
    ''' when the lines would be closer than 4 pixels.
    ''' </summary>
    Private Sub DrawGrid(ByVal G As Graphics, ByVal W As Integer, ByVal H As Integer)
        If myGridX <= 0 Or myGridY <= 0 Then Exit Sub
        If ProjectedToDeviceW(myGridX) < 4 Or ProjectedToDeviceH(myGridY) < 4 Then Exit Sub
        ' The visible drawing range. The bottom device row H gives the lowest Y because Y flips.
        Dim X0 As Double = DeviceToProjectedX(0), X1 As Double = DeviceToProjectedX(W)
        Dim Y0 As Double = DeviceToProjectedY(H), Y1 As Double = DeviceToProjectedY(0)
        Using PMin As New Pen(UIColors.GridMinor, 1), PMaj As New Pen(UIColors.GridMajor, 1)
            ' Floor and ceiling of the range include the lines just past each edge. Example:
            ' spacing 1 over -0.3..5.2 draws lines -1 to 6.
            For I As Long = CLng(Math.Floor(X0 / myGridX)) To CLng(Math.Ceiling(X1 / myGridX))
                Dim X As Single = ProjectedToDeviceX(I * myGridX)
                ' Lines whose index is a multiple of GridNX use the major pen. For negative
                ' indices VB's Mod returns 0 or a negative remainder, so -4 Mod 2 still counts as
                ' major.
                G.DrawLine(If(myGridNX > 0 AndAlso I Mod myGridNX = 0, PMaj, PMin), X, 0, X, H)
            Next
            For I As Long = CLng(Math.Floor(Y0 / myGridY)) To CLng(Math.Ceiling(Y1 / myGridY))
                Dim Y As Single = ProjectedToDeviceY(I * myGridY)
                G.DrawLine(If(myGridNY > 0 AndAlso I Mod myGridNY = 0, PMaj, PMin), 0, Y, W, Y)
            Next
        End Using
    End Sub
    ''' <summary>
    ''' The clicked points joined to the cursor, with the measured length (times DimensionScale)
    ''' at the cursor while a line is drawn.
    ''' </summary>
    Private Sub DrawPathPreview(ByVal G As Graphics)
        ' Nothing is drawn with no clicked points, or when a draw object shows its own preview.
        If myPath.Count = 0 Or myDrawObj IsNot Nothing Then Exit Sub
        Using P As New Pen(UIColors.Rubber, 1) With {.DashStyle = DashStyle.Dash}
            Dim Pts As New List(Of PointF)
            ' Path points are indexed from 1.
            For I As Integer = 1 To myPath.Count
                Pts.Add(ProjectedToDevice(myPath(I)))
            Next
            ' The live cursor point is appended, so the last segment follows the mouse.
            If myHasCursor Then Pts.Add(ProjectedToDevice(myCursorPt))
            If Pts.Count > 1 Then G.DrawLines(P, Pts.ToArray)
            For Each Q As PointF In Pts
                G.DrawRectangle(P, Q.X - 2, Q.Y - 2, 4, 4)
            Next
            If myHasCursor Then
                Dim Last As sPoint2D = myPath(myPath.Count)
                ' The distance from the last clicked point to the cursor, times DimensionScale.
                ' Example: (0,0) to (3,4) with DimensionScale 2 shows 10.
                Dim L As Double = Math.Sqrt((myCursorPt.X - Last.X) ^ 2 + (myCursorPt.Y - Last.Y) ^ 2) * myDimScale
                Using F As New Font("Arial", 8), B As New SolidBrush(UIColors.Rubber)
                    ' The length label sits 8 pixels right of and 16 pixels above the cursor end.
                    G.DrawString(FormatNum(L), F, B, Pts(Pts.Count - 1).X + 8, Pts(Pts.Count - 1).Y - 16)
                End Using
            End If
        End Using
    End Sub
    Private Function FormatNum(ByVal inVal As Double) As String
        ' The digits count is clamped to 0..15 because Math.Round rejects values outside that
        ' range. Example: 4 digits turn 3.14159 into 3.1416.
        Return Math.Round(inVal, Math.Max(0, Math.Min(15, mySigDigits))).ToString
    End Function
    Private Function RubberRect() As Rectangle
        ' Normalised so that dragging up or to the left still gives a positive width and height.
        Return New Rectangle(Math.Min(myDownDev.X, myLastDev.X), Math.Min(myDownDev.Y, myLastDev.Y),
                             Math.Abs(myLastDev.X - myDownDev.X), Math.Abs(myLastDev.Y - myDownDev.Y))
    End Function
#End Region

#Region "Zoom and pan"
    Private Sub PushView()
        ' Stores the three values as a new array, so later changes to the fields do not alter the
        ' saved view.
        myPrevViews.Push(New Double() {myScale, myDX, myDY})
    End Sub
    ''' <summary>
    ''' Fits the bounds into the picture box with a 5% border on each side (room for the
    ''' captions drawn just outside a view's bounds).
    ''' </summary>
    Public Sub ZoomToBounds(ByVal inB As sBounds2D)
        ' Does not push the view or redraw; its callers do both.
        If myPic Is Nothing OrElse Not inB.IsValid Then Exit Sub
        Dim W As Double = Math.Max(myPic.ClientSize.Width, 1), H As Double = Math.Max(myPic.ClientSize.Height, 1)
        Dim BW As Double = inB.MaxX - inB.MinX, BH As Double = inB.MaxY - inB.MinY
        ' A single point is shown as a 1 by 1 box. A horizontal or vertical line is given a square
        ' box.
        If BW <= 0 And BH <= 0 Then
            BW = 1 : BH = 1
        End If
        If BW <= 0 Then BW = BH
        If BH <= 0 Then BH = BW
        ' The factor 0.9 leaves the 5% borders. Example: an 800x600 box and bounds 100 by 50 give
        ' min(8, 12) * 0.9 = 7.2.
        myScale = 0.9 * Math.Min(W / BW, H / BH)
        ' The offsets put the centre of the bounds at the centre of the box. Example continued: DX
        ' = 400 - 50 * 7.2 = 40 and DY = 300 + 25 * 7.2 = 480.
        myDX = W / 2 - (inB.MinX + inB.MaxX) / 2 * myScale
        myDY = H / 2 + (inB.MinY + inB.MaxY) / 2 * myScale
    End Sub
    ''' <summary>
    ''' Zooms to the whole model (inRefresh also redraws). An empty model keeps scale 1 at the
    ''' origin.
    ''' </summary>
    Public Sub ResetView(Optional ByVal inRefresh As Boolean = True)
        ' The view before the reset is saved, so ZoomPrevious returns to it.
        PushView()
        Dim B As New sBounds2D(0)
        If myModel IsNot Nothing Then B = myModel.GetBounds()
        If B.IsValid Then
            ZoomToBounds(B)
        Else
            myScale = 1 : myDX = 0
            ' With DY equal to the box height, the drawing origin sits at the bottom-left corner
            ' of the box.
            myDY = If(myPic Is Nothing, 0, myPic.ClientSize.Height)
        End If
        If inRefresh Then RefreshDisplay()
    End Sub
    ''' <summary>
    ''' Keeps the drawing point under the device point fixed while the scale changes.
    ''' </summary>
    Private Sub ZoomAbout(ByVal inFactor As Double, ByVal inDevX As Single, ByVal inDevY As Single)
        PushView()
        Dim X As Double = DeviceToProjectedX(inDevX), Y As Double = DeviceToProjectedY(inDevY)
        myScale *= inFactor
        ' Example: scale 1, DX 0 and device X 100 give drawing X 100. With factor 1.25, DX becomes
        ' 100 - 125 = -25, and X 100 still lands on device 100.
        myDX = inDevX - X * myScale
        myDY = inDevY + Y * myScale
        RefreshDisplay()
    End Sub
    Public Sub ZoomIn()
        If myPic Is Nothing Then Exit Sub
        ' Zooms in about the centre of the box. ZoomOut is its inverse, since 0.8 is 1 / 1.25.
        ZoomAbout(1.25, myPic.ClientSize.Width / 2.0F, myPic.ClientSize.Height / 2.0F)
    End Sub
    Public Sub ZoomOut()
        If myPic Is Nothing Then Exit Sub
        ZoomAbout(0.8, myPic.ClientSize.Width / 2.0F, myPic.ClientSize.Height / 2.0F)
    End Sub
    Public Sub ZoomPrevious()
        ' Does nothing when there is no saved view.
        If myPrevViews.Count = 0 Then Exit Sub
        Dim V() As Double = myPrevViews.Pop()
        myScale = V(0) : myDX = V(1) : myDY = V(2)
        RefreshDisplay()
    End Sub
    ''' <summary>
    ''' Zooms to the selected objects; nothing happens when none is selected.
    ''' </summary>
    Public Sub ZoomSelection()
        If myModel Is Nothing Then Exit Sub
        ' Invalid bounds mean nothing is selected. In that case the view is neither pushed nor
        ' changed.
        Dim B As sBounds2D = myModel.GetSelectionBounds()
        If Not B.IsValid Then Exit Sub
        PushView()
        ZoomToBounds(B)
        RefreshDisplay()
    End Sub
    Public Sub SetPaperGrid(ByVal inGX As Double, ByVal inGY As Double, ByVal inNX As Integer, ByVal inNY As Integer)
        ' The values are stored unchecked. DrawGrid and SnapPoint skip the grid while a spacing is
        ' zero or below, and GridNX/GridNY of zero or below give no major lines.
        myGridX = inGX : myGridY = inGY : myGridNX = inNX : myGridNY = inNY
    End Sub
#End Region

#Region "Snaps"
    ''' <summary>
    ''' The projected point for a device point: the nearest snap point, line midpoint, line
    ''' intersection or point on a line within 8 pixels (in that order of preference), else the
    ''' nearest grid node when grid snap is on, else the point itself.
    ''' </summary>
    Public Function SnapPoint(ByVal inDev As Point) As sPoint2D
        Dim P As sPoint2D = DeviceToProjected(inDev)
        If myModel Is Nothing Then Return P
        ' An 8-pixel radius in drawing units, so the snap reach looks the same at every zoom.
        Dim Tol As Double = DeviceToProjectedW(8)
        ' The model's snap data is loaded only when an object snap is on. Grid snapping alone
        ' never loads it.
        If (mySnapPoints Or mySnapLineMids Or mySnapLines Or mySnapIntersections) And Not myHasSnapData Then
            mySnapLns = myModel.GetSnapLines()
            mySnapPts = myModel.GetSnapPoints()
            myHasSnapData = True
        End If
        Dim Cands As New List(Of sPoint2D)
        ' Snap points are indexed from 1.
        If mySnapPoints Then
            For I As Integer = 1 To mySnapPts.Count
                Cands.Add(mySnapPts.Points(I))
            Next
        End If
        Dim NL As Integer = 0
        ' NL stays 0 when no line-based snap is on, so all the line loops are skipped.
        If mySnapLineMids Or mySnapIntersections Or mySnapLines Then NL = mySnapLns.Count
        If mySnapLineMids Then
            For I As Integer = 1 To NL
                With mySnapLns.Item(I)
                    Cands.Add(New sPoint2D((.Pt1.X + .Pt2.X) / 2, (.Pt1.Y + .Pt2.Y) / 2))
                End With
            Next
        End If
        If mySnapIntersections Then
            For I As Integer = 1 To NL
                Dim A As sLine2D = mySnapLns.Item(I)
                ' Only lines within the snap radius of the cursor are tried. Each is paired with
                ' the lines after it in the list, so no pair is tried twice in the same order.
                If SegDistance(P, A) > Tol Then Continue For
                For J As Integer = I + 1 To NL
                    Dim Q As sPoint2D
                    If SegIntersect(A, mySnapLns.Item(J), Q) Then Cands.Add(Q)
                Next
            Next
        End If
        ' The search starts at the snap radius. Only candidates at that distance or closer can
        ' win.
        Dim Best As sPoint2D = P, BestD As Double = Tol, Found As Boolean = False
        For Each C As sPoint2D In Cands
            Dim D As Double = Math.Sqrt((C.X - P.X) ^ 2 + (C.Y - P.Y) ^ 2)
            ' The closest candidate wins. On equal distance, a later one in the list replaces an
            ' earlier one.
            If D <= BestD Then
                Best = C : BestD = D : Found = True
            End If
        Next
        ' The nearest point on a line is used only when no point, midpoint or intersection lay
        ' within reach.
        If Not Found And mySnapLines Then
            For I As Integer = 1 To NL
                Dim A As sLine2D = mySnapLns.Item(I)
                Dim Q As sPoint2D = SegClosest(P, A)
                Dim D As Double = Math.Sqrt((Q.X - P.X) ^ 2 + (Q.Y - P.Y) ^ 2)
                If D <= BestD Then
                    Best = Q : BestD = D : Found = True
                End If
            Next
        End If
        If Not Found And mySnapGrid And myGridX > 0 And myGridY > 0 Then
            ' Rounds to the nearest grid node. Example: spacing 0.5 turns (1.3, 2.76) into (1.5,
            ' 3.0). Math.Round sends exact halves to the even multiple.
            Best = New sPoint2D(Math.Round(P.X / myGridX) * myGridX, Math.Round(P.Y / myGridY) * myGridY)
        End If
        ' The result is a new point built from X and Y alone.
        Return New sPoint2D(Best.X, Best.Y)
    End Function
    Private Shared Function SegClosest(ByVal inP As sPoint2D, ByVal inL As sLine2D) As sPoint2D
        Dim DX As Double = inL.Pt2.X - inL.Pt1.X, DY As Double = inL.Pt2.Y - inL.Pt1.Y
        Dim L2 As Double = DX * DX + DY * DY
        Dim T As Double = 0
        ' T is the projection of the point onto the segment, clamped to 0..1. A zero-length
        ' segment keeps T at 0, which gives Pt1. Example: segment (0,0)-(10,0) and point (4,3)
        ' give T 0.4, so (4,0).
        If L2 > 0 Then T = Math.Max(0, Math.Min(1, ((inP.X - inL.Pt1.X) * DX + (inP.Y - inL.Pt1.Y) * DY) / L2))
        Return New sPoint2D(inL.Pt1.X + T * DX, inL.Pt1.Y + T * DY)
    End Function
    Private Shared Function SegDistance(ByVal inP As sPoint2D, ByVal inL As sLine2D) As Double
        Dim Q As sPoint2D = SegClosest(inP, inL)
        Return Math.Sqrt((Q.X - inP.X) ^ 2 + (Q.Y - inP.Y) ^ 2)
    End Function
    Private Shared Function SegIntersect(ByVal inA As sLine2D, ByVal inB As sLine2D, ByRef outP As sPoint2D) As Boolean
        Dim R1 As Double = inA.Pt2.X - inA.Pt1.X, S1 As Double = inA.Pt2.Y - inA.Pt1.Y
        Dim R2 As Double = inB.Pt2.X - inB.Pt1.X, S2 As Double = inB.Pt2.Y - inB.Pt1.Y
        ' Den is the cross product of the two directions. Near zero means the lines are parallel
        ' or collinear, and no single point is returned.
        Dim Den As Double = R1 * S2 - S1 * R2
        If Math.Abs(Den) < 1.0E-12 Then Return False
        Dim T As Double = ((inB.Pt1.X - inA.Pt1.X) * S2 - (inB.Pt1.Y - inA.Pt1.Y) * R2) / Den
        Dim U As Double = ((inB.Pt1.X - inA.Pt1.X) * S1 - (inB.Pt1.Y - inA.Pt1.Y) * R1) / Den
        ' T and U both in 0..1 mean the point lies on both segments, ends included. Example:
        ' (0,0)-(2,2) and (0,2)-(2,0) give Den -8 and T = U = 0.5, so the point is (1,1).
        If T < 0 Or T > 1 Or U < 0 Or U > 1 Then Return False
        outP = New sPoint2D(inA.Pt1.X + T * R1, inA.Pt1.Y + T * S1)
        Return True
    End Function
#End Region

#Region "Drawing objects"
    ''' <summary>
    ''' Draws inObj point by point: it takes each clicked point (SetDrawPath) and DrawEnded is
    ''' raised when inEndMode's clicks are in.
    ''' </summary>
    Public Sub SetDrawObjectMode(ByVal inObj As cGraphicEntity, ByVal inEndMode As GrDrawEndModes)
        ' The mode is set first: the setter clears the old path and redraws. The object is
        ' assigned after that, so the setter cannot drop it.
        DrawMode = GrViewerModes.DrawObject
        myDrawObj = inObj
        myEndMode = inEndMode
    End Sub
    Private Function ClicksNeeded() As Integer
        ' Points and 3-point dimensions always need a fixed number of clicks, whatever the end
        ' mode.
        Select Case myMode
            Case GrViewerModes.DrawPoint : Return 1
            Case GrViewerModes.DrawDimLine3Pt : Return 3
        End Select
        Select Case myEndMode
            Case GrDrawEndModes.OneClick : Return 1
            Case GrDrawEndModes.TwoClick : Return 2
            Case GrDrawEndModes.ThreeClick : Return 3
            Case GrDrawEndModes.FourClick : Return 4
            ' In full-auto mode, lines and rectangles end after two clicks and every other shape
            ' after one.
            Case GrDrawEndModes.FullAuto
                If myMode = GrViewerModes.DrawLine Or myMode = GrViewerModes.DrawRectangle Then Return 2
                Return 1
        End Select
        ' Enter and double-click end modes fall through to here. Clicks alone never reach
        ' MaxValue, so only Enter, a double-click or a right-click ends the path.
        Return Integer.MaxValue
    End Function
    Private Function IsDrawMode() As Boolean
        ' Select, pan and zoom-window modes are not draw modes; clicks in them select, pan or
        ' start a rubber band.
        Select Case myMode
            Case GrViewerModes.DrawPoint, GrViewerModes.DrawLine, GrViewerModes.DrawRectangle, GrViewerModes.DrawPolyline,
                 GrViewerModes.DrawPolygon, GrViewerModes.DrawCurveGen, GrViewerModes.DrawBezier4Pt, GrViewerModes.DrawBezierCont,
                 GrViewerModes.DrawObject, GrViewerModes.DrawDimLine3Pt
                Return True
        End Select
        Return False
    End Function
    Private Sub UpdateDrawObject()
        If myDrawObj Is Nothing Then Exit Sub
        ' Works on a copy, so the live cursor point shows in the preview without joining the
        ' clicked path.
        Dim P As sPath2D = myPath.Duplicate
        If myHasCursor Then P.Add(myCursorPt)
        If P.Count > 0 Then myDrawObj.SetDrawPath(P)
    End Sub
    ''' <summary>
    ''' Hands the clicked path to DrawEnded; the object being drawn is let go first, so a handler
    ''' may arm the next one.
    ''' </summary>
    Private Sub EndDraw()
        ' The path is copied before it is cleared. The draw object and the event get the final
        ' points, and myPath is empty for the next drawing.
        Dim P As sPath2D = myPath.Duplicate
        myPath.Clear()
        If myDrawObj IsNot Nothing Then myDrawObj.SetDrawPath(P)
        myDrawObj = Nothing
        ' The finished drawing may have added geometry, so snap data is reloaded on the next snap.
        myHasSnapData = False
        RaiseEvent DrawEnded(Me, P)
    End Sub
#End Region

#Region "Text editing"
    ''' <summary>
    ''' Opens the text box over the entity with its text; Enter (without Shift) or a click on the
    ''' canvas keeps the edit, Esc drops it.
    ''' </summary>
    Public Sub ActivateTextBoxEditing(ByVal inEnt As cGrEntTextInRect)
        If myTextBox Is Nothing Or myPic Is Nothing Or inEnt Is Nothing Then Exit Sub
        myEditText = inEnt
        ' The entity's bounds in pixels of the picture box.
        Dim R As RectangleF = DeviceRectFromBounds(inEnt.GetBounds)
        ' Converted from picture-box coordinates to screen coordinates, then into the text box
        ' parent's coordinates. This lets the box lie over the entity even when it is not a child
        ' of the picture box.
        Dim Loc As Point = myPic.PointToScreen(New Point(CInt(R.X), CInt(R.Y)))
        If myTextBox.Parent IsNot Nothing Then Loc = myTextBox.Parent.PointToClient(Loc)
        ' Multiline, so Shift+Enter can add a line break while a plain Enter commits.
        myTextBox.Multiline = True
        myTextBox.Location = Loc
        ' The box is at least 120 by 24 pixels, so it stays usable over small or empty text.
        myTextBox.Size = New Size(Math.Max(120, CInt(R.Width)), Math.Max(24, CInt(R.Height)))
        myTextBox.Text = inEnt.Text
        myTextBox.Visible = True
        myTextBox.BringToFront()
        myTextBox.Focus()
        myTextBox.SelectAll()
    End Sub
    Private Sub EndTextEditing(ByVal inKeep As Boolean)
        If myEditText Is Nothing Then Exit Sub
        ' The field is cleared first, so a second call returns at once and the key handlers leave
        ' edit mode.
        Dim E As cGrEntTextInRect = myEditText
        myEditText = Nothing
        If myTextBox IsNot Nothing Then myTextBox.Visible = False
        ' An undo entry is made only when the text really changed. It holds the old text before
        ' the new text is assigned, and "Edit Text" undo puts that text back.
        If inKeep AndAlso E.Text <> myTextBox.Text Then
            Dim Objs As New cGraphicObjects
            Objs.Add(E)
            cApp.UndoList.AddNew("Edit Text", Objs, E.Text)
            E.Text = myTextBox.Text
        End If
        RefreshDisplay()
    End Sub
    Private Sub myTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles myTextBox.KeyDown
        ' SuppressKeyPress keeps the Enter or Esc from also reaching the box as a typed key.
        If e.KeyCode = Keys.Enter And Not e.Shift Then
            e.SuppressKeyPress = True
            EndTextEditing(True)
        ElseIf e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            EndTextEditing(False)
        End If
    End Sub
    ''' <summary>
    ''' Undoes the viewer's own last entry on cApp.UndoList ("Edit Text" puts the old text back);
    ''' other entries are left alone.
    ''' </summary>
    Public Sub UndoOperation()
        ' Only the newest undo entry is examined.
        Dim I As Integer = cApp.UndoList.Count - 1
        If I < 0 Then Exit Sub
        Dim Op As cOperation = cApp.UndoList.Item(I)
        Select Case Op.IDName
            Case "Edit Text"
                ' Parameters(0) holds the old text and item 0 the edited entity, as stored by
                ' EndTextEditing.
                CType(Op.TargetObjets.Item(0), cGrEntTextInRect).Text = CStr(Op.Parameters(0))
                cApp.UndoList.Remove(I)
                RefreshDisplay()
            Case "Move"
                ' The entry is removed and the canvas redrawn only when the model reports OK.
                ' Otherwise the entry stays on the list.
                If myModel IsNot Nothing AndAlso myModel.UndoEnitityOperation(Op) = FunctionResponse.OK Then
                    cApp.UndoList.Remove(I)
                    RefreshDisplay()
                End If
        End Select
    End Sub
#End Region

#Region "Mouse and keys"
    Private Sub myPic_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles myPic.Resize
        ' Redraws at the new size. The transform is unchanged, so the drawing stays anchored to
        ' the top-left corner.
        RefreshDisplay()
    End Sub
    Private Sub myPic_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles myPic.MouseDown
        ' Clicking the canvas commits an open text edit before the click does anything else.
        If myEditText IsNot Nothing Then EndTextEditing(True)
        myDownDev = e.Location
        myLastDev = e.Location
        ' Middle drag, or left drag in pan mode, pans the view. The view is pushed first so
        ' ZoomPrevious undoes the pan.
        If e.Button = MouseButtons.Middle Or (e.Button = MouseButtons.Left And myMode = GrViewerModes.MovePan) Then
            PushView()
            myPanning = True
            Exit Sub
        End If
        If e.Button = MouseButtons.Right Then
            ' In Enter and double-click end modes, a right-click finishes the path as drawn. In
            ' other modes it throws the clicked points away.
            If IsDrawMode() And myPath.Count > 0 Then
                If myEndMode = GrDrawEndModes.Enter Or myEndMode = GrDrawEndModes.DoubleClickEnter Or myEndMode = GrDrawEndModes.DoubleClick Then EndDraw() Else myPath.Clear()
                RefreshDisplay()
            End If
            Exit Sub
        End If
        If e.Button <> MouseButtons.Left Or myModel Is Nothing Then Exit Sub
        If IsDrawMode() Then
            ' Each click adds a snapped point. Example: a two-click line updates its preview on
            ' the first click and ends on the second.
            myPath.Add(SnapPoint(e.Location))
            If myPath.Count >= ClicksNeeded() Then EndDraw() Else UpdateDrawObject()
            RefreshDisplay()
        ElseIf myMode = GrViewerModes.ZoomWindow Then
            myRubber = True
        ElseIf myAllowSelect Then
            Dim P As sPoint2D = DeviceToProjected(e.Location)
            Dim Hits As cGraphicObjects = myModel.GetObjectsAtPoint(P.X, P.Y, DeviceToProjectedW(PickPixels))
            ' A drag-move starts only when the top object under the cursor is already selected and
            ' moveable. Any other press starts a rubber band, and MouseUp treats a small band as a
            ' click.
            If Hits.Count > 0 AndAlso Hits(0).Selected AndAlso Hits(0).Moveable Then
                myDragMove = True
                myMoveDx = 0 : myMoveDy = 0
            Else
                myRubber = True
            End If
        End If
    End Sub
    Private Sub myPic_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles myPic.MouseMove
        Dim Dev As Point = e.Location
        If myPanning Then
            ' The pixel delta is added straight to both offsets. Device Y and DY both grow
            ' downward, so no sign change is needed.
            myDX += Dev.X - myLastDev.X
            myDY += Dev.Y - myLastDev.Y
            myLastDev = Dev
            RefreshDisplay()
            Exit Sub
        End If
        If myDragMove Then
            ' Y is negated because device Y grows down. Example: moving the mouse up 10 pixels at
            ' scale 2 gives Dy = +5 drawing units.
            Dim Dx As Double = DeviceToProjectedW(Dev.X - myLastDev.X), Dy As Double = -DeviceToProjectedH(Dev.Y - myLastDev.Y)
            Dim L As cGraphicObjects = myModel.SelectedObjects
            For I As Integer = 0 To L.Count - 1
                ' Every alive, moveable selected object moves, not only the one grabbed. The
                ' objects change live during the drag.
                If L(I).Moveable And L(I).Alive Then L(I).Move(Dx, Dy)
            Next
            ' The running total becomes the undo offset on MouseUp.
            myMoveDx += Dx : myMoveDy += Dy
            myLastDev = Dev
            RefreshDisplay()
            Exit Sub
        End If
        ' Kept current for the rubber band and for the double-click handler, which has no location
        ' of its own.
        myLastDev = Dev
        If IsDrawMode() Then
            ' In draw modes the cursor is snapped and everything is redrawn on every move, so the
            ' preview follows the mouse.
            myCursorPt = SnapPoint(Dev)
            myHasCursor = True
            UpdateDrawObject()
            RefreshDisplay()
        ElseIf myRubber Then
            RefreshDisplay()
        Else
            myCursorPt = DeviceToProjected(Dev)
            myHasCursor = True
            ' Outside draw modes the canvas is redrawn only when the coordinate label is shown or
            ' the hover object changed. Plain moves over empty space repaint nothing.
            Dim Redraw As Boolean = myShowSelCords
            If myShowHover And myAllowSelect And myModel IsNot Nothing Then
                Dim Hits As cGraphicObjects = myModel.GetObjectsAtPoint(myCursorPt.X, myCursorPt.Y, DeviceToProjectedW(PickPixels))
                Dim H As cGraphicObject = Nothing
                If Hits.Count > 0 Then H = Hits(0)
                If H IsNot myHoverObj Then
                    myHoverObj = H
                    Redraw = True
                End If
            End If
            If Redraw Then RefreshDisplay()
        End If
    End Sub
    Private Sub myPic_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles myPic.MouseUp
        If myPanning Then
            myPanning = False
        ElseIf myDragMove Then
            myDragMove = False
            ' An undo entry is made only if the drag actually moved something. The objects already
            ' sit at their new place, so the entry records the total offset.
            If myMoveDx <> 0 Or myMoveDy <> 0 Then
                Dim Objs As New cGraphicObjects
                Dim L As cGraphicObjects = myModel.SelectedObjects
                For I As Integer = 0 To L.Count - 1
                    If L(I).Moveable And L(I).Alive Then Objs.Add(L(I))
                Next
                cApp.UndoList.AddNew("Move", Objs, myMoveDx, myMoveDy)
                ' Moved objects have new snap geometry.
                myHasSnapData = False
            End If
        ElseIf myRubber Then
            myRubber = False
            Dim R As Rectangle = RubberRect()
            If myMode = GrViewerModes.ZoomWindow Then
                ' Zoom windows 3 pixels wide or high, or less, are ignored. The device bottom edge
                ' gives the lower drawing Y.
                If R.Width > 3 And R.Height > 3 Then
                    PushView()
                    ZoomToBounds(New sBounds2D(DeviceToProjectedX(R.Left), DeviceToProjectedY(R.Bottom), DeviceToProjectedX(R.Right), DeviceToProjectedY(R.Top)))
                End If
                ' Zoom window is a one-shot mode. The field is set directly, so the mode setter's
                ' clearing and refresh are skipped; the refresh follows below.
                myMode = GrViewerModes.SelectGen
            Else
                SelectAt(R, e)
            End If
            RefreshDisplay()
        End If
        RaiseEvent MouseMoveEnded(Me, e)
    End Sub
    ''' <summary>
    ''' A click (rectangle under 4 pixels) picks the top-most object (Alt+click offers all of
    ''' them in SelectionListForm); a drag picks the objects wholly inside. Ctrl or Shift adds to (or toggles in) the selection when multi-select is
    ''' allowed.
    ''' </summary>
    Private Sub SelectAt(ByVal inR As Rectangle, ByVal e As MouseEventArgs)
        ' Ctrl or Shift adds to the selection, but only when multi-select is allowed.
        Dim Add As Boolean = myAllowMultiSelect And (Control.ModifierKeys And (Keys.Control Or Keys.Shift)) <> Keys.None
        ' Below 4 pixels in both directions the band counts as a click.
        If inR.Width < 4 And inR.Height < 4 Then
            Dim P As sPoint2D = DeviceToProjected(e.Location)
            Dim Hits As cGraphicObjects = myModel.GetObjectsAtPoint(P.X, P.Y, DeviceToProjectedW(PickPixels))
            Dim One As New cGraphicObjects
            Dim Pick As cGraphicObject = Nothing
            If Hits.Count > 0 Then Pick = Hits(0)
            ' Alt+click lists every object under the cursor in the selection list form.
            If Hits.Count > 1 AndAlso (Control.ModifierKeys And Keys.Alt) = Keys.Alt AndAlso TypeOf mySelListForm Is fCDGenGRSelectedList Then
                ' The form's answer replaces the top-most hit. If it returns Nothing, nothing is
                ' picked.
                Pick = CType(mySelListForm, fCDGenGRSelectedList).PickObject(Hits)
            End If
            If Pick IsNot Nothing Then One.Add(Pick)
            myModel.SelectObjects(One, Add)
        Else
            ' The lower-left corner comes from the device bottom-left, and the size is converted
            ' to drawing units.
            Dim Rc As New sRectangle2D(DeviceToProjectedX(inR.Left), DeviceToProjectedY(inR.Bottom), DeviceToProjectedW(inR.Width), DeviceToProjectedH(inR.Height))
            myModel.SelectInRectangle(Rc, Add)
        End If
        RaiseEvent ObjectsSelected(Me, myModel.SelectedObjects)
    End Sub
    Private Sub myPic_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles myPic.DoubleClick
        If IsDrawMode() Then
            ' In draw modes a double-click only ends a path in the double-click end modes. It
            ' never opens text editing.
            If myPath.Count > 0 And (myEndMode = GrDrawEndModes.DoubleClick Or myEndMode = GrDrawEndModes.DoubleClickEnter) Then EndDraw()
            Exit Sub
        End If
        If myModel Is Nothing Or Not myAllowSelect Then Exit Sub
        ' DoubleClick carries no location, so the position tracked by MouseMove is used.
        Dim P As sPoint2D = DeviceToProjected(myLastDev)
        Dim Hits As cGraphicObjects = myModel.GetObjectsAtPoint(P.X, P.Y, DeviceToProjectedW(PickPixels))
        ' Only a text-in-rectangle entity on top under the cursor opens the editor.
        If Hits.Count > 0 AndAlso TypeOf Hits(0) Is cGrEntTextInRect Then ActivateTextBoxEditing(CType(Hits(0), cGrEntTextInRect))
    End Sub
    Private Sub myPic_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles myPic.MouseWheel
        ' Any upward wheel turn zooms in by 1.25 and any other zooms out by 0.8, about the cursor
        ' position.
        ZoomAbout(If(e.Delta > 0, 1.25, 0.8), e.X, e.Y)
    End Sub
    ''' <summary>
    ''' Esc drops the path being drawn (or the text edit); Enter ends a path drawn until Enter.
    ''' Keys typed into the edit box are left to it.
    ''' </summary>
    Public Sub OnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' The OnKey handlers are not bound to any event here; the hosting form forwards its key
        ' events to them. They do nothing while text is being edited.
        If myEditText IsNot Nothing Then Exit Sub
        Select Case e.KeyCode
            Case Keys.Escape
                ' Esc empties the clicked path and any rubber band. The mode and any draw object
                ' stay armed.
                myPath.Clear()
                myRubber = False
                RefreshDisplay()
            Case Keys.Enter
                ' Enter ends a path only in the Enter end modes and only once at least one point
                ' was clicked.
                If IsDrawMode() And myPath.Count > 0 And (myEndMode = GrDrawEndModes.Enter Or myEndMode = GrDrawEndModes.DoubleClickEnter) Then EndDraw()
        End Select
    End Sub
    Public Sub OnKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If myEditText IsNot Nothing Then Exit Sub
        ' "+" and "-" zoom about the centre of the box.
        If e.KeyChar = "+"c Then ZoomIn()
        If e.KeyChar = "-"c Then ZoomOut()
    End Sub
    Public Sub OnKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        If myEditText IsNot Nothing Then Exit Sub
        ' Home fits the whole model. The previous view is pushed, so ZoomPrevious can return to
        ' it.
        If e.KeyCode = Keys.Home Then ResetView()
    End Sub
#End Region
End Class
