''' <summary>
''' Builds a demo form around a single cGraph drawn in picBox. On Load it creates the graph, sets up
''' the title, legend, axes and secondary marker axes through InitializeSpecialGraphClassItems, then
''' adds two plot functions and a vertical mouse cross-hair. Each series is added by calling
''' AddPlotFunction with PlotIndex, then given its points and styling through
''' PlotFunction(PlotIndex). Secondary axis markers follow the same add-then-address pattern with
''' AddAxisData and AxisData. The Graph field must be assigned before
''' InitializeSpecialGraphClassItems runs, because that method reads it. lblCoordinates and
''' lblMaxMin are handed to the graph, and lblCoordinates is hidden at the end of Load.
''' </summary>
Public Class GraphExampleForm1
#Region " Class Level Variables"
    Private Graph As cGraph
#End Region
    Public Sub New(ByVal model As cModel)
        MyBase.New(model)
        Me.InitializeComponent()
    End Sub
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Create Graph Class

        Dim PlotIndex As Integer
        Me.MaximizeBox = True
        Me.MinimizeBox = True

        ' FormLoading is a local fixed at False, so the block below runs on every Load.
        Dim FormLoading As Boolean = False
        ' The graph must exist here, before InitializeSpecialGraphClassItems runs, because that
        ' method reads Me.Graph for every setting it makes.
        Graph = New cGraph(Me, picBox, "Moment Curvature Graph Properties")
        Graph.Container = xApplication.ObjectModel


        'Start Adding Data Points To PlotFunctions.
        If Not FormLoading Then
            Call InitializeSpecialGraphClassItems()
        End If

        ' Ten points whose y values are the squares of 0, 10, ..., 90, which is why the series is
        ' labelled Square; for example, index 3 gives 30 squared = 900. The x steps are uneven:
        ' 0.001, then 0.004, then 0.005.
        Dim x(9) As Double, y(9) As Double
        x(0) = 0.0 : y(0) = 0
        x(1) = 0.001 : y(1) = 100.0
        x(2) = 0.005 : y(2) = 400.0
        x(3) = 0.01 : y(3) = 900.0
        x(4) = 0.015 : y(4) = 1600.0
        x(5) = 0.02 : y(5) = 2500.0
        x(6) = 0.025 : y(6) = 3600.0
        x(7) = 0.03 : y(7) = 4900.0
        x(8) = 0.035 : y(8) = 6400.0
        x(9) = 0.04 : y(9) = 8100.0
        Call Graph.AddPlotFunction(PlotIndex)

        With Graph.PlotFunction(PlotIndex)
            Call .SetPoints(x, y)
            .LegendText = "Square"
            .LineColor = Color.Blue
            .LineWidth = 1
            .DashStyle = Drawing2D.DashStyle.Solid
            .ShowMarker = True
        End With

        Dim x1(2) As Double, y1(2) As Double
        x1(0) = 0 : y1(0) = 0
        x1(1) = 0.15 : y1(1) = 3000
        x1(2) = 0.3 : y1(2) = 4000
        Call Graph.AddPlotFunction(PlotIndex)

        With Graph.PlotFunction(PlotIndex)
            Call .SetPoints(x1, y1)
            .LegendText = "Pushover"
            .LineColor = Color.Magenta
            .LineWidth = 2
            .DashStyle = Drawing2D.DashStyle.Dash
            .ShowMarker = True
        End With

        With Me.Graph.MouseCrossHairs
            .CrossHairType = cGraph.eMouseCrossHairType.Vertical
            .LineColor = Color.Black
            .LineWidth = 1
            .VisibleWhenMouseLeavesPlotArea = True
        End With

        ' The label was attached to the graph in InitializeSpecialGraphClassItems and is hidden
        ' here, after all setup is done.
        lblCoordinates.Visible = False


    End Sub
    Private Sub InitializeSpecialGraphClassItems()

        Me.Graph.SetCoordinatesLabel(Me.lblCoordinates)
        Me.Graph.SetMaxMinLabel(Me.lblMaxMin)
        Dim PlotIndex As Integer
        With Graph.Title
            .Visible = True
            .Text = "My Graph"
            .TextColor = Color.Blue
        End With

        With Me.Graph.Legend
            .Visible = True
        End With

        With Me.Graph.XAxis
            .AxisType = cGraphAxis.eAxisType.Linear
            .Visible = True
            .Label.Visible = True
            .Label.Text = "Displacement"

            With .SecondaryAxis
                .Visible = True
                .Label.Visible = True
                .ReplacesPrimaryAxis = False
                .Label.Text = "Acceptance Criteria"
                ' PlotIndex is reused for each marker; every AddAxisData call is followed by
                ' AxisData(PlotIndex) to set that marker's position and text.
                Call .AddAxisData(PlotIndex)
                .AxisData(PlotIndex).AxisValue = 0.044
                .AxisData(PlotIndex).TextValue = "IO"
                Call .AddAxisData(PlotIndex)
                .AxisData(PlotIndex).AxisValue = 0.124
                .AxisData(PlotIndex).TextValue = "LS"
                .Visible = True
                Call .AddAxisData(PlotIndex)
                .AxisData(PlotIndex).AxisValue = 0.21
                .AxisData(PlotIndex).TextValue = "CP"
                .MouseTolerance = 0.001
            End With
        End With


        With Me.Graph.YAxis
            .AxisType = cGraphAxis.eAxisType.Linear
            .Visible = True
            .Label.Visible = True
            .Label.Text = "Force"

            With .SecondaryAxis
                .Visible = True
                .Label.Visible = True
                .ReplacesPrimaryAxis = False
                .Label.Text = "Force Level"
                Call .AddAxisData(PlotIndex)
                .AxisData(PlotIndex).AxisValue = 2200
                .AxisData(PlotIndex).TextValue = "Big"
                Call .AddAxisData(PlotIndex)
                .AxisData(PlotIndex).AxisValue = 4100
                .AxisData(PlotIndex).TextValue = "Bigger"
                .Visible = True
                Call .AddAxisData(PlotIndex)
                .AxisData(PlotIndex).AxisValue = 6100
                .AxisData(PlotIndex).TextValue = "Biggest"
                ' The tolerance here is 100, against 0.001 on the x secondary axis, in step with
                ' the much larger force values (up to 8100 against displacements up to 0.3).
                .MouseTolerance = 100
            End With
        End With
    End Sub
End Class
