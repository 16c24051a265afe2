Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

' Later sessions on an ETABS model that was detailed before (PreviousDetFile names the last
' return file), and a SAFE detailing project saved and opened again.
Public Class EtabsPreviousTests

    ' A copy of a sample in a fresh folder, with inPrevious as PreviousDetFile in its activation
    ' and the backup of the session that wrote inPrevious beside it, as the host leaves them.
    Private Shared Function Copy(ByVal inName As String, Optional ByVal inPrevious As String = "") As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(d.FullName, "001_SelteVo", "samples"))
            d = d.Parent
        Loop
        Dim f As String = Path.Combine(Path.GetTempPath(), "sv_eprev_" & Guid.NewGuid().ToString("N"), inName)
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        Dim t As String = File.ReadAllText(Path.Combine(d.FullName, "001_SelteVo", "samples", inName))
        File.WriteAllText(f, t.Replace("</DesignUnits>", "</DesignUnits>" & vbLf & vbTab & "<PreviousDetFile>" & inPrevious & "</PreviousDetFile>"))
        If inPrevious <> "" Then File.Copy(Path.ChangeExtension(inPrevious, ".cebk"), Path.ChangeExtension(f, ".cebk"))
        Return f
    End Function

    ' A session as Main and StartApplication run it, short of the window; inAnswers are clicked on
    ' the start's questions in turn. Returns the start's result.
    Private Shared Function Session(ByVal inFile As String, ParamArray inAnswers() As String) As FunctionResponse
        Assert.Equal(FunctionResponse.OK, mDetailing.InitializeApplication())
        ' A new start counts its item IDs from 0, as a new process does.
        GetType(cAppDet).GetField("myLastItemID", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, 0)
        cApp.ForRelease = False
        cAppDet.Drawings.Clear()
        Dim x As New cXMLFile(inFile, OpenMode.Input)
        cAppDet.DetActivation.ReadFromXML(x, "/ZENLELIXDetAppActivation")
        x.CloseFile()
        cAppDet.DetActivation.GetFileNameModel = inFile
        cAppDet.Detailer = If(cAppDet.DetActivation.ProgName = "ETABS", CType(New cDetailerETABS, cDetailer), New cDetailerSAFE)
        cAppDet.Detailer.InitializeViewProperties()
        cAppDet.DetActivation.InitialzePreferences()
        Assert.Equal(FunctionResponse.OK, cAppDet.Detailer.GenerateDetailingModel())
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
    Private Shared Function GetControls(ByVal inC As Control) As IEnumerable(Of Control)
        Return inC.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(GetControls(c)))
    End Function

    ' The return file CloseApplication writes.
    Private Shared Function Close(ByVal inFile As String) As String
        Call New cDetailerMain().CloseApplication(Nothing)
        Return File.ReadAllText(Path.ChangeExtension(inFile, ".cedb"))
    End Function

    ' Each detailed member of a return file: its mark and the IDs of its views.
    Private Shared Function Members(ByVal inText As String) As String()
        Return Regex.Matches(inText, "<(DetObj\w+)>\s*<IDName>[^<]*</IDName>\s*<Caption>([^<]+)</Caption>.*?</\1>", RegexOptions.Singleline).Cast(Of Match).
            Select(Function(m) m.Groups(2).Value & ":" & String.Join(",", Regex.Matches(m.Value, "<DetBaseView>\s*<IDName>([^<]*)<").Cast(Of Match).Select(Function(v) v.Groups(1).Value))).ToArray()
    End Function

    ' The ETABS sample has the same beams and walls on both stories. Re-run and synchronized, every
    ' beam and wall group keeps its mark and views and each view on the drawings is redrawn; opened
    ' and viewed after that, the return file holds the same members with the same views.
    <Fact>
    Public Sub SynchronisedAndReopenedEtabsDetailingKeepsEachMemberWithItsMarkAndViews()
        Dim f1 As String = Copy("ETABS.csx")
        Session(f1)
        Dim first() As String = Members(Close(f1))
        Assert.Contains("B-1:BaseView-149,BaseView-150", first)
        Assert.Equal(first.Length, first.Select(Function(m) m.Split(":"c)(0)).Distinct().Count())
        Dim f2 As String = Copy("ETABS.csx", Path.ChangeExtension(f1, ".cedb"))
        Assert.Equal(FunctionResponse.OK, Session(f2, "No", "Yes"))
        For I As Integer = 0 To cAppDet.Drawings.Count - 1
            For Each v As cGrView2D In cAppDet.Drawings(I).GrViews
                If v.BaseViewID.StartsWith("BaseView-") Then Assert.True(v.IsCurrent, v.Caption)
            Next
        Next
        Assert.Equal(first, Members(Close(f2)))
        Dim f3 As String = Copy("ETABS.csx", Path.ChangeExtension(f2, ".cedb"))
        Assert.Equal(FunctionResponse.OK, Session(f3, "Yes"))
        Assert.Equal(first, Members(Close(f3)))
    End Sub

    ' A SAFE detailing project saved and opened again in the main window keeps the slab bar marks.
    <Fact>
    Public Sub ReopenedSafeProjectKeepsItsSlabBarMarks()
        Dim f As String = Copy("SAFE.csx")
        Session(f)
        Dim Marks = Function(p As String) String.Join(" ", Regex.Matches(File.ReadAllText(p), "<BarMark>([^<]*)<").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        Using w As New fDetMain
            Assert.Equal(FunctionResponse.OK, w.SaveDetailing(f & ".1.xml"))
            Assert.Equal(FunctionResponse.OK, w.OpenDetailing(f & ".1.xml"))
            Assert.Equal(FunctionResponse.OK, w.SaveDetailing(f & ".2.xml"))
        End Using
        Assert.StartsWith("Slabs-1 Slabs-2 ", Marks(f & ".1.xml"))
        Assert.Equal(Marks(f & ".1.xml"), Marks(f & ".2.xml"))
    End Sub

End Class
