Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

''' <summary>
''' The graph's mouse, menu, dialog, file and print jobs, driven as a user's events reach cGraph: mouse
''' events are raised on its picture box, menu items are clicked, modal dialogs are worked from a timer.
''' </summary>
Public Class GraphInteractionTests

    ''' <summary>
    ''' Covers public and non-public instance members, so the helpers reach cGraph's private menu
    ''' items and fields.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Private Shared Function Member(Of T)(obj As Object, name As String) As T
        Dim f = obj.GetType().GetField(name, Flags)
        ' A field of that name wins; otherwise the name must be a property, or GetProperty gives
        ' Nothing and the call throws.
        If f IsNot Nothing Then Return CType(f.GetValue(obj), T)
        Return CType(obj.GetType().GetProperty(name, Flags).GetValue(obj), T)
    End Function

    Private Shared Function Pixel(host As GraphHost, x As Double, y As Double) As Point
        Dim px, py As Double
        host.Graph.SetMousePixelsFromCoordinates(x, y, px, py)
        ' CInt rounds to the nearest whole pixel, and halves go to the even integer.
        Return New Point(CInt(px), CInt(py))
    End Function

    ''' <summary>Raises a mouse event on the graph's picture box at a pixel (OnMouseMove etc. raise the event).</summary>
    Private Shared Sub Mouse(host As GraphHost, name As String, at As Point, Optional button As MouseButtons = MouseButtons.None, Optional delta As Integer = 0)
        ' The click count is always 1, and delta matters only to wheel events.
        Dim e As New MouseEventArgs(button, 1, at.X, at.Y, delta)
        ' Calls the protected On<name> method by reflection, so "MouseMove" runs OnMouseMove and
        ' raises the event cGraph handles; DoEvents then pumps pending messages before the test
        ' looks at the result.
        host.PicBox.GetType().GetMethod("On" & name, Flags).Invoke(host.PicBox, {e})
        Application.DoEvents()
    End Sub

    Private Shared Sub Click(host As GraphHost, menuItem As String)
        ' Fires the menu item's click as if the user had picked it.
        Member(Of ToolStripItem)(host.Graph, menuItem).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Function IsRed(c As Color) As Boolean
        ' Uses thresholds rather than an exact colour, so any strongly red pixel counts.
        Return c.R > 200 AndAlso c.G < 80 AndAlso c.B < 80
    End Function

    Private Shared Function IsBlue(c As Color) As Boolean
        Return c.B > 200 AndAlso c.R < 80 AndAlso c.G < 80
    End Function

    Private Shared Function CountPixels(image As Bitmap, r As Rectangle, test As Func(Of Color, Boolean)) As Integer
        Dim n As Integer
        ' Both loop bounds are inclusive and clamped to the image, so a rectangle of width 2
        ' covers three columns and one of width 0 still covers one.
        For x = Math.Max(r.Left, 0) To Math.Min(r.Right, image.Width - 1)
            For y = Math.Max(r.Top, 0) To Math.Min(r.Bottom, image.Height - 1)
                If test(image.GetPixel(x, y)) Then n += 1
            Next
        Next
        Return n
    End Function

    ''' <summary>The (x, y) a coordinates label starts with.</summary>
    Private Shared Function ReadOut(text As String) As Double()
        ' Matches the first pair of numbers in parentheses, so "(7.01, 2.98) ..." gives 7.01 and
        ' 2.98; parsing with the invariant culture keeps the dot as the decimal separator.
        Dim m = Regex.Match(text, "\(([-0-9.E]+), ([-0-9.E]+)\)")
        Assert.True(m.Success, text)
        Return {Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), Double.Parse(m.Groups(2).Value, Globalization.CultureInfo.InvariantCulture)}
    End Function

    Private Shared Function AddLabel(host As GraphHost) As Label
        Dim lbl As New Label With {.Width = 600}
        host.Form.Controls.Add(lbl)
        Return lbl
    End Function

    <Fact>
    Public Sub SecondaryAxisIsDrawnWithItsTicksAndReadOutAtTheMouse()
        Using host As New GraphHost()
            Dim lbl = AddLabel(host)
            host.Graph.SetCoordinatesLabel(lbl)
            host.Graph.SnapType = cGraph.eSnapType.None
            Dim n As Integer
            With host.Graph.XAxis.SecondaryAxis
                .Visible = True
                .AxisScaleTextColor = Color.Red
                ' n is passed to AddAxisData and then used as the index of the entry to fill in,
                ' and the two entries put A at x = 2 and B at x = 8.
                .AddAxisData(n) : .AxisData(n).AxisValue = 2 : .AxisData(n).TextValue = "A"
                .AddAxisData(n) : .AxisData(n).AxisValue = 8 : .AxisData(n).TextValue = "B"
            End With
            host.Redraw()

            ' Its strip lies outside the plot area and holds a red tick under x = 2 and none under x = 5.
            Dim strip = Member(Of Rectangle)(host.Graph, "m_SavedXAxisSecondaryDataRect")
            Assert.True(strip.Height > 0)
            Assert.False(strip.IntersectsWith(host.Graph.SavedPlotRectangle))
            Dim image = CType(host.Graph.GraphImage, Bitmap)
            Dim tick = Pixel(host, 2, 0).X
            ' Three columns around the tick's pixel, over the strip's full height.
            Assert.True(CountPixels(image, New Rectangle(tick - 1, strip.Top, 2, strip.Height), AddressOf IsRed) > 0)
            Dim between = Pixel(host, 5, 0).X
            ' At x = 5, which has no entry, the strip's bottom three rows must hold no red.
            Assert.Equal(0, CountPixels(image, New Rectangle(between - 1, strip.Bottom - 3, 2, 3), AddressOf IsRed))

            ' The mouse read-out names the secondary values around the pointer.
            Mouse(host, "MouseMove", Pixel(host, 5, 1))
            ' x = 5 lies between A at 2 and B at 8.
            Assert.Contains("(Between A and B)", lbl.Text)
            ' A secondary axis that replaces the primary gives its text in place of the number.
            host.Graph.XAxis.SecondaryAxis.ReplacesPrimaryAxis = True
            host.Redraw()
            Mouse(host, "MouseMove", Pixel(host, 8, 1))
            ' At x = 8 the read-out's x is B's text instead of the number 8.
            Assert.StartsWith("(B, ", lbl.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CrosshairsFollowTheMouseWithTheCoordinateAndMaxMinReadOuts()
        Using host As New GraphHost({0.0, 5.0, 10.0}, {0.0, 8.0, 2.0})
            Dim coordinates = AddLabel(host)
            Dim maxMin = AddLabel(host)
            host.Graph.SetCoordinatesLabel(coordinates)
            host.Graph.SetMaxMinLabel(maxMin)
            host.Graph.SnapType = cGraph.eSnapType.None
            host.Graph.MouseCrossHairs.CrossHairType = cGraph.eMouseCrossHairType.Both
            host.Graph.MouseCrossHairs.LineColor = Color.Red
            host.Graph.MouseEventsActive = True
            host.Redraw()
            ' The data (0, 0), (5, 8) and (10, 2) put the maximum at (5, 8) and the minimum at (0,
            ' 0).
            Assert.Matches("^Max: \(5, 8\) .*Min: \(0, 0\)", maxMin.Text)

            ' Start outside the plot area, wherever the screen's own pointer left the graph.
            Mouse(host, "MouseMove", New Point(1, 1))
            Dim entered, left As Integer
            ' The handlers are added after the first move, so that move is not counted.
            AddHandler host.Graph.PlotArea_MouseEnter, Sub() entered += 1
            AddHandler host.Graph.PlotArea_MouseLeave, Sub() left += 1
            Dim at = Pixel(host, 7, 3)
            Mouse(host, "MouseMove", at)
            Dim xy = ReadOut(coordinates.Text)
            ' A pixel spans a range of values, so the read-out is checked to within 0.1 of 7 and
            ' of 3.
            Assert.InRange(xy(0), 6.9, 7.1)
            Assert.InRange(xy(1), 2.9, 3.1)
            Assert.Equal(1, entered)
            ' The crosshair lines cross at the pointer over the whole plot area.
            Dim front = CType(host.PicBox.Image, Bitmap)
            Dim plot = host.Graph.SavedPlotRectangle
            ' The vertical line is checked near the plot's top, away from the pointer, and the
            ' horizontal line near the plot's left edge.
            Assert.True(IsRed(front.GetPixel(at.X, plot.Top + 5)))
            Assert.True(IsRed(front.GetPixel(plot.Left + 5, at.Y)))
            ' A point ten pixels off both lines is off the crosshairs, which shows the plot is not
            ' simply red all over.
            Assert.False(IsRed(front.GetPixel(at.X + 10, at.Y + 10)))

            ' Leaving the plot area clears the read-out and the crosshairs.
            Mouse(host, "MouseMove", New Point(plot.Left - 5, at.Y))
            Assert.Equal("", coordinates.Text)
            Assert.Equal(1, left)
            front = CType(host.PicBox.Image, Bitmap)
            Assert.False(IsRed(front.GetPixel(at.X, plot.Top + 5)))
        End Using
    End Sub

    <Fact>
    Public Sub SnappingMovesTheCrosshairToTheNearestPointOrOntoTheLine()
        Using host As New GraphHost({0.0, 5.0, 10.0}, {0.0, 8.0, 2.0})
            Dim lbl = AddLabel(host)
            host.Graph.SetCoordinatesLabel(lbl)
            host.Graph.SnapType = cGraph.eSnapType.ToPoints
            Dim near = Pixel(host, 5, 8)
            ' Three pixels right of and two below (5, 8), which is near enough to snap.
            near.Offset(3, 2)
            Mouse(host, "MouseMove", near)
            Assert.Equal(5.0, Member(Of Double)(host.Graph.MouseCrossHairs, "CoordinateX"))
            Assert.Equal(8.0, Member(Of Double)(host.Graph.MouseCrossHairs, "CoordinateY"))
            Assert.StartsWith("Snapped to (5, 8)", lbl.Text)
            ' Point 1 is the second data point, (5, 8), counting from 0.
            Assert.Contains("[Blue, Point 1]", lbl.Text)
            ' Beyond the tolerance nothing snaps.
            Mouse(host, "MouseMove", Pixel(host, 5, 5))
            Assert.False(lbl.Text.StartsWith("Snapped"), lbl.Text)

            ' Snapping to the line puts the crosshair on the function under the pointer's x.
            host.Graph.SnapType = cGraph.eSnapType.ToPlotFunctionLine
            host.Graph.SnapToFunctionLineDirection = cGraph.eSnapToFunctionLineDirection.Vertical
            Mouse(host, "MouseMove", Pixel(host, 2.5, 7))
            Dim x = Member(Of Double)(host.Graph.MouseCrossHairs, "CoordinateX")
            Assert.InRange(x, 2.4, 2.6)
            ' The line from (0, 0) to (5, 8) is y = 8x / 5, so at x = 2.5 the crosshair sits at y
            ' = 4 rather than at the pointer's 7; the values are compared to six decimal places.
            Assert.Equal(8 * x / 5, Member(Of Double)(host.Graph.MouseCrossHairs, "CoordinateY"), 6)
        End Using
    End Sub

    <Fact>
    Public Sub ZoomBoxZoomsAndADoubleClickClearsIt()
        Using host As New GraphHost()
            Dim status As New List(Of Boolean)
            host.Graph.ZoomEventsActive = True
            AddHandler host.Graph.PlotArea_ZoomStatusChanged, Sub(z) status.Add(z)
            ' A click without a drag is no zoom.
            Mouse(host, "MouseDown", Pixel(host, 4, 4), MouseButtons.Left)
            Mouse(host, "MouseUp", Pixel(host, 4, 4), MouseButtons.Left)
            ' A press and release at one point raises no zoom status change.
            Assert.Empty(status)

            Mouse(host, "MouseDown", Pixel(host, 6, 3), MouseButtons.Left)
            ' Dragged leftward and upward, and the zoom limits below still come out as 3 to 6 on
            ' both axes.
            Mouse(host, "MouseMove", Pixel(host, 3, 6), MouseButtons.Left)
            ' The dashed box is drawn while dragging.
            Dim front = CType(host.PicBox.Image, Bitmap)
            ' (4.5, 6) lies half way along the box's top edge, and a dark, non-transparent pixel
            ' near there shows the dashed line.
            Dim corner = Pixel(host, 4.5, 6)
            Assert.True(CountPixels(front, New Rectangle(corner.X - 3, corner.Y - 1, 6, 2), Function(c) c.A > 0 AndAlso c.R < 80 AndAlso c.G < 80 AndAlso c.B < 80) > 0)
            Mouse(host, "MouseUp", Pixel(host, 3, 6), MouseButtons.Left)
            ' The release after a real drag raises a single status change, to zoomed.
            Assert.Equal({True}, status)
            Assert.InRange(Member(Of Double)(host.Graph.XAxis, "ZoomMin"), 2.9, 3.1)
            Assert.InRange(Member(Of Double)(host.Graph.XAxis, "ZoomMax"), 5.9, 6.1)
            Assert.InRange(Member(Of Double)(host.Graph.YAxis, "ZoomMin"), 2.9, 3.1)
            host.Redraw()
            ' The drawn range may start up to 0.5 below 3 and end up to 0.5 above 6, which is
            ' looser than the zoom limits.
            Assert.InRange(host.Graph.SavedStartX, 2.5, 3.1)
            Assert.InRange(host.Graph.SavedEndX, 5.9, 6.5)

            Mouse(host, "MouseDoubleClick", Pixel(host, 4, 4), MouseButtons.Left)
            ' The double-click raises a second change, back to not zoomed.
            Assert.Equal({True, False}, status)
            ' A ZoomMax of 0 is what a cleared zoom leaves.
            Assert.Equal(0.0, Member(Of Double)(host.Graph.XAxis, "ZoomMax"))
            host.Redraw()
            ' The full view after clearing runs from 0 to 10.
            Assert.Equal(0.0, host.Graph.SavedStartX)
            Assert.Equal(10.0, host.Graph.SavedEndX)
        End Using
    End Sub

    <Fact>
    Public Sub WheelZoomsAboutThePointerPanMovesTheViewAndClearZoomRestoresIt()
        Using host As New GraphHost()
            ' One wheel notch forward narrows the view about the pointer, which keeps its value.
            Dim at = Pixel(host, 4, 4)
            ' One notch of the wheel is a delta of 120.
            Mouse(host, "MouseWheel", at, delta:=120)
            Dim xmin = Member(Of Double)(host.Graph.XAxis, "ZoomMin"), xmax = Member(Of Double)(host.Graph.XAxis, "ZoomMax")
            Assert.True(xmax - xmin < 10)
            ' In the full view of 0 to 10, x = 4 sits 0.4 of the way across, and the zoomed range
            ' must keep it there: for example, 1.6 to 7.6 gives (4 - 1.6) / 6 = 0.4.
            Assert.Equal((4 - xmin) / (xmax - xmin), 0.4, 2)
            host.Redraw()
            Assert.True(host.Graph.SavedEndX - host.Graph.SavedStartX < 10)

            ' Dragging with the middle button moves the view with the pointer.
            host.Graph.ClearZoom()
            host.Redraw()
            Mouse(host, "MouseDown", Pixel(host, 5, 5), MouseButtons.Middle)
            Mouse(host, "MouseMove", Pixel(host, 7, 4), MouseButtons.Middle)
            Mouse(host, "MouseUp", Pixel(host, 7, 4), MouseButtons.Middle)
            ' The pointer moved +2 in x and -1 in y, so the view shifts the other way: x from 0 to
            ' 10 becomes -2 to 8, and y's minimum rises by 1.
            Assert.InRange(Member(Of Double)(host.Graph.XAxis, "ZoomMin"), -2.1, -1.9)
            Assert.InRange(Member(Of Double)(host.Graph.XAxis, "ZoomMax"), 7.9, 8.1)
            Assert.InRange(Member(Of Double)(host.Graph.YAxis, "ZoomMin"), 0.9, 1.1)

            ' The menu's Reset Zoom and Pan goes back to the full view.
            Click(host, "m_MenuClearZoom")
            host.Redraw()
            Assert.Equal(0.0, host.Graph.SavedStartX)
            Assert.Equal(10.0, host.Graph.SavedEndX)
        End Using
    End Sub

    <Fact>
    Public Sub AnnotationAddedFromTheMenuEditedAndDeletedThroughItsDialog()
        Using host As New GraphHost()
            Click(host, "m_MenuAnnotate")
            ' Annotate adds one annotation, named Annotation0 as the first.
            Assert.Equal(1, host.Graph.Annotation.Count)
            Dim note = host.Graph.Annotation(0)
            Assert.Equal("Annotation0", note.Text)
            Dim box = Member(Of Rectangle)(note, "SavedTextRectangle")
            ' Dark pixels inside the text's saved rectangle show that the text was drawn.
            Assert.True(CountPixels(CType(host.Graph.GraphImage, Bitmap), box, Function(c) c.R < 100 AndAlso c.G < 100 AndAlso c.B < 100) > 0)

            ' A right click on its text opens its data dialog; the edit made there is kept on OK.
            Dim centre As New Point(box.X + box.Width \ 2, box.Y + box.Height \ 2)
            GraphHost.WhenShown(Of fGraphAnnotationData)(
                Sub(f)
                    Dim grid = DirectCast(f.Controls.Find("PropertyGrid1", True)(0), PropertyGrid)
                    PropGridUi.Commit(PropGridUi.Row(grid, "Text"), "Edited")
                    f.cmdApply_Click(Nothing, Nothing)
                End Sub)
            Mouse(host, "MouseMove", centre)
            Mouse(host, "MouseDown", centre, MouseButtons.Right)
            Assert.Equal("Edited", host.Graph.Annotation(0).Text)

            ' Its delete button takes it off the graph.
            box = Member(Of Rectangle)(host.Graph.Annotation(0), "SavedTextRectangle")
            centre = New Point(box.X + box.Width \ 2, box.Y + box.Height \ 2)
            GraphHost.WhenShown(Of fGraphAnnotationData)(Sub(f) f.cmdDelete_Click(Nothing, Nothing))
            Mouse(host, "MouseMove", centre)
            Mouse(host, "MouseDown", centre, MouseButtons.Right)
            ' Deleting marks the annotation as not alive, and it stays at index 0.
            Assert.False(host.Graph.Annotation(0).Alive)
            host.Redraw()
            ' Once the graph is redrawn, no dark pixels remain where the text was.
            Assert.Equal(0, CountPixels(CType(host.Graph.GraphImage, Bitmap), box, Function(c) c.R < 100 AndAlso c.G < 100 AndAlso c.B < 100))
        End Using
    End Sub

    <Fact>
    Public Sub GraphLinesAddedEditedAndDeletedThroughTheirDialog()
        Using host As New GraphHost()
            Using dialog As New fGraphLine(host.Graph.GraphLine)
                dialog.Show()
                Application.DoEvents()
                dialog.cmdAdd_Click(Nothing, Nothing)
                dialog.cmdAdd_Click(Nothing, Nothing)
                Assert.Equal(2, host.Graph.GraphLine.Count)
                ' The first line becomes a red horizontal line at y = 5 through the dialog's grid.
                dialog.DataGridView1.CurrentCell = dialog.DataGridView1.Item(0, 0)
                Application.DoEvents()
                PropGridUi.Commit(PropGridUi.Row(dialog.PropertyGrid1, "Line Location Type"), cGraph.eLineType.HorizontalAtY1Coord)
                PropGridUi.Commit(PropGridUi.Row(dialog.PropertyGrid1, "Y1"), 5.0)
                PropGridUi.Commit(PropGridUi.Row(dialog.PropertyGrid1, "Line Color"), Color.Red)
                ' The second is deleted.
                dialog.DataGridView1.CurrentCell = dialog.DataGridView1.Item(0, 1)
                ' Answers the delete confirmation with Yes, and Answered confirms that a message
                ' box was shown.
                Using answer As New MessageBoxAnswer("Yes")
                    dialog.cmdDelete_Click(Nothing, Nothing)
                    Assert.Equal("Yes", answer.Answered)
                End Using
                dialog.cmdOK_Click(Nothing, Nothing)
            End Using
            ' Deletion leaves one line alive, and the live one is found by its Alive flag.
            Assert.Equal(1, host.Graph.GraphLine.CountAlive)
            Dim line = host.Graph.GraphLine.Cast(Of cGraphLine).Single(Function(l) l.Alive)
            Assert.Equal(cGraph.eLineType.HorizontalAtY1Coord, line.LineType)
            Assert.Equal(5.0, line.Y1)
            host.Redraw()
            Dim image = CType(host.Graph.GraphImage, Bitmap)
            Dim p = Pixel(host, 2, 5)
            ' A width of 0 covers one column, rows p.Y - 1 to p.Y + 1, so red must lie on the line
            ' at y = 5 and none at y = 7.
            Assert.True(CountPixels(image, New Rectangle(p.X, p.Y - 1, 0, 2), AddressOf IsRed) > 0)
            p = Pixel(host, 2, 7)
            Assert.Equal(0, CountPixels(image, New Rectangle(p.X, p.Y - 1, 0, 2), AddressOf IsRed))
        End Using
    End Sub

    <Fact>
    Public Sub CaptureBitmapFromTheMenuSavesInTheFormatOfTheFileName()
        Using host As New GraphHost()
            Dim fileName = Path.Combine(Path.GetTempPath(), "GraphInteraction.png")
            ' Removed first so that a file from an earlier run cannot satisfy the Exists check.
            File.Delete(fileName)
            ' The save dialog (Mono's own file dialog form) gets the name typed and Save pressed.
            Dim timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick,
                Sub()
                    ' Mono shows the save dialog as a form of type DialogForm, and ticks that come
                    ' before it is visible return.
                    Dim f = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) o.Visible AndAlso o.GetType().Name = "DialogForm")
                    If f Is Nothing Then Return
                    timer.Stop()
                    ' The form's private owner field holds the FileDialog, whose private file name
                    ' box and Save button are reached through FileDialog's fields.
                    Dim dialog = f.GetType().GetField("owner", Flags).GetValue(f)
                    Assert.IsType(Of SaveFileDialog)(dialog)
                    CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(dialog), ComboBox).Text = fileName
                    CType(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(dialog), Button).PerformClick()
                End Sub
            timer.Start()
            Click(host, "m_MenuCaptureBitmap")
            timer.Dispose()
            Assert.True(File.Exists(fileName))
            Using saved As New Bitmap(fileName)
                ' The .png extension alone picks the PNG format.
                Assert.Equal(Imaging.ImageFormat.Png.Guid, saved.RawFormat.Guid)
                Assert.True(IsBlue(host.PixelAt(saved, 5, 5)))
            End Using
            File.Delete(fileName)
        End Using
    End Sub

    <Fact>
    Public Sub PrintGoesThroughThePreviewAndDrawsTheGraphOnThePage()
        Using host As New GraphHost()
            Dim shown As PrintPreviewDialog = Nothing
            GraphHost.WhenShown(Of PrintPreviewDialog)(
                Sub(f)
                    shown = f
                    ' Closing the preview lets the menu click return.
                    f.Close()
                End Sub)
            Click(host, "m_MenuPrint")
            Assert.NotNull(shown)
            ' The preview shows the graph's own print document.
            Assert.Same(Member(Of Printing.PrintDocument)(host.Graph, "m_PrintDocument"), shown.Document)

            ' A page printed from the document holds the graph, scaled into the margins.
            Using page As New Bitmap(850, 1100), g = Graphics.FromImage(page)
                g.Clear(Color.White)
                Dim margins As New Rectangle(100, 100, 650, 900)
                ' Margins 650 wide and 900 high start at (100, 100) on an 850 by 1100 page.
                Dim e As New Printing.PrintPageEventArgs(g, margins, New Rectangle(0, 0, 850, 1100), New Printing.PageSettings())
                Dim document = shown.Document
                ' Runs the document's protected OnPrintPage, which raises its PrintPage event as
                ' printing a page would.
                document.GetType().GetMethod("OnPrintPage", Flags).Invoke(document, {e})
                ' The frame keeps the picture box's 3:2 shape: 650 x 433 at the margins' top left.
                Assert.True(CountPixels(page, New Rectangle(100, 100, 650, 433), AddressOf IsBlue) > 200)
                ' Every blue pixel on the page lies within that frame, because the count over the
                ' whole page, 0 to 849 by 0 to 1099 inclusive, equals the frame's count.
                Assert.Equal(CountPixels(page, New Rectangle(0, 0, 849, 1099), AddressOf IsBlue), CountPixels(page, New Rectangle(100, 100, 650, 433), AddressOf IsBlue))
            End Using
        End Using
    End Sub
End Class
