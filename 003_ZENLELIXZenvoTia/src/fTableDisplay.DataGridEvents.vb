' Hosts the grid event handlers and helpers for a form that shows a table's rows in a
' DataGridView. Each cell shown passes through CellFormatting, which converts stored numbers to
' unit text. Typed entries go back through CellValidating or DataError into ValidateCellEntry and
' DoCellParsing. Entering a cell writes the column's name and description to the description box
' and, for list columns, places a drop-down combo box over the cell; choosing an item writes it
' back into the cell named by the combo's Tag. Grid sort and column changes are copied into
' m_Table and then summarised by SetInfoString. FormLoading and SkipEvent switch the handlers off
' during bulk changes.
Imports System.Windows.Forms.ComboBox
Imports System.Windows.Forms.DataGridView

Partial Public Class fTableDisplay
    Inherits fFormBase

    Private Sub TableDisplayForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The grid takes all the client height left after the description box, the binding
        ' navigator and the menu strip.
        datGrid.Height = Me.ClientRectangle.Height - txtDescription.Height - BindingNavigator1.Height - MenuStrip1.Height
        lblInfo.Top = BindingNavigator1.Top
        ' The info label sits on the navigator's row, 2 scaled pixels shorter than it.
        lblInfo.Height = CInt(BindingNavigator1.Height - (2 * dpiScaleY))
        ' It stops 190 scaled pixels short of the navigator's right end.
        lblInfo.Width = CInt(BindingNavigator1.Width - (190 * dpiScaleX))
        ' The edit check box sits directly left of the table combo. The commit button sits 10
        ' scaled pixels left of the check box; at a scale of 1.5 that gap is 15 pixels.
        chkEdit.Left = cboTable.Left - chkEdit.Width
        cmdCommit.Left = chkEdit.Left - cmdCommit.Width - CInt(10 * dpiScaleX)
    End Sub

#Region " Combo Box Methods "

    ''' <summary>
    ''' Writes the chosen item's text into the cell stored in the combo's Tag, then hides the combo
    ''' and returns focus to the grid.
    ''' </summary>
    Private Sub cboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBox.SelectedIndexChanged
        ' While the Tag is empty, for example while CellEnter is still filling and positioning the
        ' combo, a selection change writes nothing.
        If cboBox.Tag Is Nothing Then
            cboBox.Visible = False
            Exit Sub
        End If
        Dim myDataGridViewCell As DataGridViewCell = TryCast(cboBox.Tag, DataGridViewCell)
        If myDataGridViewCell Is Nothing Then
            cboBox.Visible = False
            cboBox.Tag = Nothing
            Exit Sub
        End If
        myDataGridViewCell.Value = cboBox.Text
        ' With SkipEvent set, the value is still written, but the combo stays shown and keeps its
        ' Tag.
        If SkipEvent Then Exit Sub
        cboBox.Visible = False
        cboBox.Tag = Nothing
        datGrid.Focus()
    End Sub
    Private Sub cboBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboBox.KeyDown
        ' Ctrl+C copies the combo's current text rather than the grid selection.
        If e.Control And e.KeyCode = Keys.C Then
            Clipboard.SetText(cboBox.Text)
        End If
    End Sub

#End Region 'Combo Box Methods 

#Region " Data Grid Methods "

    Private Sub datGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles datGrid.CellBeginEdit
    End Sub
    Private Sub datGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles datGrid.CellEndEdit
        ' Ends the edit on the binding source so the changed cell reaches the bound data at once.
        BindingSource1.EndEdit()
    End Sub
    Private Sub datGrid_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles datGrid.ControlRemoved
        ' Mono's grid ends an edit on Escape or CancelEdit by disposing the editing control that holds
        ' the keyboard.
        If e.Control.ContainsFocus Then datGrid.Focus()
    End Sub

    ''' <summary>
    ''' Both fonts are created together in datGrid_CellEnter. Testing one of them is enough to know
    ''' whether both exist.
    ''' </summary>
    Private m_DescriptionBoldFont As Font
    Private m_DescriptionRegularFont As Font
    Private Sub fTableDisplay_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        If m_DescriptionBoldFont IsNot Nothing Then
            m_DescriptionBoldFont.Dispose()
            m_DescriptionRegularFont.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Writes the entered column's name in bold and its description in regular text to the
    ''' description box. On an editable grid whose column has a list of choices, it also places the
    ''' combo over the cell.
    ''' </summary>
    Private Sub datGrid_CellEnter(ByVal Sender As Object, ByVal e As DataGridViewCellEventArgs) Handles datGrid.CellEnter

        Dim myColumn As cColumn = m_Table.ColumnCollection(datGrid.Columns(e.ColumnIndex).Name)

        'Clearing the richtext box properly clears the font attributes
        txtDescription.Clear()
        ' Columns not found in the table's collection leave the description box empty and get no
        ' combo.
        If myColumn Is Nothing Then Exit Sub

        Dim Index As Integer = 0
        Dim myString As String
        ' The description box keeps using the fonts it is given, so both are made once and
        ' released when the form is disposed.
        If m_DescriptionBoldFont Is Nothing Then
            m_DescriptionBoldFont = New Font(txtDescription.Font.FontFamily, txtDescription.Font.SizeInPoints, FontStyle.Bold, GraphicsUnit.Point)
            m_DescriptionRegularFont = New Font(txtDescription.Font.FontFamily, txtDescription.Font.SizeInPoints, FontStyle.Regular, GraphicsUnit.Point)
        End If

        ' Each run of text is placed by selecting an empty range at Index and setting its font
        ' before inserting. For a name "Depth", the name plus CrLf is 7 characters, so the
        ' description starts at Index 7.
        txtDescription.Select(Index, 0)
        txtDescription.SelectionFont = m_DescriptionBoldFont
        myString = myColumn.Name & vbCrLf
        txtDescription.SelectedText = myString
        Index += myString.Length()

        txtDescription.Select(Index, 0)
        txtDescription.SelectionFont = m_DescriptionRegularFont
        myString = myColumn.Description & vbCrLf
        txtDescription.SelectedText = myString

        ' Read-only grids get the description only, never the combo.
        If datGrid.ReadOnly Then Exit Sub

        ' FillCboBox also hides the combo and clears its Tag, so the selection changes made below
        ' write nothing into the grid.
        FillCboBox(myColumn, cboBox)

        ' An empty list means the column has no fixed choices, so the cell is edited as plain
        ' text.
        If cboBox.Items.Count = 0 Then Exit Sub

        If datGrid(e.ColumnIndex, e.RowIndex).Value IsNot System.DBNull.Value Then
            Dim Value As String = CType(datGrid(e.ColumnIndex, e.RowIndex).Value, String)
            Dim i As Integer
            For i = 0 To cboBox.Items.Count - 1
                ' The match is case-insensitive, so a cell holding "yes" selects the item "Yes".
                If 0 = StrComp(CStr(cboBox.Items(i)), Value, vbTextCompare) Then
                    SkipEvent = True
                    cboBox.SelectedIndex = i
                    SkipEvent = False
                    Exit For
                End If
            Next
        End If

        ' A null cell, or a value matching no item, falls back to the first item.
        If cboBox.SelectedIndex = -1 Then
            cboBox.SelectedIndex = 0
        End If

        ' The combo is sized to its widest item text, measured with the combo's own font.
        Dim g As Graphics = cboBox.CreateGraphics()
        Dim width As Single = 0

        For Each item As Object In cboBox.Items
            Dim itemWidth As Single = g.MeasureString(item.ToString, cboBox.Font).Width
            If itemWidth > width Then
                width = itemWidth
            End If
        Next

        g.Dispose()

        'This makes sure that the drop down is not too narrow.
        width += CInt(5 * dpi_ScaleX)

        ' Worked example at scale 1: a widest item of 40 pixels becomes 45, is raised to the
        ' 60-pixel minimum, and is then widened to the cell's width if the cell is wider.
        If width < 60 * dpi_ScaleX Then width = CSng(60 * dpi_ScaleX)

        cboBox.Width = CInt(width)

        Dim R As Rectangle = datGrid.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)

        If cboBox.Width < R.Width Then
            cboBox.Width = R.Width
        End If

        cboBox.Left = R.Left
        ' The cell rectangle is relative to the grid, so the menu strip's height is added to place
        ' the combo over the cell.
        cboBox.Top = R.Top + MenuStrip1.Height
        ' The Tag names the target cell for cboBox_SelectedIndexChanged. It is set only after the
        ' item has been selected.
        cboBox.Tag = datGrid(e.ColumnIndex, e.RowIndex)
        cboBox.Visible = True

    End Sub

    ''' <summary>
    ''' Replaces each stored cell value with its display text in the column's units, then applies
    ''' conditional formatting if the column has any.
    ''' </summary>
    Private Sub datGrid_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles datGrid.CellFormatting
        Dim myColumn As cColumn = m_Table.ColumnCollection(datGrid.Columns(e.ColumnIndex).Name)
        ' Text columns and unitless-integer columns skip unit conversion but still reach the
        ' conditional-format check at PostUnits.
        If cDisplayUnit.UnitsTypeIsText(myColumn.Units.CurrentUnitsType) Then GoTo PostUnits
        If myColumn.Units.CurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then GoTo PostUnits

        ' UseDisplayUnits converts with the shared display unit set. Otherwise the column's own
        ' units settings are applied through GetConversionForUserSpecifiedUnits.
        If myColumn.UseDisplayUnits Then
            If Not IsDBNull(e.Value) Then e.Value = cDisplayUnit.GetDisplayValue(xMath.CDblXV(e.Value), myColumn.Units.CurrentUnitsType)
            ' FormattingApplied is set even for null values, so the grid applies no formatting of
            ' its own.
            e.FormattingApplied = True
        Else 'Using application units
            If Not IsDBNull(e.Value) Then e.Value = GetConversionForUserSpecifiedUnits(e.Value, myColumn)
            e.FormattingApplied = True
        End If
PostUnits:

        Dim i As Integer
        ' The column has operation slots 0 to 2. The first slot that is not None triggers one
        ' call, which receives the already converted value.
        For i = 0 To 2
            If Not myColumn.Item(i) = cTable.eTableOperation.None Then
                SetCellForConditionalFormat(e.ColumnIndex, e.RowIndex, myColumn, e.Value)
                Exit For
            End If
        Next

    End Sub

    Private Sub datGrid_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles datGrid.CellMouseDoubleClick
    End Sub
    ''' <summary>
    ''' Turns typed display text back into a stored value through DoCellParsing, which updates
    ''' e.Value and e.ParsingApplied by reference.
    ''' </summary>
    Private Sub datGrid_CellParsing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellParsingEventArgs) Handles datGrid.CellParsing
        Dim Column As cColumn = m_Table.ColumnCollection(datGrid.Columns(e.ColumnIndex).Name)
        DoCellParsing(Column, e.Value, e.ParsingApplied)
    End Sub

    Private Sub datGrid_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles datGrid.CellValidating
        ' Mono's grid raises no CellParsing: it hands here the number it parsed itself, which is
        ' stored here. On .NET the value here is text and CellParsing converts it.
        ValidateCellEntry(e.ColumnIndex, e.RowIndex, e.FormattedValue, TypeOf e.FormattedValue Is Double, e.Cancel)
    End Sub

    ''' <summary>
    ''' Checks an entry for a cell. A refused entry gets the table's message; an accepted one that
    ''' no CellParsing follows (storeHere, or a calculated value) is converted and written here.
    ''' Either way cancel is set, so the grid does not commit the entry itself.
    ''' </summary>
    Private Sub ValidateCellEntry(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal formattedValue As Object, ByVal storeHere As Boolean, ByRef cancel As Boolean)

        ' Entries are not checked while the form is loading.
        If FormLoading Then Exit Sub

        Dim Column As cColumn = m_Table.ColumnCollection(datGrid.Columns(columnIndex).Name)

        Dim ErrorMessage As String = ""
        Dim ValidatedValue As Object = Nothing
        ' A null entry is accepted without checking, and cancel is left unchanged.
        If IsDBNull(formattedValue) Then Exit Sub

        ' ValidateDatGridCell may return a replacement value in ValidatedValue and, on refusal,
        ' its reason in ErrorMessage.
        If Not ValidateDatGridCell(Column, formattedValue, ValidatedValue, ErrorMessage) Then
            ErrorMessage = "Column Name:" & Strings.Space(2) & Column.Name & vbLf & _
                            "Proposed Value:" & Strings.Space(2) & CStr(formattedValue) & vbLf & _
                            "Error Message:" & Strings.Space(2) & ErrorMessage & Strings.Space(2)

            ' The error dialog is placed using the screen positions of the cell's top-right and
            ' top-left corners.
            Dim R As Rectangle = datGrid.GetCellDisplayRectangle(columnIndex, rowIndex, False)
            Dim TR As Point = New Point(R.Right, R.Top)
            TR = datGrid.PointToScreen(TR)
            Dim TL As Point = New Point(R.Left, R.Top)
            TL = datGrid.PointToScreen(TL)
            Dim InputError As fInputError = New fInputError(Me.Model)
            Beep()
            InputError.SetFormLocation(TR, TL)
            InputError.SetErrorMessage(ErrorMessage)
            InputError.ShowDialog()
            InputError.Dispose()

            ' Cancelling keeps the grid from committing the refused entry, and CancelEdit puts
            ' back the cell's previous value.
            cancel = True
            datGrid.CancelEdit()
            ' Mono's CancelEdit disposes the editing control, which lost the keyboard to the message.
            If Not datGrid.IsCurrentCellInEditMode Then datGrid.Focus()

        ElseIf Not ValidatedValue Is Nothing OrElse storeHere Then
            ' Runs when the check produced a replacement value or the entry must be stored here.
            ' The grid's own commit is cancelled, the value is converted from display units and
            ' then written straight to the cell.
            If ValidatedValue Is Nothing Then ValidatedValue = formattedValue
            cancel = True
            datGrid.CancelEdit()

            Dim ParsingApplied As Boolean
            DoCellParsing(Column, ValidatedValue, ParsingApplied)

            datGrid(columnIndex, rowIndex).Value = ValidatedValue
            ' RefreshEdit redisplays the written value in the cell.
            datGrid.RefreshEdit()
        End If
    End Sub
    ''' <summary>
    ''' Copies every column's display index into m_Table after a column is dragged, then refreshes
    ''' the menus and the info line.
    ''' </summary>
    Private Sub datGrid_ColumnDisplayIndexChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles datGrid.ColumnDisplayIndexChanged
        If FormLoading Then Exit Sub
        ' SkipEvent suppresses this handler while display indexes are being set in code.
        If SkipEvent Then Exit Sub
        Dim i As Integer
        For i = 0 To datGrid.Columns.Count - 1
            m_Table.ColumnCollection(datGrid.Columns(i).Name).ColumnDisplayIndex = datGrid.Columns(i).DisplayIndex
        Next
        Call SetMenuItems()
        Call SetInfoString()
    End Sub
    Private Sub datGrid_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles datGrid.ColumnHeaderMouseClick
        If Not e.Button = Windows.Forms.MouseButtons.Right Then
            Exit Sub
        End If
        ' The clicked column index is kept for the right-click menu's item handlers.
        m_CurrentRightClickedColumnIndex = e.ColumnIndex
        ' The fit-to-data item and its separator are hidden while columns size themselves
        ' automatically.
        RightButtonPopUp.Items("PopUpSetColumnWidthToFitData").Visible = Not m_AutoSizeColumns
        RightButtonPopUp.Items("PopUpSeparator2").Visible = Not m_AutoSizeColumns
        RightButtonPopUp.Show(Cursor.Position)
    End Sub
    Private Sub datGrid_ColumnStateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnStateChangedEventArgs) Handles datGrid.ColumnStateChanged

        ' Only visibility changes are copied into m_Table; other state changes are ignored.
        If e.StateChanged = DataGridViewElementStates.Visible Then
            If FormLoading Then Exit Sub
            m_Table.ColumnCollection(e.Column.Name).ColumnVisible = e.Column.Visible
            Call SetMenuItems()
            Call SetInfoString()
        End If

    End Sub

    Private Sub datGrid_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles datGrid.DataError
        ' Mono's grid parses the typed text with the column's type before CellValidating, so unit
        ' text ("3m") and bad entries fail here: the table checks and parses the text as typed.
        If (e.Context And DataGridViewDataErrorContexts.Commit) <> 0 AndAlso datGrid(e.ColumnIndex, e.RowIndex).IsInEditMode Then
            ValidateCellEntry(e.ColumnIndex, e.RowIndex, datGrid(e.ColumnIndex, e.RowIndex).EditedFormattedValue, True, e.Cancel)
        ElseIf e.Exception.GetType().Equals(GetType(FormatException)) Then
            ' Double check to see if ValueType matches, allow that exception
            If datGrid.Columns(e.ColumnIndex).ValueType.Equals(GetType(Double)) Then
                e.Cancel = True
            ElseIf datGrid.Columns(e.ColumnIndex).ValueType.Equals(GetType(Int32)) Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub datGrid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles datGrid.KeyDown
        ' Ctrl+V pastes the clipboard text through PasteData.
        If e.Control And e.KeyCode = Keys.V Then
            PasteData()
        End If
    End Sub

    Private Sub datGrid_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles datGrid.Sorted
        'To sort by, more than one column, you can loop through the 
        'DataGridView.Columns collection and check the 
        '    DataGridViewColumn.HeaderCell.SortGlyphDirection property value 
        'to determine which columns are sorted and in which direction. 
        '    The DataGridViewColumn.HeaderCell.SortGlyphDirection property 
        'specifies whether a System.Windows.Forms.SortOrder.Ascending, 
        'System.Windows.Forms.SortOrder.Descending, or System.Windows.Forms.SortOrder.None 
        'sort glyph is placed in the column header cell.
        If Not datGrid.SortedColumn Is Nothing AndAlso datGrid.SortOrder <> Windows.Forms.SortOrder.None Then
            Select Case datGrid.SortOrder
                Case Windows.Forms.SortOrder.Ascending
                    SortString = datGrid.SortedColumn.Name & Strings.Space(1) & "ASC"
                Case Windows.Forms.SortOrder.Descending
                    SortString = datGrid.SortedColumn.Name & Strings.Space(1) & "DESC"
                Case Windows.Forms.SortOrder.None
                    SortString = ""
            End Select
            m_Table.SortString = SortString
        End If
        ' The menus and info line are refreshed after every sort, even when no sorted column is
        ' found.
        Call SetMenuItems()
        Call SetInfoString()
    End Sub

#End Region 'Data Grid Methods 

#Region " Miscellaneous "

    ''' <summary>
    ''' Reverses the formatting done in datGrid_CellFormatting: typed display text becomes the
    ''' stored value, replaced in place through the ByRef value.
    ''' </summary>
    Private Sub DoCellParsing(ByVal column As cColumn, ByRef value As Object, ByRef parsingApplied As Boolean)

        ' Text and unitless-integer columns leave value and parsingApplied as they were passed in.
        If cDisplayUnit.UnitsTypeIsText(column.Units.CurrentUnitsType) Then GoTo PostUnits
        If column.Units.CurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then GoTo PostUnits

        ' parsingApplied is set for unit columns even when the value is null.
        If column.UseDisplayUnits Then
            If Not IsDBNull(value) Then
                value = cDisplayUnit.SetDisplayValue(CType(value, String), column.Units.CurrentUnitsType)
            End If
            parsingApplied = True
        Else 'Using application units
            If Not IsDBNull(value) Then
                value = SetConversionForUserSpecifiedUnits(CType(value, String), column)
            End If
            parsingApplied = True
        End If
PostUnits:
    End Sub
    ''' <summary>
    ''' Formats Value using the column's own units settings. It temporarily writes those settings
    ''' into the shared display unit set for the column's units type, because
    ''' cDisplayUnit.GetDisplayValue is given only the units type.
    ''' </summary>
    Private Function GetConversionForUserSpecifiedUnits(ByVal Value As Object, _
                                                        ByVal column As cColumn) As String
        Dim ConvertedValue As String = ""
        Dim DisplayUnit As cDisplayUnit = Nothing

        Try
            ' The set is cloned first so it can be put back afterwards.
            DisplayUnit = CType(xApplication.ObjectModel.CurrentDisplayUnitSet(column.Units.CurrentUnitsType).Clone(), cDisplayUnit)

            With xApplication.ObjectModel.CurrentDisplayUnitSet(column.Units.CurrentUnitsType)
                .Length = column.CurrentLengthUnit
                .Force = column.CurrentForceUnit
                .Temperature = column.CurrentTemperatureUnit
                .LengthUnitSpecial = column.CurrentLengthUnitSpecial
                .SpecialUnitName = column.CurrentSpecialUnitName
                .NumberDecimalPlaces = column.CurrentNumberDecimalPlaces
                .NumberSignificantFigures = column.CurrentNumberSignificantFigures
                .ZeroTolerance = column.CurrentZeroTolerance
            End With

            ' Both GetDisplayValue and the restore below use the overwritten shared set for this
            ' units type.
            ConvertedValue = cDisplayUnit.GetDisplayValue(xMath.CDblXV(Value), column.Units.CurrentUnitsType)

            'Retore application units for this unit type
            xApplication.ObjectModel.CurrentDisplayUnitSet(column.Units.CurrentUnitsType) = New cDisplayUnit(DisplayUnit)
        Catch Ex As Exception
            ' On failure the shared set is put back from the clone and "" is returned. If the
            ' clone itself failed, nothing is restored.
            If DisplayUnit IsNot Nothing Then xApplication.ObjectModel.CurrentDisplayUnitSet(column.Units.CurrentUnitsType) = New cDisplayUnit(DisplayUnit)
        End Try

        Return ConvertedValue

    End Function
    ''' <summary>
    ''' Parses display text with the column's own units by the same swap-and-restore of the shared
    ''' display unit set as GetConversionForUserSpecifiedUnits. Returns Nothing if the conversion
    ''' throws.
    ''' </summary>
    Private Function SetConversionForUserSpecifiedUnits(ByVal Value As String, _
                                                        ByVal column As cColumn) As Object

        Dim ConvertedValue As Object = Nothing
        Dim DisplayUnit As cDisplayUnit = Nothing
        Try
            DisplayUnit = CType(xApplication.ObjectModel.CurrentDisplayUnitSet(column.Units.CurrentUnitsType).Clone(), cDisplayUnit)

            With xApplication.ObjectModel.CurrentDisplayUnitSet(column.Units.CurrentUnitsType)
                .Length = column.CurrentLengthUnit
                .Force = column.CurrentForceUnit
                .Temperature = column.CurrentTemperatureUnit
                .LengthUnitSpecial = column.CurrentLengthUnitSpecial
                .SpecialUnitName = column.CurrentSpecialUnitName
                .NumberDecimalPlaces = column.CurrentNumberDecimalPlaces
                .NumberSignificantFigures = column.CurrentNumberSignificantFigures
                .ZeroTolerance = column.CurrentZeroTolerance
            End With

            ' The parse uses the column's settings, which were written into the shared set just
            ' above.
            ConvertedValue = cDisplayUnit.SetDisplayValue(Value, column.Units.CurrentUnitsType)

            'Retore application units for this unit type
            xApplication.ObjectModel.CurrentDisplayUnitSet(column.Units.CurrentUnitsType) = New cDisplayUnit(DisplayUnit)
        Catch Ex As Exception
            ' On failure the shared set is put back from the clone when there is one, and Nothing
            ' is returned.
            If DisplayUnit IsNot Nothing Then xApplication.ObjectModel.CurrentDisplayUnitSet(column.Units.CurrentUnitsType) = New cDisplayUnit(DisplayUnit)
        End Try

        Return ConvertedValue

    End Function

    ''' <summary>
    ''' Builds the units name from the units type when the column uses display units, otherwise from
    ''' the column's own length, force, temperature and special units.
    ''' </summary>
    Private Function GetUnitsStringForColumn(ByVal column As cColumn, _
                                             ByVal SuppressUnitlessText As Boolean) As String
        If column.UseDisplayUnits Then
            Return cReflectionHelper.GetUnitsNameString(column.Units.CurrentUnitsType, SuppressUnitlessText)
        Else 'Use application units 
            Return cDisplayUnit.Name(column.Units.CurrentUnitsType, column.CurrentLengthUnit, _
                                     column.CurrentForceUnit, column.CurrentTemperatureUnit, _
                                     column.CurrentLengthUnitSpecial, column.CurrentSpecialUnitName, SuppressUnitlessText)
        End If
    End Function

    ''' <summary>
    ''' Builds the one-line status text for lblInfo and a multi-line tooltip text, which is stored
    ''' in m_LblInfoToolTip.
    ''' </summary>
    Private Sub SetInfoString()
        Dim sb As Text.StringBuilder = New Text.StringBuilder
        Dim SingleSpace As String = Strings.Space(1)
        ' Each field in the status line is separated by eight spaces.
        Dim TripleSpace As String = Strings.Space(8)
        sb.Append(SingleSpace)
        sb.Append("SQL Filter:")
        sb.Append(SingleSpace)
        ' While editing is enabled and possible, the filter, percentage-filter and sort fields
        ' read "N.A." The tooltip below still lists them.
        If m_EditOption = eEditOption.EditEnabledAndEditPossible Then
            sb.Append("N.A.")
        Else
            sb.Append(DBYesNo(Not (Strings.Trim(m_Table.FilterString) = "")))
        End If
        sb.Append(TripleSpace)
        sb.Append("Percentage Filter:")
        sb.Append(SingleSpace)
        If m_EditOption = eEditOption.EditEnabledAndEditPossible Then
            sb.Append("N.A.")
        Else
            sb.Append(DBYesNo(Not (m_Table.PercentageFilter.PercentageFilterType = cTablePercentageFilter.eTablePercentageFilterType.None)))
        End If

        sb.Append(TripleSpace)
        sb.Append("Sorted:")
        sb.Append(SingleSpace)
        If m_EditOption = eEditOption.EditEnabledAndEditPossible Then
            sb.Append("N.A.")
        Else
            sb.Append(DBYesNo(Not (Strings.Trim(m_Table.SortString) = "")))
        End If

        sb.Append(TripleSpace)
        sb.Append("Conditional Format:")
        sb.Append(SingleSpace)
        sb.Append(DBYesNo(m_Table.ConditionalFormatExists))

        sb.Append(TripleSpace)
        sb.Append("Columns Reordered:")
        sb.Append(SingleSpace)
        ' "Columns Reordered" is true when any column's display index differs from its default.
        sb.Append(DBYesNo(ColumnsAreSorted))

        sb.Append(TripleSpace)

        sb.Append("Columns Visible:")
        sb.Append(SingleSpace)
        sb.Append(GetColumnsVisibleString())

        lblInfo.Text = sb.ToString

        Dim LblInfoToolTip As String = ""
        ' Tooltip parts are joined with line feeds. A line feed is added only when some text is
        ' already present, so the tooltip never starts with a blank line.
        If Not (Strings.Trim(m_Table.FilterString) = "") Then
            LblInfoToolTip &= "Filter:" & Strings.Space(1) & Strings.Trim(m_Table.FilterString)
        End If
        If Not (m_Table.PercentageFilter.PercentageFilterType = cTablePercentageFilter.eTablePercentageFilterType.None) Then
            If Not LblInfoToolTip = "" Then
                LblInfoToolTip &= vbLf
            End If
            LblInfoToolTip &= "Percentage Filter:" & Strings.Space(1)
            LblInfoToolTip &= cEnumTypeConverter.GetEnumDescription(m_Table.PercentageFilter.PercentageFilterType, False)
            LblInfoToolTip &= ":" & Strings.Space(2)
            LblInfoToolTip &= cDisplayUnit.GetDisplayValue(m_Table.PercentageFilter.Percent, cDisplayUnit.eType.UnitlessPercent)
        End If
        If Not (Strings.Trim(m_Table.SortString) = "") Then
            If Not LblInfoToolTip = "" Then
                LblInfoToolTip &= vbLf
            End If
            LblInfoToolTip &= "Sort:" & Strings.Space(1) & Strings.Trim(m_Table.SortString)
        End If

        ' FIRSTCOND records that the single "Conditional Format:" heading has been written. After
        ' it, further columns are joined with "; ".
        Dim FIRSTCOND As Boolean = False
        Dim ColumnOutput As String
        Dim myColumn As cColumn
        Dim i As Integer

        For i = 0 To datGrid.Columns.Count - 1
            myColumn = m_Table.ColumnCollection(datGrid.Columns(i).Name)
            ColumnOutput = ""
            ' Within a column, active operations are joined with ", ". Each one shows its
            ' description and first value, plus "and" and a second value for Between and
            ' NotBetween.
            For Operation As Integer = 0 To 2
                If myColumn.Item(Operation) <> cTable.eTableOperation.None Then
                    If ColumnOutput = "" Then
                        ColumnOutput = myColumn.Name & ":" & Strings.Space(1)
                    Else
                        ColumnOutput &= "," & Strings.Space(1)
                    End If
                    ColumnOutput &= cEnumTypeConverter.GetEnumDescription(myColumn(Operation), False) & Strings.Space(1)
                    ColumnOutput &= myColumn.ConditionalFormatValue1ConvertedToTableDisplayUnits(Operation)
                    If myColumn(Operation) = cTable.eTableOperation.Between Or myColumn(Operation) = cTable.eTableOperation.NotBetween Then
                        ColumnOutput &= Strings.Space(1) & "and" & Strings.Space(1)
                        ColumnOutput &= myColumn.ConditionalFormatValue2ConvertedToTableDisplayUnits(Operation)
                    End If
                End If
            Next

            If Not ColumnOutput = "" Then
                If FIRSTCOND Then
                    LblInfoToolTip &= ";" & Strings.Space(1)
                Else
                    If Not LblInfoToolTip = "" Then
                        LblInfoToolTip &= vbLf
                    End If
                    LblInfoToolTip &= "Conditional Format:" & Strings.Space(1)
                    FIRSTCOND = True
                End If
                LblInfoToolTip &= ColumnOutput
            End If
        Next

        ' Only the text is stored here; the label's text was set above.
        m_LblInfoToolTip = LblInfoToolTip

    End Sub
    ''' <summary>
    ''' Returns True on the first column whose display index differs from its default index, and
    ''' False for an empty collection.
    ''' </summary>
    Private Function ColumnsAreSorted() As Boolean
        For Each column As cColumn In m_Table.ColumnCollection
            If Not column.ColumnDisplayIndex = column.DefaultColumnDisplayIndex Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Counts the grid's visible columns. A grid with 5 columns and 2 hidden gives "3 of 5".
    ''' </summary>
    Private Function GetColumnsVisibleString() As String
        Dim VisibleColumns As Integer = 0
        Dim i As Integer
        For i = 0 To datGrid.Columns.Count - 1
            If datGrid.Columns(i).Visible Then
                VisibleColumns += 1
            End If
        Next
        Return VisibleColumns & Strings.Space(1) & "of" & Strings.Space(1) & datGrid.Columns.Count
    End Function
    ''' <summary>
    ''' Returns True as soon as one hidden grid column is found.
    ''' </summary>
    Private Function SomeColumnsAreNotVisible() As Boolean
        Dim VisibleColumns As Integer = 0
        Dim i As Integer
        For i = 0 To datGrid.Columns.Count - 1
            If Not datGrid.Columns(i).Visible Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Loads the choices for a column into the given combo. The list stays empty for columns
    ''' without a supported converter type.
    ''' </summary>
    Private Sub FillCboBox(ByVal column As cColumn, ByVal myCboBox As ComboBox)
        ' Clearing the Tag first stops the list changes below from writing into a previously
        ' targeted cell.
        myCboBox.Items.Clear()
        myCboBox.Visible = False
        myCboBox.Tag = Nothing

        If column.ConverterType Is Nothing Then
        ElseIf column.ConverterType.Equals(GetType(cEnumTypeConverter)) Then
            ' Enum columns list the description of every value of the column's property type.
            For Each EnumItem As Object In System.Enum.GetValues(column.PropertyType)
                myCboBox.Items.Add(cEnumTypeConverter.GetEnumDescription(EnumItem, False))
            Next
        ElseIf column.ConverterType.Equals(GetType(cComboBoxConverter)) Then

            Dim myDescriptor() As String = Nothing
            Dim SortType As cComboBoxEditor.eSortType

            Dim HasData As Boolean = False
            If Not m_Table.DataTable Is Nothing Then 'get the combobox values using data in the table because the values in the table may be customized.
                HasData = (m_Table.DataTable.Rows.Count() > 0)
            End If

            ' With at least one row, the list comes from the first row's object, because row
            ' objects may carry customised choices. With no rows, a new model object of the
            ' column's class supplies the list.
            If HasData Then
                Dim row As cDataRow = m_Table.DataTable(0)
                row.Obj.GetDescriptionList(column.LastPropertyName, myDescriptor, SortType)
            Else 'Just get a fake object to get the list of combobox values because we don't know what they (row objects) really are.
                Dim Obj As cModelBase = cObjectFactory.NewModelObject(column.ClassType.FullName)
                Obj.GetDescriptionList(column.LastPropertyName, myDescriptor, SortType)
            End If

            ' A list that comes back as Nothing leaves the combo empty.
            If Not myDescriptor Is Nothing Then
                Dim item As String
                For Each item In myDescriptor
                    myCboBox.Items.Add(item)
                Next
            End If

        ElseIf column.ConverterType.Equals(GetType(cYesNoTypeConverter)) Then
            ' Yes/No columns always offer exactly these two items.
            myCboBox.Items.Add("Yes")
            myCboBox.Items.Add("No")
        End If
    End Sub

#End Region 'Miscellaneous 

    ''' <summary>
    ''' Pastes clipboard text into the grid, starting at the first selected cell. A single value
    ''' goes to every selected cell; tab- and line-separated text fills a block of rows and columns.
    ''' </summary>
    Private Sub PasteData()

        Dim ItemsPasted As Integer = 0

        Dim DelimiterIsTab As Boolean = False

        If datGrid.SelectedCells Is Nothing OrElse datGrid.SelectedCells.Count = 0 Then Exit Sub
        Dim rowToInsertItem As Integer
        ' The starting position is taken from the first selected cell.
        rowToInsertItem = datGrid.SelectedCells(0).RowIndex
        Dim columnToInsertItem As Integer
        columnToInsertItem = datGrid.SelectedCells(0).ColumnIndex

        ' Each grid column gets a temporary combo filled like the edit combo. These combos go to
        ' ValidatePasteItem with each pasted value and are disposed at the end.
        Dim SharedCboBoxes(datGrid.Columns.Count - 1) As System.Windows.Forms.ComboBox
        Dim Column As Integer
        For Column = 0 To datGrid.Columns.Count - 1
            SharedCboBoxes(Column) = New System.Windows.Forms.ComboBox
            FillCboBox(m_Table.ColumnCollection(datGrid.Columns(Column).Name), SharedCboBoxes(Column))
        Next

        'get some text from the clipboard
        Dim copy As String
        copy = Clipboard.GetText()

        Dim pasteRows() As String
        ' Lines are split on line feeds only. A carriage return left at a line end is removed by
        ' the Trim on each value.
        pasteRows = copy.Split(CChar(vbLf))


        ' Single-value mode applies only when the text is one line with no tab. "12" goes to every
        ' selected cell; "12" plus a line feed splits into two lines and takes the block path.
        If pasteRows.Length = 1 Then
            Dim Values() As String
            Values = pasteRows(0).Split(CChar(vbTab))
            If Values.Length = 1 Then DelimiterIsTab = True
        End If

        Dim PasteValue As Object

        Dim pasteRowNumber As Integer
        Dim pasteColumnNumber As Integer

        Dim SkipCol As Integer

        'Paste into selected cells.
        If DelimiterIsTab Then
            Dim Values() As String
            Values = pasteRows(0).Split(CChar(vbTab))

            PasteValue = (Values(0)).Trim

            For Each Cell As DataGridViewCell In datGrid.SelectedCells
                ValidatePasteItem(Cell.ColumnIndex, Cell.RowIndex, PasteValue, ItemsPasted, SharedCboBoxes)
            Next
        Else
            ' Each non-empty line fills the next row. Empty lines, such as the one after a final
            ' line feed, are skipped without moving down a row.
            For pasteRowNumber = 0 To pasteRows.Length - 1

                'if we have no more items to insert, skip the blank line and jump onto the last line

                If pasteRows(pasteRowNumber) <> "" Then
                    ' test if index is After the last column
                    ' if it is go to the next row
                    Dim Values() As String
                    Values = pasteRows(pasteRowNumber).Split(CChar(vbTab))
                    ' Columns advance by their index in datGrid.Columns, not by display order.
                    SkipCol = columnToInsertItem
                    For pasteColumnNumber = 0 To Values.Length - 1

                        ' Values past the last column are dropped. Starting at column 2 of a
                        ' 4-column grid, the line "1 tab 2 tab 3" fills columns 2 and 3, and "3"
                        ' is dropped.
                        If SkipCol > datGrid.Columns.Count - 1 Then Exit For

                        ' Running past the last row drops the rest of the values; the message and
                        ' drop-down reset below still run.
                        If rowToInsertItem > datGrid.Rows.Count - 1 Then Exit For

                        PasteValue = (Values(pasteColumnNumber)).Trim

                        ValidatePasteItem(SkipCol, rowToInsertItem, PasteValue, ItemsPasted, SharedCboBoxes)

                        SkipCol = SkipCol + 1
                    Next pasteColumnNumber

                    ' increase the row counter
                    rowToInsertItem = rowToInsertItem + 1

                End If
            Next pasteRowNumber
        End If


        ' A nonzero ItemsPasted count leads to the IllegalPasteDataInTable message, which includes
        ' that count.
        If ItemsPasted > 0 Then
            Call cPgmMsgBox.Msg(cPgmMsgBox.eMsg.IllegalPasteDataInTable, Space(2) & ItemsPasted, MsgBoxStyle.Exclamation, "", False)
        End If

        ' The edit combo is hidden, untargeted and emptied, so it cannot write a stale choice over
        ' pasted cells.
        cboBox.Visible = False 'needed for linux compatibility
        cboBox.Tag = Nothing
        cboBox.Items.Clear()

        For Column = 0 To datGrid.Columns.Count - 1
            ' Only the temporary combos made for this paste are disposed.
            SharedCboBoxes(Column).Dispose()
        Next

    End Sub

End Class
