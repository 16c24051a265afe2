Imports SelteVo
Imports SelteVo.Globals

' The wall group layout plans of the ETABS sample with a second pier, P2, whose walls stand on grid A
' (x = 0) as P1's stand on grid C (x = 480): the plans draw each wall where it stands.
Public Class WallPlanTests

    ' The copy inFile of the sample, given pier P2: a wall a story on grid A and a section a story.
    Private Shared Function TwoPiers(ByVal inFile As String) As String
        Dim T As String = File.ReadAllText(inFile)
        Dim Part = Function(inFrom As String, inTo As String) T.Substring(T.IndexOf(inFrom), T.IndexOf(inTo) - T.IndexOf(inFrom))
        Dim W As String = Part("<EDWallObject>", "</EDWallObjects>"), S As String = Part("<EDWallSection>", "</EDWallSections>")
        File.WriteAllText(inFile, T.Replace("</EDWallObjects>", W.Replace("<Pt>480,", "<Pt>0,").Replace("<ModelID>40", "<ModelID>41").Replace("<IDName>W", "<IDName>V") & "</EDWallObjects>").
                          Replace("<EDWallPier Name=""P1"" />", "<EDWallPier Name=""P1"" />" & vbLf & "<EDWallPier Name=""P2"" />").
                          Replace("</EDWallSections>", S.Replace("<PierID>1", "<PierID>2").Replace("<ObjIDList>40", "<ObjIDList>41") & "</EDWallSections>"))
        Return inFile
    End Function

    ' On each story's plan the walls run from grid 1 to grid 2 with their faces on grids A and C, and
    ' each wall number stands under its own wall, in a new run and after a synchronised re-run.
    <Fact>
    Public Sub WallGroupPlansDrawEachWallOnItsGridLineWithItsNumberUnderIt()
        Dim Check = Sub()
                        For Each V As cGrView2D In Views("Wall Group Layout Plans")
                            Dim G As sGridLine2D() = V.View2D.GridSystems.GridSys(1).GridLines.GridLines
                            Dim At = Function(inCap As String) G.Single(Function(l) l.Caption = inCap).CLine.Pt1
                            Dim Walls As List(Of sBounds2D) = Enumerable.Range(1, V.View2D.Areas.Count).Select(Function(i)
                                                                                                                  Dim B As New sBounds2D(0)
                                                                                                                  V.View2D.Areas(i).UpdateBounds(B)
                                                                                                                  Return B
                                                                                                              End Function).OrderBy(Function(b) b.MinX).ToList()
                            Dim R = Function(inV As IEnumerable(Of Double)) inV.Select(Function(x) Math.Round(x, 4))
                            Assert.Equal(R({At("A").X, At("C").X}), R(Walls.Select(Function(b) b.MaxX)))
                            Assert.Equal(R({At("1").Y, At("2").Y, At("1").Y, At("2").Y}), R(Walls.SelectMany(Function(b) {b.MinY, b.MaxY})))
                            Dim N = Enumerable.Range(1, V.View2D.Annotations.Count).Select(Function(i) CType(V.View2D.Annotations(i), sTextBox).RefPoint.X)
                            Assert.Equal(R(Walls.Select(Function(b) b.MidX)), R(N.OrderBy(Function(x) x)))
                        Next
                    End Sub
        Dim f1 As String = TwoPiers(PreviousCopy("ETABS.csx"))
        Session(f1)
        Check()
        Close(f1)
        Assert.Equal(FunctionResponse.OK, Session(TwoPiers(PreviousCopy("ETABS.csx", Path.ChangeExtension(f1, ".cedb"))), "No", "Yes"))
        Check()
    End Sub

End Class
