''' <summary>
''' Edits the rows of a cItemList in a grid form. On load it copies the list's column definitions
''' and rows into a one-table data set and binds that to DataGridView1 through BindingSource1. It
''' also builds toolbar buttons for adding, copying, deleting, moving and sorting rows. Every cell
''' entry is checked by ValidateDatGridCell (numeric parsing, calculator values, min/max bounds),
''' either from CellValidating or, on Mono, from DataError, while CellFormatting and CellParsing
''' convert unit columns between stored and display values. Combo-box columns are made read-only and
''' edited through cboBox, which is laid over its cell and keeps that cell's event arguments in its
''' Tag. After each committed edit or paste the table is written back into the item list and
''' ValueChanged is raised; OK checks first-column duplicates and the CheckTableBeforeFillingList
''' hook, then refills the list in grid order.
''' </summary>
Public MustInherit Class fTableList
    Inherits fFormBase

    ''' <summary>
    ''' Shared by every instance, so successive added colour rows keep cycling through the default
    ''' colour list across forms; -1 makes the first increment land on index 0.
    ''' </summary>
    Private Shared m_LastColorIndex As Integer = -1

#Region "Declarations"

    ''' <summary>
    ''' These buttons are created in Me_Load rather than the designer; because the fields are
    ''' WithEvents, the Handles clauses below attach as soon as each button is assigned.
    ''' </summary>
    Protected WithEvents cmdAdd As ToolStripButton
    Protected WithEvents cmdAddCopy As ToolStripButton
    Protected WithEvents cmdDelete As ToolStripButton
    Protected separator1 As ToolStripSeparator
    Protected WithEvents cmdMoveUp As ToolStripButton
    Protected WithEvents cmdMoveDown As ToolStripButton
    Protected separator2 As ToolStripSeparator
    Protected WithEvents cmdSort As ToolStripButton
    ''' <summary>
    ''' Filled in by AddZenleLixToolStripOKandCancelButtons, which is given these two fields
    ''' together with the OK and Cancel click handlers.
    ''' </summary>
    Protected cmdOK As cZenleLixToolStripButton
    Protected cmdCancel As cZenleLixToolStripButton

    ''' <summary>
    ''' The rows and column rules being edited; they must be set through ItemList before the form
    ''' loads, and their rows are rewritten in place by sorting, value-change events and OK.
    ''' </summary>
    Protected m_ItemList As cItemList = Nothing
    ''' <summary>
    ''' Holds the single table that BindingSource1 exposes to the grid; InitializeDataSet builds it
    ''' from m_ItemList.
    ''' </summary>
    Dim m_DataSet As cDataSet
    Dim m_DataTable As cDataTable

    ''' <summary>
    ''' Header texts taken from the item list, also used as the data table's column names and in
    ''' error messages; m_HeaderText is these plus a units line for display.
    ''' </summary>
    Dim m_ColumnName() As String
    Dim m_HeaderText() As String

    ''' <summary>
    ''' Indexes of the IsColor columns, rebuilt on each load; cells entered in these columns are
    ''' deselected.
    ''' </summary>
    Dim m_ColorColumnList As New List(Of Integer)

#End Region

#Region "Methods"

#Region "       Constructor and Properties"

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)
        '
        ' This call is required by the Windows Form Designer.
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Callers set this before showing the form; Me_Load throws if it is still Nothing or has no
    ''' columns.
    ''' </summary>
    Public Property ItemList() As cItemList
        Get
            Return m_ItemList
        End Get
        Set(ByVal value As cItemList)
            m_ItemList = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Builds the toolbar, the context menu and the data table, binds the grid, then sets headers,
    ''' read-only combo columns, theme and size. InitializeDataSet has to run before the header loop
    ''' because it fills m_ColumnName. InitializeForm and SetFormSize are hooks for derived forms:
    ''' the first runs before the data is loaded, the second runs last.
    ''' </summary>
    Private Sub Me_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        If m_ItemList Is Nothing Then
            Throw New cException(cException.eType.InternalCodeFault, "m_ItemList can not be nothing")
        ElseIf m_ItemList.ColumnCount < 1 Then
            Throw New cException(cException.eType.InternalCodeFault, "No columns are defined")
        End If

        ' Make toolstrip
        cmdAdd = New ToolStripButton
        cmdAdd.Name = "cmdAdd"
        cmdAdd.Image = My.Resources.tsAdd
        cmdAdd.ToolTipText = cI18N.GT("Add a new item", "fTableList")
        ToolStrip1.Items.Add(cmdAdd)

        cmdAddCopy = New ToolStripButton
        cmdAddCopy.Name = "cmdAddCopy"
        cmdAddCopy.Image = My.Resources.tsAddCopy
        cmdAddCopy.ToolTipText = cI18N.GT("Add a copy of the selected item(s)", "fTableList")
        ToolStrip1.Items.Add(cmdAddCopy)

        cmdDelete = New ToolStripButton
        cmdDelete.Name = "cmdDelete"
        cmdDelete.Image = My.Resources.tsApplyDelete
        cmdDelete.ToolTipText = cI18N.GT("Delete the selected item(s)", "fTableList")
        ToolStrip1.Items.Add(cmdDelete)

        separator1 = New ToolStripSeparator
        ToolStrip1.Items.Add(separator1)

        cmdMoveUp = New ToolStripButton
        cmdMoveUp.Name = "cmdMoveUp"
        cmdMoveUp.Image = My.Resources.tsMoveUp
        cmdMoveUp.ToolTipText = cI18N.GT("Move selected items up in list", "fTableList")
        ToolStrip1.Items.Add(cmdMoveUp)

        cmdMoveDown = New ToolStripButton
        cmdMoveDown.Name = "cmdMoveDown"
        cmdMoveDown.Image = My.Resources.tsMoveDown
        cmdMoveDown.ToolTipText = cI18N.GT("Move selected items down in list", "fTableList")
        ToolStrip1.Items.Add(cmdMoveDown)

        separator2 = New ToolStripSeparator
        ToolStrip1.Items.Add(separator2)

        cmdSort = New ToolStripButton
        cmdSort.Name = "cmdSort"
        cmdSort.Image = My.Resources.tsSort
        cmdSort.ToolTipText = cI18N.GT("Sort by the first column", "fTableList")
        ToolStrip1.Items.Add(cmdSort)

        AddZenleLixToolStripOKandCancelButtons(ToolStrip2, AddressOf cmdOK_Click, AddressOf cmdCancel_Click, cmdOK, cmdCancel)

        ' Show the toolstrip only if the form is not in ReadOnly mode
        ToolStrip1.Visible = Not m_ItemList.IsReadOnly

        ' Set whether or not to show the description richtextbox
        txtDescription.Visible = False
        ' The description box is shown only when at least one column has a description that is not
        ' blank after trimming; SetDescriptionText does nothing while the box is hidden.
        For i = 0 To m_ItemList.Columns.Count - 1
            If Trim(m_ItemList.Columns.Item(i).Description) <> "" Then
                txtDescription.Visible = True
                Exit For
            End If
        Next

        Me.InitializeRightButtonPopUp()

        Me.InitializeForm()

        ' Center the form and show it
        CenterForm(False, False)

        ' Fill the datagridview
        Call InitializeDataSet()
        ' A read-only list makes the whole grid read-only, which also stops Paste and keeps
        ' CellEnter from opening the combo box.
        DataGridView1.ReadOnly = m_ItemList.IsReadOnly
        ' Cleared first so that loading again does not add the same colour column indexes twice.
        m_ColorColumnList.Clear()
        For c = 0 To m_ItemList.Columns.Count - 1
            If m_ItemList.Columns.Item(c).IsColor Then
                ' Color column.
                m_ColorColumnList.Add(c)
            End If
        Next
        ' Set the default column width
        DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        ' Set header text to bottom justified, multiple lines
        DataGridView1.ColumnHeadersDefaultCellStyle.Alignment = _
            DataGridViewContentAlignment.BottomCenter


        If m_DataSet Is Nothing Then Exit Sub
        If m_DataSet.Tables.Count = 0 Then Exit Sub

        ' Bind datagridview to the bindingsource
        DataGridView1.DataSource = BindingSource1
        ' Rows are added and deleted through this form's own toolbar buttons, so the navigator's
        ' versions are hidden.
        BindingNavigator1.DeleteItem.Visible = False
        BindingNavigator1.AddNewItem.Visible = False

        BindingNavigator1.BindingSource = BindingSource1
        BindingSource1.DataSource = m_DataSet
        BindingSource1.DataMember = m_DataTable.TableName
        ' Clearing and reassigning the grid's data source after the binding source gets its member
        ' rebinds the grid, so its generated columns follow the table's columns and grid column
        ' indexes match item-list column indexes.
        DataGridView1.DataSource = Nothing
        DataGridView1.DataSource = BindingSource1

        'define column header text
        Dim unitString() As String
        ' One units string per column; GetUnitsNameString is asked to suppress unitless text, and
        ' unitsDefined records whether any column got a non-blank string.
        ReDim unitString(m_ItemList.ColumnCount - 1)
        Dim unitsDefined As Boolean = False
        For c = 0 To m_ItemList.ColumnCount - 1
            unitString(c) = cReflectionHelper.GetUnitsNameString(m_ItemList.Item(c).UnitsType, True)
            If Trim(unitString(c)) <> "" Then unitsDefined = True
        Next

        ReDim m_HeaderText(m_ItemList.ColumnCount - 1)
        For c = 0 To m_ItemList.ColumnCount - 1
            m_HeaderText(c) = m_ColumnName(c)
        Next

        ' When any column has units, every header gets a second line so all headers are the same
        ' height. For example, "Length" with units "m" becomes "Length", a line feed, then "(m)",
        ' while a unitless "Count" is followed by an empty line.
        If unitsDefined Then
            For c = 0 To m_ItemList.ColumnCount - 1
                If unitString(c) <> "" Then
                    unitString(c) = "(" & unitString(c) & ")"
                End If
                m_HeaderText(c) = m_HeaderText(c) & vbLf & unitString(c)
            Next
            ' Mono does not grow the headers to the name and units lines
            ' (ColumnHeadersHeightSizeMode AutoSize); .NET, which does, keeps this height aside.
            DataGridView1.ColumnHeadersHeight = 2 * DataGridView1.ColumnHeadersDefaultCellStyle.Font.Height + 10
        End If
        For c = 0 To m_ItemList.ColumnCount - 1
            DataGridView1.Columns(c).HeaderText = m_HeaderText(c)
        Next

        'define read only columns
        For c = 0 To m_ItemList.Columns.Count - 1
            ' Combo-box columns are read-only in the grid, so they change only through cboBox,
            ' which writes the cell value directly.
            If m_ItemList.Columns.Item(c).ComboBoxType <> cColumnInfo.eComboBoxType.None Then
                DataGridView1.Columns.Item(c).ReadOnly = True
            End If
        Next

        Call SetTheme()
        SetFormSize()
    End Sub

    ''' <summary>
    ''' Runs last in Me_Load, after the grid is bound, headed and themed.
    ''' </summary>
    Protected Overridable Sub SetFormSize()
        ' Override in derived class if needed.
    End Sub

    ''' <summary>
    ''' Runs in Me_Load after the toolbar and context menu exist but before the data set is built
    ''' and the form is centred.
    ''' </summary>
    Protected Overridable Sub InitializeForm()
        ' Override in derived class if needed.
    End Sub

    ''' <summary>
    ''' The menu items are looked up later by Name ("Copy", "CopyWithHeaders", "Separator1",
    ''' "Paste"), so these names must stay in step with RightButtonPopUp_ItemClicked and
    ''' DataGridView1_MouseDown.
    ''' </summary>
    Private Sub InitializeRightButtonPopUp()
        Dim item As New ToolStripMenuItem
        With item
            .Name = "Copy"
            .Text = "Copy"
            .ShortcutKeys = CType(Keys.C Or Keys.Control, Keys)
            .ShortcutKeyDisplayString = "Ctrl+C"
        End With
        RightButtonPopUp.Items.Add(item)

        item = New ToolStripMenuItem
        item.Name = "CopyWithHeaders"
        item.Text = "Copy with Header Text"
        RightButtonPopUp.Items.Add(item)

        Dim separator As New ToolStripSeparator
        separator.Name = "Separator1"
        RightButtonPopUp.Items.Add(separator)

        item = New ToolStripMenuItem
        item.Name = "Paste"
        item.Text = "Paste"
        item.ShortcutKeys = CType(Keys.V Or Keys.Control, Keys)
        item.ShortcutKeyDisplayString = "Ctrl+V"
        RightButtonPopUp.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Table columns are named from HeaderText and typed from ItemType. Each row array from the
    ''' item list must hold one value per column, in column order.
    ''' </summary>
    Private Sub InitializeDataSet()
        'create empty datatable
        m_DataTable = New cDataTable
        ' This name is what BindingSource1.DataMember refers to in Me_Load and cmdSort_Click.
        m_DataTable.TableName = "My Table"
        ReDim m_ColumnName(m_ItemList.ColumnCount - 1)
        For c = 0 To m_ItemList.ColumnCount - 1
            m_ColumnName(c) = m_ItemList.Item(c).HeaderText
            m_DataTable.Columns.Add(m_ColumnName(c), m_ItemList.Item(c).ItemType)
        Next

        'add rows with values
        For r = 0 To m_ItemList.RowCount - 1
            ' RowValues returns the stored Object() row typed as Object, hence the cast back
            ' before it is added as a table row.
            m_DataTable.Rows.Add(CType(m_ItemList.RowValues(r), Object()))
        Next

        'create dataset & add datatables
        m_DataSet = New cDataSet
        m_DataSet.Tables.Add(m_DataTable)
    End Sub

    ''' <summary>
    ''' Pending edits are committed first so that the duplicate check and ReFillItemList see the
    ''' value just typed; the form closes only when both checks pass.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        Me.DataGridView1.EndEdit()
        Me.BindingSource1.EndEdit()
        If Not Me.CheckDuplicatesInFirstColumn Then Return

        If Me.ReFillItemList Then
            DoFormOK()
        End If
    End Sub

    ''' <summary>
    ''' Overridable hook for the Cancel button; the default only cancels the form.
    ''' </summary>
    Protected Overridable Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        DoFormCancelled()
    End Sub

    ''' <summary>
    ''' Keeps the navigator level with ToolStrip2 and makes the combo box follow its cell, or hides
    ''' it, after resizing.
    ''' </summary>
    Private Sub fTableList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.BindingNavigator1.Top = Me.ToolStrip2.Top
        Me.CheckCboboxLocation()
    End Sub

#Region "       Toolbar events"

    ''' <summary>
    ''' Colour columns take the next name from the default colour list, wrapping to the first after
    ''' the last; other columns take the column default. With three default colours and one colour
    ''' column, successive adds get colours 0, 1, 2, 0, and two colour columns in one row take two
    ''' consecutive colours.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        Dim newRow As cDataRow = m_DataTable.NewRow
        For c = 0 To m_ItemList.ColumnCount - 1
            If m_ItemList.Item(c).IsColor Then
                m_LastColorIndex += 1
                If m_LastColorIndex > xApplication.DefaultColorList.Count - 1 Then
                    m_LastColorIndex = 0
                End If
                newRow.Item(c) = xApplication.DefaultColorList(m_LastColorIndex).Name
            Else
                newRow.Item(c) = m_ItemList.Item(c).DefaultValue
            End If
        Next
        m_DataTable.Rows.Add(newRow)

        ' Moves the current cell to the first column of the last grid row, which the bound grid
        ' shows as the row just added.
        Me.DataGridView1.CurrentCell = Me.DataGridView1.Item(0, Me.DataGridView1.Rows.Count - 1)
    End Sub

    ''' <summary>
    ''' Appends a copy of every row that has at least one selected cell to the end of the table, in
    ''' grid order.
    ''' </summary>
    Private Sub cmdAddCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddCopy.Click
        Dim changed As Boolean = False
        Dim curRow As Integer
        Dim rowIsSelected As Boolean
        Dim newRow As cDataRow

        ' Row count before any copy is added, which is the index the first copy gets. With 4 rows
        ' and rows 1 and 3 selected, the copies land at 4 and 5 and the current cell goes to row
        ' 4.
        curRow = Me.DataGridView1.Rows.Count
        ' The loop's upper bound is read once, so copies appended inside the loop are not examined
        ' again.
        For row = 0 To Me.DataGridView1.Rows.Count - 1
            rowIsSelected = False
            For col = 0 To m_ItemList.ColumnCount - 1
                If Me.DataGridView1.Item(col, row).Selected Then
                    rowIsSelected = True
                    Exit For
                End If
            Next

            If rowIsSelected Then
                newRow = m_DataTable.NewRow
                For col = 0 To m_ItemList.ColumnCount - 1
                    newRow.Item(col) = Me.DataGridView1.Item(col, row).Value
                Next
                m_DataTable.Rows.Add(newRow)
                changed = True
            End If
        Next

        If changed Then Me.DataGridView1.CurrentCell = Me.DataGridView1.Item(0, curRow)
    End Sub

    ''' <summary>
    ''' Walks from the last row to the first so that RemoveAt does not shift the indexes of rows
    ''' still to be checked; grid row indexes are used directly as table row indexes.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim curRow As Integer
        Dim changed As Boolean = False
        Dim selected As Boolean
        For row = Me.DataGridView1.Rows.Count - 1 To 0 Step -1
            selected = False
            For col = 0 To Me.DataGridView1.Columns.Count - 1
                If Me.DataGridView1.Item(col, row).Selected Then
                    selected = True
                    Exit For
                End If
            Next
            If selected Then
                m_DataTable.Rows.RemoveAt(row)
                ' Ends as the lowest deleted index. Deleting rows 3 and 4 of 5 leaves 3 rows, so
                ' curRow 3 is pulled back to 2 below.
                curRow = row
                changed = True
            End If
        Next

        If changed Then
            If Me.DataGridView1.Rows.Count > 0 Then
                If curRow > Me.DataGridView1.Rows.Count - 1 Then curRow = Me.DataGridView1.Rows.Count - 1
                Me.DataGridView1.CurrentCell = Me.DataGridView1.Item(0, curRow)
            End If
        End If

        ' The combo box may have belonged to a deleted row, so it is hidden.
        Me.cboBox.Visible = False
    End Sub

    Private Sub cmdMoveUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMoveUp.Click
        Call MoveRows(eMoveDirection.Up)
    End Sub

    Private Sub cmdMoveDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMoveDown.Click
        Call MoveRows(eMoveDirection.Down)
    End Sub

    ''' <summary>
    ''' Rebuilds the table from the item list. GetSortedList writes the table's rows into
    ''' m_ItemList, sorted on the first column only when ReturnDataSortedByFirstColumn is set. The
    ''' table is then cleared, refilled from CellValues and rebound. Edits are committed first so
    ''' that they are among the rows written.
    ''' </summary>
    Private Sub cmdSort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSort.Click
        Me.DataGridView1.EndEdit()
        Me.BindingSource1.EndEdit()
        Call GetSortedList(m_ItemList)
        ' The binding source is detached while the table is cleared and refilled, and reattached
        ' with its member afterwards.
        Me.BindingSource1.DataSource = Nothing

        ' Taken before Clear; it equals m_ItemList.RowCount because GetSortedList has just written
        ' one item-list row per table row.
        Dim maxRow As Integer = m_DataTable.Rows.Count - 1
        m_DataTable.Rows.Clear()
        For r = 0 To maxRow
            Dim rowArray(m_DataTable.Columns.Count - 1) As Object
            For c = 0 To m_DataTable.Columns.Count - 1
                rowArray(c) = m_ItemList.CellValues(c, r)
            Next
            m_DataTable.Rows.Add(rowArray)
        Next
        Me.BindingSource1.DataSource = m_DataSet
        Me.BindingSource1.DataMember = m_DataTable.TableName
        DataGridView1.DataSource = Nothing
        DataGridView1.DataSource = BindingSource1

    End Sub

    ''' <summary>
    ''' The values double as index offsets: a row at index r moves to r + value, and the negated
    ''' value is the loop step in MoveRows.
    ''' </summary>
    Private Enum eMoveDirection
        Up = -1
        Down = 1
    End Enum

    ''' <summary>
    ''' Moves every row with a selected cell one place up or down, then puts the current cell and
    ''' the selection on the moved rows. If the block would pass the top or bottom, nothing moves at
    ''' all, so the selected rows keep their spacing.
    ''' </summary>
    Private Sub MoveRows(ByVal moveDirection As eMoveDirection)
        Dim i, curRow As Integer
        Dim first, last As Integer

        ' Exit if current row is undefined
        If Me.DataGridView1.CurrentRow Is Nothing Then Exit Sub
        ' Exit if the current cell is in edit mode.
        If Me.DataGridView1.IsCurrentCellInEditMode Then
            cPgmMsgBox.Display(cI18N.GT("Can not move rows while editing cell!"), MsgBoxStyle.Exclamation, "", False)
            Exit Sub
        End If
        ' Get list of selected rows
        Dim rowList As New List(Of Integer)
        ' Collected in ascending order, which the edge checks and the loop bounds below rely on.
        For row = 0 To Me.DataGridView1.Rows.Count - 1
            For col = 0 To Me.DataGridView1.Columns.Count - 1
                If Me.DataGridView1.Item(col, row).Selected Then
                    rowList.Add(row)
                    Exit For
                End If
            Next
        Next

        ' If list is empty, then exit
        If rowList.Count = 0 Then Exit Sub
        Dim newRow As DataRow, oldRow As DataRow


        ' If moveDirection is Up and the first entry in the list is the first row then we can't move it
        ' or if moveDirection is down and the last item is in the last row then we can't move it
        If moveDirection = eMoveDirection.Up AndAlso rowList.Item(0) = 0 Then
            ' Can not move up
            Exit Sub
        ElseIf moveDirection = eMoveDirection.Down AndAlso rowList.Item(rowList.Count - 1) = Me.DataGridView1.Rows.Count - 1 Then
            ' Can not move down
            Exit Sub
        End If

        curRow = Me.DataGridView1.CurrentRow.Index

        ' Set indexes of loop depending on the direction we are moving rows
        If moveDirection = eMoveDirection.Up Then
            ' Rows are handled starting from the end they move toward, so a row never lands on a
            ' selected row that has not moved yet. The step is -1 * direction: Up (-1) walks the
            ' list forwards and Down (+1) walks it backwards. Moving rows 2 and 3 down handles row
            ' 3 (to 4), then row 2 (to 3).
            first = 0
            last = rowList.Count - 1
        ElseIf moveDirection = eMoveDirection.Down Then
            first = rowList.Count - 1
            last = 0
        End If

        ' Change table
        For i = first To last Step -1 * moveDirection
            ' The values are copied into a fresh row before the old row is removed; the copy is
            ' then inserted one place further in the move direction.
            oldRow = m_DataTable.Rows(rowList.Item(i))
            newRow = m_DataTable.NewRow
            newRow.ItemArray = oldRow.ItemArray

            m_DataTable.Rows.Remove(oldRow)
            m_DataTable.Rows.InsertAt(newRow, rowList.Item(i) + moveDirection)
        Next

        ' Set current cell
        Me.DataGridView1.CurrentCell = Me.DataGridView1.Item(0, curRow + moveDirection)

        ' Set row selection
        For i = 0 To rowList.Count - 1
            ' Grid row indexes match table indexes here, so each moved row is reselected at its
            ' new position.
            Me.DataGridView1.Rows.Item(rowList.Item(i) + moveDirection).Selected = True
        Next

    End Sub

    ''' <summary>
    ''' Pastes tab-separated clipboard text into the grid, anchored at the first entry of
    ''' SelectedCells. Lines are split on vbNewLine with empty lines dropped, cells are split on
    ''' tabs with empty cells kept, and values are trimmed of spaces only. Overridable for derived
    ''' forms.
    ''' </summary>
    Protected Overridable Sub Paste()
        Dim row, col As Integer
        Dim aCol As Integer
        Dim aRow As Integer
        Dim value As Object
        Dim strValue, errMsg As String
        Dim newRow As cDataRow

        If Me.DataGridView1.ReadOnly Then Exit Sub
        ' Make sure clipboard has something pasteable
        If Not Clipboard.ContainsText() Then Exit Sub

        ' Put values from clipboard into a string array
        Const NewLine As String = vbNewLine
        Const Tab As String = vbTab
        Dim strCopy As String = Clipboard.GetText
        Dim sRows() As String = strCopy.Split(New String() {NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Dim sCols() As String = {vbTab}

        ' Loop through datagridview cells and assign values
        ' Do it in 2 passes, first to check the validity of the data, and second to fill the table
        For pass = 1 To 2
            ' The first pass validates every value and abandons the whole paste at the first
            ' failure, so nothing is written unless all values pass. The second pass validates
            ' again to get any converted value and writes it.
            row = 0
            For Each rString As String In sRows
                sCols = rString.Split(New String() {Tab}, StringSplitOptions.None)
                col = 0
                For Each cString As String In sCols
                    ' Values past the grid's right edge are dropped. With 5 columns and the paste
                    ' anchored at column 3, only the first two values of each line are used.
                    If col < Me.DataGridView1.ColumnCount - Me.DataGridView1.SelectedCells(0).ColumnIndex Then
                        aCol = col + Me.DataGridView1.SelectedCells(0).ColumnIndex
                        strValue = cString.Trim(New Char() {" "c})
                        value = Nothing
                        errMsg = ""

                        If pass = 1 Then
                            If Not Me.ValidateDatGridCell(m_ItemList.Item(aCol), strValue, value, errMsg) Then
                                Me.ShowPasteErrorMessage()
                                Exit Sub
                            End If
                        ElseIf pass = 2 Then
                            ' Valid value, paste it to table
                            Me.ValidateDatGridCell(m_ItemList.Item(aCol), strValue, value, errMsg)
                            aRow = row + Me.DataGridView1.SelectedCells(0).RowIndex
                            ' A line past the last row first appends a new table row filled with
                            ' column defaults, then its cell is written.
                            If aRow > Me.DataGridView1.Rows.Count - 1 Then
                                newRow = m_DataTable.NewRow
                                For nCol = 0 To m_ItemList.ColumnCount - 1
                                    newRow.Item(nCol) = m_ItemList.Item(nCol).DefaultValue
                                Next
                                m_DataTable.Rows.Add(newRow)
                            End If
                            ' A calculated value from validation replaces the typed text;
                            ' otherwise the trimmed text is written.
                            If value IsNot Nothing Then
                                Me.DataGridView1.Rows(aRow).Cells(aCol).Value = value
                            Else
                                Me.DataGridView1.Rows(aRow).Cells(aCol).Value = strValue
                            End If
                        End If
                    End If
                    col += 1
                Next
                row += 1
            Next
        Next


        ' Raised once after the whole paste, not once per cell.
        OnValueChanged()
    End Sub

    Private Sub ShowPasteErrorMessage()
        Dim msg As String

        msg = cI18N.GT("Illegal data found in text to be pasted.  The paste was not performed.")
        cPgmMsgBox.Display(msg, MsgBoxStyle.Exclamation, "", False)

    End Sub

    ''' <summary>
    ''' Copies the table's rows into myItemList, in first-column order when
    ''' ReturnDataSortedByFirstColumn is set and in table order otherwise. Array.Sort with two
    ''' arrays reorders indexList along with the keys. First-column values 3, 1, 2 give indexList 1,
    ''' 2, 0, so table rows 1, 2 and 0 are added in that order.
    ''' </summary>
    Private Sub GetSortedList(ByRef myItemList As cItemList)
        Dim sortList(), indexList(), rowValues() As Object
        Dim r, c As Integer

        ' Create a list of values from the first column
        ReDim sortList(Me.m_DataTable.Rows.Count - 1)
        ReDim indexList(Me.m_DataTable.Rows.Count - 1)
        For r = 0 To Me.m_DataTable.Rows.Count - 1
            sortList(r) = m_DataTable.Rows(r).Item(0)
            indexList(r) = r
        Next

        ' Sort the first column
        If Me.m_ItemList.ReturnDataSortedByFirstColumn Then
            System.Array.Sort(sortList, indexList)
        End If

        ' Put values into the item list based on the new sort order
        myItemList.ClearRowValues()
        For r = 0 To Me.m_DataTable.Rows.Count - 1
            ReDim rowValues(Me.m_DataTable.Columns.Count - 1)
            For c = 0 To Me.m_DataTable.Columns.Count - 1
                rowValues(c) = Me.m_DataTable.Rows(CInt(indexList(r))).Item(c)
            Next
            myItemList.AddRow(rowValues)
        Next

    End Sub

#End Region

    ''' <summary>
    ''' Returns True at once when the list allows duplicates. Otherwise it compares each
    ''' first-column value with all earlier ones through ArrayList.Contains (Equals). At the first
    ''' repeat it moves the current cell there, reports its 1-based row number and returns False.
    ''' </summary>
    Private Function CheckDuplicatesInFirstColumn() As Boolean
        Dim row As Integer
        Dim value As Object
        Dim id As String
        Dim list As New ArrayList

        If Me.m_ItemList.AllowDuplicatesInFirstColumn Then Return True

        For row = 0 To Me.DataGridView1.Rows.Count - 1
            value = CType(Me.DataGridView1(0, row), DataGridViewCell).Value
            If list.Contains(value) Then
                Me.DataGridView1.CurrentCell = Me.DataGridView1(0, row)
                id = cI18N.GT("Duplicate value detected in first column!") & vbLf & vbLf
                id = id & cI18N.GT("Column name") & ":" & Space(2) & Me.m_ColumnName(0) & vbLf
                id = id & cI18N.GT("Row number") & ":" & Space(2) & CStr(row + 1) & vbLf
                id = id & cI18N.GT("Value") & ":" & Space(2) & Convert.ToString(Me.DataGridView1(0, row).Value) & vbLf & vbLf
                id = id & cI18N.GT("Duplicate values are not allowed in this column.  Please correct the data.")
                cPgmMsgBox.Display(id, MsgBoxStyle.Exclamation, "", False)
                Return False
            Else
                list.Add(Me.DataGridView1(0, row).Value)
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Runs the CheckTableBeforeFillingList hook, then replaces the list's rows with the grid's
    ''' values in grid order, one array per row; no first-column sort is applied here. When the hook
    ''' refuses, it returns False and leaves the list alone.
    ''' </summary>
    Private Function ReFillItemList() As Boolean

        Me.DataGridView1.EndEdit()
        Me.BindingSource1.EndEdit()
        If Me.CheckTableBeforeFillingList Then
            Me.m_ItemList.ClearRowValues()
            For row = 0 To Me.DataGridView1.Rows.Count - 1
                Dim rowValue(Me.m_ItemList.ColumnCount - 1) As Object
                For col = 0 To Me.m_ItemList.ColumnCount - 1
                    rowValue(col) = Me.DataGridView1(col, row).Value
                Next
                Me.m_ItemList.AddRow(rowValue)
            Next
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Derived forms can refuse OK by returning False, which leaves the form open.
    ''' </summary>
    Protected Overridable Function CheckTableBeforeFillingList() As Boolean
        ' Override in derived class if needed.
        Return True
    End Function

    ''' <summary>
    ''' Writes the chosen text into the cell recorded in the combo box's Tag, then hides the box and
    ''' commits. SkipEvent is set while ShowCboBox selects an item in code, so that preselection
    ''' never writes to the cell. For enumeration columns the text written is the enum's
    ''' description, not its name.
    ''' </summary>
    Private Sub cboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBox.SelectedIndexChanged
        If SkipEvent Then Exit Sub
        Dim args As DataGridViewCellEventArgs = Me.cboBox.Tag
        Me.DataGridView1.Item(args.ColumnIndex, args.RowIndex).Value = Me.cboBox.Text
        Me.cboBox.Visible = False
        Me.DataGridView1.EndEdit()
        Me.BindingSource1.EndEdit()
    End Sub

    ''' <summary>
    ''' A negative column index means the row header was clicked; only combo-box columns react.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        If e.ColumnIndex < 0 Then Exit Sub
        Dim column As cColumnInfo = Me.m_ItemList.Columns.Item(e.ColumnIndex)
        If column.ComboBoxType = cColumnInfo.eComboBoxType.None Then Exit Sub
        Call ShowCboBox(column, e)
    End Sub

    Private Sub DataGridView1_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' A negative column index means the row header was double-clicked.
        If e.ColumnIndex < 0 Then Exit Sub
        Dim column As cColumnInfo = Me.m_ItemList.Columns.Item(e.ColumnIndex)
        If column.ComboBoxType = cColumnInfo.eComboBoxType.None Then Exit Sub
        Call ShowCboBox(column, e)
    End Sub

    ''' <summary>
    ''' Commits the edited value to the table and raises ValueChanged for each finished cell edit.
    ''' </summary>
    Private Sub DataGridView1_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        Me.BindingSource1.EndEdit()
        OnValueChanged()
    End Sub

    Private Sub DataGridView1_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles DataGridView1.ControlRemoved
        ' Mono's grid ends an edit on Escape or CancelEdit by disposing the editing control that holds
        ' the keyboard.
        If e.Control.ContainsFocus Then Me.DataGridView1.Focus()
    End Sub

    ''' <summary>
    ''' Entering any cell refreshes the description and hides the combo box, and colour cells are
    ''' deselected. In an editable grid, entering a combo-box column reopens the combo box over the
    ''' new cell.
    ''' </summary>
    Private Sub DataGridView1_CellEnter(ByVal sender As System.Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellEnter
        Me.SetDescriptionText()
        Me.cboBox.Visible = False
        CheckDataGridBackgroundColor(e.ColumnIndex, e.RowIndex)
        If Me.DataGridView1.ReadOnly Then Exit Sub
        Dim column As cColumnInfo = Me.m_ItemList.Columns.Item(e.ColumnIndex)
        If column.ComboBoxType = cColumnInfo.eComboBoxType.None Then Exit Sub
        Call ShowCboBox(column, e)
    End Sub

    ''' <summary>
    ''' Text and UnitlessInteger columns keep the grid's own formatting. Every other units type is
    ''' converted to its display value through cDisplayUnit, with FormattingApplied set even for
    ''' DBNull. Colour columns are also painted in the colour their value names.
    ''' </summary>
    Protected Overridable Sub DataGridView1_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridView1.CellFormatting
        ' This routine handles the formatting of the column cell values
        Dim formatColumn As Integer = e.ColumnIndex

        If cDisplayUnit.UnitsTypeIsText(m_ItemList.Item(formatColumn).UnitsType) Then
            ' Do nothing.
        ElseIf m_ItemList.Item(formatColumn).UnitsType = cDisplayUnit.eType.UnitlessInteger Then
            ' Do nothing here as it should already be an integer. (24-Nov-2014)
        Else
            If IsDBNull(e.Value) = False Then
                e.Value = cDisplayUnit.GetDisplayValue(xMath.CDblXV(e.Value), m_ItemList.Item(formatColumn).UnitsType)
            End If
            e.FormattingApplied = True
        End If

        If Me.m_ItemList.Item(formatColumn).IsColor Then

            ' Change the background color of the cell to match as suggestion
            ' if the data is dragged into another cell.
            e.CellStyle.BackColor = Color.FromName(e.Value)
            ' ToOle packs the colour's channels into an integer. When its top byte is clear, XOR
            ' with &HFFFFFF flips each of the low three bytes, giving the channel-wise complement
            ' as the text colour; otherwise the text is black.
            Dim colorOle As Integer = ColorTranslator.ToOle(e.CellStyle.BackColor)
            If (colorOle And &HFF000000L) = 0 Then
                ' Alpha is zero so set foregroundcolor to be inverse of background
                ' assuming color is really integer.  Doesn't work for named color.
                Dim colorFore As Integer = colorOle Xor &HFFFFFF
                e.CellStyle.ForeColor = ColorTranslator.FromOle(colorFore)
            Else
                e.CellStyle.ForeColor = Color.Black
            End If

        Else
            e.CellStyle.BackColor = Me.DataGridView1.DefaultCellStyle.BackColor
        End If


    End Sub

    ''' <summary>
    ''' Converts typed text to the stored value for unit columns before the grid commits it;
    ''' DoCellParsing leaves text and unitless-integer columns unchanged.
    ''' </summary>
    Protected Overridable Sub DataGridView1_CellParsing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellParsingEventArgs) Handles DataGridView1.CellParsing
        Me.DoCellParsing(m_ItemList.Item(e.ColumnIndex).UnitsType, e.Value, e.ParsingApplied)
    End Sub

    Private Sub DataGridView1_CellValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridView1.CellValidating
        ' Mono's grid raises no CellParsing: it hands here the number it parsed itself, which is
        ' stored here. On .NET the value here is text and CellParsing converts it.
        ValidateCellEntry(e.ColumnIndex, e.RowIndex, e.FormattedValue, TypeOf e.FormattedValue Is Double, e.Cancel)
    End Sub

    ''' <summary>
    ''' Checks an entry for a cell. A refused entry gets the list's message; an accepted one that
    ''' no CellParsing follows (storeHere, or a calculated value) is converted and written here.
    ''' Either way cancel is set, so the grid does not commit the entry itself.
    ''' </summary>
    Private Sub ValidateCellEntry(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal formattedValue As Object, ByVal storeHere As Boolean, ByRef cancel As Boolean)
        If IsDBNull(formattedValue) Then Exit Sub
        ' This routine validates the cell value before leaving the cell.

        Dim unitsType As cDisplayUnit.eType = m_ItemList.Item(columnIndex).UnitsType
        Dim item As cColumnInfo = m_ItemList.Item(columnIndex)
        Dim msg As String = ""
        Dim calculatedValue As Object = Nothing
        If Not ValidateDatGridCell(item, formattedValue, calculatedValue, msg) Then
            ' Value is not acceptable, inform user and reject value.
            msg = "Column Name:" & Space(2) & m_ColumnName(columnIndex) & vbLf _
                & "Proposed Value:" & Space(2) & CType(formattedValue, String) & vbLf _
                & "Error Message:" & Space(2) & msg & Space(2)

            ' Both top corners of the cell are turned into screen coordinates and handed to
            ' fInputError so it can place itself beside the cell.
            Dim cell As Rectangle = Me.DataGridView1.GetCellDisplayRectangle(columnIndex, rowIndex, False)
            Dim locationLeft As Point = New Point(cell.Right, cell.Top)
            Dim locationRight As Point = New Point(cell.Left, cell.Top)
            locationLeft = Me.DataGridView1.PointToScreen(locationLeft)
            locationRight = Me.DataGridView1.PointToScreen(locationRight)

            Dim dlg As New fInputError(Me.Model)
            Beep()
            dlg.SetFormLocation(locationLeft, locationRight)
            dlg.SetErrorMessage(msg)
            dlg.ShowDialog()
            dlg.Dispose()
            ' cancel keeps focus in the cell and CancelEdit restores its previous value.
            cancel = True
            Me.DataGridView1.CancelEdit()
            ' Mono's CancelEdit disposes the editing control, which lost the keyboard to the message.
            If Not Me.DataGridView1.IsCurrentCellInEditMode Then Me.DataGridView1.Focus()
        ElseIf calculatedValue IsNot Nothing OrElse storeHere Then
            ' A value produced by the calculator replaces what was typed: the edit is cancelled,
            ' the number goes through the same conversion as typed text, and it is written
            ' straight to the cell. So does an entry that no CellParsing follows.
            If calculatedValue Is Nothing Then calculatedValue = formattedValue
            cancel = True
            Me.DataGridView1.CancelEdit()

            Dim parsingApplied As Boolean
            Call DoCellParsing(unitsType, calculatedValue, parsingApplied)
            Me.DataGridView1.Item(columnIndex, rowIndex).Value = calculatedValue
            ' Updates what the cell shows now that the edit has been cancelled and the new value
            ' written.
            Me.DataGridView1.RefreshEdit()
        End If
    End Sub


    ''' <summary>
    ''' Empty hook that derived forms can override.
    ''' </summary>
    Protected Overridable Sub DataGridView1_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView1.CurrentCellChanged
    End Sub

    ''' <summary>
    ''' Ctrl+V in the grid runs the same Paste as the context menu.
    ''' </summary>
    Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
        If e.Control = True And e.KeyCode = Keys.V Then
            Call Paste()
        End If
    End Sub

    ''' <summary>
    ''' A single right click shows the context menu at the cursor; Paste and its separator appear
    ''' only when the grid is editable and the clipboard holds text.
    ''' </summary>
    Private Sub DataGridView1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseDown
        If e.Button = MouseButtons.Right And e.Clicks = 1 Then
            Dim isEnabled As Boolean = True
            If Me.DataGridView1.ReadOnly Then isEnabled = False
            If isEnabled AndAlso Not Clipboard.ContainsText() Then isEnabled = False
            RightButtonPopUp.Items("Separator1").Visible = isEnabled
            RightButtonPopUp.Items("Paste").Visible = isEnabled
            RightButtonPopUp.Show(Cursor.Position)
        End If
    End Sub

    Private Sub DataGridView1_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        ' Mono's grid parses the typed text with the column's type before CellValidating, so unit
        ' text ("3m") and bad entries fail here: the list checks and parses the text as typed.
        If (e.Context And DataGridViewDataErrorContexts.Commit) <> 0 AndAlso Me.DataGridView1(e.ColumnIndex, e.RowIndex).IsInEditMode Then
            ValidateCellEntry(e.ColumnIndex, e.RowIndex, Me.DataGridView1(e.ColumnIndex, e.RowIndex).EditedFormattedValue, True, e.Cancel)
        ElseIf e.Exception.GetType().Equals(GetType(System.FormatException)) Then
            If Me.DataGridView1.Columns(e.ColumnIndex).ValueType.Equals(GetType(Double)) Then
                e.Cancel = True
            ElseIf Me.DataGridView1.Columns(e.ColumnIndex).ValueType.Equals(GetType(Int32)) Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scrolling moves the combo box with its cell, or hides it once the row leaves view.
    ''' </summary>
    Private Sub DataGridView1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles DataGridView1.Scroll
        Call CheckCboboxLocation()
    End Sub

    ''' <summary>
    ''' Fonts for the description box, created on first use in SetDescriptionText and disposed with
    ''' the form; both are always created together, so one null check covers both.
    ''' </summary>
    Private m_DescriptionBoldFont As Font
    Private m_DescriptionRegularFont As Font
    Private Sub fTableList_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        If m_DescriptionBoldFont IsNot Nothing Then
            m_DescriptionBoldFont.Dispose()
            m_DescriptionRegularFont.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the description box for the current cell's column: header text in bold, then the
    ''' description in regular weight. Each part is inserted by placing a zero-length selection at
    ''' the end, setting its font, then assigning SelectedText.
    ''' </summary>
    Private Sub SetDescriptionText()
        If Not Me.txtDescription.Visible Then Exit Sub

        Me.txtDescription.Clear()

        Dim c As Integer = Me.DataGridView1.CurrentCell.ColumnIndex
        Dim column As cColumnInfo = m_ItemList.Columns.Item(c)
        Dim start As Integer = 0
        ' The description box keeps using the fonts it is given, so both are made once and
        ' released when the form is disposed.
        If m_DescriptionBoldFont Is Nothing Then
            m_DescriptionBoldFont = New Font(Me.txtDescription.Font.FontFamily, Me.txtDescription.Font.SizeInPoints, FontStyle.Bold, GraphicsUnit.Point)
            m_DescriptionRegularFont = New Font(Me.txtDescription.Font.FontFamily, Me.txtDescription.Font.SizeInPoints, FontStyle.Regular, GraphicsUnit.Point)
        End If

        ' Add bolded HeaderText as first line
        Me.txtDescription.Select(start, 0)
        Me.txtDescription.SelectionFont = m_DescriptionBoldFont
        Dim text As String = column.HeaderText & vbNewLine
        Me.txtDescription.SelectedText = text
        ' Now points just past the header line, where the body text goes.
        start += text.Length

        ' Add body text
        Me.txtDescription.Select(start, 0)
        Me.txtDescription.SelectionFont = m_DescriptionRegularFont
        text = column.Description & vbNewLine
        Me.txtDescription.SelectedText = text

    End Sub

    ''' <summary>
    ''' Fills cboBox for the column, preselects the item matching the cell, then positions the box
    ''' over the cell and shows it. The cell's event args go in Tag so that the selection handler,
    ''' CheckCboboxLocation and LocateCboBox know which cell the box serves.
    ''' </summary>
    Private Sub ShowCboBox(ByVal column As cColumnInfo, ByVal e As DataGridViewCellEventArgs)
        Me.cboBox.Items.Clear()
        Me.cboBox.Tag = e
        Dim enumValue As Object
        Dim enumDescription As String

        Select Case column.ComboBoxType
            Case cColumnInfo.eComboBoxType.Enumeration
                ' One item per enum name, in GetNames order, each shown by its description.
                For Each enumItem In [Enum].GetNames(column.ComboBoxEnumType)
                    enumValue = [Enum].Parse(column.ComboBoxEnumType, CStr(enumItem))
                    cboBox.Items.Add(cEnumTypeConverter.GetEnumDescription(enumValue, False))
                Next

            Case cColumnInfo.eComboBoxType.Collection
                For Each item As cModelNamed In column.ComboBoxCollection
                    ' Only members that are Alive are offered.
                    If item.Alive Then
                        cboBox.Items.Add(item.Name)
                    End If
                Next

            Case cColumnInfo.eComboBoxType.List
                cboBox.Items.AddRange(column.ComboBoxList.ToArray())

            ' Any other type returns before the box is filled, positioned or shown.
            Case Else
                Exit Sub
        End Select

        ' Set the value in the combobox
        SkipEvent = True
        ' A cell holding a defined enum name is translated to its description for matching.
        ' Otherwise the cell text is matched as it is, which covers a description already written
        ' there by the combo box.
        If column.ComboBoxType = cColumnInfo.eComboBoxType.Enumeration AndAlso _
            [Enum].IsDefined(column.ComboBoxEnumType, CType(Me.DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value, String)) Then
            enumValue = [Enum].Parse(column.ComboBoxEnumType, CType(Me.DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value, String))
            enumDescription = cEnumTypeConverter.GetEnumDescription(enumValue, False)
        Else
            enumDescription = CType(Me.DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value, String)
        End If

        ' The match ignores case. When nothing matches, the first item is selected, still under
        ' SkipEvent, so the cell keeps its value until the user picks.
        For item = 0 To cboBox.Items.Count - 1
            If StrComp(CType(cboBox.Items(item), String), enumDescription, CompareMethod.Text) = 0 Then
                cboBox.SelectedIndex = item
                Exit For
            End If
        Next

        If cboBox.SelectedIndex = -1 And cboBox.Items.Count > 0 Then cboBox.SelectedIndex = 0
        SkipEvent = False

        ' Locate cbobox
        LocateCboBox()

        ' Show combobox.
        cboBox.Visible = True

    End Sub

    ''' <summary>
    ''' Called on form resize and grid scroll. A row above the first displayed row, or beyond the
    ''' displayed range, hides the box; otherwise the box is moved back over its cell.
    ''' </summary>
    Public Sub CheckCboboxLocation()
        If Me.cboBox.Visible Then
            Dim args As DataGridViewCellEventArgs = Me.cboBox.Tag
            If args.RowIndex() < Me.DataGridView1.FirstDisplayedScrollingRowIndex OrElse args.RowIndex() > Me.DataGridView1.FirstDisplayedScrollingRowIndex + Me.DataGridView1.DisplayedRowCount(True) Then
                ' Combobox is no longer visible so hide it.
                Me.cboBox.Visible = False
            Else
                Call LocateCboBox()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Width is the widest item's text plus 5 scaled pixels, at least 60 scaled pixels and at least
    ''' the cell's width, then trimmed to end at the grid's right edge. At scale 1, widest text 72
    ''' with a 90-pixel cell at left 300 in a 350-pixel grid gives 77, then 90, then 50.
    ''' </summary>
    Private Sub LocateCboBox()
        ' Position cbobox to be over the datagridview cell
        'Set Width of cbobox
        Dim args As DataGridViewCellEventArgs = Me.cboBox.Tag
        Dim g As Drawing.Graphics = Me.cboBox.CreateGraphics()
        Dim cboWidth As Single = 0, textWidth As Single
        Dim item As Object
        For Each item In cboBox.Items
            textWidth = g.MeasureString(item.ToString, Me.cboBox.Font).Width
            If textWidth > cboWidth Then cboWidth = textWidth
        Next
        g.Dispose()
        cboWidth += CInt(5 * fFormBaseZero.dpi_ScaleX)
        If cboWidth < 60 * fFormBaseZero.dpi_ScaleX Then cboWidth = CSng(60 * fFormBaseZero.dpi_ScaleX)
        cboBox.Width = CInt(cboWidth)
        Dim i As Rectangle = Me.DataGridView1.GetCellDisplayRectangle(args.ColumnIndex, args.RowIndex, False)
        If cboBox.Width < i.Width Then cboBox.Width = i.Width
        If i.Left + cboBox.Width > Me.DataGridView1.Width Then
            cboBox.Width = Me.DataGridView1.Width - i.Left
        End If
        cboBox.Left = i.Left
        cboBox.Top = i.Top + ToolStrip1.Height
    End Sub

    ''' <summary>
    ''' Converts a display-unit string to the stored value with cDisplayUnit.SetDisplayValue and
    ''' sets parsingApplied. Text and UnitlessInteger types are left as they are, with
    ''' parsingApplied untouched. DBNull is not converted but still marks parsing as applied. Used
    ''' by both CellParsing and ValidateCellEntry, so typed and calculated entries are converted
    ''' alike.
    ''' </summary>
    Private Sub DoCellParsing(ByVal unitsType As cDisplayUnit.eType, ByRef value As Object, ByRef parsingApplied As Boolean)
        If cDisplayUnit.UnitsTypeIsText(unitsType) Then
            ' Do nothing for strings!
        ElseIf unitsType = cDisplayUnit.eType.UnitlessInteger Then
            ' Do nothing here. Should be an integer.
        Else
            If IsDBNull(value) = False Then value = cDisplayUnit.SetDisplayValue(CType(value, String), unitsType)
            parsingApplied = True
        End If

    End Sub

    Private Sub CheckDataGridBackgroundColor(ByVal columnIndex As Integer, ByVal rowindex As Integer)
        ' This routine checks whether or not the color column data is from an external source.
        ' If not, then there is no reason to allow cell selection

        If m_ColorColumnList.Contains(columnIndex) Then
            ' Deselect cell
            Me.DataGridView1(columnIndex, rowindex).Selected = False
        End If
    End Sub

    Private Function GetUnitsStringForColumn(ByVal column As cColumn, ByVal SuppressUnitlessText As Boolean) As String
        ' This function here just to save lengthy code.
        If column.UseDisplayUnits Then
            ' Using cUnit - get the unit set and the currentunitstype
            Return cReflectionHelper.GetUnitsNameString(column.Units.CurrentUnitsType, SuppressUnitlessText)
        Else
            ' Not using cUnits - get the currentlength & force unit from the column
            Return cDisplayUnit.Name(column.Units.CurrentUnitsType, _
                                     column.CurrentLengthUnit, _
                                     column.CurrentForceUnit, _
                                     column.CurrentTemperatureUnit, _
                                     column.CurrentLengthUnitSpecial, _
                                     column.CurrentSpecialUnitName, _
                                     SuppressUnitlessText)
        End If
    End Function

    ''' <summary>
    ''' Returns True when the value suits the column, with msg explaining a refusal and
    ''' calculatedValue set when the calculator produced the number. Text columns accept non-numeric
    ''' text outright, but numeric text still goes through the bounds. Other columns first set up
    ''' the shared calculator for the column's units, then need cDisplayUnit.CheckNum to accept the
    ''' string. Overridable for per-form rules.
    ''' </summary>
    Protected Overridable Function ValidateDatGridCell(ByVal columnInfo As cColumnInfo, ByVal formattedValue As Object, _
                                                       ByRef calculatedValue As Object, ByRef msg As String) As Boolean

        Dim stringValue As String = CType(formattedValue, String)
        Dim value As Object = stringValue
        Dim result As Boolean = True
        Dim result1 As Boolean = False

        msg = ""
        calculatedValue = Nothing

        Dim unitSet As cDisplayUnitSet
        If Me.Model IsNot Nothing Then
            ' Model should forever be null for classes processing templates.
            unitSet = Me.Model.CurrentDisplayUnitSet
        Else
            ' Static unit set, instantiated on first use.
            Static SharedDisplayUnits As New cDisplayUnitSet
            ' A Static local in an instance method lives with the form instance, so each form
            ' without a model creates this unit set once and reuses it.
            unitSet = SharedDisplayUnits
        End If

        If cDisplayUnit.UnitsTypeIsText(columnInfo.UnitsType) Then
            ' No unit conversion done for text columns, Ok for now.
            value = stringValue
            result = True
            If Not IsNumeric(value) Then Return result
        Else
            ' We have a number.
            With unitSet
                ' Set up UI calculator control for current number entry mode.
                xApplication.Calculator.Settings.CalculatorUnitType = columnInfo.UnitsType
                ' Set default column units for the number entry object to pick only for distance & force units.
                xApplication.Calculator.Settings.DBInteractiveColumnUnits.Length = .Item(columnInfo.UnitsType).Length
                xApplication.Calculator.Settings.DBInteractiveColumnUnits.Force = .Item(columnInfo.UnitsType).Force
                xApplication.Calculator.Settings.DBInteractiveColumnUnits.Temperature = .Item(columnInfo.UnitsType).Temperature
                xApplication.Calculator.Settings.LengthUnitSpecial = .Item(columnInfo.UnitsType).LengthUnitSpecial
            End With
            Dim unitlessNum As Boolean = (columnInfo.UnitsType = cDisplayUnit.eType.UnitlessInteger)
            ' CheckNum decides whether the string can be a number, checking unitless-integer
            ' columns as integers; a refusal returns False with the illegal-value message.
            If cDisplayUnit.CheckNum(stringValue, unitlessNum, result1) Then
                ' Value is numeric, do units conversion if possible
                If xApplication.Calculator.Settings.IsCalculatedValue Then
                    ' When the calculator flags the entry as computed, the typed string is
                    ' converted directly (CInt for unitless integers, CDbl otherwise) and passed
                    ' back as calculatedValue.
                    If columnInfo.UnitsType = cDisplayUnit.eType.UnitlessInteger Then
                        calculatedValue = CInt(stringValue)
                    Else
                        ' We can not use CDblXV here, as we haven't been able to alter the user entered string yet.
                        calculatedValue = CDbl(stringValue)
                    End If
                    value = calculatedValue
                End If
            Else
                ' Something that could not be a number.
                msg = "Illegal value!  Value ignored."
                Return False
            End If
        End If

        If Not IsNumeric(value) Then result = False

        If result Then
            ' Validate the lower bound
            If columnInfo.CheckMin <> cUnitAttribute.eCheckMin.None Then
                ' Lower bound. CanNotBeLessThan with CheckMinValue 0 refuses "-1" with "Value can
                ' not be less than 0"; CanNotBeLessThanOrEqualTo also refuses "0".
                Select Case columnInfo.CheckMin
                    Case cUnitAttribute.eCheckMin.CanNotBeLessThan
                        If columnInfo.UnitsType = cDisplayUnit.eType.UnitlessInteger Then
                            If CInt(value) < columnInfo.CheckMinValue Then result = False
                        Else
                            If CDbl(value) < columnInfo.CheckMinValue Then result = False
                        End If
                        If result = False Then msg = "Value can not be less than" & Space(1) & CStr(columnInfo.CheckMinValue)
                    Case cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo
                        If columnInfo.UnitsType = cDisplayUnit.eType.UnitlessInteger Then
                            If CDbl(value) <= columnInfo.CheckMinValue Then result = False
                        Else
                            If CDbl(value) <= columnInfo.CheckMinValue Then result = False
                        End If
                        If result = False Then msg = "Value can not be less than or equal to" & Space(1) & CStr(columnInfo.CheckMinValue)
                End Select
            End If

            ' Validate the upper bound
            If result Then
                ' The upper bound is checked only after the lower one passed, so msg always names
                ' the first failed check.
                If columnInfo.CheckMax <> cUnitAttribute.eCheckMax.None Then
                    Select Case columnInfo.CheckMax
                        Case cUnitAttribute.eCheckMax.CanNotBeGreaterThan
                            If columnInfo.UnitsType = cDisplayUnit.eType.UnitlessInteger Then
                                If CInt(value) > columnInfo.CheckMaxValue Then result = False
                            Else
                                If CDbl(value) > columnInfo.CheckMaxValue Then result = False
                            End If
                            If result = False Then msg = "Value can not be greater than" & Space(1) & CStr(columnInfo.CheckMaxValue)
                        Case cUnitAttribute.eCheckMax.CanNotBeGreaterThanOrEqualTo
                            If columnInfo.UnitsType = cDisplayUnit.eType.UnitlessInteger Then
                                If CDbl(value) >= columnInfo.CheckMaxValue Then result = False
                            Else
                                If CDbl(value) >= columnInfo.CheckMaxValue Then result = False
                            End If
                            If result = False Then msg = "Value can not be greater than or equal to" & Space(1) & CStr(columnInfo.CheckMaxValue)
                    End Select
                End If
            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' Copy puts the selected cells on the clipboard. Copy with Header Text hides row headers and
    ''' switches the copy mode for that one call, then restores both, so later copies again leave
    ''' headers out.
    ''' </summary>
    Private Sub RightButtonPopUp_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles RightButtonPopUp.ItemClicked
        RightButtonPopUp.Close()
        If e.ClickedItem.Equals(RightButtonPopUp.Items("Copy")) Then
            Clipboard.SetDataObject(Me.DataGridView1.GetClipboardContent)
        ElseIf e.ClickedItem.Equals(RightButtonPopUp.Items("CopyWithHeaders")) Then
            Me.DataGridView1.RowHeadersVisible = False
            Me.DataGridView1.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
            Clipboard.SetDataObject(Me.DataGridView1.GetClipboardContent)
            Me.DataGridView1.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
            Me.DataGridView1.RowHeadersVisible = True
        ElseIf e.ClickedItem.Equals(RightButtonPopUp.Items("Paste")) Then
            Call Paste()
        End If
    End Sub

#End Region

#Region "Value Changed Event"

    ''' <summary>
    ''' Arguments for ValueChanged. The event is declared as EventHandler, so handlers cast
    ''' EventArgs to this type to reach the list.
    ''' </summary>
    Public Class cEventArgsValueChanged
        Inherits EventArgs
        Public Property ItemList() As cItemList
    End Class

    Public Event ValueChanged As EventHandler

    ''' <summary>
    ''' Rewrites m_ItemList's rows from the table, sorted if the list asks for it, and raises
    ''' ValueChanged with that same list object, so handlers see the grid's current data.
    ''' </summary>
    Protected Overridable Sub OnValueChanged()
        Dim myArgs As New cEventArgsValueChanged
        myArgs.ItemList = m_ItemList
        Call GetSortedList(myArgs.ItemList)
        RaiseEvent ValueChanged(Me, myArgs)
    End Sub

#End Region

#Region "Supporting Classes"

    ''' <summary>
    ''' Holds the column definitions and the row data that fTableList edits. Each row is an Object()
    ''' with one value per column, and the duplicate and read-only flags are fixed by the
    ''' constructor.
    ''' </summary>
    Public Class cItemList

#Region "       Declarations"

        Dim m_RowItemArray() As Object
        ''' <summary>
        ''' Rows, each stored as an Object() array in column order.
        ''' </summary>
        Dim m_ItemList As New List(Of Object)
        Dim m_AllowDuplicatesInFirstColumn As Boolean
        Dim m_IsReadOnly As Boolean
        Dim m_Columns As New List(Of cColumnInfo)
        Dim m_ReturnDataSortedByFirstColumn As Boolean

#End Region

#Region "       Constructor and Properties"
        Public Sub New(ByVal allowDuplicatesInFirstColumn As Boolean, ByVal isReadOnly As Boolean, ByVal returnDataSortedByFirstColumn As Boolean)
            m_AllowDuplicatesInFirstColumn = allowDuplicatesInFirstColumn
            m_IsReadOnly = isReadOnly
            m_ReturnDataSortedByFirstColumn = returnDataSortedByFirstColumn
        End Sub

        ''' <summary>
        ''' Default property: list(r) returns row r's Object() typed as Object; indexes outside 0 to
        ''' RowCount - 1 throw.
        ''' </summary>
        Default Public ReadOnly Property RowValues(ByVal rowIndex As Integer) As Object
            Get
                If rowIndex < 0 Or rowIndex > m_ItemList.Count - 1 Then
                    Throw New cException(cException.eType.InvalidArgument, "Row index is out of range")
                End If

                Return m_ItemList.Item(rowIndex)
            End Get
        End Property

        ''' <summary>
        ''' Both indexes are range-checked, against the column list and the row list, before the
        ''' row's array is read.
        ''' </summary>
        Public ReadOnly Property CellValues(ByVal columnIndex As Integer, ByVal rowIndex As Integer) As Object
            Get
                If columnIndex < 0 Or columnIndex > m_Columns.Count - 1 Then
                    Throw New cException(cException.eType.InvalidArgument, "Column index is out of range")
                End If
                If rowIndex < 0 Or rowIndex > m_ItemList.Count - 1 Then
                    Throw New cException(cException.eType.InvalidArgument, "Column index is out of range")
                End If

                Dim rowValues() As Object = CType(m_ItemList.Item(rowIndex), Object())
                Return rowValues(columnIndex)
            End Get
        End Property

        Public ReadOnly Property AllowDuplicatesInFirstColumn() As Boolean
            Get
                Return m_AllowDuplicatesInFirstColumn
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean
            Get
                Return m_IsReadOnly
            End Get
        End Property

        Public ReadOnly Property ColumnCount() As Integer
            Get
                Return m_Columns.Count
            End Get
        End Property

        Public ReadOnly Property RowCount() As Integer
            Get
                Return m_ItemList.Count
            End Get
        End Property

        Public ReadOnly Property Columns() As List(Of cColumnInfo)
            Get
                Return m_Columns
            End Get
        End Property

        Public ReadOnly Property Item(ByVal index As Integer) As cColumnInfo
            Get
                If index < 0 Or index > m_Columns.Count - 1 Then
                    Throw New cException(cException.eType.InvalidArgument, "Index is out of range")
                End If

                Return m_Columns.Item(index)
            End Get
        End Property

        ''' <summary>
        ''' The only flag that can change after construction; GetSortedList reads it on every sort
        ''' and value change.
        ''' </summary>
        Public Property ReturnDataSortedByFirstColumn() As Boolean
            Get
                Return m_ReturnDataSortedByFirstColumn
            End Get
            Set(ByVal value As Boolean)
                m_ReturnDataSortedByFirstColumn = value
            End Set
        End Property

#End Region

#Region "       Methods"

        ''' <summary>
        ''' Needs exactly one value per column, otherwise it throws; the values are copied into a
        ''' new array, and the new row's index is returned. With 3 columns, AddRow(1, 2, 3) on an
        ''' empty list returns 0.
        ''' </summary>
        Public Function AddRow(ByVal ParamArray values() As Object) As Integer
            ' This function is used to add an entry to the list of data.

            If values Is Nothing OrElse values.Length <> m_Columns.Count Then
                Throw New cException(cException.eType.InvalidArgument, "Parameter array must contain one value for each column")
            End If

            Dim rowValues(m_Columns.Count - 1) As Object
            For i = 0 To m_Columns.Count - 1
                rowValues(i) = values(i)
            Next
            m_ItemList.Add(rowValues)
            Return m_ItemList.Count - 1
        End Function

        ''' <summary>
        ''' Each AddColumnInfo overload builds a cColumnInfo and appends it, so columns take indexes
        ''' in the order they are added.
        ''' </summary>
        Public Sub AddColumnInfo(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                                 ByVal defaultValue As Object, ByVal itemType As Type)
            Dim myColumnInfo As New cColumnInfo(headerText, unitsType, defaultValue, itemType)
            m_Columns.Add(myColumnInfo)
        End Sub

        Public Sub AddColumnInfo(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                                 ByVal defaultValue As Object, ByVal itemType As Type, ByVal propertyName As String)
            Dim myColumnInfo As New cColumnInfo(headerText, unitsType, defaultValue, itemType, propertyName)
            m_Columns.Add(myColumnInfo)
        End Sub

        Public Sub AddColumnInfo(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                                 ByVal defaultValue As Object, ByVal itemType As Type, ByVal propertyName As String, ByVal description As String)
            Dim myColumnInfo As New cColumnInfo(headerText, unitsType, defaultValue, itemType, propertyName, description)
            m_Columns.Add(myColumnInfo)
        End Sub

        ''' <summary>
        ''' Copies header, units, bounds, default, type, property name and description into a new
        ''' cColumnInfo. Combo-box and colour settings are not copied, so the copy starts with
        ''' ComboBoxType None and IsColor False.
        ''' </summary>
        Public Sub AddColumnInfo(ByVal columnInfo As cColumnInfo)
            Dim myColumnInfo As New cColumnInfo(columnInfo.HeaderText, columnInfo.UnitsType, columnInfo.CheckMin, columnInfo.CheckMax, _
                                                columnInfo.CheckMinValue, columnInfo.CheckMaxValue, columnInfo.DefaultValue, _
                                                columnInfo.ItemType, columnInfo.PropertyName, columnInfo.Description)
            m_Columns.Add(myColumnInfo)
        End Sub

        Public Sub AddColumnInfo(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                                 ByVal checkMin As cUnitAttribute.eCheckMin, ByVal checkMax As cUnitAttribute.eCheckMax, _
                                 ByVal checkMinValue As Double, ByVal checkMaxValue As Double, _
                                 ByVal defaultValue As Object, ByVal itemType As Type)
            Dim myColumnInfo As New cColumnInfo(headerText, unitsType, checkMin, checkMax, checkMinValue, checkMaxValue, defaultValue, itemType)
            m_Columns.Add(myColumnInfo)
        End Sub

        Public Sub AddColumnInfo(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                                 ByVal checkMin As cUnitAttribute.eCheckMin, ByVal checkMax As cUnitAttribute.eCheckMax, _
                                 ByVal checkMinValue As Double, ByVal checkMaxValue As Double, _
                                 ByVal defaultValue As Object, ByVal itemType As Type, ByVal propertyName As String)
            Dim myColumnInfo As New cColumnInfo(headerText, unitsType, checkMin, checkMax, checkMinValue, checkMaxValue, defaultValue, itemType, propertyName)
            m_Columns.Add(myColumnInfo)
        End Sub

        Public Sub AddColumnInfo(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                                 ByVal checkMin As cUnitAttribute.eCheckMin, ByVal checkMax As cUnitAttribute.eCheckMax, _
                                 ByVal checkMinValue As Double, ByVal checkMaxValue As Double, _
                                 ByVal defaultValue As Object, ByVal itemType As Type, ByVal propertyName As String, ByVal description As String)
            Dim myColumnInfo As New cColumnInfo(headerText, unitsType, checkMin, checkMax, checkMinValue, checkMaxValue, defaultValue, itemType, propertyName, description)
            m_Columns.Add(myColumnInfo)
        End Sub

        Public Sub ClearRowValues()
            m_ItemList.Clear()
        End Sub

        ''' <summary>
        ''' Reorders rows by the first column read as a number through xMath.CDblXV; lists with
        ''' fewer than two rows are left alone. First-column values "3", "1", "2" give arrayIndex 1,
        ''' 2, 0, and the rows are re-added in that order.
        ''' </summary>
        Public Sub SortByFirstColumn()
            If m_ItemList.Count < 2 Then Exit Sub
            Dim arrayValue As New List(Of Object)
            Dim arraySort(m_ItemList.Count - 1) As Double
            Dim arrayIndex(m_ItemList.Count - 1) As Integer
            For i = 0 To m_ItemList.Count - 1
                arrayValue.Add(CType(m_ItemList.Item(i), Object))
                arraySort(i) = xMath.CDblXV(Me.CellValues(0, i))
                arrayIndex(i) = i
            Next
            System.Array.Sort(Of Double, Integer)(arraySort, arrayIndex)
            m_ItemList.Clear()
            For i = 0 To arrayValue.Count - 1
                m_ItemList.Add(arrayValue.Item(arrayIndex(i)))
            Next
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Per-column settings: header text, units type, optional min/max checks, default for new rows,
    ''' value type, property name and description. Combo-box or colour editing is added after
    ''' construction.
    ''' </summary>
    Public Class cColumnInfo

#Region "Declarations"

        Private m_HeaderText As String
        Private m_UnitsType As cDisplayUnit.eType
        Private m_CheckMin As cUnitAttribute.eCheckMin
        Private m_CheckMax As cUnitAttribute.eCheckMax
        Private m_CheckMinValue As Double
        Private m_CheckMaxValue As Double
        Private m_DefaultValue As Object
        Private m_ItemType As Type
        Private m_PropertyName As String
        Private m_Description As String

        Private m_ComboBoxType As eComboBoxType
        Private m_ComboBoxEnumType As Type
        Private m_ComboBoxCollection As INamedCollection
        Private m_ComboBoxList As List(Of String)
        Private m_IsColor As Boolean

#End Region

#Region "       Constructors and Properties"

        ''' <summary>
        ''' The shorter constructors pass no bounds (None with limits 0) and an empty property name
        ''' and description to the full constructor.
        ''' </summary>
        Public Sub New(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                       ByVal defaultValue As Object, ByVal itemType As Type)
            Me.New(headerText, unitsType, cUnitAttribute.eCheckMin.None, cUnitAttribute.eCheckMax.None, 0, 0, defaultValue, itemType, "", "")
        End Sub

        Public Sub New(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                       ByVal defaultValue As Object, ByVal itemType As Type, ByVal propertyName As String)
            Me.New(headerText, unitsType, cUnitAttribute.eCheckMin.None, cUnitAttribute.eCheckMax.None, 0, 0, defaultValue, itemType, propertyName, "")
        End Sub

        Public Sub New(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                       ByVal defaultValue As Object, ByVal itemType As Type, ByVal propertyName As String, ByVal description As String)
            Me.New(headerText, unitsType, cUnitAttribute.eCheckMin.None, cUnitAttribute.eCheckMax.None, 0, 0, defaultValue, itemType, propertyName, description)
        End Sub

        Public Sub New(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                       ByVal checkMin As cUnitAttribute.eCheckMin, ByVal checkMax As cUnitAttribute.eCheckMax, _
                       ByVal checkMinValue As Double, ByVal checkMaxValue As Double, _
                       ByVal defaultValue As Object, ByVal itemType As Type)
            Me.New(headerText, unitsType, checkMin, checkMax, checkMinValue, checkMaxValue, defaultValue, itemType, "", "")
        End Sub
        Public Sub New(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                       ByVal checkMin As cUnitAttribute.eCheckMin, ByVal checkMax As cUnitAttribute.eCheckMax, _
                       ByVal checkMinValue As Double, ByVal checkMaxValue As Double, _
                       ByVal defaultValue As Object, ByVal itemType As Type, ByVal propertyName As String)
            Me.New(headerText, unitsType, checkMin, checkMax, checkMinValue, checkMaxValue, defaultValue, itemType, propertyName, "")
        End Sub

        ''' <summary>
        ''' Every column starts as a plain column; SetComboBox or SetColor changes that afterwards.
        ''' </summary>
        Public Sub New(ByVal headerText As String, ByVal unitsType As cDisplayUnit.eType, _
                       ByVal checkMin As cUnitAttribute.eCheckMin, ByVal checkMax As cUnitAttribute.eCheckMax, _
                       ByVal checkMinValue As Double, ByVal checkMaxValue As Double, _
                       ByVal defaultValue As Object, ByVal itemType As Type, ByVal propertyName As String, ByVal description As String)

            m_HeaderText = headerText
            m_UnitsType = unitsType
            m_CheckMin = checkMin
            m_CheckMax = checkMax
            m_CheckMinValue = checkMinValue
            m_CheckMaxValue = checkMaxValue
            m_DefaultValue = defaultValue
            m_ItemType = itemType
            m_PropertyName = propertyName
            m_Description = description
            m_ComboBoxType = eComboBoxType.None
            m_IsColor = False
        End Sub

        Public ReadOnly Property HeaderText() As String
            Get
                Return m_HeaderText
            End Get
        End Property

        Public ReadOnly Property UnitsType() As cDisplayUnit.eType
            Get
                Return m_UnitsType
            End Get
        End Property

        Public ReadOnly Property CheckMin() As cUnitAttribute.eCheckMin
            Get
                Return m_CheckMin
            End Get
        End Property

        Public ReadOnly Property CheckMax() As cUnitAttribute.eCheckMax
            Get
                Return m_CheckMax
            End Get
        End Property

        Public ReadOnly Property CheckMinValue() As Double
            Get
                Return m_CheckMinValue
            End Get
        End Property

        Public ReadOnly Property CheckMaxValue() As Double
            Get
                Return m_CheckMaxValue
            End Get
        End Property

        Public ReadOnly Property DefaultValue() As Object
            Get
                Return m_DefaultValue
            End Get
        End Property

        Public ReadOnly Property ItemType() As Type
            Get
                Return m_ItemType
            End Get
        End Property

        Public ReadOnly Property PropertyName() As String
            Get
                Return m_PropertyName
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_Description
            End Get
        End Property

        Public ReadOnly Property ComboBoxType() As eComboBoxType
            Get
                Return m_ComboBoxType
            End Get
        End Property

        Public ReadOnly Property ComboBoxEnumType() As Type
            Get
                Return m_ComboBoxEnumType
            End Get
        End Property

        Public ReadOnly Property ComboBoxCollection() As INamedCollection
            Get
                Return m_ComboBoxCollection
            End Get
        End Property

        Public ReadOnly Property ComboBoxList() As List(Of String)
            Get
                Return m_ComboBoxList
            End Get
        End Property

        Public ReadOnly Property IsColor() As Boolean
            Get
                Return m_IsColor
            End Get
        End Property

        ''' <summary>
        ''' Makes the column an enumeration combo box; a type that is not an enum throws. Each
        ''' SetComboBox overload replaces the combo type, so the last call wins.
        ''' </summary>
        Public Sub SetComboBox(ByVal enumType As Type)
            If enumType.IsEnum = False Then
                Throw New cException(cException.eType.InvalidArgument, "Item is not an enumeration")
            End If
            m_ComboBoxType = eComboBoxType.Enumeration
            m_ComboBoxEnumType = enumType
        End Sub

        ''' <summary>
        ''' A Nothing collection throws; when the box opens, items are listed by Name, skipping
        ''' members that are not Alive.
        ''' </summary>
        Public Sub SetComboBox(ByVal collection As INamedCollection)
            If collection Is Nothing Then Throw New cException(cException.eType.InvalidArgument, "Collection can not be Nothing")
            m_ComboBoxType = eComboBoxType.Collection
            m_ComboBoxCollection = collection
        End Sub

        ''' <summary>
        ''' A null or empty list throws. The list object itself is kept, so later changes to it show
        ''' up the next time the box opens.
        ''' </summary>
        Public Sub SetComboBox(ByVal itemList As List(Of String))
            If itemList Is Nothing OrElse itemList.Count = 0 Then Throw New cException(cException.eType.InvalidArgument, "Item list cannot be empty")
            m_ComboBoxType = eComboBoxType.List
            m_ComboBoxList = itemList
        End Sub

        ''' <summary>
        ''' Colour columns get a cycling default colour on Add, are painted in their value's colour
        ''' and are deselected on entry.
        ''' </summary>
        Public Sub SetColor()
            m_IsColor = True
        End Sub

        ''' <summary>
        ''' Description attribute whose MyType ties it to cColumnInfo.
        ''' </summary>
        Public Class cDescriptionAttribute
            Inherits cDescriptionAttributeBase
            Public Sub New(ByVal Description As String)
                MyBase.New(Description)
            End Sub
            Protected Overrides ReadOnly Property MyType() As Type
                Get
                    Return GetType(fTableList.cColumnInfo)
                End Get
            End Property
        End Class

        ''' <summary>
        ''' None is what the constructor sets; with it, cell clicks and cell entry ignore the column
        ''' and it stays editable in the grid.
        ''' </summary>
        Public Enum eComboBoxType
            <cDescription("None")> None
            <cDescription("Enumeration")> Enumeration
            <cDescription("Collection")> Collection
            <cDescription("List")> List
        End Enum

#End Region

    End Class

#End Region

End Class
