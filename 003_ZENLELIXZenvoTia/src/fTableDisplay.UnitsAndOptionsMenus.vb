' Handles the table display form's Units and Options menus, its right-click column popup and the
' info label tooltip. The Units actions switch columns between following the model's current
' display unit set and keeping per-column overwrites. They write the settings into the cColumn
' objects stored in each DataTable's "TableData" extended property, rebuild rows with
' FillDataTable, and re-show the selected table through cboTable_SelectedIndexChanged. Opening the
' Units menu records the column that its column-specific items later act on, while the popup uses
' a separately recorded right-clicked column index. The Options actions change grid display flags,
' column visibility and column order, matching grid columns to m_Table's columns by name so both
' stay in step. Each dialog's outcome is read from FormCancelled after the dialog closes.
Partial Public Class fTableDisplay

    Inherits fFormBase

    ''' <summary>
    ''' Judging by the member names, the ones digit is 1 when editing is disabled and the tens digit
    ''' is 1 when editing is not possible.
    ''' </summary>
    Private Enum eEditOption

        EditEnabledAndEditPossible = 0
        EditDisabledAndEditPossible = 1
        EditEnabledAndEditNOTPossible = 10
        EditDisabledAndEditNOTPossible = 11

    End Enum


#Region " Properties "

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Runs when the Units menu opens and decides whether the column-specific items appear. It
    ''' stores the index and name of the first selected cell's column in fields that the later click
    ''' handlers read. With no selection, or a text-type column, the flag stays False and all three
    ''' column items are hidden.
    ''' </summary>
    Private Sub UnitsMenu_Click(sender As Object, e As System.EventArgs) Handles UnitsMenu.Click

        Dim bShowSetDisplayUnitsOverwritesForSpecificColumn As Boolean = False

        If (datGrid.SelectedCells Is Nothing) OrElse (datGrid.SelectedCells.Count = 0) Then

            UnitsSetDisplayUnitsOverwritesForColumn.Visible = False
            UnitsSeparator2.Visible = False
            UnitsRemoveOverwritesFromCurrentColumn.Visible = False

        Else

            ' Only the first selected cell counts, so if the selection spans several columns, the
            ' items target that cell's column alone.
            m_CurrentColumnIndexForUnitsMenu = datGrid.SelectedCells(0).ColumnIndex
            m_CurrentColumnNameForUnitsMenu = datGrid.Columns(m_CurrentColumnIndexForUnitsMenu).Name

            If cDisplayUnit.UnitsTypeIsText(m_Table.ColumnCollection(m_CurrentColumnNameForUnitsMenu).Units.CurrentUnitsType) = False Then

                bShowSetDisplayUnitsOverwritesForSpecificColumn = True

            End If

        End If

        UnitsSetDisplayUnitsOverwritesForColumn.Visible = bShowSetDisplayUnitsOverwritesForSpecificColumn
        UnitsSeparator2.Visible = bShowSetDisplayUnitsOverwritesForSpecificColumn
        UnitsRemoveOverwritesFromCurrentColumn.Visible = bShowSetDisplayUnitsOverwritesForSpecificColumn

        If bShowSetDisplayUnitsOverwritesForSpecificColumn Then
            ' The captions name the column, so a column named X shows "Set Display Units
            ' Overwrites for Column X..." and "From Column X".
            UnitsSetDisplayUnitsOverwritesForColumn.Text = "Set Display Units Overwrites for Column" & Space(1) & m_CurrentColumnNameForUnitsMenu & "..."
            UnitsRemoveOverwritesFromCurrentColumn.Text = "From Column" & Space(1) & m_CurrentColumnNameForUnitsMenu
        End If

    End Sub

    ''' <summary>
    ''' Opens the global units dialog. If it is accepted, the new current display unit set is pushed
    ''' into every column of every table that still follows display units, and each table is then
    ''' regenerated. Columns whose UseDisplayUnits is False keep their overwrites.
    ''' </summary>
    Private Sub UnitsDisplayUnits_Click(sender As Object, e As System.EventArgs) Handles UnitsDisplayUnits.Click

        Dim oFormUnitsSet As fUnitsSet
        Dim iTblIndex As Integer
        Dim oTable As cTable
        Dim oColumn As cColumn

        oFormUnitsSet = New fUnitsSet(xApplication.ObjectModel)
        oFormUnitsSet.ShowDialog()
        oFormUnitsSet.Dispose()

        If FormCancelled = False Then

            ' Repaints the form after the dialog closes and before the loop over all tables
            ' begins.
            Refresh()

            xGlobal.SetScreenMousePointer(Cursors.WaitCursor)

            For iTblIndex = 0 To m_DataSet.Tables.Count - 1

                oTable = m_DataSet.Tables(iTblIndex).ExtendedProperties("TableData")

                For Each oColumn In oTable.ColumnCollection
                    If oColumn.UseDisplayUnits Then
                        ' The unit set is chosen per column by its units type, so columns of
                        ' different types in one table can receive different settings.
                        With Model.CurrentDisplayUnitSet(oColumn.Units.CurrentUnitsType)
                            oColumn.CurrentLengthUnit = .Length
                            oColumn.CurrentForceUnit = .Force
                            oColumn.CurrentTemperatureUnit = .Temperature
                            oColumn.CurrentLengthUnitSpecial = .LengthUnitSpecial
                            oColumn.CurrentSpecialUnitName = .SpecialUnitName
                            oColumn.CurrentNumberDecimalPlaces = .NumberDecimalPlaces
                            oColumn.CurrentNumberSignificantFigures = .NumberSignificantFigures
                            oColumn.CurrentZeroTolerance = .ZeroTolerance
                        End With
                    End If
                Next oColumn

                ' Passing -1 rebuilds the whole table rather than a single column.
                Call FillDataTable(m_DataSet.Tables(iTblIndex).TableName, -1)

            Next iTblIndex

        End If

        ' Runs whether or not the dialog was cancelled, so the visible table is always re-shown.
        cboTable_SelectedIndexChanged(Nothing, Nothing)

        xGlobal.SetScreenMousePointer(Cursors.Default)

    End Sub

    Private Sub UnitsSetDisplayUnitsOverwritesForColumn_Click(sender As Object, e As System.EventArgs) Handles UnitsSetDisplayUnitsOverwritesForColumn.Click

        ' Uses the column recorded when the Units menu last opened, not the grid's current
        ' selection at click time.
        Call SetDisplayUnitsOverwritesForColumn(m_CurrentColumnIndexForUnitsMenu)

    End Sub

    Private Sub UnitsRemoveOverwritesFromCurrentColumn_Click(sender As Object, e As System.EventArgs) Handles UnitsRemoveOverwritesFromCurrentColumn.Click

        xGlobal.SetScreenMousePointer(Cursors.WaitCursor)

        ' Passing a column name limits the reset to that column of the table currently picked in
        ' cboTable.
        Call RemoveDisplayUnitsOverwritesFromOneTable(cboTable.Text, m_CurrentColumnNameForUnitsMenu)

        cboTable_SelectedIndexChanged(Nothing, Nothing)

        xGlobal.SetScreenMousePointer(Cursors.Default)

    End Sub

    Private Sub UnitsRemoveOverwritesFromCurrentTable_Click(sender As Object, e As System.EventArgs) Handles UnitsRemoveOverwritesFromCurrentTable.Click

        xGlobal.SetScreenMousePointer(Cursors.WaitCursor)

        ' Omitting the column name resets every column of the selected table.
        Call RemoveDisplayUnitsOverwritesFromOneTable(cboTable.Text)

        cboTable_SelectedIndexChanged(Nothing, Nothing)

        xGlobal.SetScreenMousePointer(Cursors.Default)

    End Sub

    Private Sub UnitsRemoveOverwritesFromAllTables_Click(sender As Object, e As System.EventArgs) Handles UnitsRemoveOverwritesFromAllTables.Click

        Dim iTblIndex As Integer

        xGlobal.SetScreenMousePointer(Cursors.WaitCursor)

        For iTblIndex = 0 To m_DataSet.Tables.Count - 1

            Call RemoveDisplayUnitsOverwritesFromOneTable(m_DataSet.Tables(iTblIndex).TableName)

        Next iTblIndex

        cboTable_SelectedIndexChanged(Nothing, Nothing)

        xGlobal.SetScreenMousePointer(Cursors.Default)

    End Sub

    ''' <summary>
    ''' Returns the matching columns to following display units and copies in the current display
    ''' unit set for each column's units type. An empty ColumnName matches every column. Otherwise
    ''' the name is compared without regard to case, so "depth" matches a column named "Depth". The
    ''' table is then refilled and the current view refreshed.
    ''' </summary>
    Private Sub RemoveDisplayUnitsOverwritesFromOneTable(TableName As String, Optional ColumnName As String = "")

        Dim oTable As cTable
        Dim oColumn As cColumn

        ' The cTable behind a DataTable is kept in its "TableData" extended property, and this
        ' lookup relies on TableName being present in m_DataSet.
        oTable = m_DataSet.Tables(TableName).ExtendedProperties("TableData")

        For Each oColumn In oTable.ColumnCollection
            If (ColumnName = "") Or (StrComp(ColumnName, oColumn.Name, CompareMethod.Text) = 0) Then

                oColumn.UseDisplayUnits = True

                With Model.CurrentDisplayUnitSet(oColumn.Units.CurrentUnitsType)
                    oColumn.CurrentLengthUnit = .Length
                    oColumn.CurrentForceUnit = .Force
                    oColumn.CurrentTemperatureUnit = .Temperature
                    oColumn.CurrentLengthUnitSpecial = .LengthUnitSpecial
                    oColumn.CurrentSpecialUnitName = .SpecialUnitName
                    oColumn.CurrentNumberDecimalPlaces = .NumberDecimalPlaces
                    oColumn.CurrentNumberSignificantFigures = .NumberSignificantFigures
                    oColumn.CurrentZeroTolerance = .ZeroTolerance
                End With

            End If
        Next oColumn

        Call FillDataTable(TableName, -1)

        cboTable_SelectedIndexChanged(Nothing, Nothing)

    End Sub

    Private Sub OptionsAutosizeColumnWidth_Click(sender As Object, e As System.EventArgs) Handles OptionsAutosizeColumnWidth.Click

        ' Each click flips the flag, and the grid is switched between sizing columns to all cell
        ' contents and leaving widths alone.
        m_AutoSizeColumns = Not m_AutoSizeColumns

        If m_AutoSizeColumns Then
            datGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Else
            datGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        End If

        ' Re-syncs the menu items with the changed flag.
        Call SetMenuItems()

    End Sub

    Private Sub OptionsRowHeadersVisible_Click(sender As Object, e As System.EventArgs) Handles OptionsRowHeadersVisible.Click

        m_RowHeadersVisible = Not m_RowHeadersVisible

        datGrid.RowHeadersVisible = m_RowHeadersVisible

        Call SetMenuItems()

    End Sub

    Private Sub OptionsSetColumnVisibility_Click(sender As System.Object, e As System.EventArgs) Handles OptionsSetColumnVisibility.Click

        Dim oFrm As fTableColumnVisibility
        Dim iColIndex As Integer

        ' The dialog receives m_Table's column collection and edits ColumnVisible on those
        ' objects. The grid is then updated from them only if the dialog was accepted.
        oFrm = New fTableColumnVisibility(Model)
        oFrm.SetInitializingData(m_Table.ColumnCollection)
        oFrm.ShowDialog()
        oFrm.Dispose()

        If FormCancelled = False Then

            For iColIndex = 0 To datGrid.Columns.Count - 1
                ' Grid columns are matched to model columns by name, so every grid column name
                ' must exist in m_Table.ColumnCollection.
                datGrid.Columns(iColIndex).Visible = m_Table.ColumnCollection(datGrid.Columns(iColIndex).Name).ColumnVisible
            Next iColIndex

            SetInfoString()
            SetMenuItems()

        End If

    End Sub

    Private Sub OptionsSetAllColumnsVisible_Click(sender As System.Object, e As System.EventArgs) Handles OptionsSetAllColumnsVisible.Click

        Dim iColIndex As Integer

        For iColIndex = 0 To datGrid.Columns.Count - 1

            If datGrid.Columns(iColIndex).Visible = False Then
                datGrid.Columns(iColIndex).Visible = True
            End If

            ' Writes the visibility back to the model so that the column settings match the grid,
            ' which now shows every column.
            m_Table.ColumnCollection(datGrid.Columns(iColIndex).Name).ColumnVisible = datGrid.Columns(iColIndex).Visible

        Next iColIndex

        SetInfoString()
        SetMenuItems()

    End Sub

    Private Sub OptionsResetColumnOrder_Click(sender As System.Object, e As System.EventArgs) Handles OptionsResetColumnOrder.Click

        Dim oColumn As cColumn
        Dim iColIndex As Integer
        Dim iCol As Integer
        Dim iGridCol As Integer

        ' Restores each column's default display position in the model first. The grid is then
        ' arranged to match it.
        For Each oColumn In m_Table.ColumnCollection
            oColumn.ColumnDisplayIndex = oColumn.DefaultColumnDisplayIndex
        Next oColumn

        ' FormLoading stays True while grid DisplayIndex values change and is cleared before the
        ' info string and menu items are rebuilt.
        FormLoading = True

        ' Works from the highest display position down to 0. For each position, it finds the first
        ' model column holding that position and moves the grid column with the same name
        ' (compared without regard to case) there. For defaults 0, 1 and 2, position 2 is placed
        ' first, then 1, then 0. A column whose position matches no index in range is not moved.
        For iColIndex = m_Table.ColumnCollection.Count - 1 To 0 Step -1

            For iCol = 0 To m_Table.ColumnCollection.Count - 1
                If m_Table.ColumnCollection(iCol).ColumnDisplayIndex = iColIndex Then

                    For iGridCol = 0 To datGrid.Columns.Count - 1
                        If StrComp(m_Table.ColumnCollection(iCol).Name, datGrid.Columns(iGridCol).Name, CompareMethod.Text) = 0 Then
                            datGrid.Columns(iGridCol).DisplayIndex = iColIndex
                            Exit For
                        End If
                    Next iGridCol

                    Exit For
                End If
            Next iCol

        Next iColIndex

        FormLoading = False
        SetInfoString()
        SetMenuItems()

    End Sub

    Private Sub OptionsAlternateRowBackcolors_Click(sender As System.Object, e As System.EventArgs) Handles OptionsAlternateRowBackcolors.Click

        ' Flips the flag, and SetAlternateRowBackColor reapplies the row colouring from it.
        m_AlternateRowBackColors = Not m_AlternateRowBackColors

        SetAlternateRowBackColor()
        SetMenuItems()

    End Sub

    ''' <summary>
    ''' Dispatches popup items by their item name and acts on m_CurrentRightClickedColumnIndex,
    ''' which is set elsewhere when the user right-clicks a column.
    ''' </summary>
    Private Sub RightButtonPopUp_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles RightButtonPopUp.ItemClicked

        If e.ClickedItem.Equals(RightButtonPopUp.Items("PopUpSetDisplayUnitsOverwritesForColumn")) Then

            Call SetDisplayUnitsOverwritesForColumn(m_CurrentRightClickedColumnIndex)

        ElseIf e.ClickedItem.Equals(RightButtonPopUp.Items("PopUpHideColumn")) Then

            ' Hiding updates both the model column and the grid column so that later visibility
            ' handling sees the same state.
            m_Table.ColumnCollection(datGrid.Columns(m_CurrentRightClickedColumnIndex).Name).ColumnVisible = False
            datGrid.Columns(m_CurrentRightClickedColumnIndex).Visible = False

        ElseIf e.ClickedItem.Equals(RightButtonPopUp.Items("PopUpSetColumnWidthToFitData")) Then

            Dim iTempWidth As Integer

            ' Switching the column to AllCells briefly lets the grid measure a width that fits the
            ' data. Reading that width and then returning to NotSet keeps the width fixed, without
            ' the column going on resizing itself.
            datGrid.Columns(m_CurrentRightClickedColumnIndex).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            iTempWidth = datGrid.Columns(m_CurrentRightClickedColumnIndex).Width

            datGrid.Columns(m_CurrentRightClickedColumnIndex).AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet

            datGrid.Columns(m_CurrentRightClickedColumnIndex).Width = iTempWidth

        End If

    End Sub

    ''' <summary>
    ''' Edits one column's display unit overwrites through the column units dialog. Text-type
    ''' columns are skipped. A cTableUnitsChange is seeded with the current display unit set for the
    ''' column's units type. If the column already has overwrites, its own values replace those
    ''' defaults, so the dialog opens on what the column now shows.
    ''' </summary>
    Private Sub SetDisplayUnitsOverwritesForColumn(ColumnIndex As Integer)

        Dim oFrm As fTableColumnUnits

        Dim oColumn As cColumn

        Dim oTableUnitsChange As cTableUnitsChange

        Dim ParentForm As String

        ParentForm = Me.Name & "-PropGrid"

        oColumn = m_Table.ColumnCollection(datGrid.Columns(ColumnIndex).Name)

        If cDisplayUnit.UnitsTypeIsText(oColumn.Units.CurrentUnitsType) Then Exit Sub

        oTableUnitsChange = New cTableUnitsChange(Model.CurrentDisplayUnitSet(oColumn.Units.CurrentUnitsType))

        oTableUnitsChange.Container = Model

        If oColumn.UseDisplayUnits Then
            oTableUnitsChange.UseDisplayUnits = True
        Else
            oTableUnitsChange.UseDisplayUnits = False
            oTableUnitsChange.Length = oColumn.CurrentLengthUnit
            oTableUnitsChange.Force = oColumn.CurrentForceUnit
            oTableUnitsChange.Temperature = oColumn.CurrentTemperatureUnit
            oTableUnitsChange.LengthUnitSpecial = oColumn.CurrentLengthUnitSpecial
            oTableUnitsChange.SpecialUnitName = oColumn.CurrentSpecialUnitName
            oTableUnitsChange.NumberDecimalPlaces = oColumn.CurrentNumberDecimalPlaces
            oTableUnitsChange.NumberSignificantFigures = oColumn.CurrentNumberSignificantFigures
            oTableUnitsChange.ZeroTolerance = oColumn.CurrentZeroTolerance
        End If

        oTableUnitsChange.SetAttributesSpecial("", Nothing)

        oFrm = New fTableColumnUnits(oTableUnitsChange, oColumn.Name)
        oFrm.ShowDialog()
        oFrm.Dispose()

        ' On acceptance, every setting is copied back, including UseDisplayUnits, so the dialog
        ' can also return a column to following display units. Only then is the table refilled,
        ' with this column index passed in place of -1.
        If FormCancelled = False Then

            oColumn.UseDisplayUnits = oTableUnitsChange.UseDisplayUnits
            oColumn.CurrentLengthUnit = oTableUnitsChange.Length
            oColumn.CurrentForceUnit = oTableUnitsChange.Force
            oColumn.CurrentTemperatureUnit = oTableUnitsChange.Temperature
            oColumn.CurrentLengthUnitSpecial = oTableUnitsChange.LengthUnitSpecial
            oColumn.CurrentSpecialUnitName = oTableUnitsChange.SpecialUnitName
            oColumn.CurrentNumberDecimalPlaces = oTableUnitsChange.NumberDecimalPlaces
            oColumn.CurrentNumberSignificantFigures = oTableUnitsChange.NumberSignificantFigures
            oColumn.CurrentZeroTolerance = oTableUnitsChange.ZeroTolerance

            Call FillDataTable(cboTable.Text, ColumnIndex)
            cboTable_SelectedIndexChanged(Nothing, Nothing)

        End If

    End Sub

    Private Sub lblInfo_MouseHover(sender As Object, e As System.EventArgs) Handles lblInfo.MouseHover

        ' An empty tooltip text means there is nothing to show.
        If m_LblInfoToolTip = "" Then Exit Sub

        Dim oPoint As Point

        oPoint = System.Windows.Forms.Cursor.Position
        ' Shifts the tooltip 15 pixels right and down from the cursor, scaled for DPI. At a scale
        ' of 1.5, the offset is CInt(22.5), which rounds to 22.
        oPoint.Offset(CInt(15 * dpiScaleX), CInt(15 * dpiScaleY))
        ' Cursor.Position is in screen coordinates, so it is converted to lblInfo's client
        ' coordinates, which is what Show expects for a control-relative position.
        ToolTip1.Show(m_LblInfoToolTip, lblInfo, lblInfo.PointToClient(oPoint))

    End Sub

    Private Sub lblInfo_MouseLeave(sender As Object, e As System.EventArgs) Handles lblInfo.MouseLeave

        ' Hides the tooltip as soon as the pointer leaves the label, whether or not it was shown.
        ToolTip1.Hide(lblInfo)

    End Sub

#End Region

#Region " Methods "

#End Region

#Region " Form Designer Stuff "

#End Region

End Class
