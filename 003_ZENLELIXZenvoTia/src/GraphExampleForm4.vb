''' <summary>
''' Form4: Connected Graphs. Three graphs over the same x range; each passes its crosshair to the
''' others with AddDelegateCrossHairs, so moving the mouse in one shows the line in all three.
''' </summary>
Public Class GraphExampleForm4
#Region " Class Level Variables"
    Private Graph1 As cGraph, Graph2 As cGraph, Graph3 As cGraph
#End Region

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)
        Me.InitializeComponent()
    End Sub

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Displacement, velocity and acceleration of a harmonic motion over one second.
        Dim t(200) As Double, d(200) As Double, v(200) As Double, a(200) As Double
        Dim w As Double = 2.0# * Math.PI
        For i As Integer = 0 To 200
            t(i) = i / 200.0#
            d(i) = Math.Sin(w * t(i))
            v(i) = w * Math.Cos(w * t(i))
            a(i) = -w * w * Math.Sin(w * t(i))
        Next

        Graph1 = NewConnectedGraph(picBox1, "Displacement", t, d, Color.Blue)
        Graph2 = NewConnectedGraph(picBox2, "Velocity", t, v, Color.Green)
        Graph3 = NewConnectedGraph(picBox3, "Acceleration", t, a, Color.Red)
        ' The graphs share the time axis, so only the bottom one names it.
        Graph3.XAxis.Label.Visible = True

        ' A graph draws the crosshairs handed to it and redraws the graphs it hands its own to,
        ' so every graph is linked to each of the others.
        Dim graphs() As cGraph = {Graph1, Graph2, Graph3}
        For i As Integer = 0 To graphs.Length - 1
            For j As Integer = 0 To graphs.Length - 1
                If i <> j Then graphs(i).AddDelegateCrossHairs(graphs(j))
            Next
        Next
    End Sub

    Private Function NewConnectedGraph(ByVal picBox As PictureBox, ByVal name As String, ByRef x() As Double, ByRef y() As Double, ByVal lineColor As Color) As cGraph
        Dim MyGraph As New cGraph(Me, picBox, name & " Graph Properties", True, "", "Time")
        ' As in fDisplayGraphBase, the graph belongs to the current object model, which its dialogs
        ' need.
        MyGraph.Container = xApplication.ObjectModel
        Dim PlotIndex As Integer
        Call MyGraph.AddPlotFunction(PlotIndex)
        With MyGraph.PlotFunction(PlotIndex)
            Call .SetPoints(x, y)
            .LegendText = name
            .LineColor = lineColor
            .LineWidth = 2
        End With
        ' Legends of one width keep the three plot areas above each other.
        MyGraph.Legend.HeaderVisible = False
        MyGraph.Legend.IsFixedWidth = True
        MyGraph.Legend.FixedWidthInPixels = 110
        MyGraph.XAxis.Min = 0
        MyGraph.XAxis.Max = 1
        With MyGraph.MouseCrossHairs
            .CrossHairType = cGraph.eMouseCrossHairType.Vertical
            .LineColor = Color.Black
            .LineWidth = 1
            .VisibleWhenMouseLeavesPlotArea = False
        End With
        MyGraph.MouseEventsActive = True
        MyGraph.SetCoordinatesLabel(Me.lblCoordinates)
        Return MyGraph
    End Function
End Class
