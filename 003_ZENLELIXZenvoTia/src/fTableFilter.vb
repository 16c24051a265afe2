' Lets the user edit a table's filter either as a raw filter expression in TextBoxSQL or through a
' helper grid with one row per table column (name, units, operator, value), from which the
' expression is rebuilt. SetInitializingData must run before the form loads: it stores m_Table,
' snapshots its filter state and clones of its columns, then converts the filter and helper values
' out of NmmC form in place. Operator cells are edited through a floating combo box laid over the
' current cell. OK writes the grid back to the columns and converts everything to NmmC again,
' while Cancel restores the snapshot. The shared SkipEvent flag marks programmatic text or grid
' changes so that the change handlers ignore them.
Partial Public Class fTableFilter

    ''' <summary>
    ''' Editable background of the operator and value columns, captured in Load so it can be
    ''' restored when the helper is turned back on after being greyed out.
    ''' </summary>
    Private SaveBackColor As System.Drawing.Color

    Private m_Table As cTable
    ''' <summary>
    ''' Snapshot taken in SetInitializingData and written back by Cancel, because the live table is
    ''' changed in place while the form is open.
    ''' </summary>
    Private m_SaveFilterString As String
    Private m_SaveUseFilterHelper As Boolean
    ''' <summary>
    ''' Holds Clone results of every column, so Cancel can undo the in-place unit conversion and any
    ''' helper edits.
    ''' </summary>
    Private m_SaveColumnCollection As cColumnCollection

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Relies on SetInitializingData having set m_Table already.
    ''' </summary>
    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


        CenterForm(False, False)

        cboBox.Visible = False

        'initialize
        SkipEvent = True
        ' SkipEvent stays set while the text and grid are filled, so TextChanged does not untick
        ' the helper and CellEnter does not pop up the combo.
        TextBoxSQL.Text = m_Table.FilterString
        InitializeDatGrid()
        FillDatGrid()
        SkipEvent = False

        ' Must be read before the CheckedChanged call below, whose unchecked branch overwrites
        ' this colour with the form colour.
        SaveBackColor = datGrid.Columns("txtValue").DefaultCellStyle.BackColor
        chkHelper.Checked = m_Table.UseFilterHelper
        ' Called directly because assigning Checked its current value raises no event, and the
        ' enabled state and colours still need applying.
        chkHelper_CheckedChanged(Nothing, Nothing)

        ' Sized to the full operator list so every operator shows without scrolling; text columns
        ' add Like and Not Like to the list.
        cboBox.MaxDropDownItems = [Enum].GetValues(GetType(cTable.eTableOperation)).Length

        Dim str As String
        str = "1. For the Between and Not Between operations, separate the two filter values by a semicolon." & ControlChars.Lf
        str &= "2. For the Like and Not Like operations, use * or % at start and/or end of filter value as a wildcard."

        lblNote.Text = str

    End Sub

    ''' <summary>
    ''' Order matters: the filter is regenerated first, the grid rows are stored on the columns, and
    ''' only then are the filter and helper values converted to NmmC.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim MyName As String
        Dim I As Integer

        ' With the helper on, the grid overwrites any text in TextBoxSQL; with it off, the typed
        ' text is kept as it is.
        If chkHelper.Checked Then CreateFilterStringFromHelperData()

        ' Each row is matched to its column by the name in txtColumnName, so operator and value
        ' survive even when the helper is off.
        For I = 0 To datGrid.Rows.Count - 1
            MyName = CType(datGrid.Item(datGrid.Columns("txtColumnName").Index, I).Value, String)
            m_Table(MyName).FilterHelperOperator = CType(datGrid.Item(datGrid.Columns("cboOperator").Index, I).Value, String)
            m_Table(MyName).FilterHelperValue = CType(datGrid.Item(datGrid.Columns("txtValue").Index, I).Value, String)
        Next I

        m_Table.FilterString = ConvertFilterStringToNmmC(Trim(TextBoxSQL.Text))
        m_Table.UseFilterHelper = chkHelper.Checked
        ' Runs after the loop above; converting first would be overwritten by the grid's
        ' display-unit values.
        ConvertFilterHelperValuesToNmmC()

        DoFormOK()
    End Sub

    ''' <summary>
    ''' Undoes the in-place conversions from SetInitializingData by restoring the saved filter, flag
    ''' and columns.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        m_Table.FilterString = m_SaveFilterString
        m_Table.UseFilterHelper = m_SaveUseFilterHelper

        ' The table gets fresh Clone results instead of the saved objects, so
        ' m_SaveColumnCollection is never handed to the table.
        m_Table.ColumnCollection.Clear()
        For Each col As cColumn In m_SaveColumnCollection
            m_Table.ColumnCollection.Add(DirectCast(col.Clone, cColumn))
        Next

        DoFormCancelled()
    End Sub

    ''' <summary>
    ''' Fixes the grid layout: no adding, deleting, reordering or resizing, so rows stay one per
    ''' table column.
    ''' </summary>
    Private Sub InitializeDatGrid()

        'Initialize the datagrid control

        With datGrid
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AllowDrop = False

            'format column header
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

            ' With Fill mode the width is split by weight, so the operator column gets 80 of 380
            ' parts and the others 100 each.
            .Columns.Item("txtColumnName").FillWeight = 100
            .Columns.Item("txtColumnUnits").FillWeight = 100
            .Columns.Item("cboOperator").FillWeight = 80
            .Columns.Item("txtValue").FillWeight = 100
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End With


        Dim DGCol As DataGridViewColumn
        Dim I As Integer
        For I = 0 To datGrid.Columns.Count - 1
            DGCol = datGrid.Columns.Item(I)
            With DGCol
                .DefaultCellStyle.ForeColor = SystemColors.WindowText
                .SortMode = DataGridViewColumnSortMode.NotSortable
                ' Name and units are display-only, so they are locked and take the form's
                ' background.
                If I = datGrid.Columns.Item("txtColumnName").Index Or I = datGrid.Columns.Item("txtColumnUnits").Index Then
                    .ReadOnly = True
                    .DefaultCellStyle.BackColor = Me.BackColor
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                ElseIf I = datGrid.Columns.Item("cboOperator").Index Then
                    ' Operator cells are read-only because their value is set through the overlaid
                    ' cboBox, not by typing.
                    .ReadOnly = True
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                End If
            End With
        Next I

        cboBox.Visible = False

    End Sub

    ''' <summary>
    ''' Lists operator descriptions for the column in the given row; the same descriptions are
    ''' parsed back into enum values in CreateFilterStringFromHelperData.
    ''' </summary>
    Private Sub FillCboBox(ByVal RowIndex As Integer)

        Dim ColumnName As String = CType(datGrid.Item(datGrid.Columns.Item("txtColumnName").Index, RowIndex).Value, String)
        Dim ColUnitsType As cDisplayUnit.eType = m_Table(ColumnName).Units.CurrentUnitsType
        Dim IsText As Boolean
        IsText = cDisplayUnit.UnitsTypeIsText(ColUnitsType)

        cboBox.Items.Clear()

        For Each op As cTable.eTableOperation In [Enum].GetValues(GetType(cTable.eTableOperation))
            ' Like and Not Like are offered only when the column's units type is text; every other
            ' operator is always listed.
            If op = cTable.eTableOperation.IsLike Or op = cTable.eTableOperation.NotLike Then
                If IsText Then
                    'only use Like and Not Like for string comparisons - otherwise error
                    cboBox.Items.Add(cEnumTypeConverter.GetEnumDescription(op, False))
                End If
            Else
                cboBox.Items.Add(cEnumTypeConverter.GetEnumDescription(op, False))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds rows in display order: for each index 0 to Count-1 the first column whose
    ''' ColumnDisplayIndex matches gives the row, and a column whose index is outside that range
    ''' gets no row.
    ''' </summary>
    Private Sub FillDatGrid()

        Dim ColName As String
        Dim ColUnits As String
        Dim [Operator] As String
        Dim Value As String
        Dim I As Integer

        datGrid.Rows.Clear()

        For I = 0 To m_Table.ColumnCollection.Count - 1

            For Each MyColumn As cColumn In m_Table.ColumnCollection
                If MyColumn.ColumnDisplayIndex = I Then
                    ColName = MyColumn.Name
                    ColUnits = cDisplayUnit.Name(MyColumn.Units.CurrentUnitsType, False)
                    [Operator] = MyColumn.FilterHelperOperator
                    Value = MyColumn.FilterHelperValue
                    datGrid.Rows.Add(ColName, ColUnits, [Operator], Value)
                    Exit For
                End If
            Next
        Next I

    End Sub

    ''' <summary>
    ''' Clears the text under SkipEvent so the helper stays ticked, then resets every helper row to
    ''' the None operator and an empty value.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click

        SkipEvent = True
        TextBoxSQL.Text = Nothing
        SkipEvent = False

        If chkHelper.Checked Then

            For I As Integer = 0 To datGrid.Rows.Count - 1
                datGrid.Item(datGrid.Columns.Item("cboOperator").Index, I).Value = cEnumTypeConverter.GetEnumDescription(cTable.eTableOperation.None, False)
                datGrid.Item(datGrid.Columns.Item("txtValue").Index, I).Value = ""
            Next I

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the filter text from the grid on demand; the button is enabled only while the
    ''' helper is ticked.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        CreateFilterStringFromHelperData()
    End Sub

    ''' <summary>
    ''' Entering an operator cell refills the combo for that row's units type and places it over the
    ''' cell.
    ''' </summary>
    Private Sub datGrid_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles datGrid.CellEnter
        If SkipEvent = True Then Exit Sub

        If e.ColumnIndex = datGrid.Columns.Item("cboOperator").Index Then
            FillCboBox(e.RowIndex)
            ShowCboBox(e.RowIndex, e.ColumnIndex)
        End If
    End Sub
    ''' <summary>
    ''' Leaving a row regenerates the text, so the expression follows the grid while the helper is
    ''' ticked.
    ''' </summary>
    Private Sub datGrid_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles datGrid.RowValidated
        If chkHelper.Checked Then CreateFilterStringFromHelperData()
    End Sub

    ''' <summary>
    ''' Ticking regenerates the text from the grid and enables editing; unticking keeps the current
    ''' text and greys out the operator and value columns.
    ''' </summary>
    Private Sub chkHelper_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHelper.CheckedChanged
        If chkHelper.Checked Then CreateFilterStringFromHelperData()

        cmdUpdate.Enabled = chkHelper.Checked
        datGrid.Enabled = chkHelper.Checked

        If chkHelper.Checked Then
            datGrid.Columns.Item("cboOperator").DefaultCellStyle.BackColor = SaveBackColor
            datGrid.Columns.Item("txtValue").DefaultCellStyle.BackColor = SaveBackColor
        Else
            datGrid.Columns.Item("cboOperator").DefaultCellStyle.BackColor = Me.BackColor
            datGrid.Columns.Item("txtValue").DefaultCellStyle.BackColor = Me.BackColor
            ' Removes the highlight so the disabled grid shows no current row.
            datGrid.ClearSelection()
        End If

    End Sub

    ''' <summary>
    ''' The combo position is fixed when shown, so scrolling hides it rather than leave it over the
    ''' wrong cell.
    ''' </summary>
    Private Sub datGrid_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles datGrid.Scroll
        cboBox.Visible = False
    End Sub

    Private Sub datGrid_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles datGrid.ColumnWidthChanged
        cboBox.Visible = False
    End Sub
    ''' <summary>
    ''' Index -1 occurs after the list is cleared or when ShowCboBox finds no matching entry, and is
    ''' ignored.
    ''' </summary>
    Private Sub cboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBox.SelectedIndexChanged

        If cboBox.SelectedIndex = -1 Then Exit Sub

        ToolTipComboBox(ToolTip1, CType(sender, ComboBox))
        ' Writes the chosen description into the operator cell of the grid's current row.
        datGrid.Item(datGrid.Columns.Item("cboOperator").Index, datGrid.CurrentCell.RowIndex).Value = cboBox.Text

        ' While ShowCboBox preselects an entry SkipEvent is set, so the combo stays visible; a
        ' choice by the user hides it.
        If Not SkipEvent Then cboBox.Visible = False

    End Sub
    ''' <summary>
    ''' Positions cboBox over the given cell from the grid's location, the row offset from the first
    ''' displayed row and the preceding column widths.
    ''' </summary>
    Private Sub ShowCboBox(ByRef RowIndex As Integer, ByRef ColumnIndex As Integer)

        Dim A As Integer
        Dim MyPoint As System.Drawing.Point
        MyPoint.Y = datGrid.Top

        With datGrid
            A = .Rows.GetFirstRow(DataGridViewElementStates.Displayed)
            ' Example: grid Top 10, row 5, first displayed row 2, row height 22 and header 25 give
            ' Y = 10 + 3*22 + 25 = 101.
            MyPoint.Y = MyPoint.Y + (RowIndex - A) * .RowTemplate.Height
            MyPoint.Y = MyPoint.Y + .ColumnHeadersHeight
            MyPoint.X = .Left
            ' X adds the widths of all columns to the left of the target column.
            For A = 0 To ColumnIndex - 1
                MyPoint.X = MyPoint.X + .Columns.Item(A).Width
            Next A

            ' Preselects the entry matching the cell's current text; no match gives -1 and nothing
            ' is selected.
            A = cboBox.FindString(CType(datGrid.Item(ColumnIndex, RowIndex).Value, String))
            SkipEvent = True
            cboBox.SelectedIndex = A
            SkipEvent = False

            cboBox.Visible = True
            cboBox.Top = MyPoint.Y
            cboBox.Left = MyPoint.X
            cboBox.Width = .Columns.Item(ColumnIndex).Width
        End With

    End Sub


    ''' <summary>
    ''' Builds the filter text from every helper row that has an operator and a usable value,
    ''' joining the parts with AND, and writes it to TextBoxSQL.
    ''' </summary>
    Private Sub CreateFilterStringFromHelperData()

        'create a filter string from data in the helper datagrid

        Dim MyFilterString As String = ""
        Dim MyVariableName As String
        Dim MyOperation As cTable.eTableOperation
        Dim MyUnitsType As cDisplayUnit.eType
        Dim MyValue As String
        Dim MyOperationIndex As Integer
        Dim NewValue1 As String = ""
        Dim NewValue2 As String = ""

        For I As Integer = 0 To datGrid.Rows.Count - 1

            ' The cell holds the description shown in the combo, so it is mapped back to the enum
            ' through the same description lookup.
            MyOperationIndex = cEnumTypeConverter.GetEnumIntegerValueFromDescription(GetType(cTable.eTableOperation), CType(datGrid.Item(datGrid.Columns.Item("cboOperator").Index, I).Value, String), False)
            MyOperation = CType(MyOperationIndex, cTable.eTableOperation)
            If MyOperation = cTable.eTableOperation.None Then Continue For      ' ignore this one if no operation specified

            MyVariableName = CType(datGrid.Item(datGrid.Columns.Item("txtColumnName").Index, I).Value, String)
            MyUnitsType = m_Table(MyVariableName).Units.CurrentUnitsType
            MyValue = CType(datGrid.Item(datGrid.Columns.Item("txtValue").Index, I).Value, String)

            'get the actual value values to use for the variable
            If Not GetFilterValueString(MyOperation, MyUnitsType, MyValue, NewValue1, NewValue2) Then Continue For

            Dim FilterPrefix As String
            ' The first accepted row starts the string; later rows are appended after the text
            ' built so far.
            If MyFilterString = "" Then
                FilterPrefix = ""
            Else
                ' The filter built so far plus " AND ". For example, "A > 5" followed by an Equal
                ' row for B gives "A > 5 AND B = 3".
                FilterPrefix = MyFilterString & Strings.Space(1) & "AND" & Strings.Space(1)
            End If

            ' Orders Between bounds: two numeric values compare as numbers, anything else, such as
            ' quoted text values, compares as strings.
            Dim SecondIsLess As Boolean
            If IsNumeric(NewValue1) AndAlso IsNumeric(NewValue2) Then
                SecondIsLess = CDbl(NewValue2) < CDbl(NewValue1)
            Else
                SecondIsLess = NewValue2 < NewValue1
            End If

            Select Case MyOperation
                Case cTable.eTableOperation.Equal
                    MyFilterString = FilterPrefix & MyVariableName & Strings.Space(1) & "=" & Strings.Space(1) & NewValue1

                Case cTable.eTableOperation.NotEqual
                    MyFilterString = FilterPrefix & MyVariableName & Strings.Space(1) & "<>" & Strings.Space(1) & NewValue1

                Case cTable.eTableOperation.GreaterThan
                    If Trim(NewValue1) = "" Then Continue For
                    MyFilterString = FilterPrefix & MyVariableName & Strings.Space(1) & ">" & Strings.Space(1) & NewValue1

                Case cTable.eTableOperation.LessThan
                    If Trim(NewValue1) = "" Then Continue For
                    MyFilterString = FilterPrefix & MyVariableName & Strings.Space(1) & "<" & Strings.Space(1) & NewValue1

                Case cTable.eTableOperation.GreaterThanOrEqualTo
                    If Trim(NewValue1) = "" Then Continue For
                    MyFilterString = FilterPrefix & MyVariableName & Strings.Space(1) & ">=" & Strings.Space(1) & NewValue1

                Case cTable.eTableOperation.LessThanOrEqualTo
                    If Trim(NewValue1) = "" Then Continue For
                    MyFilterString = FilterPrefix & MyVariableName & Strings.Space(1) & "<=" & Strings.Space(1) & NewValue1

                Case cTable.eTableOperation.IsLike
                    If Trim(NewValue1) = "" Then Continue For
                    MyFilterString = FilterPrefix & MyVariableName & Strings.Space(1) & "LIKE" & Strings.Space(1) & NewValue1

                Case cTable.eTableOperation.Between
                    ' Between needs both bounds; a row with one missing adds nothing.
                    If Trim(NewValue1) = "" Or Trim(NewValue2) = "" Then Continue For
                    MyFilterString = FilterPrefix & "(" & MyVariableName
                    ' Example: value "10;2" on numeric column X gives "(X >= 2 AND X <= 10)", so
                    ' bounds may be entered in either order.
                    If SecondIsLess Then
                        MyFilterString += Strings.Space(1) & ">=" & Strings.Space(1) & NewValue2 & Strings.Space(1) & "AND" & Strings.Space(1) & _
                               MyVariableName & Strings.Space(1) & "<=" & Strings.Space(1) & NewValue1 & ")"
                    Else
                        MyFilterString += Strings.Space(1) & ">=" & Strings.Space(1) & NewValue1 & Strings.Space(1) & "AND" & Strings.Space(1) & _
                               MyVariableName & Strings.Space(1) & "<=" & Strings.Space(1) & NewValue2 & ")"
                    End If


                ' Null and Not Null ignore the value cell entirely.
                Case cTable.eTableOperation.Null
                    MyFilterString = FilterPrefix & MyVariableName
                    MyFilterString += Strings.Space(1) & "IS NULL"

                Case cTable.eTableOperation.NotLike
                    If Trim(NewValue1) = "" Then Continue For
                    MyFilterString = FilterPrefix & MyVariableName & Strings.Space(1) & "NOT LIKE" & Strings.Space(1) & NewValue1

                Case cTable.eTableOperation.NotBetween
                    If Trim(NewValue1) = "" Or Trim(NewValue2) = "" Then Continue For
                    MyFilterString = FilterPrefix & "(" & MyVariableName
                    ' Example: "10;2" gives "(X < 2 OR X > 10)", the complement of the Between
                    ' range.
                    If SecondIsLess Then
                        MyFilterString += Strings.Space(1) & "<" & Strings.Space(1) & NewValue2 & Strings.Space(1) & "OR" & Strings.Space(1) & _
                               MyVariableName & Strings.Space(1) & ">" & Strings.Space(1) & NewValue1 & ")"
                    Else
                        MyFilterString += Strings.Space(1) & "<" & Strings.Space(1) & NewValue1 & Strings.Space(1) & "OR" & Strings.Space(1) & _
                               MyVariableName & Strings.Space(1) & ">" & Strings.Space(1) & NewValue2 & ")"
                    End If

                Case cTable.eTableOperation.NotNull
                    MyFilterString = FilterPrefix & MyVariableName
                    MyFilterString += Strings.Space(1) & "IS NOT NULL"
            End Select
        Next I

        ' Written under SkipEvent so TextChanged does not untick the helper for generated text.
        SkipEvent = True
        TextBoxSQL.Text = MyFilterString
        SkipEvent = False


    End Sub

    ''' <summary>
    ''' Any text typed by the user unticks the helper, so the hand-written filter is not overwritten
    ''' from the grid.
    ''' </summary>
    Private Sub TextBoxSQL_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxSQL.TextChanged
        If SkipEvent Then Exit Sub
        chkHelper.Checked = False
    End Sub
    ''' <summary>
    ''' Sets NewValue1 and NewValue2 from the cell text for the given operator and returns False
    ''' when the row should be skipped.
    ''' </summary>
    Private Function GetFilterValueString(ByVal FilterOperation As cTable.eTableOperation, ByVal MyUnitsType As cDisplayUnit.eType, ByVal MyValue As String, ByRef NewValue1 As String, ByRef NewValue2 As String) As Boolean
        'based on FilterOperation, MyUnitsType, and MyValue, return the NewValue based on filter operation

        Dim MyType As String = ""
        Dim mySplit(2) As String
        Dim I As Integer
        Dim Ch As String
        Dim N As Integer

        Dim found As Boolean
        NewValue1 = MyValue
        NewValue2 = ""
        Select Case FilterOperation

            Case cTable.eTableOperation.Between, cTable.eTableOperation.NotBetween
                'split into two variables at the ";" or " "
                If Trim(MyValue) = "" Then Return False

                found = False
                ' NewValue1 is the text before the first ";" or space; with no separator it is the
                ' whole value.
                For I = 1 To MyValue.Length
                    Ch = Mid(MyValue, I, 1)
                    If Ch = ";" OrElse Ch = " " Then
                        NewValue1 = MyValue.Substring(0, I - 1)
                        found = True
                        Exit For
                    End If
                Next I
                If Not found Then NewValue1 = MyValue

                found = False
                ' NewValue2 is the text after the last ";" or space. Example: "1;5" gives "1" and
                ' "5", "1 ; 5" also gives "1" and "5", and "7" gives "7" for both.
                For N = MyValue.Length To 1 Step -1
                    Ch = Mid(MyValue, N, 1)
                    If Ch = ";" OrElse Ch = " " Then
                        NewValue2 = MyValue.Substring(N, MyValue.Length - N)
                        found = True
                        Exit For
                    End If
                Next N
                If Not found Then NewValue2 = MyValue

            Case cTable.eTableOperation.Null, cTable.eTableOperation.NotNull
                'do not need to do anything

            Case Else
                'for all other cases(including LIKE and NOT LIKE) the value must be defined
                If Trim(MyValue) = "" Then Return False
        End Select


        ' Text-typed columns get both values wrapped in single quotes, so Name = 'abc' is
        ' produced; numeric values are used unquoted.
        If cDisplayUnit.UnitsTypeIsText(MyUnitsType) Then
            'for string data, put the value in single quotes
            NewValue1 = "'" & NewValue1 & "'"
            NewValue2 = "'" & NewValue2 & "'"
            Return True
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Delegates to cTable using this table's columns; used by OK on the whole filter string.
    ''' </summary>
    Private Function ConvertFilterStringToNmmC(ByVal MyFilterStringToConvert As String) As String
        Return cTable.ConvertFilterStringToNmmC(MyFilterStringToConvert, m_Table)
    End Function

    Private Function ConvertFilterStringFromNmmC(ByVal MyFilterStringToConvert As String) As String
        Return cTable.ConvertFilterStringFromNmmC(MyFilterStringToConvert, m_Table)
    End Function

    ''' <summary>
    ''' Converts each column's helper value in place using that column's units type and current
    ''' length, force and temperature units.
    ''' </summary>
    Private Sub ConvertFilterHelperValuesToNmmC()

        For Each MyCol As cColumn In m_Table.ColumnCollection
            With MyCol
                .FilterHelperValue = cTable.ConvertFilterValueToNmmC(.FilterHelperValue,
                                                                     .Units.CurrentUnitsType, .UseDisplayUnits,
                                                                     .CurrentLengthUnit,
                                                                     .CurrentForceUnit,
                                                                     .CurrentTemperatureUnit,
                                                                     .CurrentLengthUnitSpecial)

            End With
        Next

    End Sub
    ''' <summary>
    ''' Inverse of ConvertFilterHelperValuesToNmmC, run once in SetInitializingData so the grid
    ''' shows the values in the column's current units.
    ''' </summary>
    Private Sub ConvertFilterHelperValuesFromNmmC()

        For Each MyCol As cColumn In m_Table.ColumnCollection
            With MyCol
                .FilterHelperValue = cTable.ConvertFilterValueFromNmmC(.FilterHelperValue,
                                                                       .Units.CurrentUnitsType, .UseDisplayUnits,
                                                                       .CurrentLengthUnit,
                                                                       .CurrentForceUnit,
                                                                       .CurrentTemperatureUnit,
                                                                       .CurrentLengthUnitSpecial)

            End With
        Next

    End Sub

    ''' <summary>
    ''' Must be called before the form loads. The snapshot is taken before the conversions below, so
    ''' Cancel restores the NmmC values.
    ''' </summary>
    Public Sub SetInitializingData(ByVal myTable As cTable)
        m_Table = myTable
        m_SaveFilterString = m_Table.FilterString
        m_SaveUseFilterHelper = m_Table.UseFilterHelper
        m_SaveColumnCollection = New cColumnCollection
        For Each col As cColumn In m_Table.ColumnCollection
            m_SaveColumnCollection.Add(DirectCast(col.Clone, cColumn))
        Next
        ' From here on the live table holds converted values until OK converts them back or Cancel
        ' replaces them.
        m_Table.FilterString = ConvertFilterStringFromNmmC(m_Table.FilterString)
        ConvertFilterHelperValuesFromNmmC()
    End Sub
End Class
