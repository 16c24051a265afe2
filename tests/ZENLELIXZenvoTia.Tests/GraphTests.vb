Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

''' <summary>
''' A cGraph in a shown form, as a host form holds it: a 600 x 400 picture box; the application is
''' started as the example program starts it, and the graph belongs to its object model as in
''' fDisplayGraphBase.
''' </summary>
Friend Class GraphHost
    Implements IDisposable

    Public ReadOnly Form As New Form
    Public ReadOnly PicBox As New PictureBox
    Public ReadOnly Graph As cGraph

    ''' <summary>One blue function y = x over 0..10 (or the given arrays), legend on.</summary>
    Public Sub New(Optional x() As Double = Nothing, Optional y() As Double = Nothing)
        ' The client area and the picture box are both 600 x 400, so the picture box fills the
        ' form and matches the 600 x 400 bitmap that the save test passes to DrawToUserGraphics
        ' with origin (0, 0).
        Form.ClientSize = New Size(600, 400)
        PicBox.Size = New Size(600, 400)
        PicBox.BackColor = Color.White
        Form.Controls.Add(PicBox)
        ' The form is shown before the graph is built and drawn, because the hide test shows that
        ' changes are not painted into the picture box while the form is hidden.
        Form.Show()
        ' Both assignments are part of the single-line If, so the defaults replace x and y
        ' together: two points, (0, 0) and (10, 10), which give the line y = x.
        If x Is Nothing Then x = {0.0, 10.0} : y = {0.0, 10.0}
        ' The object model is shared application state. The first host to run sets it up, and
        ' every later host, in any test, reuses it for as long as ObjectModel stays set.
        If xApplication.ObjectModel Is Nothing Then
            xApplication.InitializeApplication()
            xApplication.ProgramControl = New cProgramControl
            xApplication.ProgramControl.SetNewObjectModel()
        End If
        Graph = New cGraph(Form, PicBox, "", True, "Title", "X", "Y")
        Graph.Container = xApplication.ObjectModel
        Dim n As Integer
        ' AddPlotFunction hands back the new function's index through n, which then selects it in
        ' PlotFunction(n). On a fresh graph this is the first function, and the tests read it as
        ' PlotFunction(0).
        Graph.AddPlotFunction(n)
        With Graph.PlotFunction(n)
            .SetPoints(x, y)
            .LegendText = "Blue"
            .LineColor = Color.Blue
            ' A width of 3 pixels keeps the point under (5, 5) on the line even after PixelAt
            ' rounds the mapped position to whole pixels.
            .LineWidth = 3
        End With
        ' Drawing once here means GraphImage and the saved plot and legend rectangles are ready
        ' when a test first reads them.
        Redraw()
    End Sub

    Public Sub Redraw()
        Graph.DrawNow(True, True)
        ' DoEvents runs the pending window messages, including paints, so the picture box is up to
        ' date before any assertion.
        Application.DoEvents()
    End Sub

    ''' <summary>Pixel of the graph's picture at the graph coordinates (x, y).</summary>
    Public Function PixelAt(image As Bitmap, x As Double, y As Double) As Color
        Dim px, py As Double
        ' The mapping returns its pixel position through px and py and reports success as its
        ' result. CInt rounds to the nearest integer, so the sampled pixel can be one off the
        ' exact point.
        Assert.True(Graph.SetMousePixelsFromCoordinates(x, y, px, py))
        Return image.GetPixel(CInt(px), CInt(py))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Form.Dispose()
    End Sub

    ''' <summary>Runs action on the first open form of type T once it is shown (for modal dialogs).</summary>
    Public Shared Sub WhenShown(Of T As Form)(action As Action(Of T))
        ' Polling is used because a modal dialog blocks the caller until it closes. The Windows
        ' Forms timer ticks on the UI thread inside the dialog's own message loop, so the action
        ' can still reach the dialog.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                   ' A form of type T that exists but is not yet visible is
                                   ' skipped, so the action waits until the form is on screen.
                                   If f Is Nothing OrElse Not f.Visible Then Return
                                   ' The timer is stopped and disposed before the action runs, so
                                   ' a slow action, or one that closes the dialog, cannot be run a
                                   ' second time by a later tick.
                                   timer.Stop()
                                   timer.Dispose()
                                   action(f)
                               End Sub
        timer.Start()
    End Sub
End Class

Public Class GraphTests

    Private Shared Function IsBlue(c As Color) As Boolean
        ' Thresholds are used instead of equality with Color.Blue, so blended edge pixels that are
        ' still mostly blue count. White (255, 255, 255) fails on both R and G.
        Return c.B > 200 AndAlso c.R < 80 AndAlso c.G < 80
    End Function

    <Fact>
    Public Sub PlotFunctionFromArraysIsDrawnOnItsAxesWithTitleAndLegend()
        Using host As New GraphHost()
            ' The cast assumes GraphImage is a Bitmap, since GetPixel is only on Bitmap.
            Dim image = CType(host.Graph.GraphImage, Bitmap)
            ' The line y = x passes through (5, 5) and not through (5, 9).
            Assert.True(IsBlue(host.PixelAt(image, 5, 5)))
            ' The point (5, 9) lies 4 units above the line, which is far more than the 3-pixel
            ' line width at this scale.
            Assert.False(IsBlue(host.PixelAt(image, 5, 9)))
            ' The legend (on the right) and the title (above) take room from the plot area.
            Assert.True(host.Graph.SavedLegendRectangle.Width > 0)
            Assert.True(host.Graph.SavedLegendRectangle.Left >= host.Graph.SavedPlotRectangle.Right)
            Assert.True(host.Graph.SavedPlotRectangle.Top > 0)
        End Using
    End Sub

    <Fact>
    Public Sub LogAxisPlacesEachDecadeAtEqualSpacing()
        Using host As New GraphHost({1.0, 10.0, 100.0, 1000.0}, {1.0, 2.0, 3.0, 4.0})
            ' Changing the axis type after the constructor's draw is followed by Redraw, so that
            ' the coordinate-to-pixel mapping below uses the log axis.
            host.Graph.XAxis.AxisType = cGraphAxis.eAxisType.Log
            host.Redraw()
            Dim p1, p10, p100, py As Double
            ' Only the x pixel is compared. The y value of 2 is arbitrary, and py is overwritten
            ' and ignored.
            host.Graph.SetMousePixelsFromCoordinates(1, 2, p1, py)
            host.Graph.SetMousePixelsFromCoordinates(10, 2, p10, py)
            host.Graph.SetMousePixelsFromCoordinates(100, 2, p100, py)
            Assert.True(p10 > p1)
            ' From 1 to 10 and from 10 to 100 is one decade each, so the two pixel gaps must match
            ' within 1.5 pixels. For example, with p1 = 100 and p10 = 250, p100 must lie between
            ' 398.5 and 401.5.
            Assert.InRange(p100 - p10, (p10 - p1) - 1.5, (p10 - p1) + 1.5)
        End Using
    End Sub

    <Fact>
    Public Sub WriteSelfAndReadSelfThroughTheXmlStreamGiveBackTheSettings()
        ' The settings are read into a second graph that already has its own function over 0..1.
        ' The one-function count and the Y value of 10 at point 1 therefore show that Read
        ' replaced that graph's state rather than adding to it.
        Using host As New GraphHost(), other As New GraphHost({0.0, 1.0}, {0.0, 1.0})
            Dim g = host.Graph
            g.Title.Text = "Saved title"
            g.XAxis.AxisType = cGraphAxis.eAxisType.Log
            g.YAxis.Max = 42
            g.Legend.Visible = False
            g.BackColor = Color.Beige
            g.SnapType = cGraph.eSnapType.ToPoints
            Dim line As New cGraphLine
            line.LineType = cGraph.eLineType.HorizontalAtY1Coord
            line.Y1 = 7
            g.GraphLine.Add(line)

            Dim writer As New cXMLStream.cWriter()
            g.Write(writer)
            writer.Close()
            Dim reader As New cXMLStream.cReader(writer.Data)
            other.Graph.Read(reader)
            reader.Close()

            Dim r = other.Graph
            Assert.Equal("Saved title", r.Title.Text)
            Assert.Equal(cGraphAxis.eAxisType.Log, r.XAxis.AxisType)
            Assert.Equal(42.0, r.YAxis.Max)
            Assert.False(r.Legend.Visible)
            ' Colours are compared by ToArgb because Color equality also compares the named-colour
            ' state. A colour rebuilt from ARGB values would not equal Color.Beige.
            Assert.Equal(Color.Beige.ToArgb(), r.BackColor.ToArgb())
            Assert.Equal(cGraph.eSnapType.ToPoints, r.SnapType)
            Assert.Equal(1, r.PlotFunction.Count)
            Assert.Equal("Blue", r.PlotFunction(0).LegendText)
            Assert.Equal(Color.Blue.ToArgb(), r.PlotFunction(0).LineColor.ToArgb())
            ' Point 1 of the default line is (10, 10), whereas the other host's own second point
            ' was (1, 1).
            Assert.Equal(10.0, r.PlotFunction(0).PlotPoints(1).Y)
            Assert.Equal(1, r.GraphLine.Count)
            Assert.Equal(cGraph.eLineType.HorizontalAtY1Coord, r.GraphLine(0).LineType)
            Assert.Equal(7.0, r.GraphLine(0).Y1)
            ' The graph read back still draws in its own picture box.
            other.Redraw()
            Assert.NotNull(other.Graph.GraphImage)
        End Using
    End Sub

    <Fact>
    Public Sub GraphSavedToBitmapAndDrawnToUserGraphicsHoldsTheLine()
        Using host As New GraphHost()
            Dim fileName = Path.Combine(Path.GetTempPath(), "GraphTests.png")
            host.Graph.GraphImage.Save(fileName, Imaging.ImageFormat.Png)
            ' A Bitmap opened from a file keeps that file locked until it is disposed, which is
            ' why File.Delete comes after this Using block.
            Using saved As New Bitmap(fileName)
                Assert.True(IsBlue(host.PixelAt(saved, 5, 5)))
            End Using
            File.Delete(fileName)

            Using bmp As New Bitmap(600, 400)
                Dim g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                host.Graph.DrawToUserGraphics(g, 0, 0, 600, 400)
                ' The caller's Graphics is still usable after the graph has drawn on it.
                g.FillRectangle(Brushes.White, 0, 0, 1, 1)
                g.Dispose()
                ' PixelAt maps through the graph's own picture geometry. That mapping is valid for
                ' bmp only because DrawToUserGraphics was given the same 600 x 400 size at origin
                ' (0, 0).
                Assert.True(IsBlue(host.PixelAt(bmp, 5, 5)))
            End Using
        End Using
    End Sub

    ''' <summary>First row of the legend holding a pixel of the given colour.</summary>
    Private Shared Function LegendRow(host As GraphHost, isColor As Func(Of Color, Boolean)) As Integer
        ' The legend rectangle is scanned row by row from the top, and left to right within each
        ' row. The loops stop one short of Bottom and Right because a Rectangle's Bottom and Right
        ' edges are exclusive.
        Dim image = CType(host.Graph.GraphImage, Bitmap)
        Dim r = host.Graph.SavedLegendRectangle
        For y = r.Top To r.Bottom - 1
            For x = r.Left To r.Right - 1
                If isColor(image.GetPixel(x, y)) Then Return y
            Next
        Next
        Return -1
    End Function

    <Fact>
    Public Sub LegendStartsWithTheFirstFunctionItShows()
        Using host As New GraphHost()
            ' The blue row is measured while blue is the only legend entry, giving the position of
            ' the legend's first row.
            Dim blueRow = LegendRow(host, AddressOf IsBlue)
            Dim n As Integer
            host.Graph.AddPlotFunction(n)
            With host.Graph.PlotFunction(n)
                .SetPoints({0.0, 10.0}, {10.0, 0.0})
                .LegendText = "Green"
                .LineColor = Color.Green
                .LineWidth = 3
            End With
            ' The first function is left out of the legend, so the second takes the first row.
            host.Graph.PlotFunction(0).ExcludeFromLegend = True
            host.Redraw()
            ' Green is matched by G > 100 rather than a high threshold because Color.Green is (0,
            ' 128, 0).
            Assert.Equal(blueRow, LegendRow(host, Function(c) c.G > 100 AndAlso c.R < 80 AndAlso c.B < 80))
        End Using
    End Sub

    <Fact>
    Public Sub GraphImageReadBeforeARepaintLeavesThePictureBoxUpToDate()
        Using host As New GraphHost()
            ' While the form is hidden the change is not painted, and GraphImage draws it first.
            host.Form.Hide()
            host.Graph.PlotFunction(0).LineColor = Color.Red
            host.Redraw()
            ' Reading GraphImage is the step under test. Its value is not used, only its effect on
            ' the picture box.
            Dim image = host.Graph.GraphImage
            host.Form.Show()
            ' Refresh repaints synchronously, so the background image is read after the form is
            ' visible again.
            host.PicBox.Refresh()
            Dim c = host.PixelAt(CType(host.PicBox.BackgroundImage, Bitmap), 5, 5)
            Assert.True(c.R > 200 AndAlso c.G < 80 AndAlso c.B < 80, c.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub SnapFunctionListNamesABlankLegendByItsIndexSoItReadsBack()
        Using host As New GraphHost()
            Dim dead, blank As Integer
            host.Graph.AddPlotFunction(dead)
            host.Graph.PlotFunction(dead).Alive = False
            host.Graph.AddPlotFunction(blank)
            host.Graph.PlotFunction(blank).LegendText = ""
            Dim list() As String = Nothing
            host.Graph.GetDescriptionList("SnapFunction", list)
            ' The dead function at index 1 is left out of the list. The blank legend at index 2 is
            ' named from that index, giving "Plot Function 2".
            Assert.Equal({"Blue", "Plot Function 2"}, list)
            ' ConvertFrom maps the generated name back to the blank function's index, 2.
            Assert.Equal(blank, CInt(host.Graph.ConvertFrom("SnapFunction", list(1), False)))
        End Using
    End Sub

    <Fact>
    Public Sub LegendHeaderVisibilityIsSavedAndAVersion1LegendStillLoads()
        Using host As New GraphHost()
            host.Graph.Legend.HeaderVisible = False
            Dim writer As New cXMLStream.cWriter()
            host.Graph.Legend.Write(writer)
            writer.Close()
            ' The XML is read as text so the test can edit it into an older form before reading it
            ' back.
            Dim xml = New StreamReader(writer.Data).ReadToEnd()
            Dim loaded As New cGraphLegend
            loaded.Read(New cXMLStream.cReader(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(xml))))
            Assert.False(loaded.HeaderVisible)

            ' A legend saved before header visibility was stored: version 1, no such element.
            Dim v1 = New System.Text.RegularExpressions.Regex("<s_ClassVersion>2<").Replace(xml, "<s_ClassVersion>1<", 1)
            v1 = v1.Replace("<m_HeaderVisible>false</m_HeaderVisible>", "")
            Dim old As New cGraphLegend
            old.Read(New cXMLStream.cReader(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(v1))))
            ' When the element is missing, HeaderVisible comes back True, and the remaining
            ' settings such as TextColor still load.
            Assert.True(old.HeaderVisible)
            Assert.Equal(host.Graph.Legend.TextColor.ToArgb(), old.TextColor.ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub SetPointsSizesThePointListByTheNumberOfPoints()
        Using host As New GraphHost()
            With host.Graph.PlotFunction(0)
                Assert.True(.SetPoints(New Double() {}, New Double() {}))
                Assert.Equal(0, .PlotPoints.Count)
                ' With 3 x values and 4 y values the list gets 3 points. A Capacity of 3 shows the
                ' list was sized exactly rather than grown.
                Assert.True(.SetPoints({0.0, 1.0, 2.0}, {0.0, 1.0, 2.0, 3.0}))
                Assert.Equal(3, .PlotPoints.Count)
                Assert.Equal(3, .PlotPoints.Capacity)
            End With
        End Using
    End Sub
End Class
