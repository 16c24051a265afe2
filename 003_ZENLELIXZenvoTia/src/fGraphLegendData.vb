' Edits the legend of one graph in a property grid. The constructor keeps the graph and passes its
' model to the base form. InitializeForm checks the graph, sets a translated title (which is also
' the undo text), sets a 420 by 450 size, builds the tool strip and binds the grid to the legend.
' Edits reported to PropertyValueChanged go straight to the graph.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' This form is used to enter the data values for the graph legend
''' </summary>
''' <remarks></remarks>
Public Class fGraphLegendData
    Inherits fPropGridBase

    ' Members
    Private m_Graph As cGraph

    Public Sub New( _
            ByVal graph As cGraph _
            )
        ' graph must not be Nothing: its Model is read here, before the check in InitializeForm.
        MyBase.New(graph.Model)

        Me.m_Graph = graph
    End Sub

    Protected Overrides Sub InitializeForm()
        If Me.m_Graph Is Nothing Then Throw New cException(cException.eType.InternalLogicError, "m_Graph was not specified")

        Me.Text = cI18N.GT("Graph Legend Data", "fGraphLegendData")
        Me.m_UndoText = Me.Text
        Me.Height = 450
        Me.Width = 420

        Me.SetToolStrip()

        ' Attributes are set before SelectedObject so the grid reads them when it binds to the
        ' legend.
        Me.m_Graph.Legend.SetAttributesForPropertyGrid("")
        Me.PropertyGrid1.SelectedObject = Me.m_Graph.Legend
    End Sub

    Protected Overrides Sub SetToolStrip()
        MyBase.SetToolStrip()

        ' Collapse/Expand
        Me.cmdCollapseExpand = New ToolStripDropDownButton
        Me.cmdCollapseExpand.Name = "cmdCollapseExpand"
        Me.cmdCollapseExpand.Image = My.Resources.tsExpandCollapse
        Me.cmdCollapseExpand.ToolTipText = cI18N.GT("Toggles between 'Collapse All', 'Expand to Defaults' and 'Expand All'", "fGraphLegendData")
        Me.cmdCollapseExpand.DropDownItems.Add(Me.m_CollapseAll)
        Me.cmdCollapseExpand.DropDownItems.Add(Me.m_ExpandToDefaults)
        Me.cmdCollapseExpand.DropDownItems.Add(Me.m_ExpandAll)
        CType(Me.cmdCollapseExpand.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
        ' Added after the base items, so the button is last on the strip; the image colours are
        ' set after it so they cover it too.
        Me.m_PropertyGridToolStrip.Items.Add(Me.cmdCollapseExpand)

        ' Set tool strip image transparent colors
        xUtilities.SetToolStripImageTransparentColorToWhite(Me.m_PropertyGridToolStrip)
    End Sub

    Protected Overrides Sub PropertyValueChanged( _
            ByVal s As Object, _
            ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs _
            )
        Me.m_Graph.TemporaryPropertyValueChanged(s, e)
    End Sub
End Class
