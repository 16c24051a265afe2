Option Explicit On


''' <summary>Form for defining AssignSets. Relies in large part on fDefineNamed.</summary>
Public Class fAssignSet : Inherits fDefineNamed

	Sub New(assignSets As cAssignSetCollection)
		MyBase.New(assignSets)
	End Sub

	Protected Overrides Sub InitializeForm()
		Me.Text = cI18N.GT("Assignment Sets", "fAssignSet")
		m_DefaultType = GetType(cAssignSet)
		' The Add Copy button is hidden in this form.
		Me.ToolStrip1.Items("cmdAddCopy").Visible = False
		Me.PropertyGrid1.ToolbarVisible = False
	End Sub

	Protected Overrides Sub SetFormSize()
		Const iMinimumHeight As Integer = 310 ' Minimum height
		' The base sizing runs first, so the height set below replaces its default. For example,
		' at a 1.5 DPI scale the height is 465.
		SetFormSize(True)
		' Change the initial default sizes set in SetFormSize with values specific to this form.
		Me.Height = CInt(iMinimumHeight * dpiScaleY)
		' Saved settings are applied after the fixed height.
		SetFormFromSavedSettings()
		SetFormInitialSettings()
	End Sub

	Protected Overrides Sub InitializeDataGrid()
		' The columns must be added before the base sets up the grid.
		AddDataGridColumn("txtName", cI18N.GT("Assign Set", "fAssignSet"), 40, cReflectionHelper.GetPropertyName(Of cAssignSet, String)(Function(obj As cAssignSet) obj.Name))
		AddDataGridColumn("txtNotes", cI18N.GT("Notes", "fAssignSet"), 60, cReflectionHelper.GetPropertyName(Of cAssignSet, String)(Function(obj As cAssignSet) obj.Notes))
		MyBase.InitializeDataGrid()
	End Sub

	Protected Overrides Function DataGridViewNeedsToBeUpdated(sender As System.Object, e As System.Windows.Forms.PropertyValueChangedEventArgs) As Boolean
		' This always needs to be updated, since it is used to pop up the toolbar for editing.
		Return True
	End Function
End Class
