Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

' Sessions on the sample model files that ship with the program (001_SelteVo/samples), or copies
' of them, as Main and StartApplication start them, short of the window.
Friend Module Sessions

    Friend ReadOnly SampleDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "001_SelteVo", "samples"))

    Friend Function Sample(ByVal inName As String) As String
        Return Path.Combine(SampleDir, inName)
    End Function

    ' A copy of a sample in a fresh folder (the session writes its files beside it), with inEdit
    ' applied to its text.
    Friend Function SampleCopy(ByVal inName As String, Optional ByVal inEdit As Func(Of String, String) = Nothing) As String
        Dim f As String = Path.Combine(Path.GetTempPath(), "sv_" & Guid.NewGuid().ToString("N"), inName)
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        Dim t As String = File.ReadAllText(Sample(inName))
        File.WriteAllText(f, If(inEdit Is Nothing, t, inEdit(t)))
        Return f
    End Function

    ' A copy of a sample with inPrevious as PreviousDetFile in its activation and the backup of the
    ' session that wrote inPrevious beside it, as the host leaves them.
    Friend Function PreviousCopy(ByVal inName As String, Optional ByVal inPrevious As String = "") As String
        Dim f As String = SampleCopy(inName, Function(t) t.Replace("</DesignUnits>", "</DesignUnits>" & vbLf & vbTab & "<PreviousDetFile>" & inPrevious & "</PreviousDetFile>"))
        Dim bk As String = Path.GetExtension(inPrevious).Replace("db", "bk")
        If inPrevious <> "" Then File.Copy(Path.ChangeExtension(inPrevious, bk), Path.ChangeExtension(f, bk))
        Return f
    End Function

    ' What Main does with 'x|file' before it starts the detailer.
    Friend Sub Activate(ByVal inFile As String)
        Assert.Equal(FunctionResponse.OK, mDetailing.InitializeApplication())
        cApp.ErrorLog.Clear()
        cApp.ForRelease = False
        cAppDet.Drawings.Clear()
        Dim x As New cXMLFile(inFile, OpenMode.Input)
        cAppDet.DetActivation.ReadFromXML(x, "/ZENLELIXDetAppActivation")
        x.CloseFile()
        cAppDet.DetActivation.GetFileNameModel = inFile
    End Sub

    ' A session on a model file, up to the model read from the file.
    Friend Function StartOn(ByVal inFile As String) As cDetailer
        Activate(inFile)
        cAppDet.Detailer = If(cAppDet.DetActivation.ProgName = "ETABS", CType(New cDetailerETABS, cDetailer), New cDetailerSAFE)
        cAppDet.Detailer.InitializeViewProperties()
        cAppDet.DetActivation.InitialzePreferences()
        Assert.Equal(FunctionResponse.OK, cAppDet.Detailer.GenerateDetailingModel())
        Return cAppDet.Detailer
    End Function

    ' A session on a model file up to the end of its new detailing run.
    Friend Sub DetailNew(ByVal inFile As String)
        StartOn(inFile).StartDetailingProcess(Nothing, DetailingRunOpts.NewModelRunNew)
    End Sub

    ' The SAFE sample (inEdit applied to its text) detailed as StartApplication runs it; the copy.
    Friend Function SafeSession(Optional ByVal inEdit As Func(Of String, String) = Nothing) As String
        Dim f As String = SampleCopy("SAFE.csx", inEdit)
        StartOn(f).StartDetailingProcess()
        Assert.True(cAppDet.Drawings.Count > 0)
        Return f
    End Function

    ' A session as StartApplication runs it; inAnswers are clicked on the start's questions in
    ' turn. Returns the start's result.
    Friend Function Session(ByVal inFile As String, ParamArray inAnswers() As String) As FunctionResponse
        ' A new start counts its item IDs from 0, as a new process does.
        GetType(cAppDet).GetField("myLastItemID", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, 0)
        StartOn(inFile)
        Dim n As Integer = 0, seen As Form = Nothing
        Dim h As EventHandler = Sub(s, e)
                                    Dim m As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(q) q.Visible AndAlso q IsNot seen)
                                    If m Is Nothing OrElse n >= inAnswers.Length Then Return
                                    seen = m
                                    n += 1
                                    GetControls(m).OfType(Of Button)().First(Function(b) b.Text.Contains(inAnswers(n - 1))).PerformClick()
                                End Sub
        AddHandler Application.Idle, h
        Try
            Session = cAppDet.Detailer.StartDetailingProcess()
        Finally
            RemoveHandler Application.Idle, h
        End Try
        Assert.Equal(inAnswers.Length, n)
    End Function

    ' The return file CloseApplication writes.
    Friend Function Close(ByVal inFile As String) As String
        Dim ext As String = If(cAppDet.DetActivation.ProgName = "ETABS", ".cedb", ".csdb")
        Call New cDetailerMain().CloseApplication(Nothing)
        Return File.ReadAllText(Path.ChangeExtension(inFile, ext))
    End Function

    ' The SAFE model the host wrote into its model file.
    Friend Function SafeModel(ByVal inFile As String) As sSDModel
        Dim sd As New sSDModel
        Dim x As New cXMLFile(inFile, OpenMode.Input)
        Do Until x.EOF
            x.ReadNextLine()
            If x.TagText = "SAFEDetailingModel" Then sd.ReadFromXML(x, "/SAFEDetailingModel") : Exit Do
        Loop
        x.CloseFile()
        Return sd
    End Function

    Friend Function AllDrawings() As IEnumerable(Of cDrawing)
        Return Enumerable.Range(0, cAppDet.Drawings.Count).Select(Function(i) cAppDet.Drawings(i))
    End Function

    Friend Function GetControls(ByVal inC As Control) As IEnumerable(Of Control)
        Return inC.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(GetControls(c)))
    End Function

    ' The views of the drawing of that caption.
    Friend Function Views(ByVal inCaption As String) As List(Of cGrView2D)
        Return AllDrawings().Single(Function(d) d.Caption = inCaption).GrViews.Cast(Of cGrView2D).ToList()
    End Function

    ' Model text, one tag a line: a slab outline (SAFE) and a steel column stack at x = 720 over
    ' the story that spans inZ to inZ + 144 (ETABS).
    Friend Function SlabOutline(ByVal inType As String, ByVal inX1 As Integer, ByVal inY1 As Integer, ByVal inX2 As Integer, ByVal inY2 As Integer) As String
        Return String.Join(vbLf, "<SDSlabOutline>", "<SectionType>" & inType & "</SectionType>", "<Thickness>24</Thickness>", "<MidPlane>",
                           $"<Pt>{inX1},{inY1}</Pt>", $"<Pt>{inX2},{inY1}</Pt>", $"<Pt>{inX2},{inY2}</Pt>", $"<Pt>{inX1},{inY2}</Pt>", "</MidPlane>", "</SDSlabOutline>", "")
    End Function
    Friend Function SteelColumn(ByVal inStoryID As Integer, ByVal inZ As Integer, ByVal inY As Integer, ByVal inDepth As Integer) As String
        Return String.Join(vbLf, "<EDColumnHRS>", $"<StoryID>{inStoryID}</StoryID>", $"<Pt1>720,{inY},{inZ}</Pt1>", $"<Pt2>720,{inY},{inZ + 144}</Pt2>", "<EDFrameXS>",
                           "<IDName>W" & inDepth & "</IDName>", "<ShapeID>Isection</ShapeID>", $"<Depth>{inDepth}</Depth>", "<TopB>8</TopB>", "</EDFrameXS>", "</EDColumnHRS>", "")
    End Function

    ' Runs inRun with the pages that Print View prints going to a print preview, handed to inRun;
    ' the printer takes them again afterwards.
    Friend Sub Previewing(ByVal inRun As Action(Of Printing.PreviewPrintController))
        Dim pc As New Printing.PreviewPrintController
        cApp.PrintDocView.PrintController = pc
        Try
            inRun(pc)
        Finally
            cApp.PrintDocView.PrintController = New Printing.StandardPrintController
        End Try
    End Sub

    ' Runs inRun; on the first idle moment a visible form of type T is open, inAct drives it and
    ' the form is closed (also when an assertion inside fails, which is then thrown here).
    Friend Sub WhenOpen(Of T As Form)(ByVal inAct As Action(Of T), ByVal inRun As Action)
        Dim fault As Exception = Nothing, seen As Boolean = False
        Dim h As EventHandler = Sub(s, e)
                                    Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                    If seen OrElse f Is Nothing OrElse Not f.Visible Then Return
                                    seen = True
                                    Try
                                        inAct(f)
                                    Catch ex As Exception
                                        fault = ex
                                    Finally
                                        If Not f.IsDisposed Then f.Close()
                                    End Try
                                End Sub
        AddHandler Application.Idle, h
        Try
            inRun()
        Catch ex As Exception When fault IsNot Nothing
        Finally
            RemoveHandler Application.Idle, h
        End Try
        If fault IsNot Nothing Then Throw New Exception(fault.Message, fault)
        Assert.True(seen, GetType(T).Name & " was not shown")
    End Sub

    Friend Sub Mouse(ByVal pic As PictureBox, ByVal what As String, ByVal x As Single, ByVal y As Single)
        GetType(Control).GetMethod(what, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pic,
            New Object() {New MouseEventArgs(MouseButtons.Left, 1, CInt(x), CInt(y), 0)})
    End Sub
    Friend Sub Click(ByVal pic As PictureBox, ByVal x As Single, ByVal y As Single)
        Mouse(pic, "OnMouseDown", x, y)
        Mouse(pic, "OnMouseUp", x, y)
    End Sub

    ' The box of a printed page's dark pixels under its header band (top eighth); Right and Bottom
    ' are its last dark column and row.
    Friend Function InkBox(ByVal b As Bitmap) As Rectangle
        Dim x0 As Integer = b.Width, x1 As Integer = -1, y0 As Integer = b.Height, y1 As Integer = -1
        For y As Integer = b.Height \ 8 To b.Height - 1
            For x As Integer = 0 To b.Width - 1
                If b.GetPixel(x, y).GetBrightness < 0.5 Then
                    x0 = Math.Min(x0, x) : x1 = Math.Max(x1, x) : y0 = Math.Min(y0, y) : y1 = Math.Max(y1, y)
                End If
            Next
        Next
        Return Rectangle.FromLTRB(x0, y0, x1, y1)
    End Function

End Module
