' Builds a demo window that shows the mouse crosshair snapping onto a plotted line. On load it
' creates a cGraph drawn in picBox and adds two five-point plot functions. It then wires the
' coordinate and max/min labels, shows the legend, sets up both linear axes and a vertical black
' crosshair, and applies the snap settings last. The snap options work as a group: the type,
' direction and line type pick how the snap is found, and the point type makes the crosshair
' follow the snapped point.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Form6: Snap Example
''' </summary>
''' <remarks></remarks>
Public Class GraphExampleForm6
    Inherits fFormBase

    ' Members
    Private Graph As cGraph

    ''' <summary>
    ''' The picBox, lblCoordinates and lblMaxMin controls used in Me_Load are created by
    ''' InitializeComponent, so the Load handler can use them only because they already exist by
    ''' then.
    ''' </summary>
    Public Sub New( _
            ByVal model As cModel _
            )
        MyBase.New(model)
        ' Calling InitializeComponent is necessary.
        InitializeComponent()
    End Sub

    Private Sub Me_Load( _
            ByVal sender As Object, _
            ByVal e As System.EventArgs _
            ) Handles MyBase.Load
        ' Resizeable
        Me.MaximizeBox = True
        Me.MinimizeBox = True

        ' Create graph
        Me.Graph = New cGraph(Me, Me.picBox, "Snap Test")
        Me.Graph.Container = xApplication.ObjectModel

        ' Set data
        Dim data1X() As Double
        Dim data1Y() As Double
        ' ReDim with an upper bound of 4 gives five elements, indices 0 to 4, and the X and Y
        ' arrays are kept the same length so each index forms one point.
        ReDim data1X(4)
        ReDim data1Y(4)
        data1X(0) = 0 : data1Y(0) = 0
        data1X(1) = 4 : data1Y(1) = 3
        data1X(2) = 5 : data1Y(2) = 3
        data1X(3) = 6 : data1Y(3) = 3
        data1X(4) = 10 : data1Y(4) = 6
        Dim data1IPF As Integer
        ' data1IPF is used right after this call as the index into PlotFunction, so the settings
        ' below apply to whichever function that value addresses after the call.
        Me.Graph.AddPlotFunction(data1IPF)
        With Me.Graph.PlotFunction(data1IPF)
            .SetPoints(data1X, data1Y)
            .LegendText = "Line 1"
            .LineColor = Color.Blue
            .LineWidth = 1
            .DashStyle = DashStyle.Solid
            .ShowMarker = True
        End With
        Dim data2X() As Double
        Dim data2Y() As Double
        ReDim data2X(4)
        ReDim data2Y(4)
        data2X(0) = 0 : data2Y(0) = 0
        data2X(1) = 5 : data2Y(1) = 2
        data2X(2) = 5 : data2Y(2) = 3
        data2X(3) = 5 : data2Y(3) = 4
        data2X(4) = 10 : data2Y(4) = 6
        Dim data2IPF As Integer
        Me.Graph.AddPlotFunction(data2IPF)
        With Me.Graph.PlotFunction(data2IPF)
            .SetPoints(data2X, data2Y)
            .LegendText = "Line 2"
            .LineColor = Color.Magenta
            .LineWidth = 2
            .DashStyle = DashStyle.Dash
            .ShowMarker = True
        End With

        ' Set these after the data so autoscaling knows what to do
        Me.Graph.SetCoordinatesLabel(Me.lblCoordinates)
        Me.Graph.SetMaxMinLabel(Me.lblMaxMin)
        Me.Graph.Legend.Visible = True

        With Me.Graph.XAxis
            .AxisType = cGraphAxis.eAxisType.Linear
            .Visible = True
            .Label.Visible = True
            .Label.Text = "Displacement"
        End With
        With Me.Graph.YAxis
            .AxisType = cGraphAxis.eAxisType.Linear
            .Visible = True
            .Label.Visible = True
            .Label.Text = "Force"
        End With

        With Me.Graph.MouseCrossHairs
            ' A vertical crosshair matches the vertical snap direction set below.
            .CrossHairType = cGraph.eMouseCrossHairType.Vertical
            .LineColor = Color.Black
            .LineWidth = 1
            .VisibleWhenMouseLeavesPlotArea = True
        End With

        ' Now set the snap type to ToPlotFunctionLine.
        Me.Graph.SnapType = cGraph.eSnapType.ToPlotFunctionLine

        ' Set the type of snap.  This will be a vertical snap on the specified function.
        Me.Graph.SnapToFunctionLineDirection = cGraph.eSnapToFunctionLineDirection.Vertical
        Me.Graph.SnapToFunctionLineType = cGraph.eSnapToFunctionLineType.LineAndPoints

        ' Note that this needs to be set so that the crosshair follows the snap function.
        Me.Graph.SnapToFunctionLinePointType = cGraph.eSnapToFunctionLinePointType.ToMouseCrosshair

        ' Set colored dot
        Me.Graph.SnapFunction = 1
        ' The snapped position is marked with a green dot of 6 pixels radius.
        Me.Graph.SnapColoredDot = True
        Me.Graph.SnapColoredDotColor = Color.Green
        Me.Graph.SnapColoredDotRadiusPixels = 6
    End Sub
End Class
