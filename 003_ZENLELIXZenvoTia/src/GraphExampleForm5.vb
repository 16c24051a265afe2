Imports System
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports ZENLELIX.SAPFire

''' <summary>
''' Displays a Picture box and two graphs aligned below each other stacked vertically in a group box.
''' </summary>
''' <remarks>
''' <para>
''' The picture boxes have no border colors so that that they appear to be one picture box.
''' </para>
''' </remarks>
Public Class GraphExampleForm5
  Inherits fFormBase

  Public Sub New(ByVal model As cModel)
    MyBase.New(model)

    ' This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub

  ' The programmer sets MyVerticalLinePen.Color to red when it is time to draw the MyVerticalLines
  Dim MyVerticalLinePen As System.Drawing.Pen = New Drawing.Pen(Drawing.Color.Red, 2)

  Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    ' Declare all variables
    Dim L As Integer

    ' Declare the variables to send to the Graph1.AddPlotFunction call
    ' Graph 1
    Dim X1(0 To 360) As Double      ' Must dimension arrays to hold the data points
    Dim Y1(0 To 360) As Double      '   and to insert the data points.
    Dim Y2(0 To 360) As Double
    ' Index1 is shared by both AddPlotFunction calls, so each With block must follow right after
    ' the call it belongs to.
    Dim Index1 As Integer           ' Leaving this as a dummy variable is ok
    'Graph 2
    Dim Y3(0 To 360) As Double      ' Must dimension arrays to hold the data points
    Dim Y4(0 To 360) As Double      '   and to insert the data points.
    Dim Index2 As Integer           ' Leaving this as a dummy variable is ok

    Dim MyLine1 As cGraphLine
    Dim MyLine2 As cGraphLine
    Dim MyLine2SharedX As cGraphLine
    Dim MyLine1SharedX As cGraphLine

    ' Set the background to white
    PicBox1.BackColor = Color.White

    ' Define points for the Sine and Cos functions and two graphs.
    For L = 0 To 360
      X1(L) = L
      ' One full sine period over 0 to 360 with amplitude 100. For example, L = 90 gives 100.
      Y1(L) = 100.0# * Math.Sin(Math.PI * 2 * L / 360)
      ' A straight line from -180 at L = 0 to 180 at L = 360.
      Y2(L) = L - 180
      '
      'Graph 2
      Y3(L) = 100.0# * Math.Cos(Math.PI * 2 * L / 360)
      ' A straight line from -90 to 270.
      Y4(L) = L - 90
      '
    Next L
    '
    ' Create the Graph1 object
    Graph1 = new cGraph( _
      me, _
      Me.picBox2, _
      "", _
      False, _
      "", _
      "", _
      "", _
      cGraphAxis.eAxisType.Linear, _
      cGraphAxis.eAxisType.Linear)
    Graph1.Container = xApplication.ObjectModel
    ' Insert plot functions from array points
    '
    ' Graph1
    ' The call to AddPlotFunction populates several default plot function variables.
    Graph1.AddPlotFunction(Index1)
    With Graph1.PlotFunction(Index1)
      ' Set points (Note, we could have used setpoints to set x-y data at point AddPlotfunction above 
      'and we still can change the points using the SetPoints call)
      .SetPoints(X1, Y1)

      .LegendText = "Sine"
      .LineColor = System.Drawing.Color.Blue

      ' Make line visible
      .Visible = True
    End With

    ' Insert a second line into the same graph
    Graph1.AddPlotFunction(Index1)
    With Graph1.PlotFunction(Index1)
      ' Set points (Note, we could have used SetPoints to set x-y data at AddPlotfunction above 
      'and we still can change the points using the SetPoints call)
      .SetPoints(X1, Y2)

      .LegendText = "Linear 1"
      .LineColor = System.Drawing.Color.Red

      ' Make line visible
      .Visible = True
    End With

    ' Set the min and max values if desired
    Graph1.XAxis.Min = 0#
    ' Matches the 0 to 360 range assumed by the picBox1 pixel mapping.
    Graph1.XAxis.Max = 360.0#
    ' Twelve increments over 360 asks for steps of 30.
    Graph1.XAxis.NumberIncrementsDesired = 12

    ' Set the coordinate label for Graph1
    Graph1.SetCoordinatesLabel(Me.lblCoordinates1)

    '========================================================================================================
    'Needed to put the line defines here or the Delegated CrossHairLines don't work
    ' Horizontal line at 0 y value
    MyLine1 = New cGraphLine
    With MyLine1
      .LineType = cGraph.eLineType.HorizontalAtY1Coord
      .LineLayer = cGraph.eLineLayer.StaticLayer
      .Y1 = 0.0#
      .LineColor = Drawing.Color.Black
      .LineWidth = 2
    End With
    ' Must be added before MyLine2, so MyLine2 ends up as Item(1), the index the mouse handlers
    ' move.
    Graph1.GraphLine.Add(MyLine1)

    ' MyVerticalLine
    MyLine2 = New cGraphLine
    With MyLine2
      .LineType = cGraph.eLineType.VerticalAtX1Coord
      .LineLayer = cGraph.eLineLayer.DynamicLayer
      .X1 = 0#
      ' Color is a structure, so MyLine2 keeps the red taken here. Later changes to the pen's
      ' colour do not recolour the graph lines.
      .LineColor = MyVerticalLinePen.Color
      .LineWidth = MyVerticalLinePen.Width
      ' Hidden until the mouse enters picBox1.
      .Visible = False
    End With
    Graph1.GraphLine.Add(MyLine2)

    'Set the MouseCrossHair properties
    Graph1.MouseCrossHairs.CrossHairType = cGraph.eMouseCrossHairType.Vertical
    Graph1.MouseCrossHairs.LineColor = System.Drawing.Color.Black
    Graph1.MouseCrossHairs.LineWidth = 2
    ' The crosshair disappears as soon as the mouse leaves the plot area.
    Graph1.MouseCrossHairs.VisibleWhenMouseLeavesPlotArea = False

    ' Show the legend
    Graph1.Legend.Visible = True
    Graph1.Legend.HeaderVisible = False

    ' Snap to the plot function lines
    Graph1.SnapType = cGraph.eSnapType.ToPlotFunctionLine
    Graph1.SnapToFunctionLineDirection = cGraph.eSnapToFunctionLineDirection.Vertical
    Graph1.SnapToFunctionLineType = cGraph.eSnapToFunctionLineType.LineAndPoints
    Graph1.SnapToFunctionLinePointType = cGraph.eSnapToFunctionLinePointType.ToMouseCrosshair
    ' Turn on the colored dot and set the propertites of the colored dot
    Graph1.SnapColoredDot = True
    Graph1.SnapColoredDotColor = System.Drawing.Color.Red
    Graph1.SnapColoredDotRadiusPixels = 4

    ' Create the Graph2 object
    Graph2 = New cGraph( _
      Me, _
      Me.PicBox3, _
      "", _
      False, _
      "", _
      "", _
      "", _
      cGraphAxis.eAxisType.Linear, _
      cGraphAxis.eAxisType.Linear)
    Graph2.Container = xApplication.ObjectModel
    ' Insert plot functions from array points
    '
    ' Graph2
    ' The call to AddPlotFunction populates several default plot function variables.
    Graph2.AddPlotFunction(Index2)
    With Graph2.PlotFunction(Index2)
      ' Set points (Note, we could have used setpoints to set x-y data at point AddPlotfunction above 
      'and we still can change the points using the SetPoints call)
      .SetPoints(X1, Y3)

      .LegendText = "Cosine"
      .LineColor = System.Drawing.Color.Green

      ' Make line visible
      .Visible = True
    End With

    ' Insert a second line into the same graph
    Graph2.AddPlotFunction(Index2)
    With Graph2.PlotFunction(Index2)
      ' Set points (Note, we could have used setpoints to set x-y data at point AddPlotfunction above 
      'and we still can change the points using the SetPoints call)
      .SetPoints(X1, Y4)

      ' This text is longer than Graph1's legend texts, so the two legends differ in width until
      ' Align Graph is used.
      .LegendText = "Linear 2 Long Name" 
      .LineColor = System.Drawing.Color.Red

      ' Make line visible
      .Visible = True
    End With

    ' Set the min and max values if desired
    Graph2.XAxis.Min = 0
    Graph2.XAxis.Max = 360
    Graph2.XAxis.NumberIncrementsDesired = 12

    ' Set the coordinate label for Graph2
    Graph2.SetCoordinatesLabel(Me.lblCoordinates1)

    ' Horizontal line at 0 y value
    MyLine1SharedX = CType(MyLine1.Clone, cGraphLine)
    ' Add these two lines to Graph2
    Graph2.GraphLine.Add(MyLine1SharedX)

    ' MyVerticalLine
    MyLine2SharedX = CType(MyLine2.Clone, cGraphLine)
    ' Add these two lines to Graph2
    Graph2.GraphLine.Add(MyLine2SharedX)

    ' Turn on the vertical mouse crosshairs
    Graph2.MouseCrossHairs.CrossHairType = cGraph.eMouseCrossHairType.Vertical
    ' Modify the color (black is default)
    Graph2.MouseCrossHairs.LineColor = System.Drawing.Color.Magenta
    ' LineWidth defaults to 1
    Graph2.MouseCrossHairs.LineWidth = 2
    Graph2.MouseCrossHairs.VisibleWhenMouseLeavesPlotArea = False

    ' Show the legend
    Graph2.Legend.Visible = True

    ' Synchonize graphs to each other
    Graph1.MouseEventsActive = True
    ' Each graph passes its crosshair to the other, so both show the cursor line together.
    Graph1.AddDelegateCrossHairs(Graph2)

    Graph2.MouseEventsActive = True
    Graph2.AddDelegateCrossHairs(Graph1)

  End Sub

#Region "PictureBox1 Code"

  ''' <summary>
  ''' True while the mouse is in picBox1 or in either graph's plot area.
  ''' </summary>
  Private PicBox1VerticalLineVisible As Boolean
  Private PicBox1VerticalLinePixels As Integer

#Region "PictureBox1 Events"

  Private Sub picBox1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBox1.MouseEnter
    Dim Coordinate As Double

    ' Set the color
    MyVerticalLinePen.Color = Drawing.Color.Red

    ' Show the line in PicBox1
    PicBox1VerticalLineVisible = True
    ' MouseEnter has no mouse position, so the screen cursor X minus picBox1's screen origin gives
    ' the client pixel.
    PicBox1VerticalLinePixels = Cursor.Position.X - picBox1.PointToScreen(New System.Drawing.Point(0, 0)).X
    ' Draw to the screen
    DrawForegroundBitmap()
    DrawNow()

    ' Get the coordinate to set the position in Graph1 and Graph2
    Coordinate = GetCoordinateFromPicBox1Pixels()

    ' Graph 1 turn on and draw
    ' Move So My Vertical Line to this position as the mouse moves.
    With Graph1.GraphLine.Item(1)
      ' Item(1) is the vertical line only because of the order of the GraphLine.Add calls in
      ' Me_Load. Reordering those calls moves a different line here.
      .Visible = True
      .X1 = Coordinate
    End With
    Graph1.DrawNow()

    ' Graph 2 turn on and draw
    ' Move So My Vertical Line to this position as the mouse moves.
    With Graph2.GraphLine.Item(1)
      .Visible = True
      .X1 = Coordinate
    End With
    Graph2.DrawNow()

  End Sub

  ''' <summary>
  ''' Hides the line in all three areas, because the graphs draw it only while the mouse is in
  ''' picBox1.
  ''' </summary>
  Private Sub picBox1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBox1.MouseLeave

    ' Hide the line in PicBox1
    PicBox1VerticalLineVisible = False
    DrawForegroundBitmap()
    ' Draw to the screen
    DrawNow()

    ' Hide the line in Graph1
    With Graph1.GraphLine.Item(1)
      .Visible = False
    End With
    Graph1.DrawNow()

    ' Hide the line in Graph2
    With Graph2.GraphLine.Item(1)
      .Visible = False
    End With
    Graph2.DrawNow()

  End Sub

  Private Sub picBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBox1.MouseMove

    Dim Coordinate As Double

    ' Show the line in PicBox1
    PicBox1VerticalLinePixels = Cursor.Position.X - picBox1.PointToScreen(New System.Drawing.Point(0, 0)).X

    ' Get the coordinate to set the position in Graph1 and Graph2
    Coordinate = GetCoordinateFromPicBox1Pixels()
    ' Draw to the screen
    DrawForegroundBitmap()
    ' Draw to the screen
    DrawNow()

    ' Get the coordinate to use for graph1 and graph2
    If Coordinate >= 0 And Coordinate <= 360 Then
      ' Only 0 to 360 is on the x axis. The picBox margins give -20 to 0 and 360 to 380, and there
      ' the label is hidden and cleared.
      lblCoordinates1.Visible = True
      lblCoordinates1.Text = Format(Coordinate, "0.######")
    Else
      lblCoordinates1.Visible = False
      lblCoordinates1.Text = ""
    End If

    ' Set the position and draws the line
    Graph1.GraphLine.Item(1).X1 = Coordinate
    ' Graph2 holds a clone, not the same object, so each graph's line must be moved separately.
    Graph2.GraphLine.Item(1).X1 = Coordinate

    ' Draw the Graphline to the bitmap
    Graph1.DrawNow()
    ' Draw the Graphline to the bitmap
    Graph2.DrawNow()

  End Sub

  ' This routing gets called when the mouse enters a graph plot area
  Private Sub GraphPlotArea_MouseEnter(ByVal sender As Object, ByVal x As Double, ByVal y As Double, ByVal secondaryX As String, ByVal secondaryY As String) Handles Graph1.PlotArea_MouseEnter, Graph2.PlotArea_MouseEnter
    ' Set the color
    If sender.Equals(Graph1) Then
      ' The picBox1 line takes the crosshair colour of the graph under the mouse: black for
      ' Graph1, magenta for Graph2. Inside picBox1 it is red.
      MyVerticalLinePen.Color = Graph1.MouseCrossHairs.LineColor
    ElseIf sender.Equals(Graph2) Then
      MyVerticalLinePen.Color = Graph2.MouseCrossHairs.LineColor
    End If

    ' Set the position and draw the lines
    ' Show the line in PicBox1
    SetPicBox1PixelsFromCoordinate(x)
    ' Set only after the pixel position is updated, so the line never shows at a stale spot.
    PicBox1VerticalLineVisible = True
    DrawForegroundBitmap()
    ' Draw to the screen
    DrawNow()

  End Sub

  ' This routine gets called when the mouse leaves the plot area
  ' There is no guaranteed coordinate associated with an exit event, so nothing gets returned.
  Private Sub GraphPlotArea_MouseLeave(ByVal sender As Object, ByVal x As Double, ByVal y As Double, ByVal secondaryX As String, ByVal secondaryY As String) Handles Graph1.PlotArea_MouseLeave, Graph2.PlotArea_MouseLeave
    ' Hide the line in PicBox1
    PicBox1VerticalLineVisible = False
    ' Draw to the forground bitmap
    DrawForegroundBitmap()
    ' Draw to the screen
    DrawNow()

  End Sub

  ' This routine gets called when the mouse moves in a graph plot area.
  Private Sub GraphPlotArea_MouseMove(ByVal sender As Object, ByVal x As Double, ByVal y As Double, ByVal secondaryX As String, ByVal secondaryY As String) Handles Graph1.PlotArea_MouseMove, Graph2.PlotArea_MouseMove
    ' Set the position and draw the lines

    ' Show the line in PicBox1
    SetPicBox1PixelsFromCoordinate(x)
    ' Draw to the forground bitmap
    DrawForegroundBitmap()
    ' Draw to the screen
    DrawNow()

  End Sub

#End Region

  ' Associated the coordinates to the pixels where the line is to be displayed
  Private Sub SetPicBox1PixelsFromCoordinate(ByVal x As Double)
    ' Need to remove 20/400 of 960 pixels for data to graph width relationship 
    PicBox1VerticalLinePixels = (0.05 + x * 0.9 / 360) * picBox1.Width
  End Sub

  ' Get the coordinate from the pixels also
  Private Function GetCoordinateFromPicBox1Pixels() As Double
    ' Inverse of SetPicBox1PixelsFromCoordinate. The full picBox width spans -20 to 380 in x
    ' units. For a width of 960: 0 px gives -20, 48 px gives 0, 480 px gives 180, 912 px gives 360
    ' and 960 px gives 380.
    Return CDbl(400 * PicBox1VerticalLinePixels) / CDbl(picBox1.Width) - 20
  End Function

#Region "PictureBox1 Background/Foreground Draw Code"

  ''' <summary>
  ''' Clearing this flag makes the next Paint redraw the background frame.
  ''' </summary>
  Private m_BackgroundImageSet As Boolean = False
  Dim m_BackgroundBitmap As Bitmap
  Dim m_ForegroundBitmap As Bitmap

  ''' <summary>
  ''' Stays empty (width 0) until Align Girder copies Graph1's plot rectangle, so the default frame
  ''' is used until then.
  ''' </summary>
  Dim m_PlotRect As New Rectangle

  ' Just draw a large box to hold the graph real estate
  Private Sub DrawBackgroundBitmap()
    Dim g As Graphics
    Dim Left As Integer
    Dim Right As Integer
    Dim Width As Integer
    Dim BackgroundRectangle As Rectangle

    m_BackgroundBitmap = New Bitmap(picBox1.Width, picBox1.Height)
    g = Graphics.FromImage(m_BackgroundBitmap)

    ' m_PlotRect has a width only after the Align Girder button has been used.
    If m_PlotRect.Width > 0 Then
      Left = m_PlotRect.Left
      Right = m_PlotRect.Right
      Width = m_PlotRect.Width
    Else
      ' Assume this is the original call to Graph
      Left = 0.05 * CDbl(picBox1.Width)
      ' The default frame covers 5% to 95% of the width, the same span the pixel/coordinate
      ' mapping uses. For a width of 960: Left 48, Width 864, Right 912.
      Width = 0.9 * CDbl(picBox1.Width)
      Right = Left + Width
    End If

    ' The frame runs from 10% to 90% of the height. For a height of 150: top 15, height 120, with
    ' inner lines at 21 and 129.
    BackgroundRectangle = _
            New Rectangle( _
              Left, _
              0.1 * CDbl(picBox1.Height), _
              Width, _
              0.8 * CDbl(picBox1.Height))

    g.DrawRectangle(Drawing.Pens.Black, BackgroundRectangle)
    g.DrawLine(Pens.Black, Left, CSng(0.14 * CDbl(picBox1.Height)), Right, CSng(0.14 * CDbl(picBox1.Height)))
    g.DrawLine(Pens.Black, Left, CSng(0.86 * CDbl(picBox1.Height)), Right, CSng(0.86 * CDbl(picBox1.Height)))

    m_BackgroundImageSet = True
    g.Dispose()

  End Sub

  ' Used to draw lines in foreground of bitmap
  Private Sub DrawForegroundBitmap()

    ' A new 32bpp ARGB bitmap starts fully transparent, so the background frame shows through
    ' behind the cursor line.
    Dim OldForegroundBitmap As Bitmap = m_ForegroundBitmap
    m_ForegroundBitmap = New Bitmap(picBox1.Width, picBox1.Height)
    ' Draw to the bitmap
    Dim g As Graphics
    g = Graphics.FromImage(m_ForegroundBitmap)

    ' Draw the line
    If PicBox1VerticalLineVisible Then
      ' Spans the whole picBox height, so the line crosses the frame completely.
      g.DrawLine(MyVerticalLinePen, PicBox1VerticalLinePixels, 0, PicBox1VerticalLinePixels, picBox1.Height)
    End If

    ' The foreground goes in Image, drawn over BackgroundImage.
    picBox1.Image = m_ForegroundBitmap
    If OldForegroundBitmap IsNot Nothing Then OldForegroundBitmap.Dispose()

    ' Dispose of the graphics
    g.Dispose()
  End Sub

  ' Draw to the screen
  Public Sub DrawNow()
    picBox1.Refresh()
  End Sub

#End Region

#End Region

#Region "PictureBox1"

  ' Make the picbox appear as one picbox
  Private Sub picBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picBox1.Paint

    ' The background is rebuilt only on the first paint, or after Align Girder clears the flag.
    ' Every other Refresh reuses it.
    If m_BackgroundImageSet = False Then
      ' Draw the background bitmap and use a copy of it as the background image
      DrawBackgroundBitmap()
      picBox1.BackgroundImage = m_BackgroundBitmap.Clone
    End If

  End Sub

#End Region

#Region "Control Buttons"

  Private Sub cmdAlignGraph_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAlignGraph.Click
    ' Set graph1 legend with to Graph2
    ' Or Graph2's legend width could be saved as well
    Graph1.Legend.IsFixedWidth = True
    ' Fixes Graph1's legend to the width Graph2's legend last had, so both plot areas start at the
    ' same x.
    Graph1.Legend.FixedWidthInPixels = Graph2.SavedLegendRectangle.Width
    Graph1.DrawNow(True, True)
  End Sub

  Private Sub cmdAlignGirder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAlignGirder.Click
    ' Set graph1 PlotRect to SavedPlotRectangle
    m_PlotRect = Graph1.SavedPlotRectangle

    ' Update background in picBox1
    ' ==========================================================
    ' Mark to update background image
    m_BackgroundImageSet = False
    '=========================================================
    ' Draw to the screen
    DrawNow()

  End Sub

  Private Sub cmdTooSmall_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTooSmall.Click
    Graph1.Legend.IsFixedWidth = True
    ' A zero width shows how a legend that is too narrow behaves.
    Graph1.Legend.FixedWidthInPixels = 0
    Graph1.DrawNow(True, True)
  End Sub

  Private Sub cmdTooBig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTooBig.Click
    Graph1.Legend.IsFixedWidth = True
    ' Ten times Graph2's legend width shows how a legend that is too wide behaves.
    Graph1.Legend.FixedWidthInPixels = Graph2.SavedLegendRectangle.Width * 10
    Graph1.DrawNow(True, True)
  End Sub

#End Region

#Region "Delacor GraphLines"

  ' Graph1 object 
  WithEvents Graph1 As cGraph
  ' Graph2 object 
  WithEvents Graph2 As cGraph

#End Region

End Class
