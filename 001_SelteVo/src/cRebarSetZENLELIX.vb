Option Compare Text
Imports System.Globalization

''' <summary>
''' The current rebar set (cApp.RebarSet): a table of bar sizes, smallest first, and the limits
''' the bar choices work within. Bar sizes are referred to by their 1-based index in the table
''' (MinBarSize, MaxBarSize, PrefBarSize ...). Area and Dia are in model units. A bar list is
''' written "4-#8+2-#6".
''' </summary>
Public Class cRebarSetZENLELIX

    Private Structure sBarSize
        Dim Desig As String
        Dim DiaIn As Double       ' inches
        Dim AreaIn2 As Double     ' square inches
        Dim WeightLbFt As Double  ' pounds per foot
    End Structure

    Private myBars As New List(Of sBarSize)
    Private mySetName As String = ""

    Public SpacingWidth As Double
    Public PrefBarSize As Integer
    Public MinBarSize As Integer
    Public MaxBarSize As Integer
    Public MinAvBarSize As Integer
    Public MaxAvBarSize As Integer
    Public MinSlabBarSpacing As Double
    Public MaxSlabBarSpacing As Double
    Public MinAvSpacing As Double
    Public MaxAvSpacing As Double
    Public PercentExs As Double = 10
    Public MinNoBars As Integer = 2
    Public MaxNoBars As Integer = 1000

    Public Sub New()
        ChangeRebarSet("ASTM")
    End Sub

    Public ReadOnly Property SetName As String
        Get
            Return mySetName
        End Get
    End Property

    ''' <summary>
    ''' Loads a bar table: "ASTM" (ASTM A615 inch-pound sizes), "Metric_1" (metric sizes 6-50 mm,
    ''' as BS/IS) or "Metric_3" (CSA 10M-55M). Any other name loads ASTM. Limits reset to the
    ''' whole table.
    ''' </summary>
    Public Function ChangeRebarSet(ByVal inName As String) As FunctionResponse
        myBars.Clear()
        Select Case inName
            Case "Metric_1"
                mySetName = "Metric_1"
                For Each d As Integer In New Integer() {6, 8, 10, 12, 16, 20, 25, 32, 40, 50}
                    AddMetric("T" & d.ToString, d, Math.PI * d * d / 4, d * d / 162.2)
                Next
            Case "Metric_3"
                mySetName = "Metric_3"
                AddMetric("10M", 11.3, 100, 0.785)
                AddMetric("15M", 16.0, 200, 1.57)
                AddMetric("20M", 19.5, 300, 2.355)
                AddMetric("25M", 25.2, 500, 3.925)
                AddMetric("30M", 29.9, 700, 5.495)
                AddMetric("35M", 35.7, 1000, 7.85)
                AddMetric("45M", 43.7, 1500, 11.775)
                AddMetric("55M", 56.4, 2500, 19.625)
            Case Else
                mySetName = "ASTM"
                AddInch("#3", 0.375, 0.11, 0.376)
                AddInch("#4", 0.5, 0.2, 0.668)
                AddInch("#5", 0.625, 0.31, 1.043)
                AddInch("#6", 0.75, 0.44, 1.502)
                AddInch("#7", 0.875, 0.6, 2.044)
                AddInch("#8", 1.0, 0.79, 2.67)
                AddInch("#9", 1.128, 1.0, 3.4)
                AddInch("#10", 1.27, 1.27, 4.303)
                AddInch("#11", 1.41, 1.56, 5.313)
                AddInch("#14", 1.693, 2.25, 7.65)
                AddInch("#18", 2.257, 4.0, 13.6)
        End Select
        MinBarSize = 1 : MaxBarSize = myBars.Count : PrefBarSize = 1
        MinAvBarSize = 1 : MaxAvBarSize = myBars.Count
        Return FunctionResponse.OK
    End Function

    Private Sub AddInch(ByVal inDesig As String, ByVal inDia As Double, ByVal inArea As Double, ByVal inWt As Double)
        myBars.Add(New sBarSize With {.Desig = inDesig, .DiaIn = inDia, .AreaIn2 = inArea, .WeightLbFt = inWt})
    End Sub

    ''' <summary>
    ''' Metric row: mm, mm2, kg/m.
    ''' </summary>
    Private Sub AddMetric(ByVal inDesig As String, ByVal inDiaMM As Double, ByVal inAreaMM2 As Double, ByVal inKgM As Double)
        AddInch(inDesig, inDiaMM / 25.4, inAreaMM2 / 645.16, inKgM * 0.671969)
    End Sub

#Region "Look-up"
    ''' <summary>
    ''' Index of a bar size, after FindMatchingDesig; 0 when the set is empty.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal inDesig As String) As Integer
        Get
            Dim d As String = FindMatchingDesig(inDesig)
            For i As Integer = 0 To myBars.Count - 1
                If myBars(i).Desig = d Then Return i + 1
            Next
            Return 0
        End Get
    End Property

    Public Function ItemForSize(ByVal inDesig As String) As Integer
        Return Item(inDesig)
    End Function

    Public Function BarSizeData(ByVal inDesig As String) As Integer
        Return Item(inDesig)
    End Function

    Public Function Desig(ByVal inIndex As Integer) As String
        If myBars.Count = 0 Then Return ""
        Return myBars(Math.Max(1, Math.Min(inIndex, myBars.Count)) - 1).Desig
    End Function

    Public Function Designations(ByVal inZeroBased As Boolean) As String()
        Dim d As Integer = If(inZeroBased, 0, 1)
        Dim r(myBars.Count - 1 + d) As String
        For i As Integer = 0 To myBars.Count - 1
            r(i + d) = myBars(i).Desig
        Next
        Return r
    End Function

    ''' <summary>
    ''' Bar area in model units (square of the model length unit).
    ''' </summary>
    Public Function Area(ByVal inDesig As String) As Double
        Dim i As Integer = Item(inDesig)
        If i = 0 Then Return 0
        Return myBars(i - 1).AreaIn2 * InchToModel() ^ 2
    End Function

    Public Function Dia(ByVal inDesig As String) As Double
        Dim i As Integer = Item(inDesig)
        If i = 0 Then Return 0
        Return myBars(i - 1).DiaIn * InchToModel()
    End Function

    ''' <summary>
    ''' Weight per unit length in model units (force per model length), e.g. kip/in for kip-in.
    ''' </summary>
    Public Function Weight(ByVal inDesig As String) As Double
        Dim i As Integer = Item(inDesig)
        If i = 0 Then Return 0
        Return myBars(i - 1).WeightLbFt / 12 * If(cApp.WorkUnits Is Nothing, 0.001, cApp.WorkUnits.LbPerInchToModel())
    End Function

    ''' <summary>
    ''' The designation of this set nearest in diameter to inDesig, which may be a designation of
    ''' any set ("#6", "T20", "20M", "20mm") or a plain diameter in the set's own unit (inches for
    ''' ASTM, mm for the metric sets). A designation of this set comes back as it is.
    ''' </summary>
    Public Function FindMatchingDesig(ByVal inDesig As String) As String
        If myBars.Count = 0 Then Return ""
        Dim s As String = If(inDesig, "").Trim
        For Each b As sBarSize In myBars
            If b.Desig = s Then Return b.Desig
        Next
        Dim diaIn As Double = -1, v As Double
        If s.StartsWith("#") AndAlso Double.TryParse(s.Substring(1), NumberStyles.Float, CultureInfo.InvariantCulture, v) Then
            diaIn = If(v >= 9, Choose9Up(v), v / 8)
        ElseIf s.EndsWith("M") AndAlso Double.TryParse(s.Substring(0, s.Length - 1), NumberStyles.Float, CultureInfo.InvariantCulture, v) Then
            Dim csa As Double() = {10, 11.3, 15, 16.0, 20, 19.5, 25, 25.2, 30, 29.9, 35, 35.7, 45, 43.7, 55, 56.4}
            diaIn = v / 25.4
            For k As Integer = 0 To csa.Length - 1 Step 2
                If csa(k) = v Then diaIn = csa(k + 1) / 25.4
            Next
        Else
            Dim t As String = s.TrimStart("T"c, "H"c, "Y"c, "R"c, "D"c).Replace("mm", "").Trim
            If Double.TryParse(cApp.CorrectForRegionalDecimal(t), NumberStyles.Float, CultureInfo.CurrentCulture, v) AndAlso v > 0 Then
                diaIn = If(mySetName = "ASTM" AndAlso t = s, v, v / 25.4)
            End If
        End If
        If diaIn <= 0 Then Return myBars(0).Desig
        Dim best As Integer = 0
        For i As Integer = 1 To myBars.Count - 1
            If Math.Abs(myBars(i).DiaIn - diaIn) < Math.Abs(myBars(best).DiaIn - diaIn) Then best = i
        Next
        Return myBars(best).Desig
    End Function

    ''' <summary>
    ''' #9 and up are not eighths of an inch: their nominal diameters.
    ''' </summary>
    Private Shared Function Choose9Up(ByVal inNo As Double) As Double
        Select Case inNo
            Case 9 : Return 1.128
            Case 10 : Return 1.27
            Case 11 : Return 1.41
            Case 14 : Return 1.693
            Case 18 : Return 2.257
        End Select
        Return inNo / 8
    End Function

    Private Shared Function InchToModel() As Double
        If cApp.WorkUnits Is Nothing Then Return 1.0
        Return cApp.WorkUnits.InchToModel()
    End Function
#End Region

#Region "Bar lists"
    ''' <summary>
    ''' "4-#8+2-#6" gives a 1-based array of six designations; a part without a count is one bar.
    ''' </summary>
    Public Function ExpandBarListToArray(ByVal inList As String) As String()
        Dim lst As New List(Of String)
        lst.Add(Nothing)
        For Each part As String In If(inList, "").Split(New Char() {"+"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim p As String = part.Trim
            Dim n As Integer = 1
            Dim k As Integer = p.IndexOf("-")
            If k > 0 AndAlso Integer.TryParse(p.Substring(0, k).Trim, n) Then
                p = p.Substring(k + 1).Trim
            Else
                n = 1
            End If
            For i As Integer = 1 To n
                lst.Add(p)
            Next
        Next
        Return lst.ToArray
    End Function

    ''' <summary>
    ''' The reverse of ExpandBarListToArray: counts per designation, in order of first appearance.
    ''' </summary>
    Public Function BarListForDesigArray(ByVal inBars() As String) As String
        Dim names As New List(Of String), counts As New List(Of Integer)
        If inBars Is Nothing Then Return ""
        For i As Integer = 1 To inBars.GetUpperBound(0)
            If inBars(i) <> "" Then
                Dim k As Integer = names.IndexOf(inBars(i))
                If k < 0 Then names.Add(inBars(i)) : counts.Add(1) Else counts(k) += 1
            End If
        Next
        Dim s As String = ""
        For i As Integer = 0 To names.Count - 1
            s &= If(i > 0, "+", "") & counts(i).ToString & "-" & names(i)
        Next
        Return s
    End Function

    ''' <summary>
    ''' Number of inDesig bars for inAst, at least two: e.g. 2.0 with #6 (0.44) gives "5-#6".
    ''' </summary>
    Public Function GetBarChoiceForAst(ByVal inAst As Double, ByVal inDesig As String) As String
        Dim a As Double = Area(inDesig)
        Dim n As Integer = 2
        If a > 0 Then n = Math.Max(2, CInt(Math.Ceiling(inAst / a - 0.000001)))
        Return n.ToString & "-" & FindMatchingDesig(inDesig)
    End Function

    ''' <summary>
    ''' Bars for a required area over SpacingWidth: sizes from PrefBarSize (not below MinBarSize)
    ''' up to MaxBarSize; the first size whose count keeps the spacing within the slab limits and
    ''' the bar count within MinNoBars..MaxNoBars wins. The count is raised to meet the maximum
    ''' spacing. inCheck tells whether the area was within reach.
    ''' </summary>
    Public Function GetSlabBarChoiceForAst(ByVal inAst As Double, ByRef inCheck As RebarAstSelectionChecks) As String
        If myBars.Count = 0 Then inCheck = RebarAstSelectionChecks.None : Return ""
        If inAst <= 0 Then inCheck = RebarAstSelectionChecks.AstTooSmall : Return ""
        Dim lo As Integer = Math.Max(1, Math.Max(MinBarSize, PrefBarSize))
        Dim hi As Integer = If(MaxBarSize >= 1, Math.Min(MaxBarSize, myBars.Count), myBars.Count)
        If lo > hi Then lo = hi
        Dim lastN As Integer = 0, lastI As Integer = hi
        For i As Integer = lo To hi
            Dim a As Double = Area(myBars(i - 1).Desig)
            Dim n As Integer = Math.Max(MinNoBars, CInt(Math.Ceiling(inAst / a - 0.000001)))
            If MaxSlabBarSpacing > 0 AndAlso SpacingWidth > 0 Then n = Math.Max(n, CInt(Math.Ceiling(SpacingWidth / MaxSlabBarSpacing - 0.000001)))
            lastN = n : lastI = i
            Dim spOK As Boolean = Not (MinSlabBarSpacing > 0 AndAlso SpacingWidth > 0 AndAlso SpacingWidth / n < MinSlabBarSpacing)
            If spOK AndAlso (MaxNoBars <= 0 OrElse n <= MaxNoBars) Then
                inCheck = RebarAstSelectionChecks.WithinLimits
                Return n.ToString & "-" & myBars(i - 1).Desig
            End If
        Next
        inCheck = RebarAstSelectionChecks.AstTooLarge
        Return lastN.ToString & "-" & myBars(lastI - 1).Desig
    End Function
#End Region

End Class
