' Edits the named annotations of a graph as a list, using the fDefineNamed base. The overrides
' give the title and the type used for new entries, set the size and grid column widths before
' restoring saved settings, and add the name and text columns ahead of the base grid setup.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

''' <summary>
''' This form allows you to define the graph annotations.
''' </summary>
''' <remarks></remarks>
Public Class fGraphAnnotation
    Inherits fDefineNamed

    Public Sub New( _
            ByVal annotations As cGraphAnnotationCollection _
            )
        MyBase.New(annotations)
    End Sub

    Protected Overrides Sub InitializeForm()
        Me.Text = cI18N.GT("Graph Annotations", "fGraphAnnotation")
        ' New entries are created as cGraphAnnotation.
        Me.m_DefaultType = GetType(cGraphAnnotation)
    End Sub

    Protected Overrides Sub SetFormSize()
        SetFormSize(True)
        ' The 450 width is scaled by the horizontal DPI factor, e.g. a factor of 1.5 gives 675.
        Me.Width = CInt(450.0# * Me.dpiScaleX)

        ' Make the property grid column widths correct
        SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(Me.PropertyGrid1, 65)

        ' Saved settings are applied before the initial settings.
        SetFormFromSavedSettings()
        SetFormInitialSettings()
    End Sub

    Protected Overrides Sub InitializeDataGrid()
        ' The property names come from lambdas, so renaming Name or Text on cGraphAnnotation
        ' breaks the build instead of silently breaking the binding. The widths 40 and 60 split
        ' the grid between the two columns.
        Me.AddDataGridColumn("txtName", cI18N.GT("Annotation Name", "fGraphAnnotation"), 40, cReflectionHelper.GetPropertyName(Of cGraphAnnotation, String)(Function(obj) obj.Name))
        Me.AddDataGridColumn("txtText", cI18N.GT("Text", "fGraphAnnotation"), 60, cReflectionHelper.GetPropertyName(Of cGraphAnnotation, String)(Function(obj) obj.Text))
        ' The columns are added before the base setup runs.
        MyBase.InitializeDataGrid()
    End Sub
End Class
