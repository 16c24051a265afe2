' Edits a model's user-defined tables. A top grid lists each live table collection, a property
' grid edits the selected one, and two tabs choose which reflected properties become columns (a
' tri-state tree) and set their field names, order and repeat flags (a second grid). When the
' current table row changes, UpdateTableParameters writes the pending tree and grid state into
' m_UserTableItemCollection, and UpDateAll then rebinds the property grid, rebuilds the tree and
' refills the second grid for the new row. Add, copy, delete and table moves are recorded in
' UndoGroup, and OK validates before the form closes. Several skip flags keep event handlers from
' saving or warning while the code itself is changing the controls.
Imports System.ComponentModel

Partial Public Class fUserTable
    Inherits fFormBase
    ''' <summary>
    ''' The model's table definitions, taken from Model.UserTableData on Load. Each DataGridView1
    ''' row stores its item's index in this collection as its Tag, so row position and collection
    ''' position can differ.
    ''' </summary>
    Private m_UserTableDataCollection As cUserTableDataCollection
    ''' <summary>
    ''' The table currently being edited. UpdatePropertyGrid sets it from the current DataGridView1
    ''' row, and Add and Add Copy replace it. While it is Nothing, UpdateTableParameters returns
    ''' False and saves nothing.
    ''' </summary>
    Private m_UserTableItemCollection As cUserTableItemCollection
    ''' <summary>
    ''' True while FillDataGridView1 rebuilds the rows. DataGridView1_CurrentCellChanged fires
    ''' during Rows.Clear and Rows.Add, and it must not save or rebind against a half-built grid.
    ''' </summary>
    Private m_SkipPropertyGridUpdate As Boolean = False
    ''' <summary>
    ''' Table names of the non-abstract cTable subclasses. CheckProgramDefinedTableNameListIsFilled
    ''' builds this list once, and a user table name may not match any entry, ignoring case.
    ''' </summary>
    Private m_ProgramDefinedTableNameList As New List(Of String)
    ''' <summary>
    ''' The table type chosen from the Add drop-down, used to construct the new collection.
    ''' </summary>
    Private m_SelectedTableType As cUserTableItemCollection.eTableType
    ''' <summary>
    ''' The tree and the second grid are created here in code and placed on the two tab pages in
    ''' Me_Load.
    ''' </summary>
    Private WithEvents TriStateTreeView1 As New cTriStateTreeViewUserTable
    Private WithEvents DataGridView2 As New DataGridView

    Private cmdAdd As cZenleLixToolStripDropDownButton
    Private cmdAddCopy As cZenleLixToolStripButton
    Private cmdDelete As cZenleLixToolStripButton
    Private cmdSetFieldData As cZenleLixToolStripButton
    Private cmdShowTable As cZenleLixToolStripButton
    Private cmdMoveUp As cZenleLixToolStripButton
    Private cmdMoveDown As cZenleLixToolStripButton
    Private cmdExpandAll As cZenleLixToolStripButton
    Private cmdCollapseAll As cZenleLixToolStripButton
    Private cmdUncheckAll As cZenleLixToolStripButton
    Private sepToolStrip2Separator1 As Windows.Forms.ToolStripSeparator
    Private cmdMoveUpToolStrip2 As cZenleLixToolStripButton
    Private cmdMoveDownToolStrip2 As cZenleLixToolStripButton
    Private cmdFieldNameOptions As cZenleLixToolStripDropDownButton
    Private cmdOK As cZenleLixToolStripButton
    Private cmdCancel As cZenleLixToolStripButton
    Private chkExpand As cZenleLixToolStripCheckBox
    Private lblPropertyCount As ToolStripLabel
    Private lblPropertyCountDescription As ToolStripLabel
    ''' <summary>
    ''' Form height captured in Me_Load after centering, restored when Expand Form is cleared.
    ''' </summary>
    Private m_SaveOriginalFormHeight As Integer
    ''' <summary>
    ''' When True, FieldNameTextBox_LostFocus does nothing. OK and Verify set it around validation
    ''' so that committing the open edit does not strip characters or raise a second message.
    ''' </summary>
    Private m_SkipFieldNameTextBoxLostFocus As Boolean = False
    ''' <summary>
    ''' Silences the warnings of FieldNameTextBox_LostFocus while SetToUniqueFieldNames runs.
    ''' </summary>
    Private m_SkipMessages As Boolean = False
    ''' <summary>
    ''' Row indices of the current selection, built by MoveRows in the order the rows must be
    ''' swapped and read by FlipIndices.
    ''' </summary>
    Private m_SelectedIndices() As Integer

    ''' <summary>
    ''' Both dictionaries map a drop-down item's text to its enum value. The click handlers look up
    ''' ClickedItem.Text here, and an unknown text leaves the lookup result at 0.
    ''' </summary>
    Private m_AddDictionaryList As New Dictionary(Of String, Integer)
    Private m_FieldNameOptionsDictionaryList As New Dictionary(Of String, Integer)

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)

        InitializeComponent()

    End Sub

    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' This must be set before InitializeDataGridView1, because that method fills the grid from
        ' the collection.
        m_UserTableDataCollection = Model.UserTableData

        'Fill the dictionary lists
        FillDictionaryList(m_AddDictionaryList, GetType(cUserTableItemCollection.eTableType))

        'Create tool strips
        AddZenleLixToolStripDropDownButton("cmdAdd", cI18N.GT("Add New", "fUserTable"), m_AddDictionaryList, cI18N.GT("Add a new table", "fUserTable"), AddressOf cmdAdd_Click, ToolStrip1, cmdAdd)
        AddZenleLixToolStripTextButton("cmdAddCopy", cI18N.GT("Add Copy", "fUserTable"), cI18N.GT("Add a copy of the selected table", "fUserTable"), AddressOf cmdAddCopy_Click, ToolStrip1, cmdAddCopy)
        AddZenleLixToolStripTextButton("cmdDelete", cI18N.GT("Delete", "fUserTable"), cI18N.GT("Delete the selected table", "fUserTable"), AddressOf cmdDelete_Click, ToolStrip1, cmdDelete)
        AddZenleLixToolStripTextButton("cmdShowTable", cI18N.GT("Show Table", "fUserTable"), cI18N.GT("Show the table", "fUserTable"), True, AddressOf cmdShowTable_Click, ToolStrip1, cmdShowTable)

        AddZenleLixToolStripSeparator(ToolStrip1, "Separator1")

        AddZenleLixToolStripImageButton("cmdMoveUp", My.Resources.tiUp16, cI18N.GT("Move selected tables up in list", "fUserTable"), AddressOf cmdMoveUp_Click, ToolStrip1, cmdMoveUp)
        AddZenleLixToolStripImageButton("cmdMoveDown", My.Resources.tiDown16, cI18N.GT("Move selected tables down in list", "fUserTable"), AddressOf cmdMoveDown_Click, ToolStrip1, cmdMoveDown)

        ' The label starts at "0 of 0" and is handed to the tree, which rewrites it each time it
        ' recounts its checked leaves.
        AddZenleLixToolStripLabel("lblPropertyCount", "0" & Space(1) & cI18N.GT("of", "fUserTable") & Space(1) & "0", ToolStrip2, lblPropertyCount)
        TriStateTreeView1.PropertyCountLabel = lblPropertyCount
        AddZenleLixToolStripLabel("lblPropertyCountDescription", cI18N.GT("Properties Selected for Table", "fUserTable"), ToolStrip2, lblPropertyCountDescription)
        AddZenleLixToolStripTextButton("cmdCollapseAll", cI18N.GT("Collapse All", "fUserTable"), cI18N.GT("Collapse all items in the property tree", "fUserTable"), True, AddressOf cmdCollapseAll_Click, ToolStrip2, cmdCollapseAll)
        AddZenleLixToolStripTextButton("cmdExpandAll", cI18N.GT("Expand All", "fUserTable"), cI18N.GT("Expand all items in the property tree", "fUserTable"), True, AddressOf cmdExpandAll_Click, ToolStrip2, cmdExpandAll)
        AddZenleLixToolStripTextButton("cmdUnCheckAll", cI18N.GT("Uncheck All", "fUserTable"), cI18N.GT("Uncheck all repeat at table break flags", "fUserTable"), AddressOf cmdUncheckAll_Click, ToolStrip2, cmdUncheckAll)

        Dim mySeparatorIndex As Integer = AddZenleLixToolStripSeparator(ToolStrip2, "Separator1")
        ' The separator's index is kept as a typed reference so TabControl1_SelectedIndexChanged
        ' can hide it on the Select Fields tab.
        sepToolStrip2Separator1 = DirectCast(ToolStrip2.Items(mySeparatorIndex), ToolStripSeparator)

        ' These buttons share cmdMoveUp_Click and cmdMoveDown_Click with the ToolStrip1 buttons;
        ' the handlers compare the sender to pick which grid moves.
        AddZenleLixToolStripImageButton("cmdMoveUp", My.Resources.tiUp16, cI18N.GT("Move selected properties up in list", "fUserTable"), AddressOf cmdMoveUp_Click, ToolStrip2, cmdMoveUpToolStrip2)
        AddZenleLixToolStripImageButton("cmdMoveDown", My.Resources.tiDown16, cI18N.GT("Move selected properties down in list", "fUserTable"), AddressOf cmdMoveDown_Click, ToolStrip2, cmdMoveDownToolStrip2)

        FillDictionaryList(m_FieldNameOptionsDictionaryList, GetType(eFieldNameOption))
        AddZenleLixToolStripDropDownButton("cmdFieldNameOptions", cI18N.GT("Field Name Options", "fUserTable"), m_FieldNameOptionsDictionaryList, cI18N.GT("Verify, set to default or make field names unique", "fUserTable"), True, AddressOf cmdFieldNameOptions_Click, ToolStrip2, cmdFieldNameOptions)

        AddZenleLixToolStripOKandCancelButtons(ToolStrip3, AddressOf cmdOK_Click, AddressOf cmdCancel_Click, cmdOK, cmdCancel)
        AddZenleLixToolStripCheckBox("chkExpand", cI18N.GT("Expand Form", "fUserTable"), cI18N.GT("Toggles form height between default height and screen height", "fUserTable"), New cZenleLixToolStripCheckBox.CheckedChangedEventHandler(AddressOf chkExpand_CheckChanged), ToolStrip3, chkExpand)

        TriStateTreeView1.RichTextBoxForDescription = RichTextBox1

        PropertyGrid1.HelpVisible = False
        PropertyGrid1.PropertySort = PropertySort.Alphabetical
        ' The name column of the property grid gets 20% of the width.
        SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(PropertyGrid1, 20)

        'Center form on screen
        CenterForm(False, False)

        'Create Tabs
        TabControl1.TabPages(0).Name = "tabSelect"
        TabControl1.TabPages(0).Text = cI18N.GT("Select Fields", "fUserTable")
        TabControl1.TabPages(0).Controls.Add(TriStateTreeView1)
        TabControl1.TabPages(1).Name = "tabNames"
        TabControl1.TabPages(1).Text = cI18N.GT("Set Field Names and Order", "fUserTable")
        TabControl1.TabPages(1).Controls.Add(DataGridView2)

        TriStateTreeView1.Name = "myTreeView"
        TriStateTreeView1.BringToFront()
        TriStateTreeView1.Dock = DockStyle.Fill

        m_SaveOriginalFormHeight = Me.Height

        Me.Text = cI18N.GT("User Tables", "fUserTable")
        m_UndoText = Me.Text

        'Set up the data grid
        InitializeDataGridView1()

        'DataGridView2
        InitializeDataGridView2()

        'Try to ensure SelectedIndexChanged gets fired
        TabControl1_SelectedIndexChanged(Nothing, Nothing)


    End Sub

    ''' <summary>
    ''' The skip flag stops the field-name LostFocus handler from rewriting the cell while
    ''' validation commits it. If validation fails, the flag is cleared and the form stays open,
    ''' with the current cell already moved to the offending row by CheckDataGridView2Fields.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        m_SkipFieldNameTextBoxLostFocus = True
        If UpdateTableParameters() = False Then
            m_SkipFieldNameTextBoxLostFocus = False
            Exit Sub
        End If
        DoFormOK()
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        ' CheckUndoForCancel runs before DoFormCancelled, so the adds, kills and flips recorded in
        ' UndoGroup are handled while the form is still open.
        CheckUndoForCancel()
        DoFormCancelled()
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As Windows.Forms.ToolStripItemClickedEventArgs)
        'Add a new user table item.  Use dialog to pick type.  
        'select it and its properties so that if the user decides to click "Show Table", some values will be displayed.
        'Set the list table name and data grid value (causes several events to kick off).
        Dim myIndex As Integer
        Dim selectedIndex As Integer = 0

        cmdAdd.HideDropDown()

        ' This saves the outgoing table's tree and grid state before m_UserTableItemCollection is
        ' replaced. Its result is not checked, so the add goes ahead even when the field names
        ' fail validation.
        UpdateTableParameters()
        ' If the clicked text is missing from the dictionary, selectedIndex stays 0 and that value
        ' is cast to the table type.
        m_AddDictionaryList.TryGetValue(e.ClickedItem.Text, selectedIndex)
        m_SelectedTableType = CType(selectedIndex, cUserTableItemCollection.eTableType)

        ' The new collection gets the chosen type and the first free "Table N" name, and is then
        ' registered through a cUndoAdd in UndoGroup.
        m_UserTableItemCollection = New cUserTableItemCollection(m_SelectedTableType, GetDefaultTableName())

        'Add to collection
        UndoGroup.Add(New cUndoAdd(m_UserTableDataCollection, m_UserTableItemCollection, myIndex))

        'Fill the grid
        FillDataGridView1(False)

        'Select last row
        DataGridView1.CurrentCell = DataGridView1(0, DataGridView1.Rows.Count - 1)
        ' Setting CurrentCell above fires DataGridView1_CurrentCellChanged, which saves and runs
        ' UpDateAll for that row before the buttons are refreshed.
        SetButtonsEnabled()
    End Sub
    ''' <summary>
    ''' Tries "Table 1", "Table 2", and so on, comparing each candidate with the TableName of live
    ''' items only, ignoring case. The names of items whose Alive is False can therefore be reused.
    ''' Example: live names "table 1" and "Table 3" give "Table 2". If every number up to 9999999 is
    ''' taken, it returns an empty string.
    ''' </summary>
    Private Function GetDefaultTableName() As String
        Dim myFound As Boolean
        Dim myNameRoot As String = "Table"
        Dim Name As String
        Dim myNumberAppendedToName As Integer = 1

        Do
            myFound = False
            Name = myNameRoot & Space(1) & CStr(myNumberAppendedToName)
            For index As Integer = 0 To m_UserTableDataCollection.Count - 1
                If m_UserTableDataCollection(index).Alive Then
                    If StrComp(Name, m_UserTableDataCollection(index).TableName, CompareMethod.Text) = 0 Then
                        myFound = True
                        Exit For
                    End If
                End If
            Next
            If Not myFound Then
                Return Name
            End If
            myNumberAppendedToName = myNumberAppendedToName + 1
        Loop While myNumberAppendedToName <= 9999999
        Return ""
    End Function
    ''' <summary>
    ''' UpdateTableParameters runs first so the copy includes the tree checks and grid edits not yet
    ''' saved into the source. The copy gets a fresh default name and Selected set to False, and it
    ''' is added through cUndoAdd. The button is enabled only when a row is current, which keeps
    ''' m_UserTableItemCollection set here.
    ''' </summary>
    Private Sub cmdAddCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myIndex As Integer
        'Add a new user table item. 
        'Copy of selected item (so uses same table name and list of properties).
        'Set the list table name and data grid value (causes several events to kick off).

        UpdateTableParameters()

        'Add to collection
        m_UserTableItemCollection = New cUserTableItemCollection(m_UserTableItemCollection)
        m_UserTableItemCollection.TableName = GetDefaultTableName()
        m_UserTableItemCollection.Selected = False
        UndoGroup.Add(New cUndoAdd(m_UserTableDataCollection, m_UserTableItemCollection, myIndex))

        'Fill the grid
        FillDataGridView1(False)

        'Select last row
        DataGridView1.CurrentCell = DataGridView1(0, DataGridView1.Rows.Count - 1)

        SetButtonsEnabled()
    End Sub

    ''' <summary>
    ''' The current table is removed by index through a cUndoKill, and then the grid is rebuilt from
    ''' the live items.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myIndex As Integer
        'Removes current selected object 

        UpdateTableParameters()

        If m_UserTableItemCollection Is Nothing = False Then
            myIndex = m_UserTableDataCollection.Index(m_UserTableItemCollection)
            UndoGroup.Add(New cUndoKill(m_UserTableDataCollection, myIndex))

            'Fill the grid
            FillDataGridView1(False)

            If DataGridView1.Rows.Count > 0 Then
                'Select last row
                DataGridView1.CurrentCell = DataGridView1(0, DataGridView1.Rows.Count - 1)
            Else
                DataGridView1.CurrentCell = Nothing
                ' The handler is called directly so the property grid is unbound. The tree, label,
                ' second grid and description are cleared by hand because UpDateAll still uses
                ' m_UserTableItemCollection, which still refers to the removed table.
                DataGridView1_CurrentCellChanged(Nothing, Nothing)
                TriStateTreeView1.Nodes.Clear()
                TriStateTreeView1.SetPropertyCountLabel(0, 0)
                DataGridView2.Rows.Clear()
                RichTextBox1.Text = ""
            End If
        End If

        SetButtonsEnabled()
    End Sub

    ''' <summary>
    ''' Builds a cTable of the type that the current collection reports, through the object factory.
    ''' It gives the table the model, name and item collection, and calls SetColumns. If CanBeFilled
    ''' is False, it shows a message and stops. Otherwise it wraps the table in a one-item
    ''' cTableCollection, has the model fill it, and shows the resulting DataSet in a modal
    ''' fTableDisplay.
    ''' </summary>
    Private Sub cmdShowTable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mySearchOn As Boolean = True    'Forces display of no data message if query says table can't be filled
        Dim myDataSet As cDataSet
        Dim myuserTableItemCollection1TableCollection As cTableCollection
        Dim myUserTable As cTable
        Dim myType As System.Type
        Dim myTableDisplayForm As fTableDisplay

        UpdateTableParameters()

        'Get the user class type based on the table type selected in the collection
        myType = m_UserTableItemCollection.GetUserTableClassTypeForTableDisplay

        'Get an instance of this class from the object factory
        myUserTable = cObjectFactory.NewModelObject(myType.ToString)

        'Set properties to display the table
        myUserTable.Container = Model
        myUserTable.TableName = m_UserTableItemCollection.TableName
        myUserTable.UserTableItemCollection = m_UserTableItemCollection
        myUserTable.SetColumns()

        'Check we can fill the table
        If myUserTable.CanBeFilled = False Then
            cPgmMsgBox.Msg(cPgmMsgBox.eMsg.NoDataExistsToShowInUserTable, vbLf & vbLf & myUserTable.TableName, MsgBoxStyle.Exclamation, "", False)
            Exit Sub
        End If

        'Add table to collection for filling
        myuserTableItemCollection1TableCollection = New cTableCollection
        myuserTableItemCollection1TableCollection.Add(myUserTable)

        'Tell Model to fill the table (THIS IS VERY SLOW)
        Model.FillTables(myuserTableItemCollection1TableCollection, mySearchOn)

        'Get Filled Tables
        myDataSet = myuserTableItemCollection1TableCollection.DataSet

        'Create an Instance of table Display
        myTableDisplayForm = New fTableDisplay(Model)
        myTableDisplayForm.SetDataSet(myDataSet, Nothing)
        myTableDisplayForm.ShowDialog()

        'Dispose Form
        myTableDisplayForm.Dispose()

    End Sub

    ''' <summary>
    ''' The same handler serves the move-up buttons on both tool strips; the sender decides the
    ''' grid. Any other sender leaves the grid as Nothing, and MoveRows then throws.
    ''' </summary>
    Private Sub cmdMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myDataGridView As DataGridView = Nothing
        If sender.Equals(cmdMoveUp) Then
            myDataGridView = DataGridView1
        ElseIf sender.Equals(cmdMoveUpToolStrip2) Then
            myDataGridView = DataGridView2
        End If
        MoveRows(True, myDataGridView)
    End Sub
    Private Sub cmdMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myDataGridView As DataGridView = Nothing
        If sender.Equals(cmdMoveDown) Then
            myDataGridView = DataGridView1
        ElseIf sender.Equals(cmdMoveDownToolStrip2) Then
            myDataGridView = DataGridView2
        End If
        MoveRows(False, myDataGridView)
    End Sub
    ''' <summary>
    ''' Gathers the selected row indices from SelectedRows when whole rows are selected
    ''' (DataGridView1), or else by scanning for any selected cell in each row (DataGridView2),
    ''' counting each row once. The indices are sorted ascending and reversed for a move down, so
    ''' the row nearest the edge moves first and a block keeps its shape. Example: rows 2 and 3
    ''' moving down swap 3 with 4, then 2 with 3. Moving up, 2 swaps with 1, then 3 with 2.
    ''' </summary>
    Private Sub MoveRows(ByVal moveUp As Boolean, ByVal myDataGridView As DataGridView)
        Dim myIncrement As Integer
        Dim myIndex1 As Integer
        Dim myIndex As Integer
        Dim myReversedIndices() As Integer
        Dim myReversedIndex As Integer

        If myDataGridView Is Nothing Then
            Throw New cException(cException.eType.[Error], "myDataGridView can not be Nothing")
        End If
        ' The array is sized to the row count as an upper bound and trimmed to the real count once
        ' the selection is known.
        ReDim m_SelectedIndices(myDataGridView.Rows.Count - 1)

        myIndex = -1
        If myDataGridView.SelectedRows Is Nothing = False AndAlso myDataGridView.SelectedRows.Count > 0 Then
            For Each oneRow As DataGridViewRow In myDataGridView.SelectedRows
                myIndex = myIndex + 1
                m_SelectedIndices(myIndex) = oneRow.Index
            Next
        Else
            For Each oneRow As DataGridViewRow In myDataGridView.Rows
                For myIndex1 = 0 To myDataGridView.Columns.Count - 1
                    If oneRow.Cells(myIndex1).Selected Then
                        myIndex = myIndex + 1
                        m_SelectedIndices(myIndex) = oneRow.Index
                        Exit For
                    End If
                Next
            Next
        End If
        ' No selected row or cell means nothing moves.
        If myIndex = -1 Then Exit Sub
        ReDim Preserve m_SelectedIndices(myIndex)
        Array.Sort(m_SelectedIndices)
        If moveUp = False Then
            ' Reading the clone from its end reverses the order in place, so descending indices
            ' are processed first when moving down.
            myReversedIndices = CType(m_SelectedIndices.Clone, Integer())
            For myReversedIndex = 0 To myIndex
                m_SelectedIndices(myReversedIndex) = myReversedIndices(myIndex - myReversedIndex)
            Next
        End If

        myIncrement = 1
        If moveUp Then myIncrement = -1

        ' FlipIndices must run first. UpdateSelectionAfterMove reads the selection, which still
        ' sits on the old row indices, and shifts it by the same increment.
        FlipIndices(myIncrement, myDataGridView)
        UpdateSelectionAfterMove(myIncrement, myDataGridView)

    End Sub

    ''' <summary>
    ''' Swaps every cell value of each source row with its neighbour. In DataGridView2 the row Tags
    ''' are swapped too; in DataGridView1 the collection entries are flipped instead and the Tags
    ''' stay, so each row keeps pointing at its own item. The target row is not checked here; SetButtonsEnabled
    ''' disables the move buttons when a selected row is already first or last.
    ''' </summary>
    Private Sub FlipIndices(ByVal increment As Integer, ByVal myDataGridView As DataGridView)
        ' The loop runs over a copy of the shared index array.
        Dim myIndices() As Integer = CType(m_SelectedIndices.Clone, Integer())
        Dim myIndex As Integer
        Dim mySource As Integer
        Dim myTarget As Integer
        Dim myuserTableItemCollection1PropertyCollectionID1 As Integer
        Dim myuserTableItemCollection1PropertyCollectionID2 As Integer
        Dim myTemp As Object
        Dim myColumnIndex As Integer

        'Change the display order and undo groups
        For Each myIndex In myIndices
            mySource = myIndex
            myTarget = myIndex + increment
            If myDataGridView.Equals(DataGridView1) Then
                ' Tags are read before any swap. Because DataGridView1 tags stay with their rows,
                ' these are the collection positions of the two rows being exchanged, and the
                ' exchange is recorded as an undoable cUndoFlip.
                myuserTableItemCollection1PropertyCollectionID1 = CType(myDataGridView.Rows(mySource).Tag, Integer)
                myuserTableItemCollection1PropertyCollectionID2 = CType(myDataGridView.Rows(myTarget).Tag, Integer)
                UndoGroup.Add(New cUndoFlip(m_UserTableDataCollection, myuserTableItemCollection1PropertyCollectionID1, myuserTableItemCollection1PropertyCollectionID2))
            End If
            For myColumnIndex = 0 To myDataGridView.Columns.Count - 1
                myTemp = myDataGridView.Item(myColumnIndex, mySource).Value
                myDataGridView.Item(myColumnIndex, mySource).Value = myDataGridView.Item(myColumnIndex, myTarget).Value
                myDataGridView.Item(myColumnIndex, myTarget).Value = myTemp
            Next
            ' DataGridView2 tags are indices into m_UserTableItemCollection. They must travel with
            ' the swapped values, so SetDataGridView2Fields later writes each row's ordinal, field
            ' name and repeat flag to the item the row now shows.
            If Not myDataGridView.Equals(DataGridView1) Then
                myTemp = myDataGridView.Rows(mySource).Tag
                myDataGridView.Rows(mySource).Tag = myDataGridView.Rows(myTarget).Tag
                myDataGridView.Rows(myTarget).Tag = myTemp
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves the current cell and the selection by the same increment as the rows. Target rows are
    ''' computed from the old selection, in full-row or cell mode, as in MoveRows. The selection is
    ''' then cleared, the current cell is set, and the targets are selected last so they are what
    ''' remains selected. Example: rows 4 and 5 moved up become a selection of rows 3 and 4.
    ''' </summary>
    Private Sub UpdateSelectionAfterMove(ByVal increment As Integer, ByVal myDataGridView As DataGridView)
        Dim myIndex As Integer
        ' This needs a current row; the move buttons are enabled only while rows are selected.
        Dim mySource As Integer = myDataGridView.CurrentRow.Index + increment
        Dim myTarget(myDataGridView.Rows.Count - 1) As Integer
        Dim myCount As Integer = -1
        If myDataGridView.SelectedRows Is Nothing = False AndAlso myDataGridView.SelectedRows.Count > 0 Then
            For Each oneRow As DataGridViewRow In myDataGridView.SelectedRows
                myCount = myCount + 1
                myTarget(myCount) = oneRow.Index + increment
            Next
        Else
            For Each oneRow As DataGridViewRow In myDataGridView.Rows
                For myIndex = 0 To myDataGridView.Columns.Count - 1
                    If oneRow.Cells(myIndex).Selected Then
                        myCount = myCount + 1
                        myTarget(myCount) = oneRow.Index + increment
                        Exit For
                    End If
                Next
            Next
        End If
        ReDim Preserve myTarget(myCount)
        For Each oneRow As DataGridViewRow In myDataGridView.Rows
            oneRow.Selected = False
        Next
        myDataGridView.CurrentCell = myDataGridView(0, mySource)
        For myIndex = 0 To myCount
            myDataGridView.Rows(myTarget(myIndex)).Selected = True
        Next
    End Sub

    ''' <summary>
    ''' The root is selected after expanding so its AfterSelect shows a description. UpdateTreeView
    ''' also calls this method after every rebuild.
    ''' </summary>
    Private Sub cmdExpandAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        TriStateTreeView1.ExpandAll()
        If TriStateTreeView1.Nodes.Count > 0 Then
            TriStateTreeView1.SelectedNode = TriStateTreeView1.Nodes(0)
        End If
    End Sub
    Private Sub cmdCollapseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        TriStateTreeView1.CollapseAll()
    End Sub
    ''' <summary>
    ''' Only the grid cells change here. The collection picks up the cleared flags the next time
    ''' SetDataGridView2Fields runs.
    ''' </summary>
    Private Sub cmdUncheckAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        For myRowIndex As Integer = 0 To DataGridView2.Rows.Count - 1
            DataGridView2.Item(DataGridView2.Columns("chkRepeat").Index, myRowIndex).Value = False
        Next
    End Sub


    ''' <summary>
    ''' Maps the clicked drop-down text to an option. Verify only reports. The default and unique
    ''' options change field names in the collection, so the second grid is refilled from the
    ''' collection afterwards. A text missing from the dictionary gives 0: no case runs, but the
    ''' grid is still refilled because 0 differs from VerifyNames.
    ''' </summary>
    Private Sub cmdFieldNameOptions_Click(ByVal sender As Object, ByVal e As Windows.Forms.ToolStripItemClickedEventArgs)
        Dim myfieldNameOption As eFieldNameOption
        Dim selectedIndex As Integer = 0

        cmdFieldNameOptions.HideDropDown()

        m_FieldNameOptionsDictionaryList.TryGetValue(e.ClickedItem.Text, selectedIndex)
        myfieldNameOption = CType(selectedIndex, eFieldNameOption)
        Select Case myfieldNameOption
            Case eFieldNameOption.VerifyNames
                VerifyFieldNames()
            Case eFieldNameOption.DefaultNames
                SetToDefaultFieldNames()
            Case eFieldNameOption.UniqueNames
                SetToUniqueFieldNames()
        End Select

        If myfieldNameOption <> eFieldNameOption.VerifyNames Then
            FillDataGridView2()
            If DataGridView2.Rows.Count > 0 Then
                'Select first row
                DataGridView2.CurrentCell = DataGridView2(0, 0)
            End If
        End If

    End Sub
    ''' <summary>
    ''' The LostFocus handler is muted so committing the open edit during the check does not rewrite
    ''' the name. A failing check shows its own message, so success is the only case reported here.
    ''' </summary>
    Private Sub VerifyFieldNames()
        m_SkipFieldNameTextBoxLostFocus = True
        If CheckDataGridView2Fields() Then
            cPgmMsgBox.Display(cI18N.GT("All field names are legal."), MsgBoxStyle.Exclamation, "", False)
        End If
        m_SkipFieldNameTextBoxLostFocus = False
    End Sub
    ''' <summary>
    ''' Resets every item, selected or not, straight in the collection. Unsaved grid edits are then
    ''' replaced when the caller refills the grid.
    ''' </summary>
    Private Sub SetToDefaultFieldNames()
        For Each oneProperty As cUserTableItem In m_UserTableItemCollection
            oneProperty.FieldName = oneProperty.DefaultFieldName
        Next
    End Sub

    ''' <summary>
    ''' Saves the grid into the collection with the duplicate check off, so duplicate names can be
    ''' stored, and with the LostFocus messages silenced. It then collects the field names of the
    ''' selected items with their collection indices and sorts both arrays by name. It scans
    ''' neighbours, ignoring case; when a name equals the one before it, FindUniqueName renames it,
    ''' the arrays are sorted again, and the scan restarts from the first name. Example: Depth,
    ''' depth and Name end as one unchanged Depth, depth1 and Name.
    ''' </summary>
    Private Sub SetToUniqueFieldNames()
        Dim myfieldNames() As String
        Dim OldIndice() As Integer
        Dim myPreviousFieldName As String
        Dim myOldIndex As Integer
        Dim myIndex As Integer

        ' Starts at -1 so the first selected item lands at position 0. It stays -1 when nothing is
        ' selected, and the method then returns.
        Dim mySelectedIndex As Integer = -1

        m_SkipMessages = True
        If SetDataGridView2Fields(True) = False Then
            m_SkipMessages = False
            Exit Sub
        End If

        ReDim myfieldNames(m_UserTableItemCollection.Count - 1)
        ReDim OldIndice(m_UserTableItemCollection.Count - 1)

        For myIndex = 0 To m_UserTableItemCollection.Count - 1
            If m_UserTableItemCollection(myIndex).Selected Then
                mySelectedIndex = mySelectedIndex + 1
                myfieldNames(mySelectedIndex) = m_UserTableItemCollection(myIndex).FieldName
                OldIndice(mySelectedIndex) = myIndex
            End If
        Next
        If mySelectedIndex = -1 Then
            m_SkipMessages = False
            Exit Sub
        End If

        ReDim Preserve myfieldNames(mySelectedIndex)
        ReDim Preserve OldIndice(mySelectedIndex)
        ' Sorting with the index array as the second argument keeps each collection index aligned
        ' with its name.
        Array.Sort(myfieldNames, OldIndice)

fRestart:
        myPreviousFieldName = myfieldNames(0)
        For myOldIndex = 1 To mySelectedIndex
            If StrComp(myfieldNames(myOldIndex), myPreviousFieldName, CompareMethod.Text) = 0 Then
                FindUniqueName(myfieldNames, OldIndice, myOldIndex)
                Array.Sort(myfieldNames, OldIndice)
                GoTo fRestart
            End If
            myPreviousFieldName = myfieldNames(myOldIndex)
        Next
        m_SkipMessages = False
    End Sub
    ''' <summary>
    ''' Builds a candidate from the name cut to 10 characters plus a number from 1 to 999. The base
    ''' is cut to 9 characters for two-digit numbers and to 8 for three-digit numbers, so the result
    ''' never exceeds the 11 characters that validation allows. Example: WellDepthMeasured gives
    ''' WellDepthM1, and later WellDepth10. The first candidate not already in the array is written
    ''' to both the collection item and the caller's array, which shares the same storage.
    ''' </summary>
    Private Sub FindUniqueName(ByVal myKeys() As String, ByVal myValues() As Integer, ByVal index As Integer)
        Dim suggestedFieldName As String = myKeys(index)
        Dim myOldIndex As Integer
        If suggestedFieldName.Length > 10 Then
            suggestedFieldName = suggestedFieldName.Substring(0, 10)
        End If
        For appendNumber As Integer = 1 To 999
            If appendNumber = 10 And suggestedFieldName.Length > 9 Then suggestedFieldName = suggestedFieldName.Substring(0, 9)
            If appendNumber = 100 And suggestedFieldName.Length > 8 Then suggestedFieldName = suggestedFieldName.Substring(0, 8)
            Dim newfieldName As String = suggestedFieldName & CStr(appendNumber)
            If myKeys.Contains(newfieldName) = False Then
                myOldIndex = myValues(index)
                m_UserTableItemCollection(myOldIndex).FieldName = newfieldName
                myKeys(index) = newfieldName
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checked, the form takes the full working-area height from its top. Cleared, the form returns
    ''' to its saved height and is centered vertically. Example: a working area with top 0 and
    ''' height 1040 and a form of height 600 give a top of 220.
    ''' </summary>
    Private Sub chkExpand_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If chkExpand.Checked Then
            Me.Height = My.Computer.Screen.WorkingArea.Height
            Me.Top = My.Computer.Screen.WorkingArea.Top
        Else
            Me.Height = m_SaveOriginalFormHeight
            Me.Top = CInt(My.Computer.Screen.WorkingArea.Top + (My.Computer.Screen.WorkingArea.Height - Me.Height) / 2)
        End If
    End Sub
    ''' <summary>
    ''' The table buttons need DataGridView1 to have selected rows and a current row. Move up is
    ''' disabled when any selected row is first, and move down when any is last; this is what keeps
    ''' FlipIndices' target rows in range. For DataGridView2, both move buttons are off below two
    ''' rows. Otherwise any selected cell enables them, and a selected cell in the first or last row
    ''' disables up or down.
    ''' </summary>
    Private Sub SetButtonsEnabled()
        Dim myButtonsEnabled As Boolean = True
        Dim myup As Boolean
        Dim mydown As Boolean
        Dim oneRow As DataGridViewRow
        Dim myEnabled As Boolean
        Dim myColumnIndex As Integer

        If DataGridView1.SelectedRows Is Nothing Then
            myButtonsEnabled = False
        ElseIf DataGridView1.SelectedRows.Count = 0 Then
            myButtonsEnabled = False
        ElseIf DataGridView1.CurrentRow Is Nothing Then
            myButtonsEnabled = False
        End If
        cmdAddCopy.Enabled = myButtonsEnabled
        cmdDelete.Enabled = myButtonsEnabled
        If myButtonsEnabled = False Then cmdMoveUp.Enabled = False
        If myButtonsEnabled = False Then cmdMoveDown.Enabled = False

        cmdShowTable.Enabled = myButtonsEnabled
        If myButtonsEnabled Then
            mydown = True
            myup = True
            For Each oneRow In DataGridView1.SelectedRows
                If oneRow.Index = 0 Then myup = False
                If oneRow.Index = DataGridView1.Rows.Count - 1 Then mydown = False
            Next
            cmdMoveUp.Enabled = myup
            cmdMoveDown.Enabled = mydown
        End If
        'Set up move up and move down buttons
        If DataGridView2.Rows.Count < 2 Then
            cmdMoveUpToolStrip2.Enabled = False
            cmdMoveDownToolStrip2.Enabled = False
        Else
            myEnabled = False
            mydown = False
            myup = False
            For myRowIndex As Integer = 0 To DataGridView2.Rows.Count - 1
                For myColumnIndex = 0 To DataGridView2.Columns.Count - 1
                    If DataGridView2.Item(myColumnIndex, myRowIndex).Selected Then
                        myEnabled = True
                        If myRowIndex = 0 Then myup = True
                        If myRowIndex = DataGridView2.Rows.Count - 1 Then
                            mydown = True
                        Else
                            Exit For
                        End If
                    End If
                Next
            Next
            cmdMoveUpToolStrip2.Enabled = myEnabled And (Not myup)
            cmdMoveDownToolStrip2.Enabled = myEnabled And (Not mydown)
        End If

    End Sub
    ''' <summary>
    ''' Tabs are found by the Name set in Me_Load. Returning to Select Fields writes the second grid
    ''' into the collection and renumbers, but only when the grid passes validation. Entering Set
    ''' Field Names pushes the tree checks into Selected, renumbers and refills the grid, so newly
    ''' checked properties appear and unchecked ones drop out. Each tab then shows only its own tool
    ''' buttons.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Dim myavailable As Boolean = False

        RichTextBox1.Clear()

        If TabControl1.SelectedTab.Equals(TabControl1.TabPages("tabSelect")) Then  'The tab named will change if another language is selected
            'Save the current selected values to the collection is the second tab data get is possible
            If SetDataGridView2Fields() Then
                UpdateOrdinals()
            End If
        End If
        If TabControl1.SelectedTab.Equals(TabControl1.TabPages("tabNames")) Then  'The tab named will change if another language is selected
            SetSelectedProperties()
            UpdateOrdinals()
            FillDataGridView2()
        End If
        'Set visible and enabled
        myavailable = TabControl1.SelectedTab.Equals(TabControl1.TabPages("tabSelect"))
        lblPropertyCount.Visible = myavailable
        lblPropertyCountDescription.Visible = myavailable
        cmdExpandAll.Visible = myavailable
        cmdCollapseAll.Visible = myavailable

        cmdUncheckAll.Visible = Not myavailable
        sepToolStrip2Separator1.Visible = Not myavailable
        cmdMoveUpToolStrip2.Visible = Not myavailable
        cmdMoveDownToolStrip2.Visible = Not myavailable
        cmdFieldNameOptions.Visible = Not myavailable

        ShowDescription()
        SetButtonsEnabled()
    End Sub
    ''' <summary>
    ''' Refreshes the description box for whichever tab is showing, from the selected tree node or
    ''' from the current grid row's item index.
    ''' </summary>
    Private Sub ShowDescription()
        If TabControl1.SelectedTab.Equals(TabControl1.TabPages("tabSelect")) Then  'The tab named will change if another language is selected
            If TriStateTreeView1.SelectedNode Is Nothing = False Then
                TriStateTreeView1.ShowDescription(TriStateTreeView1.SelectedNode)
            End If
        ElseIf TabControl1.SelectedTab.Equals(TabControl1.TabPages("tabNames")) Then  'The tab named will change if another language is selected
            If DataGridView2.CurrentRow Is Nothing = False AndAlso DataGridView2.CurrentRow.Tag Is Nothing = False Then
                ShowDescriptionFromDataGridView2(CType(DataGridView2.CurrentRow.Tag, Integer))
            End If
        End If
    End Sub

#Region "Treeview"
    ''' <summary>
    ''' Builds the property list only when the collection is still empty, so a list the user has
    ''' already checked is kept. The path starts with the type's name, cut at its first comma,
    ''' paired with the type's tree text.
    ''' </summary>
    Private Sub FillList(ByVal myType As System.Type, ByVal oneTableItemCollection As cUserTableItemCollection)
        Dim myPrefixPropertyNames As List(Of String)
        Dim myPrefixDisplayNames As List(Of String)


        'See if list has items
        If oneTableItemCollection.Count > 0 Then Exit Sub

        'Fill in the list
        myPrefixPropertyNames = New List(Of String)
        myPrefixDisplayNames = New List(Of String)
        myPrefixPropertyNames.Add(myType.FullName.Split(","c)(0))
        myPrefixDisplayNames.Add(GetTreeText(myType))
        FillList(myType, oneTableItemCollection, myPrefixPropertyNames, myPrefixDisplayNames, False)

    End Sub

    ''' <summary>
    ''' Walks the type's public properties. It skips Model, Container, NamedContainer, properties
    ''' not exposed in the program, and PropertyGrid-typed ones. Only properties whose
    ''' cUserTableAttributeBase gives a non-blank default field name are kept. A model-object
    ''' property recurses with its name appended to both prefix lists; any other becomes a leaf
    ''' cUserTableItem with default field name, description and repeat flag. If the type has
    ''' subclasses in the listed assemblies, a branch is added for each direct one.
    ''' </summary>
    Private Sub FillList(ByVal myType As System.Type, ByVal oneTableItemCollection As cUserTableItemCollection, ByVal prefixPropertyNames As List(Of String), ByVal prefixDisplayNames As List(Of String), ByVal fromInheritance As Boolean)
        Dim oneProperty As System.Reflection.PropertyInfo
        Dim newType As System.Type
        Dim myAttribute As cUserTableAttributeBase
        Dim myObject As Boolean
        Dim myDefaultColumnName As String
        Dim myPropertyDescriptor As ComponentModel.PropertyDescriptor
        Dim myRecursivePrefixDisplayNames As List(Of String)
        Dim myRecursivePrefixPropertyNames As List(Of String)
        Dim myDescription As String
        Dim myDescriptionAttribute As ComponentModel.DescriptionAttribute
        Dim myuserTableItemCollection As cUserTableItem
        Dim myBaseItem As cUserTableItem

        ' The first prefix entries form the root of every item path, so both lists need at least
        ' one entry.
        If prefixPropertyNames.Count = 0 Or prefixDisplayNames.Count = 0 Then
            Throw New cException(cException.eType.Unexpected, "At least one item must exist in prefixPropertyNames and prefixDisplayNames")
        End If
        ' The shared path for this level is built once, and each leaf copies it before appending
        ' its own property name.
        myBaseItem = New cUserTableItem(prefixPropertyNames(0), prefixDisplayNames(0))
        For myPrefixIndex As Integer = 1 To prefixPropertyNames.Count - 1
            myBaseItem.AddSubPropertyAndSubDisplayName(prefixPropertyNames(myPrefixIndex), prefixDisplayNames(myPrefixIndex))
        Next

        'Loop through all the properties of the type
        For Each oneProperty In myType.GetProperties
            If oneProperty Is Nothing = False Then

                'Other than those properties that are denoted "ProgramExposure(eProgramExposure.False)", "Model", "Container", or "NamedContainer"
                If cReflectionHelper.PropertyIsExposedInProgram(myType, oneProperty.Name) Then
                    If StrComp(oneProperty.Name, "Model", CompareMethod.Text) <> 0 Then
                        If StrComp(oneProperty.Name, "Container", CompareMethod.Text) <> 0 Then
                            If StrComp(oneProperty.Name, "NamedContainer", CompareMethod.Text) <> 0 Then

                                'Determine if the property type is an object
                                newType = oneProperty.PropertyType
                                'Only fill the prefix property and display names
                                'if the property is being inherited from the requested 
                                'myType is not an abstract class
                                If fromInheritance = False OrElse oneProperty.DeclaringType.Equals(myType) Then
                                    myObject = False
                                    If newType.IsSubclassOf(GetType(cModelBase)) Then
                                        myObject = True
                                    ElseIf StrComp(newType.FullName, GetType(cModelBase).FullName) = 0 Then
                                        myObject = True
                                    ElseIf StrComp(newType.FullName, GetType(System.Windows.Forms.PropertyGrid).FullName) = 0 Then
                                        Continue For
                                    ElseIf newType.IsSubclassOf(GetType(System.Windows.Forms.PropertyGrid)) Then
                                        Continue For
                                    End If

                                    'Get the attribute
                                    myDefaultColumnName = ""
                                    ' The attributes are read through the TypeDescriptor property
                                    ' descriptor for the same property name.
                                    myPropertyDescriptor = ComponentModel.TypeDescriptor.GetProperties(myType)(oneProperty.Name)
                                    If myPropertyDescriptor Is Nothing = False Then
                                        myAttribute = TryCast(myPropertyDescriptor.Attributes(GetType(cUserTableAttributeBase)), cUserTableAttributeBase)
                                        If Not myAttribute Is Nothing Then
                                            myDefaultColumnName = Trim(myAttribute.DefaultUserFieldName)
                                            If StrComp(Trim(myDefaultColumnName), "") <> 0 Then
                                                If myObject Then
                                                    'The property has a default column name and is an object 

                                                    'Define prefix property names to be passed to this subroutine (recursively)
                                                    myRecursivePrefixPropertyNames = New List(Of String)
                                                    For Each myPrefixPropertyName As String In prefixPropertyNames
                                                        myRecursivePrefixPropertyNames.Add(myPrefixPropertyName)
                                                    Next
                                                    myRecursivePrefixPropertyNames.Add(oneProperty.Name)

                                                    'Define prefix display names to be passed to this subroutine (recursively)
                                                    myRecursivePrefixDisplayNames = New List(Of String)
                                                    For Each myPrefixDisplayName As String In prefixDisplayNames
                                                        myRecursivePrefixDisplayNames.Add(myPrefixDisplayName)
                                                    Next
                                                    myRecursivePrefixDisplayNames.Add(GetTreeText(oneProperty, myObject))

                                                    ' Nested objects reuse the same collection and pass
                                                    ' the inheritance flag down, so their leaves follow
                                                    ' the same declared-type filter.
                                                    FillList(newType, oneTableItemCollection, myRecursivePrefixPropertyNames, myRecursivePrefixDisplayNames, fromInheritance)

                                                Else
                                                    ' The property has a default column name and is Not an object

                                                    'Get descriptor
                                                    myDescription = ""
                                                    myDescriptionAttribute = TryCast(myPropertyDescriptor.Attributes(GetType(ComponentModel.DescriptionAttribute)), ComponentModel.DescriptionAttribute)
                                                    If myDescriptionAttribute Is Nothing = False Then
                                                        myDescription = myDescriptionAttribute.Description
                                                    End If

                                                    'Prefix Properties is the grand-prefix-propertyName collection plus the current one
                                                    myuserTableItemCollection = New cUserTableItem(myBaseItem)
                                                    myuserTableItemCollection.AddSubPropertyAndSubDisplayName(oneProperty.Name, GetTreeText(oneProperty, myObject))
                                                    myuserTableItemCollection.DefaultFieldName = myDefaultColumnName
                                                    myuserTableItemCollection.FieldName = myDefaultColumnName
                                                    myuserTableItemCollection.Description = myDescription
                                                    myuserTableItemCollection.RepeatAtBreaks = myAttribute.RepeatFieldAtTableBreaks
                                                    oneTableItemCollection.Add(myuserTableItemCollection)

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        'Becase this object exists at the top of the class hierarchy
        'Add it's inherited classes
        If InheritanceExists(myType) = True Then
            FillListForInheritance(myType, oneTableItemCollection, prefixPropertyNames, prefixDisplayNames)
        End If
    End Sub
    ''' <summary>
    ''' Returns True at the first type, at any depth of derivation, that derives from the given type
    ''' in any assembly containing a type from cObjectFactory.AssemblyList.
    ''' </summary>
    Private Function InheritanceExists(ByVal myType As System.Type) As Boolean
        For Each oneAssembly As System.Type In cObjectFactory.AssemblyList
            Dim oneType As System.Type
            'Get the class
            For Each oneType In System.Reflection.Assembly.GetAssembly(oneAssembly).GetTypes
                If oneType.IsSubclassOf(myType) Then Return True
            Next oneType
        Next oneAssembly
        Return False
    End Function
    ''' <summary>
    ''' Adds one branch for each class whose BaseType is exactly the given type. Its path entry is
    ''' "Inherited " plus the full type name, which FillTreeFromDataTable recognises and shortens
    ''' for display. FillList then runs with the inheritance flag, so only properties declared on
    ''' the subclass are listed. Deeper subclasses are reached because that FillList call checks the
    ''' subclass's own descendants.
    ''' </summary>
    Private Sub FillListForInheritance(ByVal myType As System.Type, ByVal oneTableItemCollection As cUserTableItemCollection, ByVal prefixPropertyNames As List(Of String), ByVal prefixDisplayNames As List(Of String))
        Dim myBaseType As cUserTableItem
        Dim newType As System.Type
        Dim newChildType As cUserTableItem
        Dim myRecursivePrefixPropertyNames As List(Of String)
        Dim myRecursivePrefixDisplayNames As List(Of String)
        'Get the inherited aaaImportedTypes for the myType.  
        For Each oneAssembly As System.Type In cObjectFactory.AssemblyList
            Dim oneType As System.Type
            'Get the class
            For Each oneType In System.Reflection.Assembly.GetAssembly(oneAssembly).GetTypes
                If oneType.IsSubclassOf(myType) Then
                    'Include only the immediate descendant of the base class 
                    'we do not need to worry about the child, grand-child aaaImportedTypes since those will be handled directly..
                    'NOTE:  Not included are those classes that are decended from the passed aaaImportedTypes, but are a generation or more
                    'from the passed aaaImportedTypes (for instance, include a class derived from myType, but exclude a class derived from that one)
                    If oneType.BaseType.Equals(myType) Then

                        'Is an inherited class
                        newType = oneType

                        'Add a base level node for the inherited class
                        myBaseType = New cUserTableItem("Inherited" & Space(1) & newType.ToString, GetTreeText(newType))

                        'Continue filling the list with the inherited class in lieu of the base class
                        newChildType = New cUserTableItem(myBaseType)
                        'Define prefix property names to be passed to this subroutine
                        myRecursivePrefixPropertyNames = New List(Of String)
                        For Each myPrefixPropertyName As String In prefixPropertyNames
                            myRecursivePrefixPropertyNames.Add(myPrefixPropertyName)
                        Next
                        myRecursivePrefixPropertyNames.Add("Inherited" & Space(1) & newType.FullName)

                        'Define prefix display names to be passed to this subroutine
                        myRecursivePrefixDisplayNames = New List(Of String)
                        For Each myPrefixDisplayName As String In prefixDisplayNames
                            myRecursivePrefixDisplayNames.Add(myPrefixDisplayName)
                        Next
                        myRecursivePrefixDisplayNames.Add(GetTreeText(newType))

                        FillList(newType, oneTableItemCollection, myRecursivePrefixPropertyNames, myRecursivePrefixDisplayNames, True)
                    End If
                End If
            Next oneType
        Next oneAssembly
    End Sub

    ''' <summary>
    ''' Uses the first cClassTypeTextAttributeBase on the type. A blank TypeText, or a
    ''' cProgAttribute whose ClassIsExposedInProgram is False, falls back to the full type name cut
    ''' at its first comma. Otherwise TypeText is translated with the type's full name as context.
    ''' </summary>
    Private Function GetTreeText(ByVal myType As System.Type) As String
        If myType Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If
        For Each oneAttribute As System.Attribute In myType.GetCustomAttributes(False)
            Dim myAttribute As cClassTypeTextAttributeBase
            myAttribute = TryCast(oneAttribute, cClassTypeTextAttributeBase)
            If Not myAttribute Is Nothing Then
                If myAttribute.TypeText Is Nothing Then Exit For
                If StrComp(Trim(myAttribute.TypeText), "") = 0 Then Exit For

                'If a Namee, Description or Note item, must insure ClassIsExposedInProgram is True
                Dim myShowAttribute As Boolean = True
                Dim myAttributes() As Attribute = myType.GetCustomAttributes(False)
                For Each myAttribute2 As Attribute In myAttributes
                    Dim myProgrammAttribute As cProgAttribute = TryCast(myAttribute2, cProgAttribute)
                    If Not myProgrammAttribute Is Nothing Then
                        If myProgrammAttribute.ClassIsExposedInProgram = False Then
                            myShowAttribute = False
                        End If
                        Exit For
                    End If
                Next
                'Set text
                If myShowAttribute Then
                    GetTreeText = cI18N.GT(myAttribute.TypeText, myType.FullName)
                    Exit Function
                End If
                Exit For
            End If
        Next
        'default text to the full name
        Return myType.FullName.Split(","c)(0)

    End Function

    ''' <summary>
    ''' Returns the attribute's trimmed default field name when it is not blank, else the property
    ''' type's tree text for objects, else the property name. FillList only calls this with a
    ''' non-blank default name, so from there the first branch returns.
    ''' </summary>
    Private Function GetTreeText(ByVal myPropertyInfo As System.Reflection.PropertyInfo, ByVal isObject As Boolean) As String
        If myPropertyInfo Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If

        Dim myType As System.Type = myPropertyInfo.ReflectedType
        Dim myAttribute As cUserTableAttributeBase
        Dim myPropertyDescriptor As ComponentModel.PropertyDescriptor
        Dim myDefaultColumnName As String

        myDefaultColumnName = ""
        myPropertyDescriptor = ComponentModel.TypeDescriptor.GetProperties(myPropertyInfo.ReflectedType)(myPropertyInfo.Name)
        If myPropertyDescriptor Is Nothing = False Then
            myAttribute = TryCast(myPropertyDescriptor.Attributes(GetType(cUserTableAttributeBase)), cUserTableAttributeBase)
            If Not myAttribute Is Nothing Then
                myDefaultColumnName = Trim(myAttribute.DefaultUserFieldName)
                If StrComp(myDefaultColumnName, "") <> 0 Then
                    GetTreeText = myDefaultColumnName
                    Exit Function
                End If
            End If
        End If

        'Use the defined type descriptor or the property name if no type descriptor is defined
        If isObject Then
            Return GetTreeText(myPropertyInfo.PropertyType)
        Else
            Return myPropertyInfo.Name
        End If

    End Function

    ''' <summary>
    ''' Builds one more column than the longest display path; the last column is renamed Selected
    ''' and holds Yes or No. Example: a deepest path of three names gives Column0 to Column2 plus
    ''' Selected. Cells past a shorter path stay DBNull, which FillTreeFromDataTable reads as the
    ''' end of that row's path. Each row's Tag is its item. An empty collection gives just the
    ''' Selected column and no rows.
    ''' </summary>
    Private Sub FillDataTable(ByVal oneTableItemCollection As cUserTableItemCollection, ByRef oneDataTable As cDataTable)
        Dim myColumnSelected As Integer = 0
        Dim myPropertyIndex As Integer
        Dim myRowIndex As Integer
        Dim myColumnIndex As Integer
        Dim myDataRow As cDataRow

        oneDataTable = New cDataTable

        'Add the property-name columns
        For myPropertyIndex = 0 To oneTableItemCollection.Count - 1

            If oneTableItemCollection(myPropertyIndex).DisplayNameCount > myColumnSelected Then myColumnSelected = oneTableItemCollection(myPropertyIndex).DisplayNameCount
        Next
        For myRowIndex = 0 To myColumnSelected
            oneDataTable.Columns.Add("Column" & CStr(myRowIndex), GetType(String))
        Next

        'Add the selected column
        oneDataTable.Columns.Item(myColumnSelected).ColumnName = "Selected"

        'Add the data rows
        For myRowIndex = 0 To oneTableItemCollection.Count - 1
            If oneTableItemCollection.Count > 0 Then
                myDataRow = oneDataTable.NewRow

                'Insert the property names (sub-property names
                For myColumnIndex = 0 To oneTableItemCollection(myRowIndex).DisplayNameCount - 1
                    myDataRow.Item(myColumnIndex) = oneTableItemCollection(myRowIndex).DisplayNameByIndex(myColumnIndex)
                Next
                myDataRow.Item(myColumnSelected) = fFormBaseZero.DBYesNo(oneTableItemCollection(myRowIndex).Selected)

                'Match the row to its userData object
                myDataRow.Tag = oneTableItemCollection(myRowIndex)

                'Add the row 
                oneDataTable.Rows.Add(myDataRow)
            End If
        Next

    End Sub
#End Region

#Region "DataGridView1"
    ''' <summary>
    ''' The table list is read-only, unsortable and row-selected. The second AutoSizeColumnsMode
    ''' assignment is the one that holds, so the columns share the width by FillWeight (330, 150,
    ''' 110). Each column's Tag names the collection property it shows, and the grid is filled at
    ''' the end.
    ''' </summary>
    Private Sub InitializeDataGridView1()
        With DataGridView1
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = True
            .AllowUserToResizeRows = False
            .AllowDrop = False
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            .ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None 'All': Autosize columns and rows. This is the simplest way to make the table look nice. However. on very large DataGridView's, the autosizing drag the app to its knees.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .RowHeadersWidth = CInt(30 * dpiScaleX)
        End With

        'Add a few columns.
        AddDataGridView1Column("txtName", cI18N.GT("Table Name", "fUserTable"), 330, cReflectionHelper.GetPropertyName(Of cUserTableItemCollection, String)(Function(obj As cUserTableItemCollection) obj.TableName))
        AddDataGridView1Column("txtType", cI18N.GT("Table Type", "fUserTable"), 150, cReflectionHelper.GetPropertyName(Of cUserTableItemCollection, cUserTableItemCollection.eTableType)(Function(obj As cUserTableItemCollection) obj.TableType))
        AddDataGridView1Column("txtSet", cI18N.GT("Assign Set", "fUserTable"), 110, cReflectionHelper.GetPropertyName(Of cUserTableItemCollection, Integer)(Function(obj As cUserTableItemCollection) obj.AssignSet))

        'Format columns
        For myIndex As Integer = 0 To DataGridView1.Columns.Count - 1
            With DataGridView1.Columns(myIndex)
                .DefaultCellStyle.ForeColor = SystemColors.WindowText
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = True
            End With
        Next

        'Fill the data grid 
        FillDataGridView1(False)

    End Sub
    ''' <summary>
    ''' Any selection change re-evaluates which buttons are enabled.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView1.SelectionChanged
        SetButtonsEnabled()
    End Sub
    ''' <summary>
    ''' FillWeight is a relative share of the width, and the Tag carries the property name that
    ''' FillDataGridView1Cell reads by reflection.
    ''' </summary>
    Private Sub AddDataGridView1Column(ByVal columnName As String, ByVal headerText As String, ByVal relativeWidth As Integer, ByVal propertyName As String)
        Dim myColumnIndex As Integer

        myColumnIndex = DataGridView1.Columns.Add(columnName, headerText)
        DataGridView1.Columns(myColumnIndex).FillWeight = relativeWidth  'As frozen columns are added, fields added at positions 0, 1, 2, 3, etc.
        DataGridView1.Columns(myColumnIndex).Tag = propertyName
    End Sub

    ''' <summary>
    ''' Rebuilds the rows from live items only, with the skip flag on so CurrentCellChanged stays
    ''' quiet. Each Tag is the item's index in the collection, not the row number: with items 0
    ''' alive, 1 dead and 2 alive, rows 0 and 1 carry tags 0 and 2. UpDateAll then runs once, unless
    ''' the caller asked to skip it.
    ''' </summary>
    Private Sub FillDataGridView1(ByVal skipUpdatePropertyGrid As Boolean)
        Dim myRowIndex As Integer
        Dim myItem As cUserTableItemCollection

        m_SkipPropertyGridUpdate = True
        DataGridView1.Rows.Clear()

        For Each myItem In m_UserTableDataCollection
            If myItem.Alive Then
                'Assign rowIndex 
                myRowIndex = DataGridView1.Rows.Add()
                DataGridView1.Rows(myRowIndex).Tag = m_UserTableDataCollection.Index(myItem)

                For Each myColumn As DataGridViewColumn In DataGridView1.Columns
                    FillDataGridView1Cell(myItem, myRowIndex, myColumn)
                Next
            End If
        Next myItem
        m_SkipPropertyGridUpdate = False
        If Not skipUpdatePropertyGrid Then
            If DataGridView1.Rows.Count > 0 Then
                UpDateAll()
            End If
        End If


    End Sub
    ''' <summary>
    ''' Reads the property named in the column's Tag. Assign Set shows the translated "N.A." when
    ''' the table definition type does not derive from cGeometricObjectBase. Strings are shown as
    ''' they are, integers through the item's ConvertTo, colours as the cell's back colour, and
    ''' enums as their description; any other value type throws.
    ''' </summary>
    Private Sub FillDataGridView1Cell(ByVal item As cUserTableItemCollection, ByVal rowIndex As Integer, ByVal column As DataGridViewColumn)
        Dim boundPropertyName As String
        Dim propertyValue As Object

        boundPropertyName = CType(column.Tag, String)
        propertyValue = cReflectionHelper.GetPropertyValue(item, boundPropertyName)
        If StrComp(boundPropertyName, cReflectionHelper.GetPropertyName(Of cUserTableItemCollection, Integer)(Function(obj As cUserTableItemCollection) obj.AssignSet), CompareMethod.Text) = 0 Then
            If item.GetUserTableClassTypeForTableDefinition.IsSubclassOf(GetType(cGeometricObjectBase)) = False Then
                propertyValue = cI18N.GT("N.A.")
            End If
        End If

        If TypeOf propertyValue Is String Then
            DataGridView1(column.Index, rowIndex).Value = CStr(propertyValue)
        ElseIf TypeOf propertyValue Is Integer Then
            DataGridView1(column.Index, rowIndex).Value = item.ConvertTo(boundPropertyName, propertyValue, True, True, Nothing)
        ElseIf TypeOf propertyValue Is Color Then
            DataGridView1(column.Index, rowIndex).Style.BackColor = DirectCast(propertyValue, Color)
        ElseIf propertyValue.GetType.IsEnum Then
            DataGridView1(column.Index, rowIndex).Value = cEnumTypeConverter.GetEnumDescription(propertyValue, False)
        Else
            Throw New cException(cException.eType.Unexpected, "Property value type not supported in method")
        End If

    End Sub

    Private Sub DataGridView1_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView1.CurrentCellChanged
        ' Skipped while FillDataGridView1 is rebuilding the rows.
        If Not m_SkipPropertyGridUpdate Then
            'Save current data to the collection, then change screens
            'This update method has to be called before show selected
            'If updateAll called first, the data will change and data misalignment will occur
            UpdateTableParameters()
            UpDateAll()

        End If
    End Sub
#End Region

#Region "DataGridView2"
    ''' <summary>
    ''' Three columns: Path (read-only, shown in the form's back colour), Field Name (editable) and
    ''' the Repeat check box. The column names txtFieldName and chkRepeat are looked up by name
    ''' elsewhere, while validation uses index 1 for Field Name.
    ''' </summary>
    Private Sub InitializeDataGridView2()
        Dim chkCheckBox As DataGridViewCheckBoxColumn
        Dim Index As Integer

        With DataGridView2
            .Dock = DockStyle.Fill
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .AllowDrop = False
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill 'All': Autosize columns and rows. This is the simplest way to make the table look nice. However. on very large DataGridView's, the autosizing drag the app to its knees.
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
        End With

        'Add columns
        Index = DataGridView2.Columns.Add("txtPath", cI18N.GT("Path"))
        DataGridView2.Columns(Index).FillWeight = 100 'As frozen columns are added, fields added at positions 0, 1, 2, 3, etc.
        Index = DataGridView2.Columns.Add("txtFieldName", cI18N.GT("Field Name"))
        DataGridView2.Columns(Index).FillWeight = 30  'As frozen columns are added, fields added at positions 0, 1, 2, 3, etc.

        chkCheckBox = New DataGridViewCheckBoxColumn()
        chkCheckBox.Name = "chkRepeat"
        chkCheckBox.HeaderText = cI18N.GT("Repeat Field at Table Breaks")
        chkCheckBox.FillWeight = 30  'As frozen columns are added, fields added at positions 0, 1, 2, 3, etc.

        DataGridView2.Columns.Add(chkCheckBox)

        'Format columns
        For myIndex As Integer = 0 To DataGridView2.Columns.Count - 1
            With DataGridView2.Columns(myIndex)
                .DefaultCellStyle.ForeColor = SystemColors.WindowText
                .SortMode = DataGridViewColumnSortMode.NotSortable
                If myIndex = 0 Then
                    .ReadOnly = True
                    .DefaultCellStyle.BackColor = Me.BackColor
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Lists only the selected items, ordered by Ordinal: the ordinals are sorted with the
    ''' collection indices alongside. Example: selected items 4, 7 and 9 with ordinals 2, 0 and 1
    ''' give rows for items 7, 9 and 4. Each row's Tag is the item's collection index. Array.Sort
    ''' does not keep the order of equal keys, so UpdateOrdinals is what makes the ordinals distinct
    ''' before this runs.
    ''' </summary>
    Private Sub FillDataGridView2()
        Dim myIndex As Integer = -1
        Dim myCount As Integer = 0
        Dim myOrdinals() As Integer
        Dim myIndexes() As Integer
        Dim myIndex1 As Integer
        Dim oneProperty As cUserTableItem

        DataGridView2.Rows.Clear()

        'Count selected columns
        For myIndex1 = 0 To m_UserTableItemCollection.Count - 1
            If m_UserTableItemCollection(myIndex1).Selected Then myCount = myCount + 1
        Next

        'Resize arrays if needed 
        If myCount > 0 Then
            ReDim myIndexes(myCount - 1)
            ReDim myOrdinals(myCount - 1)

            'Find columns that should be displayed
            For myIndex1 = 0 To m_UserTableItemCollection.Count - 1
                If m_UserTableItemCollection(myIndex1).Selected Then
                    myIndex = myIndex + 1
                    myIndexes(myIndex) = myIndex1

                    'Get a collection of Ordinal (column order) for all displayed columns
                    myOrdinals(myIndex) = m_UserTableItemCollection(myIndex1).Ordinal
                End If
            Next myIndex1

            'sort the arrays by Ordinal
            Array.Sort(myOrdinals, myIndexes)
            For myIndex1 = 0 To myIndex
                oneProperty = m_UserTableItemCollection(myIndexes(myIndex1))
                DataGridView2.Rows.Add(oneProperty.DisplayNameFull, oneProperty.FieldName, oneProperty.RepeatAtBreaks)

                'Keep track of the property in the list
                DataGridView2.Rows(DataGridView2.Rows.Count - 1).Tag = myIndexes(myIndex1)
                oneProperty = Nothing
            Next
        End If
        If DataGridView2.Rows.Count > 0 Then
            DataGridView2.CurrentCell = DataGridView2(0, 0)
        End If

    End Sub

    ''' <summary>
    ''' Splits the name on the given text, drops the empty pieces and joins the rest. Example:
    ''' "Inherited Foo" with "Inherited " gives "Foo". A name that is only the removed text gives no
    ''' pieces and is left unchanged.
    ''' </summary>
    Private Sub RemoveStringFromPropertyName(ByRef propertyName As String, ByVal stringToRemove As String)
        Dim myStringList() As String
        Dim myStringListItem() As String
        Dim myIndex As Integer

        myStringListItem = New String() {stringToRemove}
        myStringList = propertyName.Split(myStringListItem, StringSplitOptions.RemoveEmptyEntries)
        For myIndex = 0 To myStringList.Length - 1
            If myIndex = 0 Then
                propertyName = myStringList(myIndex)
            Else
                propertyName = propertyName & myStringList(myIndex)
            End If
        Next
    End Sub

    Private Sub DataGridView2_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView2.CellEnter
        Dim oneIndex As Integer

        ' SkipEvent comes from the base form and suppresses this handler while it is set.
        If SkipEvent Then Exit Sub

        RichTextBox1.Clear()
        If DataGridView2.Rows(e.RowIndex).Tag Is Nothing = False Then
            oneIndex = CType(DataGridView2.Rows(e.RowIndex).Tag, Integer)
            ShowDescriptionFromDataGridView2(oneIndex)
        End If
    End Sub
    ''' <summary>
    ''' Writes the item's stored FieldName in bold, then its description in regular type. Each part
    ''' is placed by moving the caret, setting SelectionFont, then inserting SelectedText. The name
    ''' comes from the collection, so an edit still open in the grid is not reflected.
    ''' </summary>
    Private Sub ShowDescriptionFromDataGridView2(ByVal itemIndex As Integer)
        Dim oneFont As Font
        Dim myIndex As Integer
        Dim myText As String

        myIndex = 0
        oneFont = New Font(Me.RichTextBox1.Font.FontFamily, Me.RichTextBox1.Font.SizeInPoints, FontStyle.Bold, GraphicsUnit.Point)
        RichTextBox1.Select(myIndex, 0)
        RichTextBox1.SelectionFont = oneFont
        myText = m_UserTableItemCollection(itemIndex).FieldName & ControlChars.CrLf
        RichTextBox1.SelectedText = myText
        myIndex = myIndex + myText.Length

        oneFont = New Font(Me.RichTextBox1.Font.FontFamily, Me.RichTextBox1.Font.SizeInPoints, FontStyle.Regular, GraphicsUnit.Point)
        RichTextBox1.Select(myIndex, 0)
        RichTextBox1.SelectionFont = oneFont
        myText = m_UserTableItemCollection(itemIndex).Description
        RichTextBox1.SelectedText = myText

    End Sub
    Private Sub DataGridView2_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DataGridView2.EditingControlShowing
        ' The editing text box is reused across cells, so the handlers are removed before being
        ' added to keep one subscription each. Only the Field Name column gets them.
        If DataGridView2.CurrentCell.ColumnIndex = DataGridView2.Columns("txtFieldName").Index And e.Control Is Nothing = False Then
            Dim tb As TextBox = DirectCast(e.Control, TextBox)
            RemoveHandler tb.KeyPress, AddressOf FieldNameTextBox_KeyPress
            RemoveHandler tb.LostFocus, AddressOf FieldNameTextBox_LostFocus
            AddHandler tb.KeyPress, AddressOf FieldNameTextBox_KeyPress
            AddHandler tb.LostFocus, AddressOf FieldNameTextBox_LostFocus
        End If
    End Sub

    ''' <summary>
    ''' Typed letters, digits and backspace pass. Ctrl+C (char 3) and Ctrl+V (char 22) are let
    ''' through for the clipboard, and every other character is swallowed. Pasted text can still
    ''' hold any character, which the LostFocus handler strips.
    ''' </summary>
    Private Sub FieldNameTextBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'Permit the following characters:  a-z, A-Z, 0-9

        If Char.IsLetterOrDigit(e.KeyChar) = False And Convert.ToInt32(e.KeyChar) <> 8 Then

            'Permit characters in the right-click menu
            Dim myHandled As Boolean = True
            Select Case Convert.ToInt32(e.KeyChar)

                Case Keys.Back          'Backspace (match anywhere in the field)
                    myHandled = False
                Case Keys.Cancel        'Ctrl-C (match anywhere in the field)
                    myHandled = False
                Case 22                 'Crtl-V (match anywhere in the field)
                    myHandled = False

                Case Else               'Signal error for all other keys, including: 
                    '                          Cut: Ctrl-X
                    '                          Undo: Ctrl-Z

            End Select

            e.Handled = myHandled
        End If
    End Sub

    ''' <summary>
    ''' Strips every character that is not a letter or digit and cuts the result to 11 characters,
    ''' warning unless m_SkipMessages is set. Example: Well-Depth#Total becomes WellDepthTotal and
    ''' then WellDepthTo. The cleaned text is written back to the editing control.
    ''' </summary>
    Private Sub FieldNameTextBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim oldTextBoxValue As String
        Dim OneCharacter As Char
        Dim myStringBuilder As System.Text.StringBuilder
        Dim myDataGridViewTextBoxEditingControl As DataGridViewTextBoxEditingControl

        If m_SkipFieldNameTextBoxLostFocus Then Exit Sub

        myDataGridViewTextBoxEditingControl = TryCast(sender, DataGridViewTextBoxEditingControl)
        If myDataGridViewTextBoxEditingControl Is Nothing Then Exit Sub
        oldTextBoxValue = myDataGridViewTextBoxEditingControl.Text

        'Strip non-alphanumeric characters
        myStringBuilder = New System.Text.StringBuilder
        For Each OneCharacter In oldTextBoxValue.ToCharArray
            If Char.IsLetterOrDigit(OneCharacter) Then myStringBuilder.Append(OneCharacter)
        Next

        'Set default fieldname
        If StrComp(myStringBuilder.ToString, oldTextBoxValue) <> 0 Then
            If myStringBuilder.ToString.Length > 11 Then
                If m_SkipMessages = False Then cPgmMsgBox.Display(cI18N.GT("Illegal characters (non-alphanumeric) were detected and removed from field name.  Also, the field name was shortened to eleven characters, the maximum number allowed."), MsgBoxStyle.Exclamation, "", False)
                myDataGridViewTextBoxEditingControl.Text = myStringBuilder.ToString.Substring(0, 11)
            Else
                If m_SkipMessages = False Then cPgmMsgBox.Display(cI18N.GT("Illegal characters (non-alphanumeric) were detected and removed from field name."), MsgBoxStyle.Exclamation, "", False)
                myDataGridViewTextBoxEditingControl.Text = myStringBuilder.ToString
            End If
        Else
            If myStringBuilder.ToString.Length > 11 Then
                If m_SkipMessages = False Then cPgmMsgBox.Display(cI18N.GT("The field name was shortened to eleven characters, the maximum number allowed."), MsgBoxStyle.Exclamation, "", False)
                myDataGridViewTextBoxEditingControl.Text = myStringBuilder.ToString.Substring(0, 11)
            End If
        End If
    End Sub
    Private Function CheckDataGridView2Fields() As Boolean
        ' Without an argument, duplicate names are checked as well.
        Return CheckDataGridView2Fields(False)
    End Function
    ''' <summary>
    ''' An empty grid passes. An edit still in progress is committed first so the typed text is what
    ''' gets checked. Each trimmed name must be non-blank, at most 11 characters and only letters
    ''' and digits; the first failure moves the current cell to that row's name and shows a message.
    ''' The duplicate pass sorts names with their row numbers and compares neighbours, ignoring
    ''' case. A clash selects the later of the two rows: Depth in row 0 and depth in row 3 select
    ''' row 3.
    ''' </summary>
    Private Function CheckDataGridView2Fields(ByVal skipDuplicateCheck As Boolean) As Boolean
        Dim myRowIndex As Integer
        Dim myColumnIndex As Integer
        Dim myValuesFieldNames() As String
        Dim myIndexes() As Integer
        Dim myStartIndex As Integer

        myStartIndex = DataGridView2.Rows.Count - 1
        If myStartIndex < 0 Then Return True 'passed check, no fields in the definition yet defined

        If DataGridView2.CurrentCell.IsInEditMode Then
            ' Callers that must not have the name rewritten during this commit set
            ' m_SkipFieldNameTextBoxLostFocus around the call.
            DataGridView2.EndEdit()
            DataGridView2.UpdateCellValue(DataGridView2.CurrentCell.ColumnIndex, DataGridView2.CurrentCell.RowIndex)
        End If

        ReDim myValuesFieldNames(myStartIndex)
        ReDim myIndexes(myStartIndex)
        'Build a list of field names
        myColumnIndex = DataGridView2.Columns("txtFieldName").Index

        For myRowIndex = 0 To myStartIndex
            myValuesFieldNames(myRowIndex) = Trim(CStr(DataGridView2.Item(myColumnIndex, myRowIndex).Value))

            'Check for blank fieldName values
            If StrComp(myValuesFieldNames(myRowIndex), "") = 0 Then
                DataGridView2.CurrentCell = DataGridView2.Item(1, myRowIndex) 'Set the current cell
                cPgmMsgBox.Display(cI18N.GT("Field name can not be blank!") & ControlChars.Lf & ControlChars.Lf & CStr(DataGridView2.Item(0, myRowIndex).Value), MsgBoxStyle.Exclamation, "", False)
                Return False
            End If

            'Check for blank fieldName > 11 characters
            If myValuesFieldNames(myRowIndex).Length > 11 Then
                DataGridView2.CurrentCell = DataGridView2.Item(1, myRowIndex) 'Set the current cell
                cPgmMsgBox.Display(cI18N.GT("Field name can not exceed 11 characters!") & ControlChars.Lf & ControlChars.Lf & myValuesFieldNames(myRowIndex), MsgBoxStyle.Exclamation, "", False)
                Return False
            End If

            'Check for illegal characters
            For Each myCharacter As Char In myValuesFieldNames(myRowIndex).ToCharArray
                If Char.IsLetterOrDigit(myCharacter) = False Then
                    DataGridView2.CurrentCell = DataGridView2.Item(1, myRowIndex) 'Set the current cell
                    cPgmMsgBox.Display(cI18N.GT("Illegal characters (non-alphanumeric) were detected in the field name!") & ControlChars.Lf & ControlChars.Lf & myValuesFieldNames(myRowIndex), MsgBoxStyle.Exclamation, "", False)
                    Return False
                End If
            Next

            'Set indexes
            myIndexes(myRowIndex) = myRowIndex

        Next

        If skipDuplicateCheck = False Then
            'Sort columns by field name
            Array.Sort(myValuesFieldNames, myIndexes)

            'Check for duplicate column names
            For myRowIndex = 1 To myStartIndex
                If StrComp(myValuesFieldNames(myRowIndex), myValuesFieldNames(myRowIndex - 1), CompareMethod.Text) = 0 Then
                    DataGridView2.CurrentCell = DataGridView2.Item(1, Math.Max(myIndexes(myRowIndex), myIndexes(myRowIndex - 1)))
                    cPgmMsgBox.Display(cI18N.GT("Duplicate field name detected!") & ControlChars.Lf & ControlChars.Lf & myValuesFieldNames(myRowIndex), MsgBoxStyle.Exclamation, "", False)
                    Return False
                End If
            Next myRowIndex
        End If

        Return True
    End Function
    Private Function SetDataGridView2Fields() As Boolean
        ' Without an argument, duplicate names are checked as well.
        Return SetDataGridView2Fields(False)
    End Function
    ''' <summary>
    ''' After validation, each row's position becomes its item's Ordinal, so the grid order is the
    ''' column order. The cell's field name and repeat flag are copied to the item found by the
    ''' row's Tag. Items not in the grid keep their values.
    ''' </summary>
    Private Function SetDataGridView2Fields(ByVal skipDuplicateCheck As Boolean) As Boolean
        Dim myRowIndex As Integer
        Dim fieldNameIndex As Integer
        Dim checkIndex As Integer

        If CheckDataGridView2Fields(skipDuplicateCheck) = False Then Return False

        fieldNameIndex = DataGridView2.Columns("txtFieldName").Index
        checkIndex = DataGridView2.Columns("chkRepeat").Index

        'Assign fieldNames and Repeat Flags to the main collection
        For myRowIndex = 0 To DataGridView2.Rows.Count - 1
            m_UserTableItemCollection(CType(DataGridView2.Rows(myRowIndex).Tag, Integer)).Ordinal = myRowIndex
            m_UserTableItemCollection(CType(DataGridView2.Rows(myRowIndex).Tag, Integer)).FieldName = CStr(DataGridView2.Item(fieldNameIndex, myRowIndex).Value)
            m_UserTableItemCollection(CType(DataGridView2.Rows(myRowIndex).Tag, Integer)).RepeatAtBreaks = CType(DataGridView2.Item(checkIndex, myRowIndex).Value, Boolean)
        Next

        Return True

    End Function
    Private Sub DataGridView2_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView2.SelectionChanged
        ' Changes to the field-name selection can change which move buttons are allowed.
        SetButtonsEnabled()
    End Sub
#End Region

    ''' <summary>
    ''' The steps run in this order because UpdateOrdinals must see both the tree's selection and
    ''' the grid's ordinals. Rows for properties just unchecked in the tree still get an ordinal
    ''' here, and UpdateOrdinals resets them to -1. False means there is no current table or the
    ''' grid failed validation.
    ''' </summary>
    Private Function UpdateTableParameters() As Boolean
        'Insures data has been moved to the grid and collection, is valid and can be used to update the tables


        If m_UserTableItemCollection Is Nothing Then Return False

        'Set the selected fields in the collection
        SetSelectedProperties()
        'Update grid
        'Always set data gridview 2 fields in the collection
        If SetDataGridView2Fields() = False Then Return False

        'This value insures the number of columns is not exceeded
        UpdateOrdinals()

        Return True

    End Function
    ''' <summary>
    ''' Sets unselected items to -1 and renumbers the selected items that already have ordinals to
    ''' 0..k-1, keeping their order. Newly selected items then follow in collection order. Example:
    ''' A (selected, 5), B (selected, 2), C (selected, -1) and D (unselected, 0) become B=0, A=1,
    ''' C=2 and D=-1.
    ''' </summary>
    Private Sub UpdateOrdinals()
        Dim myRowIndex As Integer
        Dim myIndex As Integer
        Dim myCount As Integer
        Dim myOrdinals() As Integer
        Dim myIndexes() As Integer
        Dim myIndex1 As Integer

        myCount = 0
        myIndex = -1

        If m_UserTableItemCollection Is Nothing Then Exit Sub

        'Remove unselected or negative Ordinals
        For myIndex1 = 0 To m_UserTableItemCollection.Count - 1
            If m_UserTableItemCollection(myIndex1).Selected And m_UserTableItemCollection(myIndex1).Ordinal > -1 Then
                myCount = myCount + 1
            Else
                m_UserTableItemCollection(myIndex1).Ordinal = -1
            End If
        Next

        'Resize arrays if needed 
        If myCount > 0 Then
            ReDim myIndexes(myCount - 1)
            ReDim myOrdinals(myCount - 1)

            'Find columns that should be displayed
            For myIndex1 = 0 To m_UserTableItemCollection.Count - 1
                If m_UserTableItemCollection(myIndex1).Selected And m_UserTableItemCollection(myIndex1).Ordinal > -1 Then
                    myIndex = myIndex + 1
                    myIndexes(myIndex) = myIndex1

                    'Get a collection of Ordinal (column order) for all displayed columns
                    myOrdinals(myIndex) = m_UserTableItemCollection(myIndex1).Ordinal
                End If
            Next myIndex1

            'sort the arrays by Ordinal
            Array.Sort(myOrdinals, myIndexes)
            For myRowIndex = 0 To myIndex
                With m_UserTableItemCollection(myIndexes(myRowIndex))
                    .Ordinal = myRowIndex
                End With
            Next
        End If

        'handle selected properties that did not get set as displayed properties
        For myIndex1 = 0 To m_UserTableItemCollection.Count - 1
            With m_UserTableItemCollection(myIndex1)
                If .Selected And .Ordinal = -1 Then
                    myIndex = myIndex + 1
                    .Ordinal = myIndex
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Every item is unselected first, and then only checked leaves are marked again. With an empty
    ''' tree, every item therefore ends unselected.
    ''' </summary>
    Private Sub SetSelectedProperties()
        'Turn off Selected nodes
        For Each item1 As cUserTableItem In m_UserTableItemCollection
            item1.Selected = False
        Next item1

        'There are no nodes or treeview is not filled the first time the form is called (such as if the user selects the Actables tab initially)
        If TriStateTreeView1.Nodes.Count = 0 Then Exit Sub

        'Pick a node to start from
        SetSelectedProperties(TriStateTreeView1.Nodes(0))

    End Sub
    ''' <summary>
    ''' Recurses into nodes with children. A checked node without children marks the item in its Tag
    ''' as selected.
    ''' </summary>
    Private Sub SetSelectedProperties(ByVal oneNode As TreeNode)
        Dim myBasePoint As cUserTableItem

        For Each newNode As TreeNode In oneNode.Nodes
            If newNode.Nodes Is Nothing = False And newNode.Nodes.Count > 0 Then
                SetSelectedProperties(newNode)
            Else
                'Here if at a lowest level node
                If newNode.Checked Then
                    myBasePoint = TryCast(newNode.Tag, cUserTableItem)
                    If myBasePoint Is Nothing = False Then myBasePoint.Selected = True
                End If
            End If
        Next
    End Sub

#Region "PropertyGrid"
    ''' <summary>
    ''' For TableName, the trimmed text must be at most 64 characters, only letters, digits, spaces
    ''' and dashes, and must not match, ignoring case, a program-defined table name or any other
    ''' table in the collection. A failure restores the old value through the property descriptor.
    ''' myDuplicateName starts True and turns False on a clash, so False means reject. After any
    ''' accepted change, the table grid is rebuilt without UpDateAll and the same row index is made
    ''' current again.
    ''' </summary>
    Public Sub PropertyGrid1_PropertyValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertyGrid1.PropertyValueChanged
        'Updates the item in the data grid, the selected item in the collection
        'and the values of the item in the gridview.

        Dim myText As String
        Dim myRowIndex As Integer
        Dim myDataGridViewRow As DataGridViewRow

        If StrComp(e.ChangedItem.PropertyDescriptor.Name, cReflectionHelper.GetPropertyName(Of cUserTableItemCollection, String)(Function(obj As cUserTableItemCollection) obj.TableName), CompareMethod.Text) = 0 Then
            Dim myName As String
            Dim myDuplicateName As Boolean
            Dim myTestItemCollection As cUserTableItemCollection

            myText = Trim(CStr(e.ChangedItem.Value))

            'Check for too long
            If myText.Length > 64 Then
                cPgmMsgBox.Display(cI18N.GT("There can be a maximum of 64 characters in the table name!  Please fix.") & ControlChars.Lf & ControlChars.Lf & cI18N.GT("Current number of characters:") & Space(2) & CStr(myText.Length) & ControlChars.Lf & ControlChars.Lf & myText, MsgBoxStyle.Exclamation, "", False)
                e.ChangedItem.PropertyDescriptor.SetValue(m_UserTableItemCollection, e.OldValue)
                Me.PropertyGrid1.Update()
                Exit Sub
            End If

            'Check for illegal characters
            For Each myCharacter As Char In myText.ToCharArray
                If Char.IsLetterOrDigit(myCharacter) = False And CStr(myCharacter) <> " " And CStr(myCharacter) <> "-" Then
                    cPgmMsgBox.Display(cI18N.GT("Illegal character detected in the table name!  Only alphanumeric (letter and decimal digit), space and dash characters are allowed.  Please fix.") & ControlChars.Lf & ControlChars.Lf & myText, MsgBoxStyle.Exclamation, "", False)
                    e.ChangedItem.PropertyDescriptor.SetValue(m_UserTableItemCollection, e.OldValue)
                    Me.PropertyGrid1.Update()
                    Exit Sub
                End If
            Next myCharacter

            'Check for program-defined table names 
            CheckProgramDefinedTableNameListIsFilled()
            myDuplicateName = True

            For Each myName In m_ProgramDefinedTableNameList
                If StrComp(myName, myText, CompareMethod.Text) = 0 Then
                    myDuplicateName = False
                    Exit For
                End If
            Next myName

            'Check for duplicate table name 
            If myDuplicateName = True And m_UserTableDataCollection Is Nothing = False Then
                For Each myTestItemCollection In m_UserTableDataCollection
                    If myTestItemCollection.Equals(m_UserTableItemCollection) = False Then
                        If StrComp(myTestItemCollection.TableName, myText, CompareMethod.Text) = 0 Then
                            myDuplicateName = False
                            Exit For
                        End If
                    End If
                Next
            End If

            If myDuplicateName = False Then
                cPgmMsgBox.Display(cI18N.GT("Duplicate table name detected!  Please fix.", "fUserTable") & ControlChars.Lf & ControlChars.Lf & myText, MsgBoxStyle.Exclamation, "", False)
                e.ChangedItem.PropertyDescriptor.SetValue(m_UserTableItemCollection, e.OldValue)
                Me.PropertyGrid1.Update()
                Exit Sub
            End If
            If myText.Length <> CStr(e.ChangedItem.Value).Length Then
                ' Writes the trimmed text back only when trimming removed characters.
                e.ChangedItem.PropertyDescriptor.SetValue(m_UserTableItemCollection, myText)
            End If

        End If
        myDataGridViewRow = DataGridView1.CurrentRow
        myRowIndex = 0
        If myDataGridViewRow Is Nothing = False Then
            myRowIndex = myDataGridViewRow.Index
        End If

        FillDataGridView1(True)
        ' Setting CurrentCell fires CurrentCellChanged, which saves and runs UpDateAll for the
        ' row.
        If myRowIndex < DataGridView1.Rows.Count Then DataGridView1.CurrentCell = DataGridView1(0, myRowIndex)

    End Sub

#End Region

    ''' <summary>
    ''' Runs its scan only while the list is empty. It creates every non-abstract cTable subclass
    ''' through the object factory to read its TableName, leaving out tables named
    ''' "---UserTable---", and shows a wait cursor during the scan.
    ''' </summary>
    Private Sub CheckProgramDefinedTableNameListIsFilled()
        Dim myTable As cTable

        If m_ProgramDefinedTableNameList.Count > 0 Then Exit Sub
        Cursor = Cursors.WaitCursor
        For Each oneAssembly As System.Type In cObjectFactory.AssemblyList
            Dim oneType As System.Type
            'Get the class
            For Each oneType In System.Reflection.Assembly.GetAssembly(oneAssembly).GetTypes
                If oneType.IsAbstract = False Then
                    If oneType.IsSubclassOf(GetType(cTable)) Then
                        myTable = cObjectFactory.NewModelObject(oneType.FullName)
                        If StrComp(myTable.TableName, "---UserTable---") <> 0 Then
                            m_ProgramDefinedTableNameList.Add(myTable.TableName)
                        End If
                    End If
                End If
            Next oneType
        Next oneAssembly
        Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' The property grid goes first because UpdatePropertyGrid sets m_UserTableItemCollection,
    ''' which UpdateTreeView reads. The second grid is refilled only while its tab shows; otherwise
    ''' it is cleared and rebuilt when the tab is entered.
    ''' </summary>
    Private Sub UpDateAll()
        UpdatePropertyGrid()
        UpdateTreeView()
        If TabControl1.SelectedTab.Equals(TabControl1.TabPages("tabNames")) Then
            FillDataGridView2()
        Else
            DataGridView2.Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Every collection is unbound from the property grid, so at most the current table stays
    ''' bound. The current row's Tag is the collection index of the table to edit.
    ''' </summary>
    Private Sub UpdatePropertyGrid()
        'Turn off property grids
        Dim myDataGridViewRow As DataGridViewRow = DataGridView1.CurrentRow
        For Each oneItem As cUserTableItemCollection In m_UserTableDataCollection
            oneItem.BoundPropertyGrid = Nothing
        Next

        'Set items as needed 
        If myDataGridViewRow Is Nothing = False Then
            Dim myUserTableItemCollectionIndex As Integer = CInt(myDataGridViewRow.Tag)
            m_UserTableItemCollection = m_UserTableDataCollection(myUserTableItemCollectionIndex)
            m_UserTableItemCollection.SetAttributesForPropertyGrid("")
            m_UserTableItemCollection.BoundPropertyGrid = Me.PropertyGrid1
            Me.PropertyGrid1.SelectedObject = m_UserTableItemCollection

            Me.PropertyGrid1.Update()

        Else
            Me.PropertyGrid1.SelectedObject = Nothing
            Me.PropertyGrid1.Update()
        End If
    End Sub
    ''' <summary>
    ''' FillList does nothing when the collection already has items, so reselecting a table keeps
    ''' its list and selections. The data table and tree are then rebuilt from it.
    ''' </summary>
    Private Sub UpdateTreeView()
        Dim myDataTable As cDataTable = Nothing

        'Gets a list of aaaImportedTypes, aaaImportedTypes and properties from all assemblies
        FillList(m_UserTableItemCollection.GetUserTableClassTypeForTableDefinition, m_UserTableItemCollection)

        'Get the Users selection of properties to use
        FillDataTable(m_UserTableItemCollection, myDataTable)

        TriStateTreeView1.Nodes.Clear()
        TriStateTreeView1.FillTreeFromDataTable(myDataTable)

        'Expand all
        cmdExpandAll_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' A tri-state tree that builds its nodes from the layout FillDataTable produces, counts
    ''' checked leaves into the label and the root text, and shows the selected item's description
    ''' in the given RichTextBox. The constructor subscribes only to AfterSelect.
    ''' </summary>
    Private Class cTriStateTreeViewUserTable
        Inherits cTriStateTreeView

        Private m_PropertyCountLabel As ToolStripLabel
        Private m_RichTextBoxForDescription As RichTextBox
        ''' <summary>
        ''' The root's text before any count is appended. It is captured once per fill so repeated
        ''' recounts do not stack suffixes.
        ''' </summary>
        Private m_FirstNodeText As String

        Public Sub New()

            'Add handlers for required events but do not add for other events
            AddHandler Me.AfterSelect, AddressOf Me_AfterSelect

        End Sub
        Public Property PropertyCountLabel() As ToolStripLabel
            Get
                PropertyCountLabel = m_PropertyCountLabel
            End Get
            Set(ByVal Value As ToolStripLabel)
                m_PropertyCountLabel = Value
            End Set
        End Property
        Public Property RichTextBoxForDescription() As RichTextBox
            Get
                RichTextBoxForDescription = m_RichTextBoxForDescription
            End Get
            Set(ByVal Value As RichTextBox)
                m_RichTextBoxForDescription = Value
            End Set
        End Property
        ''' <summary>
        ''' Expects the layout made by FillDataTable: columns 0 to Count-2 hold the display path,
        ''' the last column holds the Yes/No selected flag, and each row's Tag holds its item. A
        ''' node is added at a level only when its text differs, ignoring case, from the text last
        ''' added at that level under the same parent, so rows sharing a path prefix must be consecutive. Example: rows
        ''' (T, Well, Depth), (T, Well, Name), (T, Site, Area) give root T, a branch Well holding
        ''' Depth and Name, and a branch Site holding Area.
        ''' </summary>
        Public Overrides Sub FillTreeFromDataTable(ByVal myDataTable2 As DataTable)
            Dim myDataTable As cDataTable = CType(myDataTable2, cDataTable)
            Dim myNode As TreeNode
            Dim myDataRow As cDataRow
            Dim myDataRow1 As DataRow
            Dim myIndex As Integer
            Dim myText As String
            Dim myTest As String
            Dim myArray() As String
            Dim myNewTextNode As TreeNode
            Dim myPreviousItemName() As String
            Dim myTestEmpty As Boolean

            'Clear list of property header texts
            m_FirstNodeText = ""

            'Return if no rows
            If myDataTable.Rows.Count = 0 Then Exit Sub

            'Create an array to store property names
            ReDim myPreviousItemName(myDataTable.Columns.Count - 2)
            myTestEmpty = False
            ' The base recount is held off while nodes are added and checked. It runs once after
            ' EndUpdate.
            m_SkipSelectedNodeCount = True

            'Create an array to store current node indices 
            ReDim m_CurrentNodeIndex(myDataTable.Columns.Count - 2)

            'Clear the tree
            Me.Nodes.Clear()
            Me.BeginUpdate()

            'Add the nodes
            'Only add new nodes if column items in the row 
            'Do not add if the value is blank.  Subsequent colums are assumed to be blank as well
            For Each myDataRow1 In myDataTable.Rows
                myDataRow = CType(myDataRow1, cDataRow)

                'Fill row if data above is different from data in the current cell
                'Otherwise, skip the row
                For myIndex = 0 To myDataTable.Columns.Count - 2
                    'SAFER:  Skip if no data exists in the cell
                    If IsDBNull(myDataRow(myIndex)) Then Continue For

                    'Here is the text to be added to the treeview
                    myText = CStr(myDataRow(myIndex))

                    ' For inherited-type entries, the text after "Inherited" is trimmed for
                    ' display. A leading "ZENLELIX." is then removed, followed by any listed
                    ' assembly's simple name and the character after it.
                    If myText.StartsWith("Inherited") Then
                        myText = myText.Substring("Inherited".Length).Trim
                        If myText.StartsWith("ZENLELIX.") Then
                            myText = myText.Substring("ZENLELIX.".Length)
                            For Each myAssembly As System.Type In cObjectFactory.AssemblyList
                                myArray = System.Reflection.Assembly.GetAssembly(myAssembly).ToString.Split(","c)
                                myTest = myArray(0)
                                If myText.StartsWith(myTest) Then
                                    myText = myText.Substring(myTest.Length + 1)
                                End If
                            Next
                        End If
                    End If

                    ' The first text seen at a level always creates a node. Level 0 is the root,
                    ' which gets no check state.
                    If StrComp(myPreviousItemName(myIndex), "") = 0 Then
                        '@@ Here if this is the first item added to this node level

                        'Store the current item (the first one that didn't get added) name 
                        myPreviousItemName(myIndex) = myText

                        'Add to treeview
                        If myIndex = 0 Then
                            'Root node
                            myNewTextNode = New TreeNode(myText)
                            myNewTextNode.Tag = myDataRow.Tag
                            m_CurrentNodeIndex(myIndex) = Me.Nodes.Add(myNewTextNode)
                        Else
                            'Not the root node
                            myNode = GetNode(myIndex)
                            myNewTextNode = New TreeNode(myText)
                            myNewTextNode.Tag = myDataRow.Tag
                            m_CurrentNodeIndex(myIndex) = myNode.Nodes.Add(myNewTextNode)

                            'set the check node value
                            myTestEmpty = IsDBNull(myDataRow(myIndex + 1))
                            If myIndex = myDataTable.Columns.Count - 2 Or myTestEmpty Then
                                If StrComp(CStr(myDataRow(myDataTable.Columns.Count - 1)), fFormBaseZero.DBYesNo(True), CompareMethod.Text) = 0 Then
                                    myNode.Nodes(m_CurrentNodeIndex(myIndex)).Checked = True
                                Else
                                    tmpNode = myNode
                                    Me_AfterCheck(Nothing, Nothing)
                                    tmpNode = Nothing
                                End If
                            End If
                        End If
                    ElseIf StrComp(myText, myPreviousItemName(myIndex), CompareMethod.Text) <> 0 AndAlso StrComp(Trim(myText), "") <> 0 Then
                        '@@ Here this is not the first item added to this node level
                        'but the text is different from the item previously added,
                        'so we have a new node to add at the level

                        'Store the current item (the first one that didn't get added) name 
                        myPreviousItemName(myIndex) = myText
                        ' Starting a new branch clears the remembered text of every deeper level,
                        ' so children under it are added even when their text matches a cousin's.
                        ' Example: rows (T, Well, Name) then (T, Site, Name) add the second Name
                        ' under Site.
                        For myLevel As Integer = myIndex + 1 To myPreviousItemName.Length - 1
                            myPreviousItemName(myLevel) = ""
                        Next

                        'Add to treeview
                        myNode = GetNode(myIndex)
                        myNewTextNode = New TreeNode(myText)
                        myNewTextNode.Tag = myDataRow.Tag
                        m_CurrentNodeIndex(myIndex) = myNode.Nodes.Add(myNewTextNode)

                        'set the check node value
                        myTestEmpty = IsDBNull(myDataRow(myIndex + 1))
                        If myIndex = myDataTable.Columns.Count - 2 Or myTestEmpty Then
                            If StrComp(CStr(myDataRow(myDataTable.Columns.Count - 1)), fFormBaseZero.DBYesNo(True), CompareMethod.Text) = 0 Then
                                myNode.Nodes(m_CurrentNodeIndex(myIndex)).Checked = True
                            Else
                                tmpNode = myNode
                                Me_AfterCheck(Nothing, Nothing)
                                tmpNode = Nothing
                            End If
                        End If
                    End If
                Next 'myIndex = 0 To myDataTable.Columns.Count - 2
            Next 'myDataRow = ...
            Me.EndUpdate()

            'Count selected properties
            m_LastNodeLevel = myDataTable.Columns.Count - 2

            'Turn events back on
            m_SkipSelectedNodeCount = False
            SetSelectedNodeCount()
            SetNodeColor()

        End Sub

        ''' <summary>
        ''' Counts leaves under the first root node and writes the totals to the label and to the
        ''' root text, such as "T  (3 of 10 properties selected)".
        ''' </summary>
        Protected Overrides Sub SetSelectedNodeCount()
            Dim numberSelected As Integer
            Dim numberTotal As Integer

            If Me.Nodes.Count > 0 Then
                'Store the name of the text to display as the root node
                If StrComp(m_FirstNodeText, "") = 0 Then m_FirstNodeText = Me.Nodes(0).Text

                'Count properties
                numberSelected = 0
                numberTotal = 0
                NodeCount(Nodes(0), numberSelected, numberTotal)
                SetPropertyCountLabel(numberSelected, numberTotal)

                Me.Nodes(0).Text = m_FirstNodeText & Space(2) & "(" & numberSelected & Space(1) & cI18N.GT("of") & Space(1) & numberTotal & Space(1) & cI18N.GT("properties selected") & ")"
            End If

        End Sub
        ''' <summary>
        ''' Only nodes without children are counted, so branch nodes never add to the totals.
        ''' </summary>
        Private Sub NodeCount(ByVal oneNode As TreeNode, ByRef numberSelected As Integer, ByRef numberTotal As Integer)

            For Each newNode As TreeNode In oneNode.Nodes
                If newNode.Nodes Is Nothing = False And newNode.Nodes.Count > 0 Then
                    NodeCount(newNode, numberSelected, numberTotal)
                Else
                    'Here if at a lowest level node
                    numberTotal = numberTotal + 1
                    If newNode.Checked Then numberSelected = numberSelected + 1
                End If
            Next

        End Sub
        ''' <summary>
        ''' The root and every branch node get the hot-track colour; leaves keep the default colour,
        ''' so the properties stand out.
        ''' </summary>
        Private Sub SetNodeColor()
            If Me.Nodes.Count = 0 Then Exit Sub
            Nodes(0).ForeColor = SystemColors.HotTrack
            SetNodeColor(Nodes(0))
        End Sub
        Private Sub SetNodeColor(ByVal oneNode As TreeNode)

            For Each newNode As TreeNode In oneNode.Nodes
                If newNode.Nodes Is Nothing = False And newNode.Nodes.Count > 0 Then
                    newNode.ForeColor = SystemColors.HotTrack
                    SetNodeColor(newNode)
                End If
            Next

        End Sub

        Private Sub Me_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
            ShowDescription(e.Node)
        End Sub

        ''' <summary>
        ''' Every node carries its row's item in its Tag, including roots and branches, so the
        ''' presence of children decides what is shown. A leaf shows its default field name in bold
        ''' and its description below. Any other node shows a translated note saying it cannot be a
        ''' table column.
        ''' </summary>
        Public Sub ShowDescription(ByVal myNode As TreeNode)
            Dim oneFont As Font
            Dim myIndex As Integer
            Dim myText As String
            Dim myUserTableItem As cUserTableItem

            RichTextBoxForDescription.Clear()

            myUserTableItem = TryCast(myNode.Tag, cUserTableItem)
            If myUserTableItem Is Nothing = False Then
                'here if determined that the item is linked to the userTableItemCollection
                If myNode.Nodes Is Nothing OrElse myNode.Nodes.Count = 0 Then
                    'here if it is a final node
                    myIndex = 0
                    oneFont = New Font(RichTextBoxForDescription.Font.FontFamily, RichTextBoxForDescription.Font.SizeInPoints, FontStyle.Bold, GraphicsUnit.Point)
                    RichTextBoxForDescription.Select(myIndex, 0)
                    RichTextBoxForDescription.SelectionFont = oneFont
                    myText = myUserTableItem.DefaultFieldName & ControlChars.CrLf
                    RichTextBoxForDescription.SelectedText = myText
                    myIndex = myIndex + myText.Length

                    oneFont = New Font(RichTextBoxForDescription.Font.FontFamily, RichTextBoxForDescription.Font.SizeInPoints, FontStyle.Regular, GraphicsUnit.Point)
                    RichTextBoxForDescription.Select(myIndex, 0)
                    RichTextBoxForDescription.SelectionFont = oneFont
                    myText = myUserTableItem.Description
                    RichTextBoxForDescription.SelectedText = myText
                    Exit Sub
                End If
            End If

            'Here for all other cases
            myIndex = 0
            oneFont = New Font(RichTextBoxForDescription.Font.FontFamily, RichTextBoxForDescription.Font.SizeInPoints, FontStyle.Bold, GraphicsUnit.Point)
            RichTextBoxForDescription.Select(myIndex, 0)
            RichTextBoxForDescription.SelectionFont = oneFont
            myText = cI18N.GT("Note") & ":" & ControlChars.CrLf
            RichTextBoxForDescription.SelectedText = myText
            myIndex = myIndex + myText.Length

            oneFont = New Font(RichTextBoxForDescription.Font.FontFamily, RichTextBoxForDescription.Font.SizeInPoints, FontStyle.Regular, GraphicsUnit.Point)
            RichTextBoxForDescription.Select(myIndex, 0)
            RichTextBoxForDescription.SelectionFont = oneFont
            myText = cI18N.GT("The selected item in the tree is not a property that can be shown in a user table.")
            RichTextBoxForDescription.SelectedText = myText


        End Sub
        ''' <summary>
        ''' Does nothing until the form has supplied a label.
        ''' </summary>
        Public Sub SetPropertyCountLabel(ByVal numberSelected As Integer, ByVal numberTotal As Integer)
            If Not PropertyCountLabel Is Nothing Then
                PropertyCountLabel.Text = CStr(numberSelected) & Space(1) & cI18N.GT("of") & Space(1) & CStr(numberTotal)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Options for the Field Name Options drop-down, numbered from 1, so the 0 that an unknown text
    ''' yields matches none of them.
    ''' </summary>
    Private Enum eFieldNameOption
        <cDescription("Verify Field Names")> VerifyNames = 1
        <cDescription("Set to Default Field Names")> DefaultNames = 2
        <cDescription("Set to Unique Field Names")> UniqueNames = 3
    End Enum
    ''' <summary>
    ''' The attribute used as &lt;cDescription&gt; on the enum above. Its constructor passes the
    ''' text to cDescriptionAttributeBase, and MyType reports fUserTable to that base.
    ''' </summary>
    Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(fUserTable)
            End Get
        End Property
    End Class

End Class
