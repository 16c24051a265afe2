' Shows a working copy of a model's data set in a grid, one table at a time, and commits or
' discards the user's edits. SetDataSet must run before the form loads, because Me_Load exits
' early when no data set is present. Selecting a table in cboTable rebinds BindingSource1, applies
' the table's cTable settings (filter, column order, visibility, read-only) and recomputes
' editability in SetEditingOption. CheckCommitChanges runs whenever a table is left, editing is
' switched off, or Commit, OK or Cancel is used. m_PreviousTableName, m_Table and SkipEvent are
' shared between these handlers, so their order of assignment matters.
Option Explicit On

Partial Public Class fTableDisplay
    Inherits ZENLELIX.ZenvoTia.fFormBase

#Region " Private Declarations and Form-Related Code"

    ''' <summary>
    ''' Shared, so the alternating-row setting is common to every instance of this form;
    ''' SetAlternateRowBackColor and SetMenuItems read it.
    ''' </summary>
    Private Shared m_AlternateRowBackColors As Boolean = True

    Public Sub New(ByVal model As cModel)
        ' This call is required by the Windows Form Designer.
        MyBase.New(model)
        InitializeComponent()
        ' cboBox is built here rather than by the designer and is handed datGrid. It is added last
        ' and brought to front so it draws above the grid.
        Me.cboBox = New ZENLELIX.ZenvoTia.cComboBox(Me.datGrid)
        Me.cboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBox.FormattingEnabled = True
        Me.cboBox.Location = New System.Drawing.Point(433, 257)
        Me.cboBox.Name = "cboBox"
        Me.cboBox.Size = New System.Drawing.Size(126, 21)
        Me.Controls.Add(Me.cboBox)
        Me.cboBox.BringToFront()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        Me.FormLoading = True

        m_UndoText = "Edit Tables"

        CenterForm()

        ' Runs only when DPI scaling is not 100%. At 125% dpiScaleX is 1.25, so cboTable keeps a
        ' 16.25 px right margin and chkEdit sits directly to its left.
        If Math.Abs(1 - dpiScaleX) > 0.000001 Then ' 125%?
            cboTable.Left = Me.Width - cboTable.Width - (13 * dpiScaleX)
            chkEdit.Left = cboTable.Left - chkEdit.Width
        End If

        ' OK and Cancel stay on the form but are placed far outside the visible area.
        cmdOK.Left = -1000
        cmdCancel.Left = cmdOK.Left
        datGrid.RowHeadersWidth = 30 * dpiScaleX
        datGrid.RowTemplate.Height = datGrid.RowTemplate.Height - 4

        BindingNavigator1.DeleteItem.Visible = False
        BindingNavigator1.AddNewItem.Visible = False
        BindingNavigator1.GripStyle = ToolStripGripStyle.Hidden

        'call sub to set the row headers visible/not visible
        m_RowHeadersVisible = Not (m_RowHeadersVisible)
        OptionsRowHeadersVisible_Click(Nothing, Nothing)

        ' With no data set or no tables, the form shows an empty grid and nothing is bound.
        If m_DataSet Is Nothing Then Exit Sub
        If (m_DataSet.Tables.Count = 0) Then Exit Sub

        datGrid.DataSource = BindingSource1
        BindingNavigator1.BindingSource = BindingSource1
        ' BindingSource1 points at the whole data set, and DataMember picks the table later in
        ' cboTable_SelectedIndexChanged.
        BindingSource1.DataSource = m_DataSet

        cboTable.Sorted = True
        cboTable.Items.Clear()
        With m_DataSet
            For i As Integer = 0 To .Tables.Count - 1
                cboTable.Items.Add(.Tables(i).TableName)
            Next i
        End With
        ' Because the list is sorted, index 0 is the alphabetically first table. Setting it raises
        ' cboTable_SelectedIndexChanged, which performs the first binding.
        If cboTable.Items.Count > 0 Then cboTable.SelectedIndex = 0

        txtDescription.BackColor = Me.BackColor
        Me.MaximizeBox = True 'allows resizing of form

        'set autosize to opposite of what it really is so routine will produce desired result
        m_AutoSizeColumns = Not (m_AutoSizeColumns)
        OptionsAutosizeColumnWidth_Click(Nothing, Nothing)
        Me.FormLoading = False
        SetInfoString()
        TableDisplayForm_Resize(Nothing, Nothing)
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        CheckCommitChanges()
        DoFormOK()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        CheckCommitChanges()
        DoFormCancelled()
    End Sub

    Private Sub cboTable_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboTable.SelectedIndexChanged

        ToolTipComboBox(ToolTip1, sender)

        If (cboTable.SelectedIndex = -1) Then Exit Sub

        Me.cboBox.Visible = False

        ' m_PreviousTableName is empty on the first selection, so there is no outgoing table to
        ' detach or commit.
        If Not (m_PreviousTableName = "") Then

            If Not (datGrid.ReadOnly) Then

                ' Detaches the handlers that keep cmdCommit.Enabled in step with the outgoing
                ' table.
                RemoveHandler m_DataSet.Tables(m_PreviousTableName).RowChanged, AddressOf RowChanged
                RemoveHandler m_DataSet.Tables(m_PreviousTableName).ColumnChanged, AddressOf ColumnChanged

                ' Must run before m_PreviousTableName and m_Table are reassigned below, because
                ' CheckCommitChanges works on the outgoing table through both.
                CheckCommitChanges()

            End If

            ' Stores the outgoing table's cTable, with any settings changed while it was shown,
            ' back under "TableData".
            Call FillExtendedProperties(m_PreviousTableName)

        End If

        m_PreviousTableName = cboTable.Text
        ' Each DataTable carries its cTable under the "TableData" extended property. SetDataSet
        ' relies on the same key.
        m_Table = CType(m_DataSet.Tables(cboTable.Text).ExtendedProperties.Item("TableData"), cTable)
        filterString = m_Table.FilterString
        FillConvertedConditionalFormatValues()
        SetConditionalFormatExistsFlag()
        SetAlternateRowBackColor()
        ' SkipEvent marks the reset below so that handlers checking it, such as
        ' chkEdit_CheckedChanged, ignore the churn.
        SkipEvent = True
        ' Filter and sort are cleared before DataMember changes so that expressions written for
        ' the old table are not applied to the new table's columns.
        BindingSource1.Filter = ""
        BindingSource1.Sort = ""
        BindingSource1.DataMember = ""
        If (m_Table.PercentageFilter.PercentageFilterType = cTablePercentageFilter.eTablePercentageFilterType.None) Then
            BindingSource1.DataMember = cboTable.Text
        Else
            Call CreatePercentageFilter()
            ' With a percentage filter, the grid binds to the table named "PF" plus the table name
            ' (for example "PFResults" for "Results"). CreatePercentageFilter is called just
            ' before this.
            BindingSource1.DataMember = "PF" & cboTable.Text
        End If
        ' Clearing and resetting the grid's DataSource makes it regenerate its columns for the new
        ' DataMember.
        datGrid.DataSource = Nothing
        datGrid.DataSource = BindingSource1
        BindingSource1.Filter = filterString 'criteria for filtering rows
        BindingSource1.Sort = sortString
        SkipEvent = False
        Text = "Table:" & Space(2) & cboTable.Text
        Call SetEditingOption(False)
        For iCol As Integer = 0 To datGrid.Columns.Count - 1
            ' The caption comes from FillDataTable, which may append a line feed and the units to
            ' the column name, giving a two-line header.
            datGrid.Columns(iCol).HeaderText = m_DataSet.Tables(cboTable.Text).Columns(datGrid.Columns(iCol).Name).Caption
            datGrid.Columns(iCol).HeaderCell.style.alignment = DataGridViewContentAlignment.BottomCenter
        Next
        ' Mono does not grow the headers to the name and units lines (ColumnHeadersHeightSizeMode
        ' AutoSize); .NET, which does, keeps this height aside.
        datGrid.ColumnHeadersHeight = 2 * datGrid.ColumnHeadersDefaultCellStyle.Font.Height + 10

        ' For each display position 0..n-1, this finds the cColumn with that ColumnDisplayIndex
        ' and the grid column with the same name (case-insensitive). It then applies position,
        ' visibility and read-only. Grid columns that match no cColumn keep their generated
        ' settings.
        For colIndex As Integer = 0 To m_Table.ColumnCollection.Count - 1
            For Each col As cColumn In m_Table.ColumnCollection
                If (col.ColumnDisplayIndex = colIndex) Then
                    For iCol As Integer = 0 To datGrid.Columns.Count - 1
                        If (StrComp(col.Name, datGrid.Columns(iCol).Name, CompareMethod.Text) = 0) Then
                            datGrid.Columns(iCol).DisplayIndex = colIndex
                            datGrid.Columns(iCol).Visible = col.ColumnVisible
                            datGrid.Columns(iCol).ReadOnly = col.IsReadOnly
                            Exit For
                        End If
                    Next iCol
                    Exit For
                End If
            Next col
        Next colIndex

        ' Int32 and Double columns are right-aligned; every other type is centered.
        For iColumnIndex As Integer = 0 To datGrid.Columns.Count - 1
            If (datGrid.Columns(iColumnIndex).ValueType Is GetType(Int32)) Then
                datGrid.Columns.Item(iColumnIndex).DefaultCellStyle.Alignment = _
                    DataGridViewContentAlignment.MiddleRight
            ElseIf (datGrid.Columns(iColumnIndex).ValueType Is GetType(Double)) Then
                datGrid.Columns.Item(iColumnIndex).DefaultCellStyle.Alignment = _
                    DataGridViewContentAlignment.MiddleRight
            Else
                datGrid.Columns.Item(iColumnIndex).DefaultCellStyle.Alignment = _
                    DataGridViewContentAlignment.MiddleCenter
            End If
        Next iColumnIndex
        'display current table selected
        FillDataTable(cboTable.Text)
        ' Marks the newly shown table's rows unchanged, so HasChanges reflects only edits made
        ' after this point.
        m_DataSet.Tables(cboTable.Text).AcceptChanges()
        SetMenuItems()
        SetInfoString()
        datGrid.Refresh()

    End Sub

    Public Sub CheckCommitChanges(Optional sender As Object = Nothing)
        ' Both EndEdit calls push any cell still being edited into its DataRow before HasChanges
        ' is checked.
        datGrid.EndEdit()
        BindingSource1.EndEdit()
        Dim dt As cDataTable
        dt = m_DataSet(m_PreviousTableName)
        ' m_Table.DataTable is refreshed from the current table on every call, even when nothing
        ' changed; ImportTable reads from it.
        m_Table.DataTable = dt.CopyExtended
        ' HasChanges covers the whole data set. Nothing is committed or rejected while the grid is
        ' read-only.
        If m_DataSet.HasChanges And Not datGrid.ReadOnly Then
            Dim bDoChanges As Boolean = False
            ' Only the Commit button passes itself as sender, which skips the Yes/No prompt. Every
            ' other caller asks first.
            If Not sender Is Nothing Then
                If (sender.Equals(cmdCommit)) Then bDoChanges = True
            End If
            If Not bDoChanges Then
                Dim strLabel As String = "Do you want to commit the changes in the current table?" & vbLf & vbLf & m_PreviousTableName
                bDoChanges = cPgmMsgBox.Display(strLabel, MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes
            End If
            If bDoChanges Then
                ' The undo stack count is compared before and after ImportTable, and
                ' Model.CheckSelf runs only when entries were added. For example, 5 before and 6
                ' after triggers it.
                Dim prevUndoStackCount As Integer = Model.UndoStackCount
                ' Clearing the messages first means the dialog below shows only messages produced
                ' by this import. It appears even when ImportTable returns False.
                Model.Messages.Clear()
                If m_Table.ImportTable(m_UndoGroupDelegate) Then
                    'AcceptChanges
                    m_DataSet.AcceptChanges()
                    Dim postUndoStackCount As Integer = Model.UndoStackCount
                    If (postUndoStackCount > prevUndoStackCount) Then
                        Model.CheckSelf()
                    End If
                End If
                If (Model.Messages.Count > 0) Then
                    Dim f As New ZENLELIX.ZenvoTia.fMessages(Model)
                    f.Text = ZENLELIX.ZenvoTia.cI18N.GT("Interactive Table Messages", "fTableDisplay")
                    f.ShowDialog()
                    f.Dispose()
                End If
            Else
                ' Reject Changes (i.e. do not commit back to the main Model)
                m_Table.DataTable.RejectChanges()
                m_DataSet.RejectChanges()
                If (m_UndoGroupDelegate IsNot Nothing) Then
                    For i As Integer = 0 To m_AddedIndexList.Count - 1
                        m_UndoGroupDelegate.Invoke.Add(New cUndoKill(m_Table.TableSourceCollection, m_AddedIndexList.Item(i)(0)))
                    Next
                End If
            End If
            ' The added-index list is emptied on both the commit path and the reject path.
            m_AddedIndexList.Clear()
        End If
    End Sub

    ''' <summary>
    ''' m_EditOption combines the user's choice (enabled or disabled) with whether editing is
    ''' possible, and only the "possible" half is updated here. For example,
    ''' EditEnabledAndEditPossible under WhenModelUnlocked with a locked model becomes
    ''' EditEnabledAndEditNOTPossible. Unlocking the model later restores editing.
    ''' </summary>
    Private Sub SetEditingOption(ByVal clearFiltersAndSorts As Boolean)
        'get and set appropriate editable option
        Dim editable As Boolean
        Select Case m_Table.EditableType
            Case cTable.eEditable.Never
                editable = False
            Case cTable.eEditable.Always
                editable = True
            Case cTable.eEditable.WhenModelUnlocked
                editable = Not (Model.IsLocked)
        End Select

        chkEdit.Visible = editable
        EditMenu.Visible = editable

        If (editable) Then
            Select Case m_EditOption
                Case eEditOption.EditDisabledAndEditNOTPossible
                    m_EditOption = eEditOption.EditDisabledAndEditPossible
                Case eEditOption.EditEnabledAndEditNOTPossible
                    m_EditOption = eEditOption.EditEnabledAndEditPossible
            End Select
        Else
            Select Case m_EditOption
                Case eEditOption.EditDisabledAndEditPossible
                    m_EditOption = eEditOption.EditDisabledAndEditNOTPossible
                Case eEditOption.EditEnabledAndEditPossible
                    m_EditOption = eEditOption.EditEnabledAndEditNOTPossible
            End Select
        End If
        ' The grid is writable in exactly one of the four states.
        datGrid.ReadOnly = (m_EditOption <> fTableDisplay.eEditOption.EditEnabledAndEditPossible)

        'turn on or off edit and filter, sort menu options
        Dim bEditMenuVisible As Boolean = ((m_EditOption = eEditOption.EditEnabledAndEditPossible) And (m_Table.OKToDeleteRecords))
        EditSeparator1.Visible = bEditMenuVisible
        EditAddNewRow.Visible = bEditMenuVisible
        EditAddCopyOfRow.Visible = bEditMenuVisible
        EditSeparator2.Visible = bEditMenuVisible
        EditDeleteRow.Visible = bEditMenuVisible
        bEditMenuVisible = ((m_EditOption = eEditOption.EditEnabledAndEditPossible))
        EditSeparator3.Visible = bEditMenuVisible
        EditCommitChanges.Visible = bEditMenuVisible
        cmdCommit.Visible = bEditMenuVisible
        bEditMenuVisible = (m_EditOption <> eEditOption.EditEnabledAndEditPossible)
        FilterMenu.Visible = bEditMenuVisible
        SortMenu.Visible = bEditMenuVisible

        Dim sortMode As DataGridViewColumnSortMode = DataGridViewColumnSortMode.Automatic
        ' Column-header sorting is disabled while editing and automatic otherwise.
        If (m_EditOption = eEditOption.EditEnabledAndEditPossible) Then sortMode = DataGridViewColumnSortMode.NotSortable
        For iCol As Integer = 0 To datGrid.Columns.Count - 1
            datGrid.Columns(iCol).SortMode = sortMode
        Next

        'clear any filters, sorts, etc.
        If (clearFiltersAndSorts) Then
            SkipEvent = True
            If (Not (FilterString = "")) Then Call FilterRemoveFilter_Click(Nothing, Nothing)
            If Not (m_Table.PercentageFilter.PercentageFilterType = cTablePercentageFilter.eTablePercentageFilterType.None) Then Call FilterRemovePercentageFilter_Click(Nothing, Nothing)
            If (Not (SortString = "")) Then Call SortRemoveSort_Click(Nothing, Nothing)
            SkipEvent = False
        End If

        'set image for editing mode option
        Select Case m_EditOption
            Case eEditOption.EditDisabledAndEditPossible
                SkipEvent = True
                ' SkipEvent stops chkEdit_CheckedChanged from re-entering this method when the
                ' check is set in code.
                chkEdit.Checked = False
                SkipEvent = False
                EditEditingEnabled.Image = New Bitmap(16, 16)
            Case eEditOption.EditEnabledAndEditPossible
                SkipEvent = True
                chkEdit.Checked = True
                SkipEvent = False
                EditEditingEnabled.Image = My.Resources.miCheckBox16
        End Select

        ' Handlers are removed before being added so repeated calls never attach them twice.
        ' Removing a handler that is not attached does nothing.
        RemoveHandler m_DataSet.Tables(cboTable.Text).RowChanged, AddressOf RowChanged
        RemoveHandler m_DataSet.Tables(cboTable.Text).ColumnChanged, AddressOf ColumnChanged
        If (Not (datGrid.ReadOnly)) Then
            AddHandler m_DataSet.Tables(cboTable.Text).RowChanged, AddressOf RowChanged
            AddHandler m_DataSet.Tables(cboTable.Text).ColumnChanged, AddressOf ColumnChanged
            cmdCommit.Enabled = m_DataSet.HasChanges()
        End If

        SetInfoString()
        SetMenuItems()
        Me.cboBox.Visible = False
        Me.cboBox.Tag = Nothing
        Me.cboBox.Items.Clear()
    End Sub

    Private Sub RowChanged(sender As Object, e As System.Data.DataRowChangeEventArgs)
        ' Keeps the Commit button enabled only while the data set holds uncommitted changes.
        cmdCommit.Enabled = m_DataSet.HasChanges
    End Sub

    Private Sub ColumnChanged(sender As Object, e As System.Data.DataColumnChangeEventArgs)
        cmdCommit.Enabled = m_DataSet.HasChanges
    End Sub

    Private Sub SetAlternateRowBackColor()
        If (m_AlternateRowBackColors) Then
            datGrid.AlternatingRowsDefaultCellStyle.BackColor = Color.LightGray
        Else
            datGrid.AlternatingRowsDefaultCellStyle.BackColor = datGrid.DefaultCellStyle.BackColor
        End If
    End Sub

    Private Sub FillExtendedProperties(ByVal TableName As String)
        'for the table being passed in, fill in all extended property data
        With m_DataSet.Tables(TableName)
            ' Writes m_Table back, so it must still refer to this table's cTable when called.
            .ExtendedProperties.Item("TableData") = m_Table
        End With
    End Sub

    Public Sub SetDataSet(ByVal OneDataSet As cDataSet, Optional UndoGroupDelegate As Func(Of cUndoGroup) = Nothing)
        'make a copy of the dataset
        m_DataSet = OneDataSet.CopyExtended
        m_DataSet.AcceptChanges()
        'write copies of group and table objects to extended properties so they will be passed along
        'with the DataSet. 1/14/09

        If (UndoGroupDelegate Is Nothing) Then
            m_UndoGroupDelegate = Me.UndoGroupDelegate
        Else
            m_UndoGroupDelegate = UndoGroupDelegate
        End If

        ' For each table, m_Table is set before FillDataTable because FillDataTable reads it.
        ' After the loop m_Table refers to the last table until a selection reassigns it.
        For iTable As Integer = 0 To m_DataSet.Tables.Count - 1
            m_Table = CType(m_DataSet.Tables(iTable).ExtendedProperties.Item("TableData"), cTable)
            Call FillDataTable(m_DataSet.Tables(iTable).TableName)
            'if none of the columns has a value in the table, set all to visible and display all
            Dim allColsNotVisible As Boolean = False
            ' A column is shown only if a value was filled in it. The flag turns True once any
            ' column is visible; if none is, every column is shown instead.
            For Each col As cColumn In m_Table.ColumnCollection
                col.ColumnVisible = col.ValueWasFilledInColumn
                If (col.ColumnVisible) Then allColsNotVisible = True
            Next
            If (Not allColsNotVisible) Then
                For Each col As cColumn In m_Table.ColumnCollection
                    col.ColumnVisible = True
                Next
            End If
        Next iTable
    End Sub

    Private Sub FillDataTable(ByVal DataTableName As String, Optional ByVal FillSingleColumn As Integer = -1)
        'programmer's note: 3/22/13
        'this routine no longer fills actual cell values with units, instead it appends the units
        'to the column caption for convenience. This allows cell values to be numeric and sortable.
        Dim nCol As Integer
        Dim FirstColumnToFill As Integer = 0
        Dim LastColumnToFill As Integer = m_DataSet.Tables.Item(DataTableName).Columns.Count - 1
        'if desired, set column range to fill to one column only
        If ((FillSingleColumn >= 0) And (FillSingleColumn <= m_DataSet.Tables.Item(DataTableName).Columns.Count - 1)) Then
            FirstColumnToFill = FillSingleColumn
            LastColumnToFill = FillSingleColumn
        End If

        'fill in units first, if used in table
        If (m_Table.UnitsTextExistsAnywhereInTable) Then
            ' iRow indexes columns. Each caption becomes the column name, a line feed, then the
            ' units, so cell values stay numeric and sortable.
            For iRow As Integer = FirstColumnToFill To LastColumnToFill
                nCol = -1
                For Each col As cColumn In m_Table.ColumnCollection
                    If (StrComp(col.Name, m_DataSet.Tables.Item(DataTableName).Columns(iRow).ColumnName, CompareMethod.Text) = 0) Then
                        Dim units = GetUnitsStringForColumn(col, True)
                        m_DataSet.Tables.Item(DataTableName).Columns.Item(iRow).Caption = m_DataSet.Tables.Item(DataTableName).Columns(iRow).ColumnName & vbLf & units
                        Exit For
                    End If
                Next col
            Next iRow
        End If

    End Sub

    Private Sub SetMenuItems()
        If (m_AutoSizeColumns) Then
            OptionsAutosizeColumnWidth.Image = My.Resources.miCheckBox16
        Else
            ' When an option is off, a blank 16x16 bitmap replaces the check image.
            Dim bm As New Bitmap(16, 16)
            OptionsAutosizeColumnWidth.Image = bm
        End If
        If (m_RowHeadersVisible) Then
            OptionsRowHeadersVisible.Image = My.Resources.miCheckBox16
        Else
            Dim bm As New Bitmap(16, 16)
            OptionsRowHeadersVisible.Image = bm
        End If
        If (m_AlternateRowBackColors) Then
            OptionsAlternateRowBackcolors.Image = My.Resources.miCheckBox16
        Else
            Dim bm As New Bitmap(16, 16)
            OptionsAlternateRowBackcolors.Image = bm
        End If

        ' Each Remove item appears only when there is a filter, percentage filter, sort or
        ' conditional format to remove.
        FilterRemoveSQLFilter.Visible = Not (Trim(FilterString) = "")
        FilterRemovePercentageFilter.Visible = Not (m_Table.PercentageFilter.PercentageFilterType = cTablePercentageFilter.eTablePercentageFilterType.None)
        SortRemoveSort.Visible = Not (Trim(SortString) = "")
        OptionsSetAllColumnsVisible.Visible = SomeColumnsAreNotVisible()
        OptionsResetColumnOrder.Visible = ColumnsAreSorted()
        OptionsSeparator3.Visible = ColumnsAreSorted()
        FormatRemoveConditionalFormat.Visible = m_Table.ConditionalFormatExists

    End Sub

    Private Sub chkEdit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEdit.CheckedChanged
        If SkipEvent Then Exit Sub
        If (chkEdit.Checked) Then
            m_EditOption = fTableDisplay.eEditOption.EditEnabledAndEditPossible
        Else
            'going from editable to non-editable
            CheckCommitChanges()
            m_EditOption = fTableDisplay.eEditOption.EditDisabledAndEditPossible
        End If
        SetEditingOption(True)
    End Sub

    Private Sub cmdCommit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCommit.Click
        ' Passing cmdCommit as sender commits without the confirmation prompt.
        CheckCommitChanges(cmdCommit)
    End Sub

#End Region

End Class
