' Edits one annotation of a graph in a property grid. The constructor keeps the graph and
' annotation, and InitializeForm checks both, sets the title, size and toolstrip, and binds the
' annotation to the grid. The form does not act on edits itself. Each property change is forwarded
' to the graph's TemporaryPropertyValueChanged, and the Delete button is forwarded to the graph's
' DeleteAnnotationButton_Click, so the graph decides what a change or a deletion does.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' This form is used to enter the data values for a graph annotations
''' </summary>
''' <remarks></remarks>
Public Class fGraphAnnotationData
    Inherits fPropGridBase

    ' Members
    Private m_Graph As cGraph
    Private m_Annotation As cGraphAnnotation

    Public Sub New( _
            ByVal graph As cGraph, _
            ByVal annotation As cGraphAnnotation _
            )
        ' graph.Model is read before graph is stored, so passing Nothing fails here rather than at
        ' the check in InitializeForm.
        MyBase.New(graph.Model)

        Me.m_Graph = graph
        Me.m_Annotation = annotation
    End Sub

    Protected Overrides Sub InitializeForm()
        ' Both references must be set before the grid can be bound.
        If Me.m_Graph Is Nothing Then Throw New cException(cException.eType.InternalLogicError, "m_Graph was not specified")
        If Me.m_Annotation Is Nothing Then Throw New cException(cException.eType.InternalLogicError, "m_Annotation was not specified")

        Me.Text = cI18N.GT("Graph Annotation Data", "fGraphAnnotationData")
        ' The undo text reuses the window title.
        Me.m_UndoText = Me.Text
        Me.Height = 450
        Me.Width = 480

        Me.SetToolStrip()

        Me.SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(Me.PropertyGrid1, 60)

        ' The annotation's grid attributes are set before it becomes the SelectedObject, so the
        ' grid builds its rows with them in place.
        Me.m_Annotation.SetAttributesForPropertyGrid("")
        Me.PropertyGrid1.SelectedObject = Me.m_Annotation
    End Sub

    Protected Overrides Sub SetToolStrip()
        MyBase.SetToolStrip()

        ' Collapse/Expand
        Me.cmdCollapseExpand = New ToolStripDropDownButton
        Me.cmdCollapseExpand.Name = "cmdCollapseExpand"
        Me.cmdCollapseExpand.Image = My.Resources.tsExpandCollapse
        Me.cmdCollapseExpand.ToolTipText = cI18N.GT("Toggles between 'Collapse All', 'Expand to Defaults' and 'Expand All'", "fGraphAnnotationData")
        Me.cmdCollapseExpand.DropDownItems.Add(Me.m_CollapseAll)
        Me.cmdCollapseExpand.DropDownItems.Add(Me.m_ExpandToDefaults)
        Me.cmdCollapseExpand.DropDownItems.Add(Me.m_ExpandAll)
        ' Hides the image column of the drop-down menu.
        CType(Me.cmdCollapseExpand.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
        Me.m_PropertyGridToolStrip.Items.Add(Me.cmdCollapseExpand)

        ' Separator
        separator1 = New ToolStripSeparator
        Me.m_PropertyGridToolStrip.Items.Add(separator1)

        ' Delete button
        Me.cmdDelete = New ToolStripButton
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Image = My.Resources.tsApplyDelete
        Me.cmdDelete.ToolTipText = cI18N.GT("Delete the annotation", "fGraphAnnotationData")
        Me.m_PropertyGridToolStrip.Items.Add(Me.cmdDelete)

        ' Set tool strip image transparent colors
        xUtilities.SetToolStripImageTransparentColorToWhite(Me.m_PropertyGridToolStrip)
    End Sub

    Private separator1 As ToolStripSeparator
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on cmdDelete_Click attaches once SetToolStrip
    ''' assigns the button.
    ''' </summary>
    Private WithEvents cmdDelete As System.Windows.Forms.ToolStripButton

    Protected Overrides Sub PropertyValueChanged( _
        ByVal s As Object, _
        ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs _
        )
        ' Every grid edit goes to the graph along with the original sender and event data.
        Me.m_Graph.TemporaryPropertyValueChanged(s, e)
    End Sub

    Public Sub cmdDelete_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs _
            ) Handles cmdDelete.Click
        ' The sender passed on is the toolstrip button.
        Me.m_Graph.DeleteAnnotationButton_Click(sender, e)
    End Sub
End Class
