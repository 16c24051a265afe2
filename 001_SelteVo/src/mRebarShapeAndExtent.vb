Option Compare Text

''' <summary>
''' The general-notes tables about rebars: the standard bar shapes and the curtailment rules of
''' a member type.
''' </summary>
Public Module mRebarShapeAndExtent

    ''' <summary>
    ''' Builds a view holding a single table: the sView2D takes the table and caption, and the
    ''' cGrView2D wraps it as a current view of table type.
    ''' </summary>
    Private Function MakeView(ByVal inCap As String, ByVal inTable As sTextTable) As cGrView2D
        Dim V As New sView2D(inCap)
        V.Tables.Add(inTable)
        V.Caption.MainText = inCap
        V.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        ' Bounds are computed after the table and caption are in place, so they cover both.
        V.ComputeBounds()
        Dim G As New cGrView2D
        G.Caption = inCap
        G.View2D = V
        G.ViewType = MemberDetViewTypes.Table
        G.IsCurrent = True
        Return G
    End Function

    ''' <summary>
    ''' One row per standard shape: its code and what Make* builds it, with its legs.
    ''' </summary>
    Public Function RebarShapeTableView() As cGrView2D
        ' Each inner array is one row's two cells, in the order of the Shape and Description
        ' columns.
        Dim Rows As String()() = {
            New String() {"Straight", "Straight bar, both ends cut"},
            New String() {"Bent", "Straight bar with 90/135/180 degree end bends"},
            New String() {"U", "U bar: two legs on a base"},
            New String() {"L", "L bar: one leg on a base"},
            New String() {"Tie", "Closed rectangular tie, 45 degree hooks"},
            New String() {"Ring", "Circular tie / spiral turn"}}
        ' Width 6.0 is the sum of the two columns, 1.5 + 4.5; height allows 0.3 per row, header
        ' included, so six shapes give 7 rows and a height of 2.1.
        Dim T As New sTextTable(0.0, 0.0, 6.0, (Rows.Length + 1) * 0.3, Rows.Length + 1, 2)
        T.DefineColumn(1, 1.5, "Shape", HorAlignTypes.Mid)
        T.DefineColumn(2, 4.5, "Description", HorAlignTypes.Left)
        T.DefineRow(1, 0.3, VerAlignTypes.Mid, "Shape", "Description")
        For I As Integer = 0 To Rows.Length - 1
            T.DefineRow(I + 2, 0.3, VerAlignTypes.Mid, Rows(I))
        Next
        Return MakeView("Rebar Shapes", T)
    End Function

    ''' <summary>
    ''' The curtailment rules of the top (inTop) and bottom (inBot) bars: for the end and interior
    ''' spans, the bar lengths (as a fraction of the span when at most 1) and the share of bars.
    ''' </summary>
    Public Function RebarCurtailmentView(ByVal inCap As String, ByVal inTop As sDOBarCurtailRulesSpan, ByVal inBot As sDOBarCurtailRulesSpan) As cGrView2D
        ' Nine rows are the header plus 2 bar sets times 4 rules; width 7.5 = 1.0 + 1.5 + 4 *
        ' 1.25.
        Dim T As New sTextTable(0.0, 0.0, 7.5, 9 * 0.3, 9, 6)
        T.DefineColumn(1, 1.0, "Bars", HorAlignTypes.Left)
        T.DefineColumn(2, 1.5, "Span", HorAlignTypes.Left)
        T.DefineColumn(3, 1.25, "Length 1", HorAlignTypes.Mid)
        T.DefineColumn(4, 1.25, "Length 2", HorAlignTypes.Mid)
        T.DefineColumn(5, 1.25, "% Bars 1", HorAlignTypes.Mid)
        T.DefineColumn(6, 1.25, "% Bars 2", HorAlignTypes.Mid)
        T.DefineRow(1, 0.3, VerAlignTypes.Mid, "Bars", "Span", "Length 1", "Length 2", "% Bars 1", "% Bars 2")
        ' R starts on the header row and is raised before each row is defined, so data fills rows
        ' 2 to 9.
        Dim R As Integer = 1
        For Each Sp As KeyValuePair(Of String, sDOBarCurtailRulesSpan) In New KeyValuePair(Of String, sDOBarCurtailRulesSpan)() {
                New KeyValuePair(Of String, sDOBarCurtailRulesSpan)("Top", inTop), New KeyValuePair(Of String, sDOBarCurtailRulesSpan)("Bottom", inBot)}
            For Each Ru As KeyValuePair(Of String, sDOBarCurtailRule) In New KeyValuePair(Of String, sDOBarCurtailRule)() {
                    New KeyValuePair(Of String, sDOBarCurtailRule)("End, left", Sp.Value.ExtL), New KeyValuePair(Of String, sDOBarCurtailRule)("End, right", Sp.Value.ExtR),
                    New KeyValuePair(Of String, sDOBarCurtailRule)("Interior 1", Sp.Value.Int1), New KeyValuePair(Of String, sDOBarCurtailRule)("Interior 2", Sp.Value.Int2)}
                R += 1
                ' Lengths go through LenText; bar percentages are rounded to whole numbers.
                T.DefineRow(R, 0.3, VerAlignTypes.Mid, Sp.Key, Ru.Key, LenText(Ru.Value.Len1), LenText(Ru.Value.Len2), _
                            Ru.Value.Perc1.ToString("0"), Ru.Value.Perc2.ToString("0"))
            Next
        Next
        Return MakeView(inCap, T)
    End Function

    Private Function LenText(ByVal inLen As Double) As String
        ' Lengths up to 1 are read as fractions of the span: 0.25 gives "0.25 L", and exactly 1
        ' gives "1.00 L"; larger values are converted and formatted in working length units.
        If inLen <= 1 Then Return inLen.ToString("0.00") & " L"
        Return cApp.WorkUnits.ConvertUnitAndFormatNumber(inLen, DataTypes.Length)
    End Function

End Module
