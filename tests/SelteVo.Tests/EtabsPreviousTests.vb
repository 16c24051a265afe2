Imports System.Text.RegularExpressions
Imports SelteVo
Imports SelteVo.Globals

' Later sessions on an ETABS model that was detailed before (PreviousDetFile names the last
' return file), and a SAFE detailing project saved and opened again.
Public Class EtabsPreviousTests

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
        Dim f1 As String = PreviousCopy("ETABS.csx")
        Session(f1)
        Dim first() As String = Members(Close(f1))
        Assert.Contains("B-1:BaseView-149,BaseView-150", first)
        Assert.Equal(first.Length, first.Select(Function(m) m.Split(":"c)(0)).Distinct().Count())
        Dim f2 As String = PreviousCopy("ETABS.csx", Path.ChangeExtension(f1, ".cedb"))
        Assert.Equal(FunctionResponse.OK, Session(f2, "No", "Yes"))
        For I As Integer = 0 To cAppDet.Drawings.Count - 1
            For Each v As cGrView2D In cAppDet.Drawings(I).GrViews
                If v.BaseViewID.StartsWith("BaseView-") Then Assert.True(v.IsCurrent, v.Caption)
            Next
        Next
        Assert.Equal(first, Members(Close(f2)))
        Dim f3 As String = PreviousCopy("ETABS.csx", Path.ChangeExtension(f2, ".cedb"))
        Assert.Equal(FunctionResponse.OK, Session(f3, "Yes"))
        Assert.Equal(first, Members(Close(f3)))
    End Sub

    ' A SAFE detailing project saved and opened again in the main window keeps the slab bar marks.
    <Fact>
    Public Sub ReopenedSafeProjectKeepsItsSlabBarMarks()
        Dim f As String = PreviousCopy("SAFE.csx")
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
