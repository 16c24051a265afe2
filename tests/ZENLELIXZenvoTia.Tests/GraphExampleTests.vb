Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

''' <summary>The graph examples, opened from StartForm's buttons as the example program opens them.</summary>
Public Class GraphExampleTests

    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        ' Searches all nested controls and needs exactly one match, because Single throws on none
        ' or on several.
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>Clicks StartForm's button n and runs check on the example form it shows, then closes it.</summary>
    Private Shared Sub OpenExample(n As Integer, check As Action(Of Form))
        ' The object model is set up once per test process, and later calls find it in place and
        ' skip this.
        If xApplication.ObjectModel Is Nothing Then
            xApplication.InitializeApplication()
            xApplication.ProgramControl = New cProgramControl
            xApplication.ProgramControl.SetNewObjectModel()
        End If
        Using start As New StartForm()
            start.Show()
            Dim failure As Exception = Nothing
            Dim seen As Boolean = False
            ' The check runs from a timer tick, which can only fire in a message loop pumped while
            ' PerformClick is still running; seen is asserted afterwards, so the test fails if no
            ' form appeared in that time.
            Dim timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub()
                                       ' The last open form that is not StartForm is taken as the
                                       ' example's window, and ticks that come before it is
                                       ' visible return and wait for the next one.
                                       Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(o) o IsNot start)
                                       If f Is Nothing OrElse Not f.Visible Then Return
                                       ' Stopped first so that a later tick cannot run check a
                                       ' second time while this tick is still pumping messages.
                                       timer.Stop()
                                       seen = True
                                       Try
                                           f.Refresh()
                                           ' The refresh followed by DoEvents lets the form paint
                                           ' its graphs before their pixels are read.
                                           Application.DoEvents()
                                           check(f)
                                       Catch ex As Exception
                                           failure = ex
                                       End Try
                                       ' Closed whether or not check failed, which lets the click
                                       ' return instead of leaving the test waiting on an open
                                       ' form.
                                       f.Close()
                                   End Sub
            timer.Start()
            Find(Of Button)(start, "cmdExample" & n).PerformClick()
            timer.Dispose()
            Assert.True(seen)
            ' A failure caught inside the tick is rethrown here, wrapped with the example number
            ' so the failing theory row can be told apart.
            If failure IsNot Nothing Then Throw New Exception("Example " & n, failure)
        End Using
    End Sub

    Private Shared Function Field(Of T)(obj As Object, name As String) As T
        ' Only non-public instance fields are searched, so each graph name must match a field on
        ' the form's own type.
        Return CType(obj.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(obj), T)
    End Function

    ''' <summary>
    ''' Each example draws a point of its own data, (x, y) of a plot function in the named graph, in
    ''' that function's line colour.
    ''' </summary>
    <Theory>
    <InlineData(1, "Graph", 0.01, 900.0, "Blue")>
    <InlineData(2, "Graph4", 100.0, 300.0, "Green")>
    <InlineData(3, "Graph", 2.3, -0.55915, "Blue")>
    <InlineData(4, "Graph1", 0.25, 1.0, "Blue")>
    <InlineData(5, "_Graph1", 90.0, 100.0, "Blue")>
    <InlineData(6, "Graph", 4.0, 3.0, "Blue")>
    Public Sub EachStartFormExampleOpensAndDrawsItsGraphs(n As Integer, graphName As String, x As Double, y As Double, lineColor As String)
        OpenExample(n, Sub(f)
                           Dim graph = Field(Of cGraph)(f, graphName)
                           Dim px, py As Double
                           ' Turns the data point into picture-box pixels, and the pixel there in
                           ' the background image must be exactly the function's line colour.
                           graph.SetMousePixelsFromCoordinates(x, y, px, py)
                           Dim image = CType(graph.PicBox.BackgroundImage, Bitmap)
                           Assert.Equal(Color.FromName(lineColor).ToArgb(), image.GetPixel(CInt(px), CInt(py)).ToArgb())
                       End Sub)
    End Sub

    <Fact>
    Public Sub SaveAndRetrieveExampleReadsTheSavedSettingsBack()
        OpenExample(3, Sub(f)
                           Dim graph = Field(Of cGraph)(f, "Graph")
                           Find(Of Button)(f, "cmdSave").PerformClick()
                           graph.Title.Text = "Changed"
                           graph.PlotFunction(0).LineColor = Color.Green
                           graph.XAxis.AxisType = cGraphAxis.eAxisType.Log
                           Find(Of Button)(f, "cmdRetrieve").PerformClick()
                           Assert.Equal("Saved Graph", graph.Title.Text)
                           Assert.Equal(Color.Blue.ToArgb(), graph.PlotFunction(0).LineColor.ToArgb())
                           Assert.Equal(cGraphAxis.eAxisType.Linear, graph.XAxis.AxisType)
                       End Sub)
    End Sub

    <Fact>
    Public Sub ConnectedGraphsShowTheCrosshairOfTheGraphUnderTheMouse()
        OpenExample(4, Sub(f)
                           Dim graph1 = Field(Of cGraph)(f, "Graph1")
                           Dim graph3 = Field(Of cGraph)(f, "Graph3")
                           Dim r1 = graph1.SavedPlotRectangle
                           ' A third of the way across and half way down the first graph's plot
                           ' area, which is a point inside it.
                           Dim mx = r1.Left + r1.Width \ 3, my = r1.Top + r1.Height \ 2
                           ' The mouse moves in the first graph's picture box.
                           Dim onMouseMove = GetType(Control).GetMethod("OnMouseMove", BindingFlags.NonPublic Or BindingFlags.Instance)
                           onMouseMove.Invoke(graph1.PicBox, {New MouseEventArgs(MouseButtons.None, 0, mx, my, 0)})
                           Application.DoEvents()
                           Dim x, y As Double, sx As String = "", sy As String = ""
                           ' Gives the data coordinates of that pixel in the first graph, and its
                           ' x is the value looked for in the third graph.
                           graph1.GetMouseCoordinates(mx, my, x, y, sx, sy)
                           ' The third graph draws a black vertical line at the same time value.
                           Dim px, py As Double
                           graph3.SetMousePixelsFromCoordinates(x, 0, px, py)
                           Dim r3 = graph3.SavedPlotRectangle
                           Dim image = CType(graph3.PicBox.Image, Bitmap)
                           ' Counts black pixels down the column at that x, leaving out the plot
                           ' rectangle's top and bottom rows; more than 80% of the height must be
                           ' black, so a line crossing the plot passes and scattered black pixels
                           ' do not.
                           Dim black = Enumerable.Range(r3.Top + 1, r3.Height - 2).Count(Function(row) image.GetPixel(CInt(px), row).ToArgb() = Color.Black.ToArgb())
                           Assert.True(black > r3.Height * 0.8, black & " of " & r3.Height)
                       End Sub)
    End Sub

    <Fact>
    Public Sub CursorLineExampleShowsTheCoordinateUnderTheMouse()
        OpenExample(5, Sub(f)
                           Dim pic = Find(Of PictureBox)(f, "picBox1")
                           Dim label = Find(Of Label)(f, "lblCoordinates1")
                           Dim onMouseMove = GetType(Control).GetMethod("OnMouseMove", BindingFlags.NonPublic Or BindingFlags.Instance)
                           Dim seen As New List(Of Integer), home = Cursor.Position
                           For Each px In {pic.Width \ 4, pic.Width \ 2}
                               ' The example reads the screen cursor, so the mouse is put there before it moves.
                               Cursor.Position = pic.PointToScreen(New Point(px, 5))
                               ' The offset is read back from the real cursor, which may not land
                               ' exactly where it was put, so the expected text uses where it
                               ' actually is.
                               Dim x = Cursor.Position.X - pic.PointToScreen(Point.Empty).X
                               seen.Add(x)
                               onMouseMove.Invoke(pic, {New MouseEventArgs(MouseButtons.None, 0, x, 5, 0)})
                               ' The label maps the picture box's width onto -20 to 380: with a
                               ' width of 400 and x of 100, 400 * 100 / 400 - 20 gives 80,
                               ' formatted with up to six decimals.
                               Assert.Equal(Format(400.0 * x / pic.Width - 20, "0.######"), label.Text)
                           Next
                           ' The pointer goes back, so it moves over no later test's window.
                           Cursor.Position = home
                           ' The two positions must differ, so that the two moves test distinct
                           ' read-outs.
                           Assert.NotEqual(seen(0), seen(1))
                       End Sub)
    End Sub
End Class
