' Filters, sorts and conditionally formats the rows of the table display form. The percentage
' filter copies a top, bottom, or top-and-bottom share of rows into a separate table. The sort
' handlers apply or clear a sort on the grid's binding source, and conditional formatting styles
' individual grid cells. Sort and format settings are edited in modal dialogs that write into
' m_Table. The handlers here push those settings into BindingSource1 and datGrid, then refresh the
' info string and menu items. Each column holds three formatting rules whose comparison values
' must be converted to display units by FillConvertedConditionalFormatValues before
' CellConditionalFormatConditionMet reads them.
Imports ZENLELIX.SapModel
Imports ZENLELIX.MathFunctions
Imports ZENLELIX.Open64.Base

Partial Public Class fTableDisplay
    Inherits fFormBase

#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles

#Region " percentage filtering "

    ''' <summary>
    ''' Builds a table named "PF" plus the current table name, holding only the rows whose value in
    ''' the filter column falls in the requested top or bottom percentage. A table of that name
    ''' already in m_DataSet is replaced.
    ''' </summary>
    Private Sub CreatePercentageFilter()

        ' With no percentage filter type chosen, nothing is built.
        If m_Table.PercentageFilter.PercentageFilterType = cTablePercentageFilter.eTablePercentageFilterType.None Then Exit Sub

        Dim i As Integer
        Dim j As Integer
        Dim ColumnIndex As Integer = -1
        Dim DbRowView As DataRowView
        Dim Include() As Boolean
        Dim Percent As Double
        Dim PercentCount As Integer
        Dim NewDbTable As DataTable
        Dim SortOrder() As Integer
        Dim SortValue() As Double
        Dim RowIndex As Integer

        Percent = m_Table.PercentageFilter.Percent

        ' The filter column is found by a case-insensitive name match. ColumnIndex stays -1 when
        ' no column matches.
        For i = 0 To m_DataSet.Tables(cboTable.Text).Columns.Count - 1
            If StrComp(m_Table.PercentageFilter.ColumnName, m_DataSet.Tables(cboTable.Text).Columns(i).ColumnName, vbTextCompare) = 0 Then
                ColumnIndex = i
                Exit For
            End If
        Next i

        ' An unknown filter column leaves the data set untouched.
        If ColumnIndex = -1 Then Exit Sub

        ' Clearing the filter and sort makes the view list rows in table order, so a position in
        ' BindingSource1 can be used as a row index in the copy loop below.
        BindingSource1.Filter = ""
        BindingSource1.Sort = ""
        BindingSource1.DataMember = cboTable.Text

        ' Clone copies only the schema, so the new table starts with the same columns and no rows.
        NewDbTable = m_DataSet.Tables(cboTable.Text).Clone()
        NewDbTable.TableName = "PF" & cboTable.Text
        NewDbTable.Rows.Clear()

        ReDim SortOrder(BindingSource1.Count - 1)
        ReDim SortValue(BindingSource1.Count - 1)

        ' Collects one sort key per row and records the row's position alongside it.
        ' TopAbsolutePercent ranks by magnitude, so -50 outranks 20.
        For i = 0 To BindingSource1.Count - 1
            DbRowView = CType(BindingSource1(i), DataRowView)
            If m_Table.PercentageFilter.PercentageFilterType = cTablePercentageFilter.eTablePercentageFilterType.TopAbsolutePercent Then
                SortValue(i) = Math.Abs(CDblX(DbRowView(ColumnIndex).ToString))
            Else
                SortValue(i) = CDblX(DbRowView(ColumnIndex).ToString)
            End If
            SortOrder(i) = i
        Next i

        ' Sorts the keys ascending and moves the row positions in step with them. Afterwards
        ' SortOrder(j) is the row holding the j-th smallest value.
        Array.Sort(SortValue, SortOrder)

        ReDim Include(BindingSource1.Count - 1)

        ' Number of rows to keep at each selected end. CInt rounds half to even: 10 percent of 25
        ' rows is 2.5, which gives 2, while 30 percent of 25 rows is 7.5, which gives 8.
        PercentCount = CInt(Percent * BindingSource1.Count / 100)
        Select Case m_Table.PercentageFilter.PercentageFilterType
            ' Top modes mark the last PercentCount sorted positions. With 25 rows and a count of
            ' 2, these are positions 23 and 24.
            Case cTablePercentageFilter.eTablePercentageFilterType.TopPercent, cTablePercentageFilter.eTablePercentageFilterType.TopAbsolutePercent
                For j = BindingSource1.Count - PercentCount To BindingSource1.Count - 1
                    Include(SortOrder(j)) = True
                Next j
            ' Bottom mode marks the first PercentCount sorted positions, which hold the smallest
            ' values.
            Case cTablePercentageFilter.eTablePercentageFilterType.BottomPercent
                For j = 0 To PercentCount - 1
                    Include(SortOrder(j)) = True
                Next j
            ' Marks both ends, so twice PercentCount rows are kept unless the two ranges overlap,
            ' in which case a row is simply marked twice.
            Case cTablePercentageFilter.eTablePercentageFilterType.TopAndBottomPercent
                For j = BindingSource1.Count - PercentCount To BindingSource1.Count - 1
                    Include(SortOrder(j)) = True
                Next j
                For j = 0 To PercentCount - 1
                    Include(SortOrder(j)) = True
                Next j
        End Select

        ' Copies marked rows in their original table order, not in sorted order. ImportRow copies
        ' each row's values into the new table.
        For RowIndex = 0 To m_DataSet.Tables(cboTable.Text).Rows.Count - 1
            If Include(RowIndex) = True Then
                NewDbTable.ImportRow(m_DataSet.Tables(cboTable.Text).Rows(RowIndex))
            End If
        Next RowIndex

        ' Removes a table left by an earlier run so that Add does not fail on a duplicate name.
        If m_DataSet.Tables.Contains(NewDbTable.TableName) = True Then m_DataSet.Tables.Remove(NewDbTable.TableName)
        m_DataSet.Tables.Add(NewDbTable)

    End Sub

#End Region

#Region " sorting "

    ''' <summary>
    ''' Opens the sort dialog for m_Table, then applies the sort string the dialog stored there to
    ''' the binding source.
    ''' </summary>
    Private Sub SortApplySort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SortApplySort.Click

        Dim ATS As fTableSort = New fTableSort(Me.Model)
        Dim SortStringSaved As String

        ATS.SetTable(m_Table)
        ATS.ShowDialog()
        ATS.Dispose()

        ' When FormCancelled is set after the dialog closes, the current sort is kept.
        If FormCancelled Then Exit Sub

        ' Keeps the previous sort so it can be restored if the new expression is rejected.
        SortStringSaved = SortString
        Try
            ' SortString, m_Table.SortString and BindingSource1.Sort are kept equal. The field is
            ' assigned before the binding source so that the error message can show the expression
            ' that failed.
            SortString = m_Table.SortString
            BindingSource1.Sort = SortString
        Catch ex As Exception
            ' On failure all three copies of the sort string are reset to the saved value, leaving
            ' the grid sorted as it was before the dialog.
            cPgmMsgBox.Display("An error occurred attempting to apply the following Sort:" & vbCrLf & vbCrLf & SortString, MsgBoxStyle.Exclamation, EmptyString, False)
            m_Table.SortString = SortStringSaved
            SortString = SortStringSaved
            BindingSource1.Sort = SortString
        End Try

        SetInfoString()
        SetMenuItems()

    End Sub

    ''' <summary>
    ''' Clears the sort from the binding source and from m_Table, then resets each grid column's
    ''' sort mode.
    ''' </summary>
    Private Sub SortRemoveSort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SortRemoveSort.Click

        Dim ColumnIndex As Integer

        SortString = ""
        BindingSource1.Sort = SortString
        m_Table.SortString = ""

        ' Setting every column to NotSortable and then back to Automatic resets the header sort
        ' state. Clicking a header can still sort the grid afterwards.
        For ColumnIndex = 0 To datGrid.Columns.Count - 1
            datGrid.Columns(ColumnIndex).SortMode = DataGridViewColumnSortMode.NotSortable
        Next ColumnIndex
        For ColumnIndex = 0 To datGrid.Columns.Count - 1
            datGrid.Columns(ColumnIndex).SortMode = DataGridViewColumnSortMode.Automatic
        Next ColumnIndex

        ' When SkipEvent is set, the info string and menu refresh are left to the caller.
        If SkipEvent Then Exit Sub

        SetInfoString()
        SetMenuItems()

    End Sub

#End Region

#Region " conditional formatting "

    ''' <summary>
    ''' Opens the conditional formatting dialog, preselecting the column of the current cell. It
    ''' then rebuilds the grid so every cell is styled again under the new rules.
    ''' </summary>
    Private Sub FormatApplyConditionalFormat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FormatApplyConditionalFormat.Click

        Dim TCF As fTableConditionalFormatting
        Dim TopRowIndex As Integer

        ' Stays empty when no cell is current, so the dialog receives no preselected column.
        Dim CurrentColumnName As String = ""
        If Not datGrid.CurrentCell Is Nothing Then
            CurrentColumnName = datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name
        End If

        TCF = New fTableConditionalFormatting(Me.Model)
        TCF.SetInitializingData(m_Table, CurrentColumnName)
        TCF.ShowDialog()
        TCF.Dispose()

        ' When FormCancelled is set, the rules and the grid are left as they were.
        If FormCancelled = True Then Exit Sub

        ' Must run before the grid is rebuilt. Cell matching reads only the converted values, not
        ' the stored ones.
        FillConvertedConditionalFormatValues()
        SetConditionalFormatExistsFlag()

        ' Remembers the first visible row so the view can return there after rebinding. The value
        ' is -1 when no row is displayed.
        TopRowIndex = datGrid.FirstDisplayedScrollingRowIndex

        ' Unbinding and clearing the rows discards the cell styles already set. Rebinding then
        ' makes the grid generate its rows again.
        datGrid.DataSource = Nothing
        datGrid.Rows.Clear()

        datGrid.DataSource = BindingSource1

        ' Runs the table selection handler again to reload the grid for the current table.
        cboTable_SelectedIndexChanged(Nothing, Nothing)

        If TopRowIndex >= 0 Then datGrid.FirstDisplayedScrollingRowIndex = TopRowIndex
        datGrid.Refresh()
        ' Restores both the scroll position and the current cell, placing the cell in the first
        ' column of the remembered row.
        If TopRowIndex >= 0 Then datGrid.CurrentCell = datGrid.Item(0, TopRowIndex)

        SetInfoString()
        SetMenuItems()

    End Sub

    ''' <summary>
    ''' Resets all three rule slots of every column to their defaults and then rebuilds the grid so
    ''' the old cell styles disappear.
    ''' </summary>
    Private Sub FormatRemoveConditionalFormat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FormatRemoveConditionalFormat.Click

        Dim ConditionalFormatIndex As Integer
        Dim TopRowIndex As Integer

        For Each Column As cColumn In m_Table.ColumnCollection
            ' Each column has exactly three rule slots, numbered 0 to 2, which are indexed by
            ' column(n).
            For ConditionalFormatIndex = 0 To 2
                ' An operation of None makes CellConditionalFormatConditionMet skip this slot.
                Column(ConditionalFormatIndex) = cTable.eTableOperation.None
                Column.ConditionalFormatValue1(ConditionalFormatIndex) = "0"
                Column.ConditionalFormatValue2(ConditionalFormatIndex) = "0"
                Column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex) = "0"
                Column.ConditionalFormatValue2ConvertedToTableDisplayUnits(ConditionalFormatIndex) = "0"
                ' Defaults for a cleared slot: background change off, font colour change on. Slots
                ' 0, 1 and 2 get cyan, yellow and pink backgrounds and red, blue and green fonts.
                Column.ConditionalFormatChangeCellBackColor(ConditionalFormatIndex) = False
                Select Case ConditionalFormatIndex
                    Case 0
                        Column.ConditionalFormatCellBackColor(ConditionalFormatIndex) = Color.Cyan
                    Case 1
                        Column.ConditionalFormatCellBackColor(ConditionalFormatIndex) = Color.Yellow
                    Case 2
                        Column.ConditionalFormatCellBackColor(ConditionalFormatIndex) = Color.Pink
                End Select
                Column.ConditionalFormatChangeFontColor(ConditionalFormatIndex) = True
                Select Case ConditionalFormatIndex
                    Case 0
                        Column.ConditionalFormatFontColor(ConditionalFormatIndex) = Color.Red
                    Case 1
                        Column.ConditionalFormatFontColor(ConditionalFormatIndex) = Color.Blue
                    Case 2
                        Column.ConditionalFormatFontColor(ConditionalFormatIndex) = Color.Green
                End Select
                Column.ConditionalFormatFontBold(ConditionalFormatIndex) = False
                Column.ConditionalFormatFontItalic(ConditionalFormatIndex) = False
                Column.ConditionalFormatFontUnderline(ConditionalFormatIndex) = False
                Column.ConditionalFormatFontStrikeOut(ConditionalFormatIndex) = False
            Next ConditionalFormatIndex
        Next Column

        ' Clears the flag directly, because every operation has just been set to None.
        m_Table.ConditionalFormatExists = False

        ' Rebuilds the grid and restores its position in the same way as
        ' FormatApplyConditionalFormat_Click.
        TopRowIndex = datGrid.FirstDisplayedScrollingRowIndex

        datGrid.DataSource = Nothing
        datGrid.Rows.Clear()

        datGrid.DataSource = BindingSource1

        cboTable_SelectedIndexChanged(Nothing, Nothing)

        If TopRowIndex >= 0 Then datGrid.FirstDisplayedScrollingRowIndex = TopRowIndex
        datGrid.Refresh()
        If TopRowIndex >= 0 Then datGrid.CurrentCell = datGrid.Item(0, TopRowIndex)

        SetInfoString()
        SetMenuItems()

    End Sub

    ''' <summary>
    ''' Styles one grid cell with the first rule of its column that the cell value meets. Value is
    ''' only read here.
    ''' </summary>
    Private Sub SetCellForConditionalFormat(ByVal ColumnIndex As Integer, ByVal RowIndex As Integer, ByVal column As cColumn, ByRef Value As Object)

        Dim ConditionalFormatIndex As Integer
        Dim FontStyleIsModified As Boolean
        Dim ChangeBackColor As Boolean
        Dim ChangeForeColor As Boolean
        Dim CellFontStyle As FontStyle

        ' The column's value type: Mono's cell reports Object, which would compare numbers as text.
        ConditionalFormatIndex = CellConditionalFormatConditionMet(Value, datGrid.Columns(ColumnIndex).ValueType, column)

        ' A result of -1 means no rule matched, and the cell keeps its existing style.
        If Not ConditionalFormatIndex = -1 Then
            ChangeBackColor = column.ConditionalFormatChangeCellBackColor(ConditionalFormatIndex)
            ChangeForeColor = column.ConditionalFormatChangeFontColor(ConditionalFormatIndex)
            ' CellFontStyle starts as Regular (zero), and each enabled flag is ORed in. Bold plus
            ' italic gives Bold Or Italic.
            FontStyleIsModified = False
            If column.ConditionalFormatFontBold(ConditionalFormatIndex) = True Then
                CellFontStyle = CellFontStyle Or FontStyle.Bold
                FontStyleIsModified = True
            End If
            If column.ConditionalFormatFontItalic(ConditionalFormatIndex) = True Then
                CellFontStyle = CellFontStyle Or FontStyle.Italic
                FontStyleIsModified = True
            End If
            If column.ConditionalFormatFontUnderline(ConditionalFormatIndex) = True Then
                CellFontStyle = CellFontStyle Or FontStyle.Underline
                FontStyleIsModified = True
            End If
            If column.ConditionalFormatFontStrikeOut(ConditionalFormatIndex) = True Then
                CellFontStyle = CellFontStyle Or FontStyle.Strikeout
                FontStyleIsModified = True
            End If
            ' Colours are applied only when the rule enables them, so a rule can change the font
            ' without changing the background.
            If ChangeBackColor = True Then
                datGrid(ColumnIndex, RowIndex).Style.BackColor = column.ConditionalFormatCellBackColor(ConditionalFormatIndex)
            End If
            If ChangeForeColor = True Then
                datGrid(ColumnIndex, RowIndex).Style.ForeColor = column.ConditionalFormatFontColor(ConditionalFormatIndex)
            End If
            If FontStyleIsModified = True Then
                ' Builds a new font from the grid's family and size with the combined style. A
                ' font is created only when at least one style flag is set.
                datGrid(ColumnIndex, RowIndex).Style.Font = New Font(datGrid.Font.FontFamily, datGrid.Font.Size, CellFontStyle)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the index, 0 to 2, of the first rule of the column that the cell value satisfies, or
    ''' -1 if none does. Rules are tried in slot order and the first match wins, so slot 0 takes
    ''' precedence when several apply.
    ''' </summary>
    Public Function CellConditionalFormatConditionMet(ByVal CellValue As Object, ByVal CellValueType As System.Type, ByVal column As cColumn) As Integer
        Dim Double1 As Double
        Dim DoubleMin As Double
        Dim DoubleMax As Double
        Dim DoubleTemp As Double
        Dim Integer1 As Integer
        Dim IntegerMin As Integer
        Dim IntegerMax As Integer
        Dim IntegerTemp As Integer
        Dim MatchedFormatIndex As Integer = -1
        Dim StringCellValue As String = ""
        Dim StringMax As String
        Dim StringMin As String
        Dim StringTemp As String

        ' The declared column type chooses the comparison. Integer and Double columns compare
        ' numerically, and any other type compares as text without regard to case.
        If CellValueType Is GetType(Integer) Then
            Integer1 = CLngXV(CellValue)
        ElseIf CellValueType Is GetType(Double) Then
            Double1 = CDblXV(CellValue)
        ElseIf CellValue.GetType Is GetType(System.DBNull) Then
            StringCellValue = EmptyString
        Else ' string, conversion from string
            StringCellValue = CStr(CellValue)
        End If

        For ConditionalFormatIndex As Integer = 0 To 2
            Select Case column(ConditionalFormatIndex)
                Case cTable.eTableOperation.None
                    ' do nothing
                Case cTable.eTableOperation.Equal
                    ' In each comparison case below, the cell is compared with the converted first
                    ' value of that slot, parsed to the column's numeric type when the column is
                    ' numeric.
                    If CellValueType Is GetType(Integer) Then
                        If Integer1 = CLngX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) Then
                            Return ConditionalFormatIndex
                        End If
                    ElseIf CellValueType Is GetType(Double) Then
                        If Double1 = CDblX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) Then
                            Return ConditionalFormatIndex
                        End If
                    Else
                        ' Text comparisons use StrComp with vbTextCompare, so "beam" equals "BEAM"
                        ' and ordering ignores case.
                        If StrComp(StringCellValue, column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex), vbTextCompare) = 0 Then
                            Return ConditionalFormatIndex
                        End If
                    End If
                Case cTable.eTableOperation.GreaterThan
                    If CellValueType Is GetType(Integer) Then
                        If Integer1 > CLngX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) Then
                            Return ConditionalFormatIndex
                        End If
                    ElseIf CellValueType Is GetType(Double) Then
                        If Double1 > CDblX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) Then
                            Return ConditionalFormatIndex
                        End If
                    Else
                        If StrComp(StringCellValue, column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex), vbTextCompare) > 0 Then
                            Return ConditionalFormatIndex
                        End If
                    End If
                Case cTable.eTableOperation.LessThan
                    If CellValueType Is GetType(Integer) Then
                        If Integer1 < CLngX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) Then
                            Return ConditionalFormatIndex
                        End If
                    ElseIf CellValueType Is GetType(Double) Then
                        If Double1 < CDblX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) Then
                            Return ConditionalFormatIndex
                        End If
                    Else
                        If StrComp(StringCellValue, column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex), vbTextCompare) < 0 Then
                            Return ConditionalFormatIndex
                        End If
                    End If
                Case cTable.eTableOperation.GreaterThanOrEqualTo
                    If CellValueType Is GetType(Integer) Then
                        If Integer1 >= CLngX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) Then
                            Return ConditionalFormatIndex
                        End If
                    ElseIf CellValueType Is GetType(Double) Then
                        If Double1 >= CDblX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) Then
                            Return ConditionalFormatIndex
                        End If
                    Else
                        If StrComp(StringCellValue, column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex), vbTextCompare) >= 0 Then
                            Return ConditionalFormatIndex
                        End If
                    End If
                Case cTable.eTableOperation.LessThanOrEqualTo
                    If CellValueType Is GetType(Integer) Then
                        If Integer1 <= CLngX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) Then
                            Return ConditionalFormatIndex
                        End If
                    ElseIf CellValueType Is GetType(Double) Then
                        If Double1 <= CDblX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) Then
                            Return ConditionalFormatIndex
                        End If
                    Else
                        If StrComp(StringCellValue, column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex), vbTextCompare) <= 0 Then
                            Return ConditionalFormatIndex
                        End If
                    End If
                Case cTable.eTableOperation.IsLike
                    ' Pattern matching applies only to text columns. IsLike never matches in an
                    ' Integer or Double column.
                    If CellValueType Is GetType(Integer) Then
                        'Special case - do nothing
                    ElseIf CellValueType Is GetType(Double) Then
                        'Special case - do nothing
                    Else
                        If CellValueIsLikeComparisonString(StringCellValue, column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) = True Then
                            Return ConditionalFormatIndex
                        End If
                    End If
                ' Between is inclusive at both ends, and the two bounds may be entered in either
                ' order. Bounds of 10 and 5 are swapped to 5 and 10, so a cell value of 5 matches.
                Case cTable.eTableOperation.Between
                    If CellValueType Is GetType(Integer) Then
                        IntegerMin = CLngX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex))
                        IntegerMax = CLngX(column.ConditionalFormatValue2ConvertedToTableDisplayUnits(ConditionalFormatIndex))
                        If IntegerMin > IntegerMax Then
                            IntegerTemp = IntegerMin
                            IntegerMin = IntegerMax
                            IntegerMax = IntegerTemp
                        End If
                        If Integer1 >= IntegerMin And Integer1 <= IntegerMax Then Return ConditionalFormatIndex
                    ElseIf CellValueType Is GetType(Double) Then
                        DoubleMin = CDblX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex))
                        DoubleMax = CDblX(column.ConditionalFormatValue2ConvertedToTableDisplayUnits(ConditionalFormatIndex))
                        If DoubleMin > DoubleMax Then
                            DoubleTemp = DoubleMin
                            DoubleMin = DoubleMax
                            DoubleMax = DoubleTemp
                        End If
                        If Double1 >= DoubleMin And Double1 <= DoubleMax Then Return ConditionalFormatIndex
                    Else
                        ' After the swap, StringMax holds the alphabetically smaller bound and
                        ' StringMin the larger. The test then requires StringMax <= cell <=
                        ' StringMin: for bounds "C" and "A", the cell "B" matches.
                        StringMax = column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)
                        StringMin = column.ConditionalFormatValue2ConvertedToTableDisplayUnits(ConditionalFormatIndex)
                        If StrComp(StringMax, StringMin, vbTextCompare) > 0 Then
                            StringTemp = StringMax
                            StringMax = StringMin
                            StringMin = StringTemp
                        End If
                        If StrComp(StringMax, StringCellValue, vbTextCompare) <= 0 _
                            AndAlso StrComp(StringMin, StringCellValue, vbTextCompare) >= 0 Then
                            Return ConditionalFormatIndex
                        End If
                    End If
                ' Null checks the raw cell value, not the converted text. DBNull, Nothing, or a
                ' value whose text is empty all count as null, whatever the column type.
                Case cTable.eTableOperation.Null
                    If IsDBNull(CellValue) = True Then
                        Return ConditionalFormatIndex
                    ElseIf CellValue Is Nothing Then
                        Return ConditionalFormatIndex
                    ElseIf CStr(CellValue) = EmptyString Then
                        Return ConditionalFormatIndex
                    End If
                ' As with IsLike, NotLike is never met in a numeric column.
                Case cTable.eTableOperation.NotLike
                    If CellValueType Is GetType(Integer) Then
                        'Special case - do nothing
                    ElseIf CellValueType Is GetType(Double) Then
                        'Special case - do nothing
                    Else
                        If CellValueIsNotLikeComparisonString(StringCellValue, column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)) = True Then
                            Return ConditionalFormatIndex
                        End If
                    End If
                ' NotBetween is the exact complement of the inclusive Between range. With bounds 5
                ' and 10, the values 4 and 11 match, while 5 and 10 do not.
                Case cTable.eTableOperation.NotBetween
                    If CellValueType Is GetType(Integer) Then
                        IntegerMin = CLngX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex))
                        IntegerMax = CLngX(column.ConditionalFormatValue2ConvertedToTableDisplayUnits(ConditionalFormatIndex))
                        If IntegerMin > IntegerMax Then
                            IntegerTemp = IntegerMin
                            IntegerMin = IntegerMax
                            IntegerMax = IntegerTemp
                        End If
                        If Integer1 < IntegerMin Or Integer1 > IntegerMax Then Return ConditionalFormatIndex
                    ElseIf CellValueType Is GetType(Double) Then
                        DoubleMin = CDblX(column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex))
                        DoubleMax = CDblX(column.ConditionalFormatValue2ConvertedToTableDisplayUnits(ConditionalFormatIndex))
                        If DoubleMin > DoubleMax Then
                            DoubleTemp = DoubleMin
                            DoubleMin = DoubleMax
                            DoubleMax = DoubleTemp
                        End If
                        If Double1 < DoubleMin Or Double1 > DoubleMax Then Return ConditionalFormatIndex
                    Else
                        StringMax = column.ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex)
                        StringMin = column.ConditionalFormatValue2ConvertedToTableDisplayUnits(ConditionalFormatIndex)
                        If StrComp(StringMax, StringMin, vbTextCompare) > 0 Then
                            StringTemp = StringMax
                            StringMax = StringMin
                            StringMin = StringTemp
                        End If
                        ' StringMax holds the smaller bound here, so the first test catches cells
                        ' below the range and the second catches cells above it.
                        If StrComp(StringMax, StringCellValue, vbTextCompare) > 0 Then
                            Return ConditionalFormatIndex
                        ElseIf StrComp(StringMin, StringCellValue, vbTextCompare) < 0 Then
                            Return ConditionalFormatIndex
                        End If
                    End If
                ' NotNull requires the cell to be neither DBNull nor Nothing and to have non-empty
                ' text.
                Case cTable.eTableOperation.NotNull
                    If IsDBNull(CellValue) = False _
                        AndAlso Not CellValue Is Nothing _
                        AndAlso CStr(CellValue) <> EmptyString Then
                        Return ConditionalFormatIndex
                    End If
            End Select
        Next ConditionalFormatIndex

        Return MatchedFormatIndex

    End Function

    ''' <summary>
    ''' Trims both strings first. A blank cell or a blank pattern never matches, even when the
    ''' pattern is only a wildcard.
    ''' </summary>
    Private Function CellValueIsLikeComparisonString(ByVal CellValue As String, ByVal ComparisonString As String) As Boolean

        CellValue = Trim(CellValue)
        If CellValue = EmptyString Then Return False
        ComparisonString = Trim(ComparisonString)
        If ComparisonString = EmptyString Then Return False

        Return CellValueIsLikeTheComparisonString(CellValue, ComparisonString)

    End Function

    ''' <summary>
    ''' Also returns False for a blank cell or blank pattern. As a result, blank cells match neither
    ''' IsLike nor NotLike.
    ''' </summary>
    Private Function CellValueIsNotLikeComparisonString(ByVal CellValue As String, ByVal ComparisonString As String) As Boolean

        CellValue = Trim(CellValue)
        If CellValue = EmptyString Then Return False
        ComparisonString = Trim(ComparisonString)
        If ComparisonString = EmptyString Then Return False

        Return Not CellValueIsLikeTheComparisonString(CellValue, ComparisonString)

    End Function

    ''' <summary>
    ''' Matches case-insensitively, treating "*" or "%" as a wildcard only as the first or last
    ''' character. A wildcard anywhere else is compared literally.
    ''' </summary>
    Private Function CellValueIsLikeTheComparisonString(ByVal CellValue As String, ByVal ComparisonString As String) As Boolean

        Dim AsterixAtStart As Boolean
        Dim AsterixAtEnd As Boolean
        Dim FirstCharacter As String

        ' A lone wildcard matches any cell. Without this early return, stripping it would leave an
        ' empty pattern, and the end-character Substring would fail.
        If ComparisonString.Length = 1 AndAlso (ComparisonString = "*" Or ComparisonString = "%") Then Return True

        FirstCharacter = ComparisonString.Substring(0, 1)
        If FirstCharacter = "*" Or FirstCharacter = "%" Then
            AsterixAtStart = True
            ComparisonString = ComparisonString.Substring(1, ComparisonString.Length - 1)
        End If
        ' Checks the last character of what remains after any leading wildcard was removed. For
        ' "**" both flags are set and the remaining pattern is empty.
        FirstCharacter = ComparisonString.Substring(ComparisonString.Length - 1, 1)
        If FirstCharacter = "*" Or FirstCharacter = "%" Then
            AsterixAtEnd = True
            ComparisonString = ComparisonString.Substring(0, ComparisonString.Length - 1)
        End If

        ' A pattern wildcarded at both ends matches any cell containing it: "*beam*" matches
        ' "Steel Beam 1". An empty remainder, as from "**", matches everything.
        If AsterixAtStart = True And AsterixAtEnd = True Then 'Return if string occurs anywhere in the cell
            If ComparisonString.Length = 0 Then Return True
            If InStr(CellValue, ComparisonString, vbTextCompare) > 0 Then Return True
        ElseIf AsterixAtStart = True Then 'Return if string occurs at the end of the cell
            If CellValue.Length = ComparisonString.Length Then
                If StrComp(CellValue, ComparisonString, vbTextCompare) = 0 Then Return True
            ElseIf CellValue.Length > ComparisonString.Length Then
                CellValue = CellValue.Substring(CellValue.Length - ComparisonString.Length, ComparisonString.Length)
                If StrComp(CellValue, ComparisonString, vbTextCompare) = 0 Then Return True
            End If
        ElseIf AsterixAtEnd = True Then 'Return if string occurs at the start of the cell
            If CellValue.Length = ComparisonString.Length Then
                If StrComp(CellValue, ComparisonString, vbTextCompare) = 0 Then Return True
            ElseIf CellValue.Length > ComparisonString.Length Then
                CellValue = CellValue.Substring(0, ComparisonString.Length)
                If StrComp(CellValue, ComparisonString, vbTextCompare) = 0 Then Return True
            End If
        Else  'Return if cell value is exactly equal to ComparisonString
            ' Without wildcards, the whole cell must equal the pattern, ignoring case.
            If StrComp(CellValue, ComparisonString, vbTextCompare) = 0 Then Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Converts both comparison values of every rule slot with cTable.ConvertFilterValueFromNmmC,
    ''' using each column's current unit settings. The results are stored in the
    ''' ...ConvertedToTableDisplayUnits fields, which are the only values
    ''' CellConditionalFormatConditionMet compares against. This must run again whenever the rules
    ''' or a column's display units change.
    ''' </summary>
    Private Sub FillConvertedConditionalFormatValues()

        For Each column As cColumn In m_Table.ColumnCollection
            With column
                For ConditionalFormatIndex As Integer = 0 To 2
                    .ConditionalFormatValue1ConvertedToTableDisplayUnits(ConditionalFormatIndex) = cTable.ConvertFilterValueFromNmmC(.ConditionalFormatValue1(ConditionalFormatIndex), .Units.CurrentUnitsType, .UseDisplayUnits, .CurrentLengthUnit, .CurrentForceUnit, .CurrentTemperatureUnit, .CurrentLengthUnitSpecial)
                    .ConditionalFormatValue2ConvertedToTableDisplayUnits(ConditionalFormatIndex) = cTable.ConvertFilterValueFromNmmC(.ConditionalFormatValue2(ConditionalFormatIndex), .Units.CurrentUnitsType, .UseDisplayUnits, .CurrentLengthUnit, .CurrentForceUnit, .CurrentTemperatureUnit, .CurrentLengthUnitSpecial)
                Next ConditionalFormatIndex
            End With
        Next column

    End Sub

    ''' <summary>
    ''' Sets m_Table.ConditionalFormatExists when any slot of any column has an operation other than
    ''' None. Stops at the first such slot; with no columns the flag stays False.
    ''' </summary>
    Private Sub SetConditionalFormatExistsFlag()

        m_Table.ConditionalFormatExists = False

        For Each column As cColumn In m_Table.ColumnCollection
            For ConditionalFormatIndex As Integer = 0 To 2
                If column(ConditionalFormatIndex) <> cTable.eTableOperation.None Then
                    m_Table.ConditionalFormatExists = True
                    Exit Sub
                End If
            Next ConditionalFormatIndex
        Next column

    End Sub

#End Region

End Class
