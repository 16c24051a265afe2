Option Strict On
Imports System.Reflection

Partial Public Class fTableDisplay
    Inherits fFormBase

#Region " Class Fields "

    'Private Fields 

#End Region 'Class Fields

#Region " Menu Items Event Procedures "

    ''' <summary>
    ''' Checks one pasted value for the given cell and writes it to the grid only if it passes. A
    ''' rejected value leaves the cell unchanged and adds 1 to illegalValue, so a caller can count
    ''' rejects over a whole paste.
    ''' </summary>
    Private Sub ValidatePasteItem(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal formattedValue As Object, ByRef illegalValue As Integer, ByVal myComboBox() As ComboBox)
        'Common code for determining if an item is valid, essentialy the same as validating a cell.
        Dim calculatedValue As Object = Nothing
        Dim msg As String = ""
        Dim IsOK As Boolean
        'Note - here I am not concerned about the "LinkHasBeenUpdated", as I want to break the links for paste operations.
        'Hence the dummy bool below.
        Dim DummyValueIgnored As Boolean

        ' This compares the grid column name with m_Table's column collection, so every grid
        ' column must have a cColumn of the same name.
        IsOK = ValidateDatGridCell(m_Table.ColumnCollection.Item(datGrid.Columns(columnIndex).Name), formattedValue, calculatedValue, msg)

        If IsOK Then
            If calculatedValue IsNot Nothing Then
                'Use the calculated value rather than the text value if appropriate.
                formattedValue = calculatedValue
            End If

            'If the item survived the text test (IsOK was True), then do the parsing
            'that will determine if the item is consistent with what is already in the
            'combobox for this column--hence the null comboBox below is important (the
            'cColumn.FormatNeeded property is used to determine formatting, not an
            'explicit combobox).
            Dim MyColumn As cColumn = m_Table.ColumnCollection.Item(datGrid.Columns(columnIndex).Name)
            DoCellParsing(MyColumn, formattedValue, DummyValueIgnored)

            'Don't allow user to type in a value that is not in a drop down list.
            If myComboBox(columnIndex) IsNot Nothing Then
                ' An empty drop-down list places no restriction on the entry.
                If myComboBox(columnIndex).Items.Count > 0 Then
                    If IsNumeric(formattedValue) Then
                        'A numeric entry matches a numeric combo box item of the same value,
                        'so an entry of 10 or 10.00 matches an item of 10.
                        IsOK = False 'set the flag to false, so the entry is rejected if no combo box item matches it
                        Dim Item As Object
                        ' The entry is compared by numeric value. The matching list item itself is
                        ' stored, so "10.00" is saved as the item 10.
                        Dim EntryStoA As Double = CDbl(formattedValue)

                        'Find the combobox item that matches this value
                        For i As Integer = 0 To myComboBox(columnIndex).Items.Count - 1
                            Item = myComboBox(columnIndex).Items(i)
                            If IsNumeric(Item) Then
                                If CDbl(Item) = EntryStoA Then
                                    IsOK = True
                                    formattedValue = Item
                                    Exit For
                                End If
                            End If
                        Next i
                    Else
                        ' Non-numeric entries must match a list item exactly.
                        ' ComboBox.FindStringExact ignores case when matching.
                        IsOK = (myComboBox(columnIndex).FindStringExact(CStr(formattedValue)) >= 0)
                    End If
                End If
            End If
        End If

        If IsOK Then
            datGrid(columnIndex, rowIndex).Value = formattedValue
        Else
            illegalValue += 1
        End If

    End Sub

    Private Function ValidateDatGridCell(ByVal column As cColumn, ByVal formattedValue As Object, ByRef calculatedValue As Object, ByRef msg As String) As Boolean
        ' When editing is not enabled and possible, every value is accepted without any checks,
        ' and msg and calculatedValue are left unchanged.
        If m_EditOption <> eEditOption.EditEnabledAndEditPossible Then Return True

        ' Value2TestAsString starts as text. If the calculator produces a value, it is replaced by
        ' that value, so the range checks below test the computed number: "4*2" is checked as 8.
        Dim Value2TestAsString As Object = CStr(formattedValue)  'Mostly in expected form
        msg = "" 'No initial message
        Dim IsOK As Boolean = True
        calculatedValue = Nothing

        ' Text unit types skip number parsing. The calculator settings must be set before CheckNum
        ' and CLngX/CDblX are called, because those read the units from .Settings.
        If cDisplayUnit.UnitsTypeIsText(column.Units.CurrentUnitsType) = False Then
            'If the value needs to be parsed, then set up the calculator for parsing
            With xApplication.Calculator
                .Settings.CalculatorUnitType = column.Units.CurrentUnitsType
                ' Columns that use display units take their units from the current display unit
                ' set. Other columns use their own stored units.
                If column.UseDisplayUnits Then
                    .Settings.DBInteractiveColumnUnits.Length = xApplication.ObjectModel.CurrentDisplayUnitSet.Item(column.Units.CurrentUnitsType).Length
                    .Settings.DBInteractiveColumnUnits.Force = xApplication.ObjectModel.CurrentDisplayUnitSet.Item(column.Units.CurrentUnitsType).Force
                    .Settings.DBInteractiveColumnUnits.Temperature = xApplication.ObjectModel.CurrentDisplayUnitSet.Item(column.Units.CurrentUnitsType).Temperature
                    .Settings.LengthUnitSpecial = xApplication.ObjectModel.CurrentDisplayUnitSet.Item(column.Units.CurrentUnitsType).LengthUnitSpecial
                Else
                    .Settings.DBInteractiveColumnUnits.Length = column.CurrentLengthUnit
                    .Settings.DBInteractiveColumnUnits.Force = column.CurrentForceUnit
                    .Settings.DBInteractiveColumnUnits.Temperature = column.CurrentTemperatureUnit
                    .Settings.LengthUnitSpecial = column.CurrentLengthUnitSpecial
                End If

                Dim v As String = CStr(Value2TestAsString)
                Dim IsLngType As Boolean = column.Units.CurrentUnitsType = cDisplayUnit.eType.UnitlessInteger
                Dim IsLngNoComma As Boolean = False
                If cDisplayUnit.CheckNum(v, CBool(IsLngType), CBool(IsLngNoComma)) = True Then
                    'Get a calculated value, for example, if the cell entry is "4*2", a 'calculatedValue' of 8 would be returned
                    If .Settings.IsCalculatedValue Then
                        If column.Units.CurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then
                            calculatedValue = xMath.CLngX(v)
                        Else
                            calculatedValue = xMath.CDblX(v)
                        End If
                        Value2TestAsString = calculatedValue
                    End If
                Else
                    'Illegal entry, the user can not enter a text value for a numeric value pretend we never saw the entry.
                    msg = "Illegal value!  Value ignored."
                    IsOK = False
                End If
            End With
        End If

        'If a check is not done here, and an illegal value is entered into the table the program will crash.
        If IsOK Then
            ' Range checks run only while IsOK is still True. The minimum is checked before the
            ' maximum, so msg always describes the first limit that failed.
            Select Case column.Units.MinimumValueCheck
                Case cUnitAttribute.eCheckMin.None
                    'Do nothing, there is nothing to check.
                Case cUnitAttribute.eCheckMin.CanNotBeLessThan
                    If column.Units.CurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then
                        If xMath.CLngXV(Value2TestAsString) < column.Units.MinimumValue Then IsOK = False
                    Else
                        If xMath.CDblXV(Value2TestAsString) < column.Units.MinimumValue Then IsOK = False
                    End If
                    If IsOK = False Then msg = "Value can not be less than" & Space(1) & CStr(column.Units.MinimumValue)
                Case cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo
                    If column.Units.CurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then
                        If xMath.CLngXV(Value2TestAsString) <= column.Units.MinimumValue Then IsOK = False
                    Else
                        If xMath.CDblXV(Value2TestAsString) <= column.Units.MinimumValue Then IsOK = False
                    End If
                    If IsOK = False Then msg = "Value can not be less than or equal to" & Space(1) & CStr(column.Units.MinimumValue)
            End Select
        End If
        If IsOK Then
            Select Case column.Units.MaximumValueCheck
                Case cUnitAttribute.eCheckMax.None
                    'Do nothing, there is nothing to check.
                Case cUnitAttribute.eCheckMax.CanNotBeGreaterThan
                    If column.Units.CurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then
                        If xMath.CLngXV(Value2TestAsString) > column.Units.MaximumValue Then IsOK = False
                    Else
                        If xMath.CDblXV(Value2TestAsString) > column.Units.MaximumValue Then IsOK = False
                    End If
                    If IsOK = False Then msg = "Value can not be greater than" & Space(1) & CStr(column.Units.MaximumValue)
                Case cUnitAttribute.eCheckMax.CanNotBeGreaterThanOrEqualTo
                    If column.Units.CurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then
                        If xMath.CLngXV(Value2TestAsString) >= column.Units.MaximumValue Then IsOK = False
                    Else
                        If xMath.CDblXV(Value2TestAsString) >= column.Units.MaximumValue Then IsOK = False
                    End If
                    If IsOK = False Then msg = "Value can not be greater than or equal to" & Space(1) & CStr(column.Units.MaximumValue)
            End Select
        End If
        Return IsOK
    End Function

    Private Sub FileExportCurrentTableToExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileExportCurrentTableToExcel.Click
        Dim MaxExcelRows As Integer, TablesTruncated As Integer = 0

        ' The wait cursor is reset at the end whether or not Excel started.
        SetScreenMousePointer(Cursors.WaitCursor)
        If TableLateBinding.InitializeExcelForExport(MaxExcelRows) Then
            AddOneTableToExcel(MaxExcelRows, TablesTruncated)
            TableLateBinding.ShowExcelAndKillExcelObjects()

            If TablesTruncated > 0 Then
                cPgmMsgBox.Display("Table was truncated because it has too many records for Excel.", MsgBoxStyle.Exclamation, "", False)
            End If
        End If
        SetScreenMousePointer(Cursors.Default)
    End Sub

    Private Sub FileExportCurrentTableToAccess_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileExportCurrentTableToAccess.Click
        Dim accessDatabaseName As String = ""
        Dim AccessDataTable As DataTable = Nothing

        SetScreenMousePointer(Cursors.WaitCursor)
        ' The Access database must be named and created before any table is filled. If either step
        ' fails, nothing is exported.
        If TableLateBinding.GetAccessDatabaseName(accessDatabaseName) AndAlso TableLateBinding.CreateAccessDatabase(accessDatabaseName, False) Then
            FillDataTableForExport(AccessDataTable)

            If TableLateBinding.CreateAndFillAccessTable(accessDatabaseName, cboTable.Text, AccessDataTable) Then
                TableLateBinding.SetAccessColumnCaptions(accessDatabaseName, m_Table)
                TableLateBinding.OpenAccessDatabase(accessDatabaseName, cboTable.Text)
            End If
        End If
        SetScreenMousePointer(Cursors.Default)
    End Sub

    Private Sub FileExportAllTablesToExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileExportAllTablesToExcel.Click
        Dim iTable As Integer, MaxExcelRows As Integer, TablesTruncated As Integer = 0, SaveSelectedIndex As Integer

        SaveSelectedIndex = cboTable.SelectedIndex

        SetScreenMousePointer(Cursors.WaitCursor)
        If TableLateBinding.InitializeExcelForExport(MaxExcelRows) Then
            ' Setting SelectedIndex to the value it already has raises no event. When the first
            ' table is already selected, the handler is called directly so the first export uses
            ' freshly formatted data.
            If cboTable.SelectedIndex = 0 Then cboTable_SelectedIndexChanged(Nothing, Nothing) 'SelectedIndexChangedEvent doesn't fire

            For iTable = 0 To cboTable.Items.Count - 1
                ' AddOneTableToExcel reads m_Table, BindingSource1 and cboTable.Text. It depends
                ' on this index change having reloaded all three for the table being exported.
                cboTable.SelectedIndex = iTable 'Leads to calling the SelectedIndexChangedEvent that will do the formatting
                AddOneTableToExcel(MaxExcelRows, TablesTruncated)
            Next iTable

            TableLateBinding.ShowExcelAndKillExcelObjects()

            If TablesTruncated > 0 Then
                If TablesTruncated = 1 Then
                    cPgmMsgBox.Display("1 table was truncated because it had too many records for Excel.", MsgBoxStyle.Exclamation, "", False)
                Else
                    cPgmMsgBox.Display(CStr(TablesTruncated) & Space(1) & "tables were truncated because they had too many records for Excel.", MsgBoxStyle.Exclamation, "", False)
                End If
            End If

            ' The restore is needed because the loop left the last table selected. If the saved
            ' index happens to equal the current one, no event fires, so the handler is called
            ' directly.
            If cboTable.SelectedIndex = SaveSelectedIndex Then                  'If index is same, then the SelectedIndexChange Event won't fire.
                cboTable_SelectedIndexChanged(Nothing, Nothing)                 'Make sure the table is displayed correctly.
            Else
                cboTable.SelectedIndex = SaveSelectedIndex
            End If
        End If
        SetScreenMousePointer(Cursors.Default)
    End Sub

    Private Sub FileExportAllTablesToAccess_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileExportAllTablesToAccess.Click
        Dim accessDataBaseName As String = "", SaveSelectedIndex As Integer, _
            DatabaseCreatedAndTableAdded As Boolean = False, OpenCurrentTable As Boolean = False, DataTableToFill As DataTable = Nothing

        SaveSelectedIndex = cboTable.SelectedIndex

        SetScreenMousePointer(Cursors.WaitCursor)
        If TableLateBinding.GetAccessDatabaseName(accessDataBaseName) AndAlso TableLateBinding.CreateAccessDatabase(accessDataBaseName, False) Then

            If cboTable.SelectedIndex = 0 Then cboTable_SelectedIndexChanged(Nothing, Nothing) 'SelectedIndexChangedEvent doesn't fire

            For iTable As Integer = 0 To cboTable.Items.Count - 1
                cboTable.SelectedIndex = iTable 'Leads to calling the SelectedIndexChangedEvent that will do the formatting

                FillDataTableForExport(DataTableToFill)

                If TableLateBinding.CreateAndFillAccessTable(accessDataBaseName, cboTable.Text, DataTableToFill) = True Then
                    DatabaseCreatedAndTableAdded = True
                    ' Access opens on the user's original table only when that table was actually
                    ' written. Otherwise it opens with no table named, and only if at least one
                    ' table was written.
                    If iTable = SaveSelectedIndex Then OpenCurrentTable = True
                    TableLateBinding.SetAccessColumnCaptions(accessDataBaseName, m_Table)
                End If
            Next iTable

            If OpenCurrentTable = True Then
                TableLateBinding.OpenAccessDatabase(accessDataBaseName, CStr(cboTable.Items(SaveSelectedIndex)))
            ElseIf DatabaseCreatedAndTableAdded = True Then
                TableLateBinding.OpenAccessDatabase(accessDataBaseName, "")
            End If

            ' The same restore as in the Excel export. It runs after OpenAccessDatabase, which
            ' reads the saved table name from cboTable.Items and not from the current selection.
            If cboTable.SelectedIndex = SaveSelectedIndex Then                  'If index is same, then the SelectedIndexChange Event won't fire.
                cboTable_SelectedIndexChanged(Nothing, Nothing)                 'Make sure the table is displayed correctly.
            Else
                cboTable.SelectedIndex = SaveSelectedIndex
            End If
        End If
        SetScreenMousePointer(Cursors.Default)
    End Sub

    Private Sub FileExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileExit.Click
        'There is no point in asking if you want to commit changes since any changes that might
        'have been made will be available to the parent form when the modal form is closing using the existing
        'data grid with it's binding source and that data grid is used by the parent form.
        cmdOK_Click(Nothing, Nothing)
    End Sub

    Private Sub FillDataTableForExport(ByRef MyDataTable As DataTable)
        FillExtendedProperties(cboTable.Text)
        MyDataTable = m_DataSet.Tables(cboTable.Text).Clone()
        MyDataTable.Rows.Clear()
        Dim myColumn As cColumn, MyRow As DataRow, MyDataRowView As DataRowView

        ' Rows come from BindingSource1 and not from the DataTable, so the export holds exactly
        ' the rows the filter and sort currently show.
        For Row As Integer = 0 To BindingSource1.Count - 1   'These are filtered rows
            MyDataRowView = CType(BindingSource1(Row), DataRowView)
            MyRow = MyDataTable.NewRow

            For Col As Integer = 0 To MyDataTable.Columns.Count - 1
                myColumn = m_Table.ColumnCollection.Item(MyDataTable.Columns(Col).ColumnName)

                ' Hidden columns stay empty while rows are built and are removed afterwards.
                ' Removing them first would shift the Col indices used with MyDataRowView.
                If myColumn.ColumnVisible Then
                    If cDisplayUnit.UnitsTypeIsText(myColumn.Units.CurrentUnitsType) Then
                        MyRow(Col) = MyDataRowView(Col)
                    ElseIf myColumn.Units.CurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then
                        MyRow(Col) = MyDataRowView(Col)
                    ElseIf myColumn.UseDisplayUnits Then
                        'Just use the current display units by calling the ToString Method
                        'Note - the following code uses a display unit.  If it were a calculation, we would use "What you see is what you put in".
                        'This is done because the formatting used to display values in datatables uses the ToString Method of that unit type.
                        MyRow(Col) = cDisplayUnit.GetDisplayValue(xMath.CDblXV(MyDataRowView(Col)), myColumn.Units.CurrentUnitsType)
                    Else
                        MyRow(Col) = GetConversionForUserSpecifiedUnits(MyDataRowView(Col), myColumn)
                    End If
                End If
            Next Col

            MyDataTable.Rows.Add(MyRow)
        Next Row

        'Remove invisible columns from export data table
        For Col As Integer = MyDataTable.Columns.Count - 1 To 0 Step -1
            myColumn = m_Table.ColumnCollection.Item(MyDataTable.Columns(Col).ColumnName)
            If myColumn.ColumnVisible = False Then
                MyDataTable.Columns.RemoveAt(Col)
            End If
        Next Col
    End Sub

    Private Sub AddOneTableToExcel(ByVal MaxAllowedDataRows As Integer, ByRef TableTruncated As Integer)
        Dim ExportTable As DataTable = Nothing
        Dim dataArray(,) As Object = Nothing
        Dim xlRowCount As Integer = 0
        Dim xlColumnCount As Integer = -1

        FillDataTableForExport(ExportTable)

        'Create an output array to be passed to excel
        xlRowCount = ExportTable.Rows.Count + 1
        If xlRowCount > MaxAllowedDataRows Then
            ' After capping, the array has MaxAllowedDataRows + 1 rows, of which
            ' MaxAllowedDataRows - 1 are data rows. Each call adds at most 1 to TableTruncated, so
            ' the caller gets a count of tables, not of rows.
            xlRowCount = MaxAllowedDataRows
            TableTruncated += 1 'Only truncation so far in the program, can add more later
        End If
        xlColumnCount = ExportTable.Columns.Count - 1

        ' With no visible columns xlColumnCount is -1, dataArray stays Nothing, no loop body
        ' writes to it, and Nothing is what gets passed to AddTableToExcel.
        If xlRowCount >= 0 And xlColumnCount >= 0 Then
            ReDim dataArray(xlRowCount, xlColumnCount)
        End If

        Dim RowNum As Integer = 0
        '----------------------------------------
        'Put column names in the first row
        '----------------------------------------
        For Col As Integer = 0 To ExportTable.Columns.Count - 1
            dataArray(RowNum, Col) = ExportTable.Columns(Col).ColumnName

            'Add column unit strings to second row, it is OK if table units are blank, Excel does not know the difference
            For Each myColumn As cColumn In m_Table.ColumnCollection
                ' Names are compared without regard to case, and the first matching cColumn
                ' supplies the units text.
                If StrComp(myColumn.Name, ExportTable.Columns.Item(Col).ColumnName, CompareMethod.Text) = 0 Then
                    dataArray(RowNum + 1, Col) = GetUnitsStringForColumn(myColumn, True)
                    Exit For
                End If
            Next myColumn
        Next Col

        'Fill each subsequent row including the extra units row
        RowNum = 1
        For Row As Integer = 1 To xlRowCount - 1
            RowNum += 1
            For Col As Integer = 0 To ExportTable.Columns.Count - 1
                ' Row 0 holds column names and row 1 holds units, so data row r goes to array row
                ' r + 2. For example, with 3 table rows xlRowCount is 4, the array has rows 0 to
                ' 4, and table rows 0 to 2 land in array rows 2 to 4.
                dataArray(RowNum, Col) = ExportTable.Rows(RowNum - 2).Item(Col)  'This is the actual data from the table!
            Next Col
        Next Row

        'Excel export and special formatting, if needed
        If m_Table.ConditionalFormatExists = True Then
            TableLateBinding.SetExcelConditionalFormattingParametersForCurrentTable(m_Table)
        End If
        TableLateBinding.AddTableToExcel(cboTable.Text, dataArray)
    End Sub

    Private Sub EditMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditMenu.Click
        ' A cell still being edited has not reached the DataSet yet. Ending the edit first lets
        ' HasChanges see it when the commit menu item is enabled.
        If datGrid.IsCurrentCellInEditMode Then
            datGrid.EndEdit()
            BindingSource1.EndEdit()
        End If
        EditCommitChanges.Enabled = m_DataSet.HasChanges
    End Sub

    Private Sub EditEditingEnabled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditEditingEnabled.Click
        Select Case m_EditOption
            Case eEditOption.EditDisabledAndEditPossible
                m_EditOption = eEditOption.EditEnabledAndEditPossible

            Case eEditOption.EditEnabledAndEditPossible
                ' Pending changes are offered for commit before editing is switched off. Other
                ' edit states leave m_EditOption unchanged, but the controls are still refreshed.
                CheckCommitChanges(Nothing)
                m_EditOption = eEditOption.EditDisabledAndEditPossible
        End Select

        SetEditingOption(True)
    End Sub

    Private Sub EditAddNewRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditAddNewRow.Click
        Dim ParentObjectIndex As Integer
        Dim SbcIndex As Integer = -1 'Subcollection index
        Dim ObjectToAdd As cModelBase
        Dim ABaseCollection As IBaseCollection = CType(m_Table.TableSourceCollection, IBaseCollection)

        'See notes in fFormBase.CreateCopyOfSelectedRows
        If m_UndoGroupDelegate Is Nothing Then Exit Sub

        Dim SubCollection As IBaseCollection = Nothing
        If m_Table.DataObjectSubCollectionPropertyName <> "" Then

            'Find a living object, add to subcollection of first object (they should all have one, but living is the best we can do)
            ParentObjectIndex = -1
            For i As Integer = 0 To ABaseCollection.Count - 1
                If ABaseCollection.Item(i).Alive Then
                    ParentObjectIndex = i
                    Exit For
                End If
            Next i
            ' Nothing is added if no parent object is alive.
            If ParentObjectIndex < 0 Then Exit Sub

            'Get the sub collection using reflection
            Dim MyPropertyInfo As PropertyInfo = ABaseCollection.Item(ParentObjectIndex).GetType.GetProperty(m_Table.DataObjectSubCollectionPropertyName)
            SubCollection = TryCast(MyPropertyInfo.GetValue(ABaseCollection.Item(ParentObjectIndex), New Object() {}), IBaseCollection)
        End If

        'Get the object that is being added, add it to an undo group
        ObjectToAdd = cObjectFactory.NewModelObject(m_Table.NewObjectType.ToString)
        If ObjectToAdd Is Nothing Then Exit Sub

        'Add the appropriate items to the undo collection
        If SubCollection IsNot Nothing Then
            ' For sub-collection tables, the parent is recorded as about to be modified before the
            ' object is added, so undo can restore the parent's previous state.
            m_UndoGroupDelegate().Add(New cUndoAboutToModify(ABaseCollection, ParentObjectIndex))
            SbcIndex = SubCollection.Add(ObjectToAdd)
        Else
            ' When there is no sub-collection, ParentObjectIndex is still its default 0 here.
            ' SbcIndex -1 marks a top-level add in m_AddedIndexList.
            m_UndoGroupDelegate().Add(New cUndoAdd(ABaseCollection, ObjectToAdd, ParentObjectIndex))
            SbcIndex = -1
        End If
        'Save to an integer array
        Dim MyIntArray As Integer() = {ParentObjectIndex, SbcIndex}
        ' Each entry is {parent index, sub-collection index}, with -1 as the second value for
        ' top-level adds. There is one entry per added row.
        m_AddedIndexList.Add(MyIntArray)

        'Write the new record to the database, do not need to commit
        m_Table.WriteDatabaseTableRecord(ObjectToAdd, True, True, ParentObjectIndex, SbcIndex)

        'Write the new record to the datatable, do not need to commit
        Dim NewDataTable As cDataTable = CType(m_DataSet.Tables(cboTable.Text), cDataTable)
        Dim NewDataRow As cDataRow = CType(NewDataTable.NewRow, cDataRow)
        For j As Integer = 0 To m_DataSet.Tables(cboTable.Text).Columns.Count - 1
            ' The values are taken from the last row of m_Table.DataTable. This relies on
            ' WriteDatabaseTableRecord having just appended the new record as that row.
            NewDataRow(j) = m_Table.DataTable.Rows(m_Table.DataTable.Rows.Count - 1).Item(j)
        Next
        ' Obj and the indices tie the new grid row back to its model object for later edits and
        ' deletes.
        NewDataRow.Obj = ObjectToAdd
        NewDataRow.CollectionIndex = ParentObjectIndex
        NewDataRow.SubCollectionIndex = SbcIndex
        NewDataTable.Rows.Add(NewDataRow)

        'There is no need to request a refresh as table sorting does not favor a newly added record
    End Sub

    Private Sub EditAddCopyOfRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditAddCopyOfRow.Click
        Dim SbcIndex As Integer 'Subcollection index
        ' Copies can only be added once pending changes are committed. Answering No cancels the
        ' whole copy.
        If m_DataSet.HasChanges And datGrid.ReadOnly = False Then
            Dim msg As String = "You must commit the changes in a table before adding copies of rows. Do you want to commit the changes?"
            If cPgmMsgBox.Display(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "", False) = MsgBoxResult.No Then
                Exit Sub
            Else
                CheckCommitChanges(cmdCommit)
            End If
        End If
        Dim ObjectToAdd As cModelBase, ICollection As Integer, NewDataRow As cDataRow, NewDataTable As cDataTable, SubCollection As IBaseCollection
        SbcIndex = -1
        NewDataTable = CType(m_DataSet.Tables(cboTable.Text), cDataTable)
        Dim ABaseCollection As IBaseCollection = CType(m_Table.TableSourceCollection, IBaseCollection)

        'See notes in fFormBase.CreateCopyOfSelectedRows
        If m_UndoGroupDelegate Is Nothing Then Exit Sub

        For i As Integer = 0 To datGrid.Rows.Count - 1
            For j As Integer = 0 To datGrid.Columns.Count - 1
                ' Only the first selected cell in each row triggers a copy (see the Exit For
                ' below), so a row with several selected cells is copied once.
                If datGrid.Item(j, i).Selected Then
                    ObjectToAdd = CType(CType(CType(datGrid.Rows(i).DataBoundItem, DataRowView).Row, cDataRow).Obj.Clone, cModelBase)
                    If ObjectToAdd Is Nothing Then
                        Exit For
                    End If
                    ICollection = CType(CType(datGrid.Rows(i).DataBoundItem, DataRowView).Row, cDataRow).CollectionIndex

                    ' A negative collection index stops the whole loop. Rows after it are not
                    ' copied, and cmdCommit is not updated.
                    If ICollection < 0 Then
                        Exit Sub
                    End If

                    SubCollection = Nothing
                    If m_Table.DataObjectSubCollectionPropertyName <> "" Then
                        'Get the sub collection using reflection
                        Dim MyPropertyInfo As PropertyInfo = ABaseCollection.Item(ICollection).GetType.GetProperty(m_Table.DataObjectSubCollectionPropertyName)
                        SubCollection = TryCast(MyPropertyInfo.GetValue(ABaseCollection.Item(ICollection), New Object() {}), IBaseCollection)
                    End If

                    'Add the obj to the undo group
                    If SubCollection IsNot Nothing Then
                        m_UndoGroupDelegate().Add(New cUndoAboutToModify(ABaseCollection, ICollection))
                        SbcIndex = SubCollection.Add(ObjectToAdd)
                    Else
                        m_UndoGroupDelegate().Add(New cUndoAdd(ABaseCollection, ObjectToAdd, ICollection))
                        SbcIndex = -1
                    End If

                    'Save to an integer array
                    Dim MyIntArray As Integer() = {ICollection, SbcIndex}
                    m_AddedIndexList.Add(MyIntArray)

                    'Write the new record to the database, do not need to commit
                    m_Table.WriteDatabaseTableRecord(ObjectToAdd, True, True, ICollection, SbcIndex)

                    'Write the new record to the datatable, do not need to commit
                    NewDataRow = CType(NewDataTable.NewRow, cDataRow)
                    For k As Integer = 0 To m_DataSet.Tables(cboTable.Text).Columns.Count - 1
                        NewDataRow(k) = m_Table.DataTable.Rows(m_Table.DataTable.Rows.Count - 1).Item(k)
                    Next
                    NewDataRow.Obj = ObjectToAdd
                    NewDataRow.CollectionIndex = ICollection
                    NewDataRow.SubCollectionIndex = SbcIndex
                    NewDataTable.Rows.Add(NewDataRow)
                    Exit For
                End If
            Next
        Next
        'We can not refresh the table because the object might be in a different spot in the table because the table is sorted.
        'You can however set the cmdCommit button.
        cmdCommit.Enabled = m_DataSet.HasChanges
    End Sub

    Private Sub EditDeleteRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditDeleteRow.Click
        Dim ObjectToDelete As cModelBase

        ' Rows are scanned from the bottom so RemoveAt does not shift rows that are still to be
        ' checked.
        For i As Integer = datGrid.Rows.Count - 1 To 0 Step -1
            For j As Integer = 0 To datGrid.Columns.Count - 1
                If datGrid.Item(j, i).Selected Then
                    ObjectToDelete = CType(CType(CType(datGrid.Rows(i).DataBoundItem, DataRowView).Row, cDataRow).Obj, cModelBase)
                    If ObjectToDelete Is Nothing Then
                        Exit For
                    End If
                    'Code may exist to prevent delete if object is referenced by other objects in the model.
                    If ObjectToDelete.OKToDelete Then
                        datGrid.Rows.RemoveAt(i)
                    End If
                    Exit For
                End If
            Next
        Next
        'We can not refresh the table because the object might be in a different spot in the table because the table is sorted.
        'You can however set the cmdCommit button.
        cmdCommit.Enabled = m_DataSet.HasChanges
    End Sub

    Private Sub EditCommitChanges_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditCommitChanges.Click
        cmdCommit_Click(Nothing, Nothing)
    End Sub

    Private Sub FilterApplyFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterApplySQLFilter.Click
        Dim f As New fTableFilter(Me.Model)
        Dim InitialFilterString As String

        f.SetInitializingData(m_Table)
        f.ShowDialog()
        f.Dispose()
        ' The filter is applied only if FormCancelled is False after the filter dialog closes.
        If FormCancelled = False Then
            InitialFilterString = FilterString
            Try
                ' The dialog stores the filter in m_Table in NmmC form, the units of the table's
                ' data, which is the form BindingSource.Filter needs.
                FilterString = m_Table.FilterString
                BindingSource1.Filter = FilterString
            Catch ex As Exception
                Dim msg As String = "An error occurred attempting to apply the following SQL filter:" & vbCrLf & vbCrLf & FilterString
                msg += vbCrLf & vbCrLf & ex.Message
                cPgmMsgBox.Display(msg, MsgBoxStyle.Exclamation, "", False)
                ' If the new filter cannot be applied, the previous one is restored in both
                ' places.
                m_Table.FilterString = InitialFilterString
                FilterString = InitialFilterString
                BindingSource1.Filter = FilterString
            End Try

            SetInfoString()
            SetMenuItems()
        End If
    End Sub

    Private Sub FilterRemoveFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterRemoveSQLFilter.Click
        FilterString = ""
        BindingSource1.Filter = FilterString
        m_Table.FilterString = ""

        For Each MyColumn As cColumn In m_Table.ColumnCollection
            ' The per-column helper settings are reset as well, so the filter dialog opens empty
            ' next time.
            MyColumn.FilterHelperOperator = cEnumTypeConverter.GetEnumDescription(cTable.eTableOperation.None, False)
            MyColumn.FilterHelperValue = ""
        Next

        ' The info text and menus are refreshed only when SkipEvent is False.
        If SkipEvent = False Then
            SetInfoString()
            SetMenuItems()
        End If
    End Sub

    Private Function ConvertFilterStringFromNmmC(ByVal MyFilterStringToConvert As String) As String
        Return cTable.ConvertFilterStringFromNmmC(MyFilterStringToConvert, m_Table)
    End Function

    Private Function ConvertFilterStringToNmmC(ByVal MyFilterStringToConvert As String) As String
        Return cTable.ConvertFilterStringToNmmC(MyFilterStringToConvert, m_Table)
    End Function

    Private Sub FilterApplyPercentageFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterApplyPercentageFilter.Click
        Dim IsAnyColumnNumeric As Boolean = False, NumericColumnName As String = ""
        For i As Integer = 0 To datGrid.Columns.Count - 1
            If cDisplayUnit.UnitsTypeIsText(m_Table.Column(datGrid.Columns(i).Name).Units.CurrentUnitsType) = False Then
                NumericColumnName = datGrid.Columns(i).Name
                IsAnyColumnNumeric = True
            End If
            If IsAnyColumnNumeric = True Then Exit For
        Next
        If IsAnyColumnNumeric = False Then
            'Messagebox - percentage column must be a numeric unit
            Dim msg As String = "Percentage filters can only be applied to numeric columns, not to text columns.  There are no numeric columns available in this table so the percentage filter can not be applied."
            cPgmMsgBox.Display(msg, MsgBoxStyle.Exclamation, "", False)
        Else
            ' The first non-text column in the grid becomes the default only when no column has
            ' been chosen yet. An earlier choice is kept.
            If m_Table.PercentageFilter.ColumnName = "" Then
                m_Table.PercentageFilter.ColumnName = NumericColumnName
            End If

            Dim ff As New fTablePercentageFilter(m_Table)
            ff.ShowDialog()
            ff.Dispose()
            If FormCancelled = False Then
                cboTable_SelectedIndexChanged(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub FilterRemovePercentageFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterRemovePercentageFilter.Click
        m_Table.PercentageFilter.PercentageFilterType = cTablePercentageFilter.eTablePercentageFilterType.None
        cboTable_SelectedIndexChanged(Nothing, Nothing)

        'Remove the PercentageFilter Table from the dataset so it will rebuild with no rows
        Dim MyPfTableName As String = "PF" & cboTable.Text
        If m_DataSet.Tables.Contains(MyPfTableName) Then
            m_DataSet.Tables.Remove(MyPfTableName)
        End If
    End Sub

#End Region 'Menu Items Event Procedures

End Class
