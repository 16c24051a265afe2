' Edits one graph label in a property grid, in the same way as the axis editor. The constructor
' keeps the graph, the label and an optional caption. InitializeForm checks the references, picks
' the title, hides the chkExpand control, builds the toolstrip and binds the label to the grid.
' Property edits are forwarded to the graph's TemporaryPropertyValueChanged, so the graph applies
' their effect.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' This form is used to enter the data values for graph labels
''' </summary>
''' <remarks></remarks>
Public Class fGraphLabelData
    Inherits fPropGridBase

    ' Members
    Private m_Graph As cGraph
    Private m_Label As cGraphLabel
    Private m_FormCaption As String

    Public Sub New( _
            ByVal graph As cGraph, _
            ByVal label As cGraphLabel, _
            ByVal formCaption As String _
            )
        ' graph.Model is read before graph is stored, so a Nothing graph fails here.
        MyBase.New(graph.Model)

        Me.m_Graph = graph
        Me.m_Label = label
        Me.m_FormCaption = formCaption
    End Sub

    Protected Overrides Sub InitializeForm()
        If Me.m_Graph Is Nothing Then Throw New cException(cException.eType.InternalLogicError, "m_Graph was not specified")
        ' Both references must be set before the grid can be bound.
        If Me.m_Label Is Nothing Then Throw New cException(cException.eType.InternalLogicError, "m_Label was not specified")

        ' A caption that is empty or only spaces falls back to the translated default title.
        If Trim(Me.m_FormCaption) = "" Then
            Me.Text = cI18N.GT("Graph Label Data", "fGraphLabelData")
        Else
            Me.Text = Me.m_FormCaption
        End If
        Me.m_UndoText = Me.Text
        Me.Height = 450
        Me.Width = 420

        ' Hide this button
        Me.chkExpand.Visible = False

        Me.SetToolStrip()

        ' Attributes are set before binding so the grid builds its rows with them.
        Me.m_Label.SetAttributesForPropertyGrid("")
        Me.PropertyGrid1.SelectedObject = Me.m_Label
    End Sub

    Protected Overrides Sub SetToolStrip()
        MyBase.SetToolStrip()

        ' Collapse/Expand
        Me.cmdCollapseExpand = New ToolStripDropDownButton
        Me.cmdCollapseExpand.Name = "cmdCollapseExpand"
        Me.cmdCollapseExpand.Image = My.Resources.tsExpandCollapse
        Me.cmdCollapseExpand.ToolTipText = cI18N.GT("Toggles between 'Collapse All', 'Expand to Defaults' and 'Expand All'", "fGraphLabelData")
        ' The drop-down holds the base form's three collapse/expand items.
        Me.cmdCollapseExpand.DropDownItems.Add(Me.m_CollapseAll)
        Me.cmdCollapseExpand.DropDownItems.Add(Me.m_ExpandToDefaults)
        Me.cmdCollapseExpand.DropDownItems.Add(Me.m_ExpandAll)
        CType(Me.cmdCollapseExpand.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
        Me.m_PropertyGridToolStrip.Items.Add(Me.cmdCollapseExpand)

        ' Set tool strip image transparent colors
        xUtilities.SetToolStripImageTransparentColorToWhite(Me.m_PropertyGridToolStrip)
    End Sub

    Protected Overrides Sub PropertyValueChanged( _
            ByVal s As Object, _
            ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs _
            )
        ' Every edit goes to the graph unchanged.
        Me.m_Graph.TemporaryPropertyValueChanged(s, e)
    End Sub
End Class
