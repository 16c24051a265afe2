Imports System.IO

''' <summary>
''' Form3: Save and Retrieve. The graph's settings (title, axes, legend, plot functions, lines,
''' annotations) are written to an XML file and read back into the graph.
''' </summary>
Public Class GraphExampleForm3
#Region " Class Level Variables"
    Private Graph As cGraph
    ''' <summary>
    ''' Where Save writes and Retrieve reads; shown below the graph.
    ''' </summary>
    Private m_FileName As String = Path.Combine(Path.GetTempPath(), "GraphExample3.xml")
#End Region

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)
        Me.InitializeComponent()
    End Sub

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Graph = New cGraph(Me, picBox, "Save and Retrieve Graph Properties", True, "Saved Graph", "Time", "Amplitude")
        ' As in fDisplayGraphBase, the graph belongs to the current object model, which its dialogs
        ' need.
        Graph.Container = xApplication.ObjectModel

        ' A damped sine and its envelope over 0 to 10.
        Dim x(100) As Double, y1(100) As Double, y2(100) As Double
        For i As Integer = 0 To 100
            x(i) = i / 10.0#
            y2(i) = Math.Exp(-x(i) / 4.0#)
            y1(i) = y2(i) * Math.Sin(2.0# * x(i))
        Next

        Dim PlotIndex As Integer
        Call Graph.AddPlotFunction(PlotIndex)
        With Graph.PlotFunction(PlotIndex)
            Call .SetPoints(x, y1)
            .LegendText = "Response"
            .LineColor = Color.Blue
            .LineWidth = 2
        End With
        Call Graph.AddPlotFunction(PlotIndex)
        With Graph.PlotFunction(PlotIndex)
            Call .SetPoints(x, y2)
            .LegendText = "Envelope"
            .LineColor = Color.Red
            .DashStyle = Drawing2D.DashStyle.Dash
        End With

        ' The title and axis labels are hidden until made visible.
        Graph.Title.Visible = True
        Graph.XAxis.Label.Visible = True
        Graph.YAxis.Label.Visible = True

        With Graph.MouseCrossHairs
            .CrossHairType = cGraph.eMouseCrossHairType.Both
            .LineColor = Color.Black
            .LineWidth = 1
        End With
        Graph.SetCoordinatesLabel(Me.lblCoordinates)

        lblFile.Text = m_FileName
    End Sub

    ''' <summary>
    ''' Writes the graph's current settings, including any changed through its property grid.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim writer As New cXMLStream.cWriter(m_FileName)
        Try
            Graph.Write(writer)
        Finally
            writer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the saved settings back into the graph shown and redraws it.
    ''' </summary>
    Private Sub cmdRetrieve_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRetrieve.Click
        If Not File.Exists(m_FileName) Then
            cPgmMsgBox.Display(cI18N.GT("Nothing has been saved yet.", "GraphExampleForm3"), MsgBoxStyle.Information, "", False)
            Return
        End If
        Dim reader As New cXMLStream.cReader(m_FileName)
        Try
            Graph.Read(reader)
        Finally
            reader.Close()
        End Try
        Graph.DrawNow(True, True)
    End Sub
End Class
