''' <summary>
''' Dialog for editing three conditional-format rules on each column of a table. SetInitializingData
''' must run before the form loads: it stores the table and copies every rule into the save arrays.
''' Load then turns each rule's stored values into display units and builds a read-only grid with
''' one column per table column, a row of names, a row of units and one row per condition. Selecting
''' a cell loads that column's three conditions into the three property grids. Edits come back
''' through UpdateDataGridFromPropertyGrid into the display-unit fields, and CellFormatting repaints
''' them. OK converts those fields back to stored values, Cancel restores the copies, and Clear
''' resets every rule and rebuilds the grid.
''' </summary>
Public Class fTableConditionalFormatting : Inherits fFormBase
    ''' <summary>
    ''' True only while Load is building the grid.
    ''' </summary>
    Private FormLoading As Boolean
    ''' <summary>
    ''' Table whose columns own the rules being edited. It is set by SetInitializingData, which Load
    ''' and every handler depend on.
    ''' </summary>
    Private m_Table As cTable
    ''' <summary>
    ''' Table column to select first. It is matched case-insensitively against grid column names in
    ''' Load, and an empty value means the first table column.
    ''' </summary>
    Private m_InitialFieldName As String = ""
    Private x1 As cTableConditionalFormat1
    Private x2 As cTableConditionalFormat2
    Private x3 As cTableConditionalFormat3

    ''' <summary>
    ''' Copies taken by SetInitializingData and used by Cancel. The first index is the column's
    ''' position in ColumnCollection enumeration order. The second is the condition, 0 to 2.
    ''' </summary>
    Private m_SaveConditionalFormatOperator(,) As cTable.eTableOperation
    Private m_SaveConditionalFormatValue1(,) As String
    Private m_SaveConditionalFormatValue2(,) As String
    Private m_SaveConditionalFormatValue1ConvertedToTableDisplayUnits(,) As String
    Private m_SaveConditionalFormatValue2ConvertedToTableDisplayUnits(,) As String
    Private m_SaveConditionalFormatChangeCellBackColor(,) As Boolean
    Private m_SaveConditionalFormatCellBackColor(,) As Color
    Private m_SaveConditionalFormatChangeFontColor(,) As Boolean
    Private m_SaveConditionalFormatFontColor(,) As Color
    Private m_SaveConditionalFormatFontBold(,) As Boolean
    Private m_SaveConditionalFormatFontItalic(,) As Boolean
    Private m_SaveConditionalFormatFontUnderline(,) As Boolean
    Private m_SaveConditionalFormatFontStrikeOut(,) As Boolean

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)
        'This call is required by the designer.
        InitializeComponent()

        ' Wired here so selection changes reach the property grids as soon as Load sets the
        ' current cell.
        AddHandler datGrid.CurrentCellChanged, AddressOf datGrid_CurrentCellChanged
    End Sub
    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        CenterForm(False, False)
        FormLoading = True

        Dim aColumn As cColumn
        For Each aColumn In m_Table.ColumnCollection
            For i As Integer = 0 To 2
                ' For each of the three conditions, the stored values are converted into the units
                ' the column currently displays. The grid and the property objects only read and
                ' write these converted fields.
                aColumn.ConditionalFormatValue1ConvertedToTableDisplayUnits(i) = cTable.ConvertFilterValueFromNmmC(aColumn.ConditionalFormatValue1(i), aColumn.Units.CurrentUnitsType, aColumn.UseDisplayUnits, aColumn.CurrentLengthUnit, aColumn.CurrentForceUnit, aColumn.CurrentTemperatureUnit, aColumn.CurrentLengthUnitSpecial)
                aColumn.ConditionalFormatValue2ConvertedToTableDisplayUnits(i) = cTable.ConvertFilterValueFromNmmC(aColumn.ConditionalFormatValue2(i), aColumn.Units.CurrentUnitsType, aColumn.UseDisplayUnits, aColumn.CurrentLengthUnit, aColumn.CurrentForceUnit, aColumn.CurrentTemperatureUnit, aColumn.CurrentLengthUnitSpecial)
            Next i
        Next aColumn


        ' Building the grid raises formatting and selection events; FormLoading brackets that
        ' work.
        InitializeDatGrid()
        FormLoading = False
        Me.Text = Me.Text & Space(2) & "-" & Space(2) & m_Table.TableName

        ' More than one grid column means the table has at least one column after the label
        ' column.
        If datGrid.Columns.Count > 1 Then
            ' Defaults to grid column 1, the first table column, when no name is given or none
            ' matches.
            Dim idx As Integer = 1

            If m_InitialFieldName <> "" Then
                For i As Integer = 1 To datGrid.Columns.Count - 1
                    ' Case-insensitive, so an initial name "depth" selects a grid column named
                    ' "Depth".
                    If StrComp(m_InitialFieldName, datGrid.Columns(i).Name, CompareMethod.Text) = 0 Then
                        idx = i
                        Exit For
                    End If
                Next i
            End If

            ' Clearing the current cell first guarantees that the next assignment is a real
            ' change, so CurrentCellChanged fills the property grids even if that cell was already
            ' current. Row 0 is the name row.
            datGrid.CurrentCell = Nothing
            datGrid.CurrentCell = datGrid.Item(idx, 0)
        End If

    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        'Do OK processing

        'transfer data back to underlying data structure from datGrid
        Dim aColumn As cColumn

        For Each aColumn In m_Table.ColumnCollection
            For i As Integer = 0 To 2
                ' Reverses Load's conversion: the display-unit values, possibly edited, are
                ' converted back into each column's stored condition values before the form closes
                ' as accepted.
                aColumn.ConditionalFormatValue1(i) = cTable.ConvertFilterValueToNmmC(aColumn.ConditionalFormatValue1ConvertedToTableDisplayUnits(i), aColumn.Units.CurrentUnitsType, aColumn.UseDisplayUnits, aColumn.CurrentLengthUnit, aColumn.CurrentForceUnit, aColumn.CurrentTemperatureUnit, aColumn.CurrentLengthUnitSpecial)
                aColumn.ConditionalFormatValue2(i) = cTable.ConvertFilterValueToNmmC(aColumn.ConditionalFormatValue2ConvertedToTableDisplayUnits(i), aColumn.Units.CurrentUnitsType, aColumn.UseDisplayUnits, aColumn.CurrentLengthUnit, aColumn.CurrentForceUnit, aColumn.CurrentTemperatureUnit, aColumn.CurrentLengthUnitSpecial)
            Next i
        Next aColumn
        DoFormOK()

    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        'reset values we saved
        Dim i As Integer
        Dim aColumn As cColumn
        ' Row counter into the save arrays. It only lines up if ColumnCollection enumerates the
        ' same columns in the same order as when SetInitializingData copied them.
        i = -1

        For Each aColumn In m_Table.ColumnCollection
            i = i + 1
            For j As Integer = 0 To 2
                ' The column's default indexer gives the operator of condition j.
                aColumn(j) = m_SaveConditionalFormatOperator(i, j)
                aColumn.ConditionalFormatValue1(j) = m_SaveConditionalFormatValue1(i, j)
                aColumn.ConditionalFormatValue2(j) = m_SaveConditionalFormatValue2(i, j)
                ' The display-unit fields are restored as well, because the edits wrote only to
                ' them and the grid reads from them.
                aColumn.ConditionalFormatValue1ConvertedToTableDisplayUnits(j) = m_SaveConditionalFormatValue1ConvertedToTableDisplayUnits(i, j)
                aColumn.ConditionalFormatValue2ConvertedToTableDisplayUnits(j) = m_SaveConditionalFormatValue2ConvertedToTableDisplayUnits(i, j)

                aColumn.ConditionalFormatChangeCellBackColor(j) = m_SaveConditionalFormatChangeCellBackColor(i, j)
                aColumn.ConditionalFormatCellBackColor(j) = m_SaveConditionalFormatCellBackColor(i, j)
                aColumn.ConditionalFormatChangeFontColor(j) = m_SaveConditionalFormatChangeFontColor(i, j)
                aColumn.ConditionalFormatFontColor(j) = m_SaveConditionalFormatFontColor(i, j)
                aColumn.ConditionalFormatFontBold(j) = m_SaveConditionalFormatFontBold(i, j)
                aColumn.ConditionalFormatFontItalic(j) = m_SaveConditionalFormatFontItalic(i, j)
                aColumn.ConditionalFormatFontUnderline(j) = m_SaveConditionalFormatFontUnderline(i, j)
                aColumn.ConditionalFormatFontStrikeOut(j) = m_SaveConditionalFormatFontStrikeOut(i, j)
            Next j
        Next aColumn

        DoFormCancelled()
    End Sub
    ''' <summary>
    ''' Builds the grid. Column 0 holds labels. Grid column k holds table column k-1, named after
    ''' it, so handlers can look the column up by name. Row 0 holds names, row 1 holds units, and
    ''' rows 2 to 4 hold conditions 1 to 3.
    ''' </summary>
    Private Sub InitializeDatGrid()
        'build the DataGridView

        With datGrid
            .AllowUserToAddRows = False 'no row adds
            .AllowUserToDeleteRows = False 'no row deletes
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = True
            .AllowUserToResizeRows = False
            .AllowDrop = False
            .DefaultCellStyle.ForeColor = SystemColors.WindowText
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

            ' Also used by Clear, so any old columns and rows are dropped before the rebuild.
            .Columns.Clear()
            Dim idx As Integer = .Columns.Add("ItemType", "")
            .Columns(idx).Width = 100
            .Columns(idx).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .Columns(idx).DefaultCellStyle.Font = New Font(datGrid.Font.FontFamily, datGrid.Font.Size, FontStyle.Bold)
            .Columns(idx).Frozen = True
            ' Label column is read-only and stays in view while scrolling sideways.
            .Columns(idx).ReadOnly = True

            ' Row buffers. Element 0 is the label cell, and the table column added as grid column
            ' idx fills element idx.
            Dim parms(m_Table.ColumnCollection.Count - 1 + 2) As Object
            Dim units(m_Table.ColumnCollection.Count - 1 + 2) As Object
            Dim FilterOperator(m_Table.ColumnCollection.Count - 1 + 2) As Object

            parms(0) = "Column Name"
            units(0) = "Column Units"
            FilterOperator(0) = "Condition 1"

            Dim aColumn As cColumn
            For Each aColumn In m_Table.ColumnCollection
                ' Columns.Add returns the new column's index, which is also where that column's
                ' cell goes in each row buffer.
                idx = .Columns.Add(aColumn.Name, aColumn.Name)
                .Columns(idx).Width = 100
                ' Table columns are read-only in the grid; conditions are only changed through the
                ' property grids.
                .Columns(idx).ReadOnly = True
                parms(idx) = aColumn.Name
                ' Columns that use display units name their unit from the unit type alone. The
                ' others name it from the column's own length, force, temperature and special
                ' length units.
                If aColumn.UseDisplayUnits Then
                    units(idx) = cDisplayUnit.Name(aColumn.Units.CurrentUnitsType, False)
                Else
                    units(idx) = cDisplayUnit.Name(aColumn.Units.CurrentUnitsType, aColumn.CurrentLengthUnit, aColumn.CurrentForceUnit, aColumn.CurrentTemperatureUnit, aColumn.CurrentLengthUnitSpecial, 0, False)
                End If

                ' Placeholder text only; CellFormatting replaces what is shown in condition rows.
                FilterOperator(idx) = "None"
            Next aColumn

            .Rows.Add(parms)
            .Rows.Add(units)
            .Rows.Add(FilterOperator)


            ' The same buffer is reused for the next two rows, changing only the label.
            FilterOperator(0) = "Condition 2"
            .Rows.Add(FilterOperator)

            FilterOperator(0) = "Condition 3"
            .Rows.Add(FilterOperator)

            ' Headers are hidden because row 0 already shows the column names.
            .ColumnHeadersVisible = False


            ' The label column and the name and units rows take the form's back color, which sets
            ' them apart from the condition rows.
            .Columns(0).DefaultCellStyle.BackColor = Me.BackColor
            .Rows(0).DefaultCellStyle.BackColor = Me.BackColor
            .Rows(1).DefaultCellStyle.BackColor = Me.BackColor

        End With

        ' The three property grids get the same description-pane height and first-column width.
        SetPropertyGridDescriptionWindowHeight(PropertyGrid1, 4)
        SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(PropertyGrid1, 60)

        SetPropertyGridDescriptionWindowHeight(PropertyGrid2, 4)
        SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(PropertyGrid2, 60)

        SetPropertyGridDescriptionWindowHeight(PropertyGrid3, 4)
        SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(PropertyGrid3, 60)

    End Sub
    ''' <summary>
    ''' Must be called before the form is shown. It stores the table, the optional initial column
    ''' name and the copies that Cancel restores. The copies hold the display-unit fields as they
    ''' are now, before Load recomputes them.
    ''' </summary>
    Public Sub SetInitializingData(ByRef myTable As cTable, Optional ByVal CurrentFieldName As String = "")
        m_Table = myTable
        m_InitialFieldName = CurrentFieldName

        ' One slot per table column; with no columns this is -1.
        Dim lastIndex As Integer = m_Table.ColumnCollection.Count - 1

        ReDim m_SaveConditionalFormatOperator(lastIndex, 2)
        ReDim m_SaveConditionalFormatValue1(lastIndex, 2)
        ReDim m_SaveConditionalFormatValue2(lastIndex, 2)
        ReDim m_SaveConditionalFormatValue1ConvertedToTableDisplayUnits(lastIndex, 2)
        ReDim m_SaveConditionalFormatValue2ConvertedToTableDisplayUnits(lastIndex, 2)

        ReDim m_SaveConditionalFormatChangeCellBackColor(lastIndex, 2)
        ReDim m_SaveConditionalFormatCellBackColor(lastIndex, 2)
        ReDim m_SaveConditionalFormatChangeFontColor(lastIndex, 2)
        ReDim m_SaveConditionalFormatFontColor(lastIndex, 2)
        ReDim m_SaveConditionalFormatFontBold(lastIndex, 2)
        ReDim m_SaveConditionalFormatFontItalic(lastIndex, 2)
        ReDim m_SaveConditionalFormatFontUnderline(lastIndex, 2)
        ReDim m_SaveConditionalFormatFontStrikeOut(lastIndex, 2)

        'assign values to arrays
        Dim i As Integer
        Dim aColumn As cColumn
        i = -1

        For Each aColumn In m_Table.ColumnCollection
            i = i + 1
            For j As Integer = 0 To 2
                ' The column's default indexer gives condition j's operator.
                m_SaveConditionalFormatOperator(i, j) = aColumn(j)
                m_SaveConditionalFormatValue1(i, j) = aColumn.ConditionalFormatValue1(j)
                m_SaveConditionalFormatValue2(i, j) = aColumn.ConditionalFormatValue2(j)
                m_SaveConditionalFormatValue1ConvertedToTableDisplayUnits(i, j) = aColumn.ConditionalFormatValue1ConvertedToTableDisplayUnits(j)
                m_SaveConditionalFormatValue2ConvertedToTableDisplayUnits(i, j) = aColumn.ConditionalFormatValue2ConvertedToTableDisplayUnits(j)

                m_SaveConditionalFormatChangeCellBackColor(i, j) = aColumn.ConditionalFormatChangeCellBackColor(j)
                m_SaveConditionalFormatCellBackColor(i, j) = aColumn.ConditionalFormatCellBackColor(j)
                m_SaveConditionalFormatChangeFontColor(i, j) = aColumn.ConditionalFormatChangeFontColor(j)
                m_SaveConditionalFormatFontColor(i, j) = aColumn.ConditionalFormatFontColor(j)
                m_SaveConditionalFormatFontBold(i, j) = aColumn.ConditionalFormatFontBold(j)
                m_SaveConditionalFormatFontItalic(i, j) = aColumn.ConditionalFormatFontItalic(j)
                m_SaveConditionalFormatFontUnderline(i, j) = aColumn.ConditionalFormatFontUnderline(j)
                m_SaveConditionalFormatFontStrikeOut(i, j) = aColumn.ConditionalFormatFontStrikeOut(j)
            Next j
        Next aColumn

    End Sub

    Private Sub datGrid_CellStateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellStateChangedEventArgs) Handles datGrid.CellStateChanged
        ' A click on the label column moves the selection to table column 1 in the same row, so
        ' the current cell always belongs to a table column. For example, clicking "Condition 2"
        ' selects row 3, column 1.
        If e.Cell.ColumnIndex = 0 Then 'user clicked on ItemName column
            If datGrid.Columns.Count > 1 Then
                datGrid.CurrentCell = datGrid.Item(1, e.Cell.RowIndex)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Draws each condition cell from its column's rule, not from the cell's stored value.
    ''' </summary>
    Private Sub datGrid_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles datGrid.CellFormatting
        If e.ColumnIndex = 0 Then
            Exit Sub
        End If

        ' Rows 0 and 1 show plain names and units.
        If e.RowIndex < 2 Then
            Exit Sub
        End If


        ' Maps grid rows 2, 3 and 4 to condition indexes 0, 1 and 2.
        Dim idx As Integer = e.RowIndex - 2
        Dim v As String

        ' The table's indexer takes the grid column's name and returns that cColumn; indexing it
        ' again gives the operator.
        Select Case m_Table(datGrid.Columns(e.ColumnIndex).Name)(idx)
            ' These operators use no operand, so only the operator's description is shown.
            Case cTable.eTableOperation.None, cTable.eTableOperation.Null, cTable.eTableOperation.NotNull
                v = cEnumTypeConverter.GetEnumDescription(m_Table(datGrid.Columns(e.ColumnIndex).Name)(idx), False)
            ' Two-value operators show both operands. For example, values 1 and 5 give the
            ' description, then "1 and 5".
            Case cTable.eTableOperation.Between, cTable.eTableOperation.NotBetween
                v = cEnumTypeConverter.GetEnumDescription(m_Table(datGrid.Columns(e.ColumnIndex).Name)(idx), False) & Space(1)
                v = v & m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatValue1ConvertedToTableDisplayUnits(idx)
                v = v & Space(1) & "and" & Space(1)
                v = v & m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatValue2ConvertedToTableDisplayUnits(idx)

            ' Every other operator shows its description followed by the first value.
            Case Else
                v = cEnumTypeConverter.GetEnumDescription(m_Table(datGrid.Columns(e.ColumnIndex).Name)(idx), False) & Space(1)
                v = v & m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatValue1ConvertedToTableDisplayUnits(idx)
        End Select

        ' Shown through the event: writing the cell's Value here makes Mono's grid repaint the
        ' cell, and so format it again, without end.
        e.Value = v

        ' Styles are written to the cell itself and would otherwise stay after a change, so each
        ' branch sets back color, fore color and font every time. Turning a condition off puts the
        ' defaults back.
        If m_Table(datGrid.Columns(e.ColumnIndex).Name)(idx) <> cTable.eTableOperation.None Then
            ' When back color is not enabled, the grid default is restored so an older color does
            ' not remain.
            If m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatChangeCellBackColor(idx) = True Then
                datGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatCellBackColor(idx)
            Else
                datGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = datGrid.DefaultCellStyle.BackColor
            End If
            If m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatChangeFontColor(idx) = True Then
                datGrid.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatFontColor(idx)
            Else
                datGrid.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = datGrid.DefaultCellStyle.ForeColor
            End If
            Dim fontModified As Boolean = False
            ' This starts as FontStyle.Regular (zero) and each flag set below is ORed in. A styled
            ' font is only made when at least one flag is set; otherwise the plain font is put back.
            Dim fontAttributes As FontStyle
            If m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatFontBold(idx) = True Then
                fontAttributes = fontAttributes Or FontStyle.Bold
                fontModified = True
            End If
            If m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatFontItalic(idx) = True Then
                fontAttributes = fontAttributes Or FontStyle.Italic
                fontModified = True
            End If
            If m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatFontUnderline(idx) = True Then
                fontAttributes = fontAttributes Or FontStyle.Underline
                fontModified = True
            End If
            If m_Table(datGrid.Columns(e.ColumnIndex).Name).ConditionalFormatFontStrikeOut(idx) = True Then
                fontAttributes = fontAttributes Or FontStyle.Strikeout
                fontModified = True
            End If
            ' A styled font is made only when at least one style flag is set.
            If fontModified = True Then
                datGrid.Item(e.ColumnIndex, e.RowIndex).Style.Font = New Font(datGrid.Font.FontFamily, datGrid.Font.Size, fontAttributes)
            Else
                datGrid.Item(e.ColumnIndex, e.RowIndex).Style.Font = New Font(datGrid.Font.FontFamily, datGrid.Font.Size)
            End If

        Else 'no filter operation for this item
            ' With no operator, all three style properties return to the grid defaults.
            datGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = datGrid.DefaultCellStyle.BackColor
            datGrid.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = datGrid.DefaultCellStyle.ForeColor
            datGrid.Item(e.ColumnIndex, e.RowIndex).Style.Font = New Font(datGrid.Font.FontFamily, datGrid.Font.Size)
        End If

    End Sub
    ''' <summary>
    ''' The three property grids show the conditions of the current cell's table column.
    ''' </summary>
    Private Sub datGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Skipped when the current cell is cleared, as Load and Clear do, or when it is in the
        ' label column.
        If datGrid.CurrentCell Is Nothing OrElse datGrid.CurrentCell.ColumnIndex < 1 Then Exit Sub
        ' The grid column's name is the key into the table.
        Dim column As cColumn = m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name)
        ' Each grid gets a fresh object for the same column with condition index 0, 1 or 2 and a
        ' reference to this form.
        PropertyGrid1.SelectedObject = New cTableConditionalFormat1(column, 0, Me)
        PropertyGrid2.SelectedObject = New cTableConditionalFormat2(column, 1, Me)
        PropertyGrid3.SelectedObject = New cTableConditionalFormat3(column, 2, Me)
    End Sub

    ''' <summary>
    ''' An edit in one of the three grids goes to its condition, which writes it to the column.
    ''' </summary>
    Private Sub PropertyGrid_PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) Handles PropertyGrid1.PropertyValueChanged, PropertyGrid2.PropertyValueChanged, PropertyGrid3.PropertyValueChanged
        ' Shared by all three grids; the sender tells which condition object was edited.
        Dim condition As cTableConditionalFormat = DirectCast(DirectCast(s, PropertyGrid).SelectedObject, cTableConditionalFormat)
        ' Set on every edit so the condition knows which of the three grids it is shown in before
        ' it handles the change.
        condition.BoundPropertyGrid = DirectCast(s, PropertyGrid)
        condition.PropertyValueChanged(s, e)
    End Sub

    ''' <summary>
    ''' Copies an edited condition object back into the column of the current cell. The sender's
    ''' exact type name picks the condition index, so any other type leaves idx at -1 and nothing is
    ''' written. Operands go only to the display-unit fields, which OK later converts back. There
    ''' must be a current cell.
    ''' </summary>
    Public Sub UpdateDataGridFromPropertyGrid(ByVal sender As Object)
        Dim idx As Integer = -1

        Select Case sender.GetType().ToString()
            Case GetType(cTableConditionalFormat1).ToString
                idx = 0
            Case GetType(cTableConditionalFormat2).ToString
                idx = 1
            Case GetType(cTableConditionalFormat3).ToString
                idx = 2
        End Select

        If idx >= 0 Then

            Dim x As cTableConditionalFormat
            x = CType(sender, cTableConditionalFormat)
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name)(idx) = x.m_Operation
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name).ConditionalFormatValue1ConvertedToTableDisplayUnits(idx) = x.m_Value1
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name).ConditionalFormatValue2ConvertedToTableDisplayUnits(idx) = x.m_Value2
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name).ConditionalFormatChangeCellBackColor(idx) = x.m_ChangeCellBackColor
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name).ConditionalFormatCellBackColor(idx) = x.m_CellBackColor
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name).ConditionalFormatChangeFontColor(idx) = x.m_ChangeFontColor
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name).ConditionalFormatFontColor(idx) = x.m_FontColor
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name).ConditionalFormatFontBold(idx) = x.m_FontBold
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name).ConditionalFormatFontItalic(idx) = x.m_FontItalic
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name).ConditionalFormatFontUnderline(idx) = x.m_FontUnderline
            m_Table(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Name).ConditionalFormatFontStrikeOut(idx) = x.m_FontStrikeOut

            ' Repainting raises CellFormatting, which redraws the condition rows with the new text
            ' and styles.
            datGrid.Refresh()
        End If

    End Sub

    Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        ' Nothing to clear when the grid has only its label column.
        If datGrid.Columns.Count < 2 Then Return

        Dim aColumn As cColumn

        For Each aColumn In m_Table.ColumnCollection
            For i As Integer = 0 To 2
                aColumn(i) = cTable.eTableOperation.None
                ' Only the display-unit operands are reset here; OK converts them back into stored
                ' values.
                aColumn.ConditionalFormatValue1ConvertedToTableDisplayUnits(i) = "0"
                aColumn.ConditionalFormatValue2ConvertedToTableDisplayUnits(i) = "0"
                aColumn.ConditionalFormatChangeCellBackColor(i) = False
                ' Each condition index gets its own default back color: Cyan, Yellow, Pink.
                Select Case i
                    Case 0
                        aColumn.ConditionalFormatCellBackColor(i) = Color.Cyan
                    Case 1
                        aColumn.ConditionalFormatCellBackColor(i) = Color.Yellow
                    Case 2
                        aColumn.ConditionalFormatCellBackColor(i) = Color.Pink
                End Select

                ' Font color starts enabled, with its own default per condition: Red, Blue, Green.
                aColumn.ConditionalFormatChangeFontColor(i) = True
                Select Case i
                    Case 0
                        aColumn.ConditionalFormatFontColor(i) = Color.Red
                    Case 1
                        aColumn.ConditionalFormatFontColor(i) = Color.Blue
                    Case 2
                        aColumn.ConditionalFormatFontColor(i) = Color.Green
                End Select

                aColumn.ConditionalFormatFontBold(i) = False
                aColumn.ConditionalFormatFontItalic(i) = False
                aColumn.ConditionalFormatFontUnderline(i) = False
                aColumn.ConditionalFormatFontStrikeOut(i) = False

            Next i

        Next aColumn

        'set datGrid values
        Dim firstDisplayedColumnIndex As Integer = 1
        ' Defaults to column 1, row 1 when there is no current cell. Otherwise the selection is
        ' kept through the rebuild.
        Dim firstDisplayedRowIndex As Integer = 1

        If datGrid.CurrentCell IsNot Nothing Then
            firstDisplayedColumnIndex = datGrid.CurrentCell.ColumnIndex
            firstDisplayedRowIndex = datGrid.CurrentCell.RowIndex
        End If

        ' Cleared before the rebuild so no current cell refers to columns that InitializeDatGrid
        ' removes.
        datGrid.CurrentCell = Nothing
        InitializeDatGrid()
        ' Setting this raises CurrentCellChanged, which rebuilds the property grids from the
        ' cleared rules.
        datGrid.CurrentCell = datGrid.Item(firstDisplayedColumnIndex, firstDisplayedRowIndex)
    End Sub

End Class
