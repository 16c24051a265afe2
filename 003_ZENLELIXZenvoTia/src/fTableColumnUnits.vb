Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports ZENLELIX.Units

''' <summary>
''' Dialog that edits the units and formatting of one table column through a PropertyGrid bound to a
''' cTableUnitsChange.
''' </summary>
Public Class fTableColumnUnits : Inherits fPropGridBase
#Region " variables "
  Private m_TableUnitsChange As cTableUnitsChange
  Private m_ColumnName As String 'column name cannot be changed
#End Region

#Region " constructor and form stuff "
  'show forms that use PropertyGrids on the right monitor: this is set in the properties of the project
  'show dialogs centered onscreen   : this is set in the properties of each form.
  'graphics windows (forms) "fill to form" : this is set using the control's properties and the alignment property.
  ''' <summary>
  ''' Constructor that sets the model reference.
  ''' </summary>
  ''' <param name="tableUnitsChange">The cTableUnitsChange that this instance can modify.</param>
  ''' <param name="columnName">The column name whose data items can be edited.</param>
  Public Sub New(ByVal tableUnitsChange As cTableUnitsChange, ByVal columnName As String)
    ' tableUnitsChange must not be Nothing, because its Model is read before any check.
    MyBase.New(tableUnitsChange.Model)

    'set local values
    m_TableUnitsChange = tableUnitsChange
    m_ColumnName = columnName
  End Sub
#End Region

#Region " action routines "
  ''' <summary>
  ''' Fill the form with current controls.
  ''' </summary>
  Protected Overrides Sub InitializeForm()
    'check the data
    If m_TableUnitsChange Is Nothing Then Throw New cException(cException.eType.NullPointer, "m_TableUnitsChange was not specified")

    'update controls
    Me.Text = cI18N.GT("Units and Formatting Data", "fTableColumnUnits") &
          ":" & Space(2) & m_ColumnName
    ' The undo text includes the column name from the title.
    m_UndoText = Me.Text
    Me.Height = 450
    Me.Width = 350
    ' The checkbox is hidden because expand and collapse are offered in the toolstrip dropdown
    ' added by SetToolStrip.
    chkExpand.Visible = False

    SetToolStrip()
    SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(PropertyGrid1, 60)

    'update the controls
    PropertyGrid1.SelectedObject = m_TableUnitsChange
  End Sub

  ''' <summary>
  ''' Fills our PropertyGrid's tool strip with menu items specific to that propertygrid.
  ''' </summary>
  Protected Overrides Sub SetToolStrip()
    MyBase.SetToolStrip()

    'add the buttons we need to the toolstrip
    cmdCollapseExpand = New ToolStripDropDownButton
    cmdCollapseExpand.Name = "cmdCollapseExpand"
    cmdCollapseExpand.Image = My.Resources.tsExpandCollapse
    cmdCollapseExpand.ToolTipText = cI18N.GT("Toggles between 'Collapse All', 'Expand to Defaults' and 'Expand All'", "fTableColumnUnits")
    cmdCollapseExpand.DropDownItems.Add(m_CollapseAll)
    cmdCollapseExpand.DropDownItems.Add(m_ExpandToDefaults)
    cmdCollapseExpand.DropDownItems.Add(m_ExpandAll)
    ' The dropdown items have no images, so the image margin is removed.
    DirectCast(cmdCollapseExpand.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
    m_PropertyGridToolStrip.Items.Add(cmdCollapseExpand)

    'the following routine sets the alpha value to 0, appropriate for displaying this toolstrip on top of a propertygrid.
    xUtilities.SetToolStripImageTransparentColorToWhite(m_PropertyGridToolStrip)
  End Sub

  ''' <summary>
  ''' Handle a change in a property value.
  ''' </summary>
  Protected Overrides Sub PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs)
    'tell PropertyGrid Manager that this is okay
    m_TableUnitsChange.PropertyValueChanged(s, e)
  End Sub
#End Region

End Class 'end class fTableColumnUnits
