' Lists a graph's lines in a grid of name and line type, built on the shared named-item form.
' InitializeForm sets the title and cGraphLine as the default type. SetFormSize fixes the width
' and sizes the property grid's first column, then applies saved and initial settings.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

''' <summary>
''' This form allows you to define the graph lines.
''' </summary>
''' <remarks></remarks>
Public Class fGraphLine
    Inherits fDefineNamed

    Public Sub New( _
            ByVal graphLines As cGraphLineCollection _
            )
        MyBase.New(graphLines)
    End Sub

    Protected Overrides Sub InitializeForm()
        Me.Text = cI18N.GT("Graph Lines", "fGraphLine")
        Me.m_DefaultType = GetType(cGraphLine)
    End Sub

    Protected Overrides Sub SetFormSize()
        SetFormSize(True)
        ' 450 is scaled by dpiScaleX; at 1.5 the width is 675.
        Me.Width = CInt(450.0# * Me.dpiScaleX)

        ' Make the property grid column widths correct
        SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(Me.PropertyGrid1, 65)

        SetFormFromSavedSettings()
        SetFormInitialSettings()
    End Sub

    Protected Overrides Sub InitializeDataGrid()
        Me.AddDataGridColumn("txtName", cI18N.GT("Line Name", "fGraphLine"), 40, cReflectionHelper.GetPropertyName(Of cGraphLine, String)(Function(obj) obj.Name))
        Me.AddDataGridColumn("txtLineType", cI18N.GT("Line Type", "fGraphLine"), 60, cReflectionHelper.GetPropertyName(Of cGraphLine, cGraph.eLineType)(Function(obj) obj.LineType))
        MyBase.InitializeDataGrid()
    End Sub
End Class
