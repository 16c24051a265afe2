''' <summary>
''' Shows one data set on four cGraph instances, one per picture box, to compare linear and log axis
''' scales. Load fills shared x, y1, y2 and y3 arrays, then for each graph sets its Container and
''' passes it to SetGraphPlotFunctions, which adds three lines and the shared coordinates label.
''' Axis types are changed only after that call. Graph1 keeps both axes linear, Graph2 logs x,
''' Graph3 logs y, and Graph4 logs both and drops the coordinates label.
''' </summary>
Public Class GraphExampleForm2
#Region " Class Level Variables"
    Private Graph1 As cGraph, Graph2 As cGraph, Graph3 As cGraph, Graph4 As cGraph
#End Region

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)
        Me.InitializeComponent()
    End Sub
    Private Sub Graph2Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' An upper bound of 10000 gives 10001 points. y1, y2 and y3 are x times 1, 2 and 3, so at
        ' i = 500 they are 500, 1000 and 1500.
        Dim x(10000) As Double, y1(10000) As Double, y2(10000) As Double, y3(10000) As Double
        Dim i As Integer
        For i = 0 To 10000
            x(i) = i
            y1(i) = i
            y2(i) = 2 * i
            y3(i) = 3 * i
        Next

        Graph1 = New cGraph(Me, picBox1)
        Graph1.Container = xApplication.ObjectModel
        Call Me.SetGraphPlotFunctions(Graph1, x, y1, y2, y3)

        Graph2 = New cGraph(Me, picBox2)
        Graph2.Container = xApplication.ObjectModel
        Call Me.SetGraphPlotFunctions(Graph2, x, y1, y2, y3)
        Graph2.XAxis.AxisType = cGraphAxis.eAxisType.Log

        Graph3 = New cGraph(Me, picBox3)
        Graph3.Container = xApplication.ObjectModel
        Call Me.SetGraphPlotFunctions(Graph3, x, y1, y2, y3)
        Graph3.YAxis.AxisType = cGraphAxis.eAxisType.Log

        Graph4 = New cGraph(Me, picBox4)
        Graph4.Container = xApplication.ObjectModel
        Call Me.SetGraphPlotFunctions(Graph4, x, y1, y2, y3)
        ' Must follow SetGraphPlotFunctions, which sets lblCoordinates on every graph; this
        ' replaces it with Nothing for Graph4 only.
        Graph4.SetCoordinatesLabel(Nothing)
        Graph4.XAxis.AxisType = cGraphAxis.eAxisType.Log
        Graph4.YAxis.AxisType = cGraphAxis.eAxisType.Log
    End Sub
    Private Sub SetGraphPlotFunctions(ByRef MyGraph As cGraph, ByRef x() As Double, ByRef y1() As Double, ByRef y2() As Double, ByRef y3() As Double)

        Dim PlotIndex As Integer
        Call MyGraph.AddPlotFunction(PlotIndex)
        With MyGraph.PlotFunction(PlotIndex)
            Call .SetPoints(x, y1)
            .LegendText = "One"
            .LineColor = Color.Blue
            ' Only the first function sets Visible explicitly; the other two keep whatever default
            ' PlotFunction has.
            .Visible = True
        End With

        Call MyGraph.AddPlotFunction(PlotIndex)
        With MyGraph.PlotFunction(PlotIndex)
            Call .SetPoints(x, y2)
            .LegendText = "Two"
            .LineColor = Color.Red
        End With

        Call MyGraph.AddPlotFunction(PlotIndex)
        With MyGraph.PlotFunction(PlotIndex)
            Call .SetPoints(x, y3)
            .LegendText = "Three"
            .LineColor = Color.Green
        End With

        MyGraph.SnapType = cGraph.eSnapType.None
        MyGraph.SetCoordinatesLabel(Me.lblCoordinates)

    End Sub
End Class
