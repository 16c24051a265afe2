' Lists a graph's plot functions in a grid of name and legend text, built on the shared named-item
' form. InitializeForm sets the title and cGraphPlotFunction as the default type. SetFormSize
' fixes the width and gives the property grid's first column 65 percent, then applies saved and
' initial settings.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

''' <summary>
''' This form allows you to define the graph plot functions.
''' </summary>
''' <remarks></remarks>
Public Class fGraphPlotFunction
    Inherits fDefineNamed

    Public Sub New( _
            ByVal plotFunctions As cGraphPlotFunctionCollection _
            )
        MyBase.New(plotFunctions)
    End Sub

    Protected Overrides Sub InitializeForm()
        Me.Text = cI18N.GT("Graph Plot Functions", "fGraphPlotFunction")
        Me.m_DefaultType = GetType(cGraphPlotFunction)
    End Sub

    Protected Overrides Sub SetFormSize()
        SetFormSize(True)
        Me.Width = CInt(450.0# * Me.dpiScaleX)

        ' Make the property grid column widths correct
        SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(Me.PropertyGrid1, 65)

        SetFormFromSavedSettings()
        SetFormInitialSettings()
    End Sub

    Protected Overrides Sub InitializeDataGrid()
        ' The two columns get 40 and 60 and are added before the base setup in
        ' MyBase.InitializeDataGrid runs.
        Me.AddDataGridColumn("txtName", cI18N.GT("Function Name", "fGraphPlotFunction"), 40, cReflectionHelper.GetPropertyName(Of cGraphPlotFunction, String)(Function(obj) obj.Name))
        Me.AddDataGridColumn("txtLegendText", cI18N.GT("Legend Text", "fGraphPlotFunction"), 60, cReflectionHelper.GetPropertyName(Of cGraphPlotFunction, String)(Function(obj) obj.LegendText))
        MyBase.InitializeDataGrid()
    End Sub
End Class
