Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

' The start chain, the main window and its dialogs. Windows run in the test's own message loop;
' every modal form is driven and closed from Application.Idle, so no test waits for a user.
Public Class MainWindowTests

    ''' <summary>
    ''' Takes the first ListBox among the window's controls and returns its items as text, in list
    ''' order; other tests compare this against the drawing captions in cAppDet.Drawings, and
    ''' First() throws if the form has no list box at all.
    ''' </summary>
    Private Shared Function ListItems(ByVal inForm As fDetMain) As List(Of String)
        Dim l As ListBox = GetControls(inForm).OfType(Of ListBox)().First()
        Return l.Items.Cast(Of Object).Select(Function(o) o.ToString).ToList()
    End Function

    <Fact>
    Public Sub StandAloneSessionOpensTheMainWindowOnSheet1()
        ' The copy of the stand-alone sample is activated first, so that InitializeDetailer has a
        ' model to start on when it runs inside WhenOpen.
        Activate(SampleCopy("StandAlone.csx"))
        Dim cap As String = Nothing, items As List(Of String) = Nothing, model As cGraphicModel = Nothing
        ' The caption, list and current drawing are copied into locals inside the handler while
        ' the main window is open, and they are asserted only after WhenOpen returns.
        WhenOpen(Of fDetMain)(Sub(f)
                                  cap = f.Text
                                  items = ListItems(f)
                                  model = f.CurrentDrawing
                              End Sub, Sub() Assert.Equal(FunctionResponse.OK, mDetailing.InitializeDetailer()))
        Assert.IsType(GetType(cDetailerStandAlone), cAppDet.Detailer)
        Assert.Equal(" ZENLELIXDetailer", cap)
        Assert.Equal({"Sheet1"}, items)
        ' Assert.Same requires the window's current drawing to be the very object at index 0 of
        ' cAppDet.Drawings, not just an equal copy.
        Assert.Same(cAppDet.Drawings(0), model)
        ' The view options' layer list holds the layers their items draw on (Text among them), the
        ' standard ones with their colours (Tendons 11).
        With cApp.ViewOptions
            Assert.Contains(.Layers.Items, Function(l) l.Value = "Text")
            ' LayerColors runs in parallel with Layers.Items, so a layer's colour sits at the same
            ' index as its name. If Tendons is missing, FindIndex gives -1 and the lookup fails
            ' before the compare.
            Assert.Equal("11", .LayerColors(Array.FindIndex(.Layers.Items, Function(l) l.Value = "Tendons")))
        End With
    End Sub

    ''' <summary>
    ''' Reads a private instance field by name through reflection; a wrong name makes GetField
    ''' return Nothing, and GetValue then throws.
    ''' </summary>
    Private Shared Function Field(ByVal inObj As Object, ByVal inName As String) As Object
        Return inObj.GetType.GetField(inName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(inObj)
    End Function

    <Fact>
    Public Sub ViewTextAndAlignedDimensionLineAddedInTheEditorAreWrittenBackOnOK()
        SafeSession()
        Using w As New fDetMain
            Dim v As cGrView2D = w.CurrentView
            Dim n0 As Integer = v.DrawnEntities.Count
            Dim x0 As Double = v.Outline.X1
            WhenOpen(Of fCDEditorText)(Sub(ed)
                                           ' The clicks are placed relative to the middle of the
                                           ' picture box, using integer half sizes, so they land
                                           ' on the drawing whatever size the editor opens at.
                                           Dim W2 As Integer = ed.picMain.Width \ 2, H2 As Integer = ed.picMain.Height \ 2
                                           ed.miAddText.PerformClick()
                                           Click(ed.picMain, W2, H2)
                                           ' The first dimension line is level: (W2-100, H2+60) to
                                           ' (W2+100, H2+60), then a third click at H2+90.
                                           ed.miAddDim3Pt.PerformClick()
                                           Click(ed.picMain, W2 - 100, H2 + 60)
                                           Click(ed.picMain, W2 + 100, H2 + 60)
                                           Click(ed.picMain, W2, H2 + 90)
                                           ' Undo takes the dimension line back; a second one stays.
                                           ed.miUndo.PerformClick()
                                           ed.miAddDim3Pt.PerformClick()
                                           Click(ed.picMain, W2 - 50, H2 - 60)
                                           ' These ends differ by 100 pixels across and 40 down,
                                           ' so this dimension line is slanted before alignment.
                                           Click(ed.picMain, W2 + 50, H2 - 20)
                                           Click(ed.picMain, W2, H2 - 100)
                                           ' The slanted one, picked with the pointer, is aligned along X.
                                           ed.miSelectByPointer.PerformClick()
                                           Dim gm As cGraphicModel = Field(ed, "myGRModel"), vw As cGraphicViewerGDI = Field(ed, "_myViewer")
                                           ' The undone line is gone, so the last dimension line
                                           ' in the editor's model is the slanted one.
                                           Dim dl As sLine2D = gm.GrObjects.Cast(Of Object).OfType(Of cGrEntDimLine).Last().Line
                                           ' The line's midpoint is turned from projected
                                           ' coordinates into device pixels, so the pointer click
                                           ' falls on the line and selects it.
                                           Dim P As PointF = vw.ProjectedToDevice(New sPoint2D((dl.Pt1.X + dl.Pt2.X) / 2, (dl.Pt1.Y + dl.Pt2.Y) / 2))
                                           Click(ed.picMain, P.X, P.Y)
                                           ed.miAlignAlongX.PerformClick()
                                           ' Pressing OK makes EditViewText return OK; everything
                                           ' asserted afterwards is read straight from the view.
                                           ed.miOK.PerformClick()
                                       End Sub, Sub() Assert.Equal(UserResponseTypes.OK, w.EditViewText()))
            ' The same view object is still current and its outline's X1 has not moved, so the
            ' edits went into the existing view and did not shift it.
            Assert.Same(v, w.CurrentView)
            Assert.Equal(x0, v.Outline.X1, 6)
            ' Entities past the starting count n0 are taken as the ones the editor added.
            Dim added = v.DrawnEntities.Cast(Of Object).Skip(n0).ToList()
            Assert.Equal(2, added.Count)
            Assert.Single(added.OfType(Of cGrEntTextInRect))
            Dim d As sLine2D = added.OfType(Of cGrEntDimLine).Single().Line
            ' Once aligned along X, both ends share one Y, while the X ends still differ.
            Assert.Equal(d.Pt1.Y, d.Pt2.Y, 6)
            Assert.True(Math.Abs(d.Pt2.X - d.Pt1.X) > 0)
        End Using
    End Sub

    ' Needs a printer (the paper sizes come from it); a CUPS-PDF file printer serves.
    <Fact>
    Public Sub ViewIsPreviewedOnAPageThroughThePrintDialog()
        SafeSession()
        Using w As New fDetMain
            Dim dark As Integer = 0
            WhenOpen(Of fCDFilePrintView)(Sub(d)
                                              ' The preview image is cleared first, so any bitmap
                                              ' read after PrintView(True) can only be the one
                                              ' that call produced.
                                              d.picPreview.Image = Nothing
                                              d.PrintView(True)
                                              Dim b As Bitmap = d.picPreview.Image
                                              For x As Integer = 0 To b.Width - 1
                                                  For y As Integer = 0 To b.Height - 1
                                                      ' Pixels with brightness under 0.4 count as ink;
                                                      ' more than 20 of them means something was drawn on
                                                      ' the page.
                                                      If b.GetPixel(x, y).GetBrightness < 0.4 Then dark += 1
                                                  Next
                                              Next
                                          End Sub, Sub() w.PrintView())
            Assert.True(dark > 20)
        End Using
    End Sub

    <Fact>
    Public Sub SavedDetailingProjectOpensToTheSameDrawings()
        SafeSession()
        ' The captions and the total view count taken before saving are the reference for the
        ' reopened project.
        Dim caps As List(Of String) = Enumerable.Range(0, cAppDet.Drawings.Count).Select(Function(i) cAppDet.Drawings(i).Caption).ToList()
        Dim views As Integer = Enumerable.Range(0, cAppDet.Drawings.Count).Sum(Function(i) cAppDet.Drawings(i).GrViews.Count)
        Dim f As String = Path.Combine(Path.GetTempPath(), "sv_proj_" & Guid.NewGuid().ToString("N") & ".xml")
        ' A project saved into a folder that does not exist says it was not written.
        Assert.Equal(FunctionResponse.NotOK, New cDetailedProject().SaveToXML(Path.Combine(f, "p.xml"), ""))
        Using w As New fDetMain
            Assert.Equal(FunctionResponse.OK, w.SaveDetailing(f))
            ' Drawings, model and error log are all cleared before opening, so everything compared
            ' afterwards comes from the file, and an empty log shows the read reported nothing.
            cAppDet.Drawings.Clear()
            cAppDet.DetModel = Nothing
            cApp.ErrorLog.Clear()
            Assert.Equal(FunctionResponse.OK, w.OpenDetailing(f))
            Assert.Empty(cApp.ErrorLog)
            Assert.Equal(caps, ListItems(w))
        End Using
        Assert.Equal(caps, Enumerable.Range(0, cAppDet.Drawings.Count).Select(Function(i) cAppDet.Drawings(i).Caption).ToList())
        Assert.Equal(views, Enumerable.Range(0, cAppDet.Drawings.Count).Sum(Function(i) cAppDet.Drawings(i).GrViews.Count))
        Assert.IsType(GetType(cDetModelSAFE), cAppDet.DetModel)
        ' The strips' segments keep their host IDs and stations through the project file.
        With CType(cAppDet.DetModel(DetModelTypes.Slabs).DetObjects.Item(0), cDetObjSlabRC).SDSlabObject.RebarStrips(1).Segments(1)
            ' These collections are indexed from 1 here, so RebarPoints.Items(Count) is the last
            ' point. With the segment ending at station 480, that last point is at 480 too.
            Assert.Equal({"1", "480", "480"}, {.ModelID, .Pt2.Dist.ToString, .RebarPoints.Items(.RebarPoints.Count).Dist.ToString})
        End With
    End Sub

    <Theory>
    <InlineData("SAFE.csx", " ZENLELIXDetailer - SAFE", "Slab Framing Plan", "Slabs Views", ".csdb", ".csbk", ".csdo")>
    <InlineData("ETABS.csx", " ZENLELIXDetailer - ETABS", "Column Layout Plans", "RCColumns Views", ".cedb", ".cebk", ".cedo")>
    Public Sub HostSessionOpensItsDrawingSetAndClosingHandsTheFilesBack(ByVal inSample As String, ByVal inCaption As String, ByVal inSheet As String,
                                                                        ByVal inNode As String, ByVal inDrg As String, ByVal inBak As String, ByVal inMsg As String)
        Dim f As String = SampleCopy(inSample)
        Activate(f)
        Dim cap As String = Nothing, items As List(Of String) = Nothing, nodes As List(Of String) = Nothing
        WhenOpen(Of fDetMain)(Sub(w)
                                  cap = w.Text
                                  items = ListItems(w)
                                  nodes = GetControls(w).OfType(Of TreeView)().First().Nodes.Cast(Of TreeNode).Select(Function(t) t.Text).ToList()
                              End Sub, Sub() Assert.Equal(FunctionResponse.OK, mDetailing.InitializeDetailer()))
        Assert.Equal(inCaption, cap)
        ' The list box mirrors cAppDet.Drawings in the same order, and the cover sheet comes
        ' first.
        Assert.Equal(Enumerable.Range(0, cAppDet.Drawings.Count).Select(Function(i) cAppDet.Drawings(i).Caption).ToList(), items)
        Assert.StartsWith("Cover Sheet", items(0))
        Assert.Contains(inSheet, items)
        Assert.Contains(inNode, nodes)
        ' ChangeExtension with Nothing strips ".csx", so each expected file is the model's base
        ' name plus its extension, e.g. base & ".csdb".
        Dim n As String = Path.ChangeExtension(f, Nothing)
        Assert.True(File.Exists(n & inDrg))
        ' The backup is the model file's text, unchanged.
        Assert.Equal(File.ReadAllText(f), File.ReadAllText(n & inBak))
        Dim msg As String = File.ReadAllText(n & inMsg)
        Assert.Contains("<ReturnMessage>OK</ReturnMessage>", msg)
        Assert.Contains("<DetAvailable>True</DetAvailable>", msg)
    End Sub

    ' A later session whose model matches the backup is offered the previous detailing; Yes opens
    ' the drawings the host got back at the last close.
    <Fact>
    Public Sub PreviousDetailingIsOfferedAndYesOpensItsDrawings()
        Dim f As String = SafeSession()
        Dim caps As List(Of String) = Enumerable.Range(0, cAppDet.Drawings.Count).Select(Function(i) cAppDet.Drawings(i).Caption).ToList()
        ' Closing writes the return files, among them the .csdb that PreviousDetFile is pointed at
        ' next.
        Call New cDetailerMain().CloseApplication(Nothing)
        cAppDet.Drawings.Clear()
        cAppDet.DetActivation.PreviousDetFile = Path.ChangeExtension(f, ".csdb")
        cAppDet.DetActivation.DetAvailable = True
        ' The detailing model is generated before StartDetailingProcess, which then asks about the
        ' previous detailing.
        cAppDet.Detailer.GenerateDetailingModel()
        Dim asked As String = Nothing
        WhenOpen(Of Form)(Sub(m)
                              asked = m.Text
                              ' The prompt is answered with the first button whose text contains
                              ' "Yes".
                              GetControls(m).OfType(Of Button)().First(Function(b) b.Text.Contains("Yes")).PerformClick()
                          End Sub, Sub() cAppDet.Detailer.StartDetailingProcess())
        Assert.Equal(" ZENLELIXDetailer - SAFE", asked)
        Assert.True(cAppDet.DetActivation.DetCurrent)
        Assert.Equal(caps, Enumerable.Range(0, cAppDet.Drawings.Count).Select(Function(i) cAppDet.Drawings(i).Caption).ToList())
    End Sub

    ' The host (SAFE) loads the detailer as a library: it starts it on its model file, hands over
    ' the activation, has its model in memory detailed, asks for a slab section and closes.
    <Fact>
    Public Sub HostDetailsItsModelInMemoryGetsASlabSectionAndClosesWithTheReturnFiles()
        Dim f As String = SampleCopy("SAFE.csx")
        Dim h As New cDetailerMain
        ' The detailer is started on the model file first; its activation is then given its
        ' preferences and handed back through InitializeDetailer, in that order.
        h.RunDetailing(f, "")
        Assert.IsType(GetType(cDetailerSAFE), cAppDet.Detailer)
        Dim act As sDetAppActivation = cAppDet.DetActivation
        act.InitialzePreferences()
        h.InitializeDetailer(act)

        Dim sd As sSDModel = SafeModel(f)
        ' Drawings are cleared so that the captions checked next can only come from the in-memory
        ' run.
        cAppDet.Drawings.Clear()
        Dim m As cDetailedModel = h.RunDetailing(sd, Nothing, DetailingRunOpts.NewModelRunNew)
        Assert.IsType(GetType(cDetModelSAFE), m)
        Assert.True(m.IsSubModelActive(DetModelTypes.Slabs))
        Assert.Contains("Slab Framing Plan", Enumerable.Range(0, cAppDet.Drawings.Count).Select(Function(i) cAppDet.Drawings(i).Caption))

        Dim slab As sSDSlabObject = sd.GetSubSlabObject(sd.Slabs(1))
        Dim b As sBounds2D = sd.Slabs(1).MidPlane.GetBounds()
        ' The section line crosses the slab at its middle Y, from the slab's least X to its
        ' greatest.
        Dim v As sView2D = h.GetSlabSystemSectionView(slab, New sLine2D(b.MinX, b.MidY, b.MaxX, b.MidY), 24, 1, 1, 12, 12)
        ' Areas, lines and polylines are added together, so any one kind being drawn is enough to
        ' pass.
        Assert.True(v.Areas.Count + v.Lines.Count + v.Plines.Count > 0)

        ' Closing writes the three return files that are checked below, under the model's base
        ' name.
        h.CloseApplication(Nothing)
        Dim n As String = Path.ChangeExtension(f, Nothing)
        Assert.Contains("<SAFEDetailingModel>", File.ReadAllText(n & ".csdb"))
        Assert.True(File.Exists(n & ".csbk"))
        Assert.Contains("<ReturnMessage>OK</ReturnMessage>", File.ReadAllText(n & ".csdo"))
    End Sub

    ' Started without 'x|file' (the runner's own command line), Main falls back to its built-in
    ' model path, which is not there: the fatal message is shown and nothing starts.
    <Fact>
    Public Sub MissingModelFileEndsTheStartWithTheCodesMessage()
        ' The detailer is cleared first, so the Null check at the end shows that Main did not
        ' create one.
        cAppDet.Detailer = Nothing
        Dim shown As String = Nothing
        WhenOpen(Of Form)(Sub(m) shown = m.Text, Sub() mDetailing.Main())
        Assert.Equal("ZENLELIXDetailer", shown)
        Assert.Contains("Fatal - mDetailing.SubMain: Could not Open the Model File.", cApp.ErrorLog.Last())
        Assert.Null(cAppDet.Detailer)
        ' ForRelease is put back to False for the tests that follow in the same process.
        cApp.ForRelease = False
    End Sub

    <Fact>
    Public Sub InputErrorPopupShowsItsMessageAtThePointAndClosesOnEsc()
        ' The error message and both points are set before Show, so the form opens with them
        ' already in place.
        Using f As New fcDInputErrorForm With {.InputErrorMessage = "Value must be positive", .TextPoint = New Point(200, 150), .TextPtLeft = New Point(190, 150)}
            f.Show()
            Application.DoEvents()
            Assert.Equal("Value must be positive", f.Label1.Text)
            Assert.Equal(New Point(200, 150), f.Location)
            Assert.True(f.Width >= f.Label1.Width)
            ' OnKeyPress is protected, so it is found on Form through reflection and invoked with
            ' Esc (character 27) as if the key had been pressed.
            GetType(Form).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {New KeyPressEventArgs(ChrW(27))})
            ' The popup passes whether the Esc handling disposed it or only hid it.
            Assert.True(f.IsDisposed OrElse Not f.Visible)
        End Using
    End Sub

End Class
