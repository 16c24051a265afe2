' Provides a base editor form that lists the live items of a collection in a read-only grid and
' edits the selected item in a property grid, with toolbar commands to add, copy, delete, reorder,
' reset and view tables. Each grid row's Tag holds the item's collection index, and every handler
' maps rows back to items through that Tag, never through the row position. Loading runs the
' toolbar setup, then the subclass's InitializeForm, then column setup and the first grid fill,
' then binding of the current row. Changing rows validates the item being left with CheckSelf and
' snapshots the new item so its edits can be reset. Structural changes are recorded in UndoGroup,
' and pending per-item edits are handed to it when the form closes with OK or Cancel.
Imports System.Text
Imports System.ComponentModel
#Region "Classes"
''' <summary>
''' Base class for defining items using a datagrid and a property grid for items.
''' </summary>
Partial Public Class fDefineBase
    Implements IPropGrid

#Region "Class Attributes"
    ''' <summary>
    ''' Collection being edited; every Tag value in the grid is an index into it.
    ''' </summary>
    Protected m_BaseCollection As IBaseCollection
    ''' <summary>
    ''' Type instantiated with default values when the Add button creates a new item.
    ''' </summary>
    Protected m_DefaultType As Type
    ''' <summary>
    ''' While True, CurrentCellChanged returns at once, so rebuilding the rows in FillDataGrid does
    ''' not validate or rebind items row by row.
    ''' </summary>
    Protected m_SkipPropertyGridUpdate As Boolean = False
    ''' <summary>
    ''' While True, CheckSelf returns True without validating, so UpdateDataGridView1 can reselect a
    ''' row without showing message dialogs.
    ''' </summary>
    Protected m_SkipCheckSelf As Boolean = False
    ''' <summary>
    ''' Collection index of the item bound to the property grid, or -1 when no row is current.
    ''' </summary>
    Protected m_CurrentIndex As Integer
    ''' <summary>
    ''' True when the model is not locked or the collection allows changes on a locked model; it
    ''' gates the add, copy, delete, reset and move buttons.
    ''' </summary>
    Protected m_EditOK As Boolean
    Protected m_SaveOriginalFormHeight As Integer
    ''' <summary>
    ''' Set to True only for the duration of FillDataGrid.
    ''' </summary>
    Protected m_FillingDatagrid As Boolean = False
    Protected m_picBoxVisible As Boolean = False
    ''' <summary>
    ''' Grid row positions of the selected rows in ascending order, rebuilt by FillSelectedIndices.
    ''' </summary>
    Protected m_SelectedIndices() As Integer
    ''' <summary>
    ''' Grid row of an item that failed CheckSelf; the next SelectionChanged moves the current cell
    ''' back to it and resets this to -1.
    ''' </summary>
    Private m_CheckSelfErrorRow As Integer = -1
    Protected m_CanNotDeleteLastDataGridViewItem As Boolean = False
    ''' <summary>
    ''' Holds the snapshot taken before the current item is edited and the pending modify records
    ''' that are later moved into UndoGroup.
    ''' </summary>
    Protected m_ResetChanges As New cResetChanges
    ''' <summary>
    ''' When this or TableDisplayTypeUserDefined is set before loading, SetToolStrip1 adds the table
    ''' button, and both are passed to DisplayTables.
    ''' </summary>
    Public TableDisplayTypeProgramDefined As Type = Nothing
    ''' <summary>
    ''' Nothing here is the enum's zero value, so only a non-zero table type counts as set.
    ''' </summary>
    Public TableDisplayTypeUserDefined As cUserTableItemCollection.eTableType = Nothing
#End Region 'Class Attributes

#Region "ToolStrips"
    Protected m_PropertyGridToolStrip As ToolStrip
    Protected separator1 As ToolStripSeparator
    Protected WithEvents cmdResetChanges As ToolStripButton
    Protected WithEvents cmdResetDefaults As ToolStripButton
#End Region 'ToolStrips

#Region "Initialization"
    ''' <summary>
    ''' True only while InitializeComponent runs, so the splitter handlers ignore the layout events
    ''' the designer code raises.
    ''' </summary>
    Private m_IsInitializeComponent As Boolean = False
#End Region 'Initialization

    ''' <summary>
    ''' The parameterless form exists for the designer; at run time it throws unless the application
    ''' has set SkipModelCheck, because no collection is supplied.
    ''' </summary>
    Public Sub New()

        MyBase.New(Nothing)

        m_IsInitializeComponent = True
        InitializeComponent()
        m_IsInitializeComponent = False
        If Not Me.DesignMode AndAlso Not xApplication.SkipModelCheck Then
            Throw New cException(cException.eType.ProgramBug, "All forms inheriting from fDefineBase must use custom constructors to pass a model in.") 'Do not translate
        End If

    End Sub

    ''' <summary>
    ''' The collection's model is passed to the base form, so baseCollection must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal baseCollection As IBaseCollection)
        MyBase.New(baseCollection.Model)

        m_IsInitializeComponent = True
        InitializeComponent()
        m_IsInitializeComponent = False

        m_BaseCollection = baseCollection

    End Sub

#Region "Form Initialization"
    ''' <summary>
    ''' All setup is skipped in design mode, because it needs the collection and model. The toolbars
    ''' are built before InitializeForm so subclasses can adjust their buttons there.
    ''' </summary>
    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        If Not Me.DesignMode Then
            SetToolStripInPropertyGrid()
            SetToolStrip1()
            SetToolStrip3()
            CenterForm(True, False)
            m_SaveOriginalFormHeight = Me.Height
            ' Despite its name, this flag holds whether the model is locked.
            Dim hasCurrentModel As Boolean = False 'Don't want to allow editting when locked except for user defined tables
            If Model IsNot Nothing Then
                hasCurrentModel = Model.IsLocked
            End If
            m_EditOK = Not hasCurrentModel Or m_BaseCollection.UserCanChangeItemWhenModelIsLocked
            InitializeForm()
            m_UndoText = Me.Text

            Dim uG As cUndoGroup = MyBase.UndoGroup 'To force initialization

            ' FillDataGrid sets the current cell while CurrentCellChanged is suppressed. The
            ' handler is therefore called once by hand so the first row is validated, highlighted
            ' and bound to the property grid.
            InitializeDataGrid()
            If DataGridView1.Rows.Count > 0 Then
                DataGridView1_CurrentCellChanged(Nothing, Nothing)
            End If
            ' Takes the first reset snapshot of the current item before the user can edit it.
            SaveCurrentRowForResetChanges()
            SetTheme()
            SetFormSize()
        End If

    End Sub
    ''' <summary>
    ''' Reuses the PropertyGrid's own internal ToolStrip, which is found among its child controls,
    ''' and replaces its built-in buttons with the collapse/expand drop-down and the two reset
    ''' buttons.
    ''' </summary>
    Protected Overridable Sub SetToolStripInPropertyGrid()
        PropertyGrid1.ToolbarVisible = True
        PropertyGrid1.LargeButtons = False
        For Each c As Control In PropertyGrid1.Controls
            If TypeOf c Is ToolStrip Then
                m_PropertyGridToolStrip = CType(c, ToolStrip)
                Exit For
            End If
        Next
        m_PropertyGridToolStrip.CanOverflow = True
        m_PropertyGridToolStrip.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
        m_PropertyGridToolStrip.Items.Clear()

        cmdCollapseExpand = New ToolStripDropDownButton
        cmdCollapseExpand.Name = "cmdCollapseExpand"
        cmdCollapseExpand.Image = My.Resources.tsExpandCollapse 'ExpandCollapse
        cmdCollapseExpand.ToolTipText = cI18N.GT("Toggles between 'Collapse All', 'Expand to Defaults' and 'Expand All'", "fDefineBase")
        cmdCollapseExpand.DropDownItems.Add(m_CollapseAll)
        cmdCollapseExpand.DropDownItems.Add(m_ExpandToDefaults)
        cmdCollapseExpand.DropDownItems.Add(m_ExpandAll)
        CType(cmdCollapseExpand.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
        m_PropertyGridToolStrip.Items.Add(cmdCollapseExpand)

        separator1 = New ToolStripSeparator
        m_PropertyGridToolStrip.Items.Add(separator1)
        cmdResetChanges = New ToolStripButton
        cmdResetChanges.Name = "cmdResetChanges"
        cmdResetChanges.Image = My.Resources.tsResetCurrentChanges 'ResetCurrentChanges  ResetCurrentChanges
        cmdResetChanges.ToolTipText = cI18N.GT("Reset changes to item since form was opened", "fDefineBase")
        m_PropertyGridToolStrip.Items.Add(cmdResetChanges)

        cmdResetDefaults = New ToolStripButton
        cmdResetDefaults.Name = "cmdResetDefaults"
        cmdResetDefaults.Image = My.Resources.tsResetToDefaults  'ResetToDefaults
        cmdResetDefaults.ToolTipText = cI18N.GT("Reset item to its default values", "fDefineBase")
        m_PropertyGridToolStrip.Items.Add(cmdResetDefaults)

        SetToolStripImageTransparentColorToWhite(m_PropertyGridToolStrip)

    End Sub
    Protected WithEvents cmdAdd As ToolStripButton
    Protected WithEvents cmdAddDropDown As ToolStripDropDownButton
    Protected WithEvents cmdAddCopy As ToolStripButton
    Protected WithEvents cmdDelete As ToolStripButton
    Protected separator2 As ToolStripSeparator
    Protected WithEvents cmdMoveUp As ToolStripButton
    Protected WithEvents cmdMoveDown As ToolStripButton
    Protected separator3 As ToolStripSeparator
    Protected WithEvents cmdTables As ToolStripButton
    Protected WithEvents cmdResetFormLayout As ToolStripButton
    ''' <summary>
    ''' Builds the main toolbar. The drop-down Add button starts hidden for subclasses that offer
    ''' several item types. The table button is added only when a table display type was set before
    ''' loading, so cmdTables stays Nothing otherwise.
    ''' </summary>
    Protected Sub SetToolStrip1()

        cmdAdd = New ToolStripButton
        cmdAdd.Name = "cmdAdd"
        cmdAdd.Image = My.Resources.tsAdd 'Add
        cmdAdd.ToolTipText = cI18N.GT("Add a new item", "fDefineBase")
        ToolStrip1.Items.Add(cmdAdd)

        cmdAddDropDown = New ToolStripDropDownButton
        cmdAddDropDown.Name = "cmdAddDropDown"
        cmdAddDropDown.Image = My.Resources.tsAdd  'Add
        cmdAddDropDown.ToolTipText = cI18N.GT("Add a new item", "fDefineBase")
        CType(cmdAddDropDown.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
        ToolStrip1.Items.Add(cmdAddDropDown)
        cmdAddDropDown.Visible = False

        cmdAddCopy = New ToolStripButton
        cmdAddCopy.Name = "cmdAddCopy"
        cmdAddCopy.Image = My.Resources.tsAddCopy 'AddCopy
        cmdAddCopy.ToolTipText = cI18N.GT("Add a copy of the selected item", "fDefineBase")
        ToolStrip1.Items.Add(cmdAddCopy)

        cmdDelete = New ToolStripButton
        cmdDelete.Name = "cmdDelete"
        cmdDelete.Image = My.Resources.tsApplyDelete 'ApplyDelete
        cmdDelete.ToolTipText = cI18N.GT("Delete the selected item", "fDefineBase")
        ToolStrip1.Items.Add(cmdDelete)

        separator2 = New ToolStripSeparator
        ToolStrip1.Items.Add(separator2)

        cmdMoveUp = New ToolStripButton
        cmdMoveUp.Name = "cmdMoveUp"
        cmdMoveUp.Image = My.Resources.tsMoveUp 'MoveUp2
        cmdMoveUp.ToolTipText = cI18N.GT("Move selected items up in table", "fDefineBase")
        ToolStrip1.Items.Add(cmdMoveUp)

        cmdMoveDown = New ToolStripButton
        cmdMoveDown.Name = "cmdMoveDown"
        cmdMoveDown.Image = My.Resources.tsMoveDown  'MoveDown2
        cmdMoveDown.ToolTipText = cI18N.GT("Move selected items down in table", "fDefineBase")
        ToolStrip1.Items.Add(cmdMoveDown)

        If TableDisplayTypeProgramDefined IsNot Nothing Or TableDisplayTypeUserDefined <> Nothing Then
            separator3 = New ToolStripSeparator
            ToolStrip1.Items.Add(separator3)
            cmdTables = New ToolStripButton
            cmdTables.Name = "cmdTables"
            cmdTables.Image = My.Resources.tsTable 'Table
            cmdTables.ToolTipText = cI18N.GT("Display definition tables", "fDefineBase")
            ToolStrip1.Items.Add(cmdTables)
        End If

        cmdResetFormLayout = New ToolStripButton
        cmdResetFormLayout.Name = "cmdResetFormLayout"
        cmdResetFormLayout.Image = My.Resources.tsResetFormToDefaultLayout 'ResetFormToDefaultLayout
        cmdResetFormLayout.ToolTipText = cI18N.GT("Reset form location and size to default", "fDefineBase")
        ' Right alignment keeps the layout button apart from the item commands.
        cmdResetFormLayout.Alignment = ToolStripItemAlignment.Right
        ToolStrip1.Items.Add(cmdResetFormLayout)

    End Sub
    Protected cmdOK As cZenleLixToolStripButton
    Protected cmdCancel As cZenleLixToolStripButton
    ''' <summary>
    ''' The OK and Cancel buttons are created by a shared helper and wired directly to cmdOK_Click
    ''' and cmdCancel_Click rather than through Handles clauses.
    ''' </summary>
    Protected Sub SetToolStrip3()

        AddZenleLixToolStripOKandCancelButtons(ToolStrip3, AddressOf cmdOK_Click, AddressOf cmdCancel_Click, cmdOK, cmdCancel)

    End Sub
    Protected Overridable Sub SetFormSize()

        SetFormSize(False)

    End Sub
    ''' <summary>
    ''' When the picture box is hidden, its split panel collapses and the width and splitter are set
    ''' from base sizes scaled for DPI, for example 400 * 1.5 = 600 pixels wide at 150 percent.
    ''' SetFormInitialSettings then runs unless the caller asks to skip it.
    ''' </summary>
    Protected Sub SetFormSize(ByVal skipInitialSettings As Boolean)
        If Not m_picBoxVisible Then
            Me.SplitContainer2.Panel2Collapsed = True
            Me.Width = CType(400 * dpiScaleX, Integer)
            SplitContainer1.SplitterDistance = CType(160 * dpi_ScaleY, Integer)
        End If
        If Not skipInitialSettings Then
            SetFormInitialSettings()
        End If
    End Sub
    Protected ReadOnly Property Collection() As IBaseCollection
        Get
            Return m_BaseCollection
        End Get
    End Property
    ''' <summary>
    ''' Returns a dummy group, created once per form instance, when the collection is not a model
    ''' object, so add, delete and edit records do not go to the model's undo history.
    ''' </summary>
    Protected Overrides ReadOnly Property UndoGroup() As cUndoGroup
        Get
            Static dummyUndoGroup As New cUndoGroupDummy
            If m_BaseCollection.IsModelObject Then
                Return MyBase.UndoGroup
            Else
                Return dummyUndoGroup
            End If
        End Get
    End Property
    ''' <summary>
    ''' Subclasses must override this to add columns, set m_DefaultType and prepare the form.
    ''' Calling the base version throws.
    ''' </summary>
    Protected Overridable Sub InitializeForm()
        Throw New cException(cException.eType.ProgramCustomization, "All forms inherting from fDefineBase must implement InitializeForm().")
    End Sub 'InitializeForm
    ''' <summary>
    ''' Configures the grid and its columns, then fills it. Columns are read-only and not sortable,
    ''' so grid order always follows collection order, which the move buttons rely on.
    ''' </summary>
    Protected Overridable Sub InitializeDataGrid()
        With DataGridView1
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = True
            .AllowUserToResizeRows = False
            .AllowDrop = False
            .BackgroundColor = .DefaultCellStyle.BackColor
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            .ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            ' The last setting wins, so columns share the width by their FillWeight as set in
            ' AddDataGridColumn.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersWidth = CType(30 * dpiScaleX, Integer)
            ' Makes each new row four pixels shorter than the template default for a more compact
            ' list.
            .RowTemplate.Height = .RowTemplate.Height - 4
        End With

        For i As Integer = 0 To DataGridView1.Columns.Count - 1
            With DataGridView1.Columns(i)
                .DefaultCellStyle.ForeColor = SystemColors.WindowText
                .SortMode = DataGridViewColumnSortMode.NotSortable
                .ReadOnly = True
                ' The color column is found by name without regard to case. Only its index is
                ' kept, and HighlightRow uses it.
                If StrComp(.Name, "txtColor", CompareMethod.Text) = 0 Then m_ColorColumn = i
            End With
        Next

        ' With a color column, row-header selection lets HighlightRow select every cell except the
        ' color cell, so its back color stays visible. Otherwise whole rows are selected.
        If m_ColorColumn >= 0 Then
            DataGridView1.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        Else
            DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        End If
        FillDataGrid(False)
    End Sub
#End Region 'Form Initialization

#Region "ToolStrip Handlers"
    ''' <summary>
    ''' OK is refused while the current item fails CheckSelf. Otherwise pending edit records are
    ''' moved into UndoGroup before the undo check and the close.
    ''' </summary>
    Public Overridable Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Not CheckSelf() Then Exit Sub
        m_ResetChanges.AddToUndoGroup(UndoGroup)
        CheckUndoForOK()
        DoFormOK()
    End Sub 'cmdOK_Click
    ''' <summary>
    ''' Cancel skips validation but still moves pending edit records into UndoGroup first, so the
    ''' cancel undo check sees them.
    ''' </summary>
    Public Overridable Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        m_ResetChanges.AddToUndoGroup(UndoGroup)
        CheckUndoForCancel()
        DoFormCancelled()
    End Sub 'cmdCancel_Click
#Region "cmdAdd, cmdAddDropDown, cmdAddCopy, cmdDelete, cmdMaxNumberOfWarnings, cmdTables, cmdMoveUp, cmdMoveDown"
    ''' <summary>
    ''' Creates a default item of m_DefaultType through an undo record, refills the grid and makes
    ''' the last row current.
    ''' </summary>
    Public Overridable Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        Dim newObject As cModelBase = cObjectFactory.NewModelObjectDefault(m_DefaultType)
        Dim index As Integer
        UndoGroup.Add(New cUndoAdd(m_BaseCollection, newObject, index))
        FillDataGrid(False)
        ' If the last row is already current, setting CurrentCell raises no event, so the handler
        ' is called directly to bind the new item.
        If DataGridView1.CurrentCell IsNot Nothing AndAlso DataGridView1.CurrentCell.Equals(DataGridView1.Item(0, DataGridView1.Rows.Count - 1)) Then
            DataGridView1_CurrentCellChanged(Nothing, Nothing)
        Else
            DataGridView1.CurrentCell = DataGridView1.Item(0, DataGridView1.Rows.Count - 1)
        End If
        SetButtons()
    End Sub 'cmdAdd_Click
    Public Overridable Sub cmdAddDropDown_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmdAddDropDown.DropDownItemClicked

    End Sub
    ''' <summary>
    ''' Clones the item behind the current row, found through its Tag, and appends it through the
    ''' same add-then-select-last-row sequence as cmdAdd_Click.
    ''' </summary>
    Public Overridable Sub cmdAddCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddCopy.Click
        If DataGridView1.CurrentCell Is Nothing Then Exit Sub
        Dim index As Integer
        Dim newModelObject As cModelBase
        Dim tempIndex As Integer = CType(DataGridView1.CurrentRow.Tag, Integer)
        newModelObject = cObjectFactory.Clone(m_BaseCollection.Item(tempIndex))
        UndoGroup.Add(New cUndoAdd(m_BaseCollection, newModelObject, index))
        FillDataGrid(False)
        If DataGridView1.CurrentCell IsNot Nothing AndAlso DataGridView1.CurrentCell.Equals(DataGridView1.Item(0, DataGridView1.Rows.Count - 1)) Then
            DataGridView1_CurrentCellChanged(Nothing, Nothing)
        Else
            DataGridView1.CurrentCell = DataGridView1.Item(0, DataGridView1.Rows.Count - 1)
        End If
        SetButtons()
    End Sub 'cmdAddCopy_Click
    ''' <summary>
    ''' Deletes the selected rows after confirmation. Items whose OKToDelete is False are kept, and
    ''' their messages are shown. At least one row must stay unselected, so the grid can never be
    ''' emptied through this button.
    ''' </summary>
    Public Overridable Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If DataGridView1.CurrentCell Is Nothing Then Exit Sub
        If Not FillSelectedIndices() Then
            Exit Sub
        End If
        If m_SelectedIndices.Count = DataGridView1.Rows.Count Then
            Dim message As New StringBuilder
            message.Append(cI18N.GT("Can not delete the last defined function function.", Me.Name))
            message.Append(Space(2))
            message.Append(cI18N.GT("Please deselect at least one function.", Me.Name))
            cPgmMsgBox.Display(message.ToString, MsgBoxStyle.Exclamation, , False)
            Exit Sub
        End If
        If cPgmMsgBox.Display(cI18N.GT("OK to delete selected items?", "fDefineBase"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then Exit Sub

        If Model IsNot Nothing Then Model.Messages.Clear()
        ' This is a grid row position, used after deletion to keep the cursor at the same place.
        Dim currentIndex As Integer = DataGridView1.CurrentCell.RowIndex
        Dim CanNotDeleteIndices As List(Of Integer) = New List(Of Integer)
        Dim gotOneCanNotDelete As Boolean = False
        ' OKToDelete may add messages to the model. They were cleared just above, so any left now
        ' belong to this check.
        For Each ind As Integer In m_SelectedIndices
            If Not m_BaseCollection(CType(DataGridView1.Rows(ind).Tag, Integer)).OKToDelete Then
                CanNotDeleteIndices.Add(ind)
                gotOneCanNotDelete = True
            End If
        Next
        If gotOneCanNotDelete Then
            Dim displayMessages As Boolean = False
            ' Without a model the dialog is always shown when any item refuses deletion.
            If Model IsNot Nothing Then
                If Model.Messages.Count > 0 Then displayMessages = True
            Else
                displayMessages = True
            End If
            If displayMessages Then
                Dim frm As New fMessagesForOKToDelete(Model)
                frm.Text = cI18N.GT("Can Not Delete Item", "fDefineBase")
                frm.ShowDialog()
                frm.Dispose()
            End If
        End If
        ' Rows are removed from the highest position down so earlier removals do not shift
        ' positions still to be visited. For selected rows 1 and 3, row 3 is removed first and row
        ' 1 still means the same row.
        Array.Reverse(m_SelectedIndices)
        For Each index As Integer In m_SelectedIndices
            If Not CanNotDeleteIndices.Contains(index) Then
                ' The undo record takes the collection index from the Tag before the row is
                ' removed from the grid.
                UndoGroup.Add(New cUndoKill(m_BaseCollection, CType(DataGridView1.Rows(index).Tag, Integer)))
                DataGridView1.Rows.RemoveAt(index)
            End If
        Next

        ' Keeps the cursor at the old row position if it still exists, falls back to the last row,
        ' and clears it when the grid is empty. For example, with 5 rows, current row 4, and rows
        ' 3 and 4 deleted, 3 rows remain, so row 2 becomes current.
        If DataGridView1.Rows.Count >= currentIndex + 1 Then DataGridView1.CurrentCell = DataGridView1.Item(0, currentIndex) _
        Else If DataGridView1.Rows.Count > 0 Then DataGridView1.CurrentCell = DataGridView1.Item(0, DataGridView1.Rows.Count - 1) _
        Else DataGridView1.CurrentCell = Nothing
        SetButtons()

        'Special cases for items that could be added automatically in GetCount for datagridview to give
        'the deleted item typically the its default real or virtual name. If they are added back then make sure they are
        'removed from the current list.
        CheckSpecialItemsForDelete()

        UpdatePropertyGrid()

    End Sub 'cmdDelete_Click
    ''' <summary>
    ''' Hook for subclasses whose collections can re-add default items during deletion; the base
    ''' does nothing.
    ''' </summary>
    Protected Overridable Sub CheckSpecialItemsForDelete()
    End Sub
    ''' <summary>
    ''' Shows the definition tables for the model and then rebuilds the grid, since tables can
    ''' change the collection. The previous item is reselected by its collection index if it is
    ''' still in range and alive.
    ''' </summary>
    Public Overridable Sub cmdTables_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTables.Click

        ' Without a model there are no tables to show, so the button is disabled for the rest of
        ' the session.
        If Model Is Nothing Then
            cmdTables.Enabled = False
            Exit Sub
        End If

        Dim theItem As Integer = -1
        If DataGridView1.CurrentRow IsNot Nothing Then theItem = CType(DataGridView1.CurrentRow.Tag, Integer)
        ' Pending edits are moved into UndoGroup before the tables dialog is opened with the undo
        ' delegate.
        m_ResetChanges.AddToUndoGroup(UndoGroup)

        Dim T As New cTableCollection
        T.Container = Model
        T.DisplayTables(TableDisplayTypeProgramDefined, TableDisplayTypeUserDefined, UndoGroupDelegate, False)
        FillDataGrid(False)
        If theItem >= 0 AndAlso m_BaseCollection.InRangeAndAlive(theItem) Then
            For Each row As DataGridViewRow In DataGridView1.Rows
                If CType(row.Tag, Integer) = theItem Then
                    DataGridView1.CurrentCell = DataGridView1.Item(0, row.Index)
                    Exit For
                End If
            Next
        End If
    End Sub
    Private Sub cmdMoveUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMoveUp.Click
        MoveRows(True)
    End Sub
    Private Sub cmdMoveDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMoveDown.Click
        MoveRows(False)
    End Sub
    ''' <summary>
    ''' Moves each selected row one step by swapping it with its neighbour. For a downward move the
    ''' list is reversed so the lowest row is swapped first and does not swap into a row that is
    ''' still to be moved.
    ''' </summary>
    Protected Overridable Sub MoveRows(ByVal moveUp As Boolean)
        If Not FillSelectedIndices() Then
            Exit Sub
        End If

        Dim increment As Integer = CType(IIf(moveUp, -1, +1), Integer)
        If Not moveUp Then Array.Reverse(m_SelectedIndices)
        FlipIndices(increment)
        UpdateSelectionAfterMove(increment)

    End Sub
    ''' <summary>
    ''' Swaps each listed row with the row at u + increment, both in the collection (by Tag) and in
    ''' the grid cell values. Tags stay on their rows, which works because a swap exchanges the
    ''' collection slots those Tags name. Moving rows 2 and 3 up swaps 2 with 1, then 3 with 2, so
    ''' the block ends at rows 1 and 2. The move buttons are disabled at the edges, so d stays
    ''' inside the grid.
    ''' </summary>
    Protected Overridable Sub FlipIndices(ByVal increment As Integer)
        Dim mySelectedIndices() As Integer = cObjectFactory.Clone(m_SelectedIndices)
        Dim i, j, u, d As Integer
        Dim temp As Object
        For Each u In mySelectedIndices
            d = u + increment
            i = CType(DataGridView1.Rows(u).Tag, Integer)
            j = CType(DataGridView1.Rows(d).Tag, Integer)
            Collection.Flip(i, j)
            For c As Integer = 0 To DataGridView1.Columns.Count - 1
                temp = DataGridView1(c, u).Value
                DataGridView1(c, u).Value = DataGridView1(c, d).Value
                DataGridView1(c, d).Value = temp
            Next
        Next
    End Sub
    ''' <summary>
    ''' Only values were swapped, so the selection flags are still on the old rows. This rebuilds
    ''' the selection shifted by increment and moves the current cell the same way. A row counts as
    ''' selected if any of its cells is.
    ''' </summary>
    Protected Sub UpdateSelectionAfterMove(ByVal increment As Integer)
        Dim currentRow As Integer = DataGridView1.CurrentRow.Index + increment
        Dim selectedIndices(0 To DataGridView1.Rows.Count - 1) As Integer
        Dim nsel As Integer = -1
        For i As Integer = 0 To DataGridView1.Rows.Count - 1
            For j As Integer = 0 To DataGridView1.Columns.Count - 1
                If DataGridView1(j, i).Selected = True Then
                    nsel += 1
                    selectedIndices(nsel) = i + increment
                    Exit For
                End If
            Next
        Next
        ' With no selected cell, the selection and the current cell are left unchanged.
        If nsel = -1 Then Exit Sub
        ReDim Preserve selectedIndices(0 To nsel)
        For Each row As DataGridViewRow In DataGridView1.Rows
            row.Selected = False
        Next
        DataGridView1.CurrentCell = DataGridView1.Item(0, currentRow)
        For isel As Integer = 0 To nsel
            DataGridView1.Rows(selectedIndices(isel)).Selected = True
        Next
    End Sub
    ''' <summary>
    ''' Restores the current item from the snapshot taken when its row became current. On success
    ''' the property grid is rebound, and the button is disabled either way.
    ''' </summary>
    Public Overridable Sub cmdResetChanges_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdResetChanges.Click
        If m_ResetChanges.ResetChanges(m_BaseCollection, m_CurrentIndex) Then
            PropertyGrid1.SelectedObject = m_BaseCollection(m_CurrentIndex)
            m_BaseCollection(m_CurrentIndex).SetAttributesForPropertyGrid()
            PropertyGrid1.Refresh()
        End If
        cmdResetChanges.Enabled = False
    End Sub
    ''' <summary>
    ''' The modify record is taken before ResetToDefaults so the reset can be undone or reverted
    ''' like any other edit.
    ''' </summary>
    Public Overridable Sub cmdResetToDefault_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdResetDefaults.Click
        If m_CurrentIndex < 0 Then Exit Sub
        m_ResetChanges.AddUndoModified(m_BaseCollection, m_CurrentIndex)
        m_BaseCollection(m_CurrentIndex).ResetToDefaults()
        PropertyGrid1.SelectedObject = m_BaseCollection(m_CurrentIndex)
        m_BaseCollection(m_CurrentIndex).SetAttributesForPropertyGrid()
        PropertyGrid1.Refresh()
    End Sub

    ''' <summary>
    ''' Compares the clicked text with the three menu entries. Expand to Defaults collapses
    ''' everything and then expands only the top-level categories under the grid root.
    ''' </summary>
    Protected Overrides Sub cmdCollapseExpand_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        If PropertyGrid1.SelectedObject Is Nothing Then
            Exit Sub
        End If
        Select Case e.ClickedItem.Text
            Case m_CollapseAll
                PropertyGrid1.CollapseAllGridItems()
            Case m_ExpandToDefaults
                PropertyGrid1.CollapseAllGridItems()
                Dim root As GridItem = GetPropertyGridRoot(PropertyGrid1)
                Dim i As Integer
                For i = 0 To root.GridItems.Count - 1
                    root.GridItems(i).Expanded = True
                Next i
            Case m_ExpandAll
                PropertyGrid1.ExpandAllGridItems()
        End Select
    End Sub
    Protected Overridable Sub cmdResetFormLayout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdResetFormLayout.Click
        ResetFormLayoutToDefault()
    End Sub
    Public Overridable Sub chkExpand_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

#End Region 'cmdAdd, cmdAddDropDown, cmdAddCopy, cmdDelete, cmdMaxNumberOfWarnings, cmdTables, cmdMoveUp, cmdMoveDown
#End Region 'ToolStrip Handlers

#Region "PropertyGrid Handlers"

    ''' <summary>
    ''' Hook run after every accepted edit. It rebinds the property grid and refills the data grid
    ''' only when the changed property is shown in a column.
    ''' </summary>
    Protected Overridable Sub PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        UpdatePropertyGrid()
        If DataGridViewNeedsToBeUpdated(s, e) Then
            UpdateDataGridView1()
        End If
    End Sub

    ''' <summary>
    ''' Edits that failed validation are reported and discarded. Otherwise a modify record is taken
    ''' first, then the item reacts to the change, then the form refreshes. Reset Changes is enabled
    ''' only when the snapshot's type matches the current item.
    ''' </summary>
    Protected Sub PropertyGrid1_PropertyValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertyGrid1.PropertyValueChanged
        If PropertyGrid1.HasValidationError Then
            cPgmMsgBox.Display(PropertyGrid1.ValidationErrorMessage, MsgBoxStyle.Exclamation, , False)
            PropertyGrid1.ClearValidationError()
            Exit Sub
        End If
        m_ResetChanges.AddUndoModified(m_BaseCollection, m_CurrentIndex)

        m_BaseCollection(m_CurrentIndex).PropertyValueChanged(sender, e)

        PropertyValueChanged(sender, e)
        If m_EditOK Then
            If m_ResetChanges.IsSameType(m_BaseCollection(m_CurrentIndex)) Then cmdResetChanges.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Lets outside code that knows the form only through IPropGrid send property changes through
    ''' the same path as the form's own grid.
    ''' </summary>
    Private Sub PropertyGrid1_PropertyValueChangedImplement(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Implements IPropGrid.PropertyValueChanged
        PropertyGrid1_PropertyValueChanged(sender, e)
    End Sub
    ''' <summary>
    ''' Refills the grid without rebinding the property grid and returns to the same row position,
    ''' with validation off so reselecting the edited item shows no message dialog.
    ''' </summary>
    Protected Sub UpdateDataGridView1()
        m_SkipCheckSelf = True
        Dim theRow As DataGridViewRow = DataGridView1.CurrentRow
        Dim theRowIndex As Integer = -1
        If theRow IsNot Nothing Then theRowIndex = theRow.Index
        FillDataGrid(True)
        If theRowIndex > -1 And theRowIndex < DataGridView1.Rows.Count Then DataGridView1.CurrentCell = DataGridView1.Item(0, theRowIndex)
        m_SkipCheckSelf = False
    End Sub
    ''' <summary>
    ''' A column's Tag holds the property name it shows, so a match (ignoring case) with the edited
    ''' property means that column's values may be stale. A Nothing argument or changed item returns
    ''' False.
    ''' </summary>
    Protected Overridable Function DataGridViewNeedsToBeUpdated(ByVal sender As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) As Boolean

        If e IsNot Nothing AndAlso e.ChangedItem IsNot Nothing Then
            For Each dgvc As DataGridViewColumn In DataGridView1.Columns
                If StrComp(e.ChangedItem.PropertyDescriptor.Name, CType(dgvc.Tag, String), CompareMethod.Text) = 0 Then Return True
            Next
        End If

        Return False

    End Function
#End Region 'PropertyGrid Handlers

#Region "DataGridView Handlers"
    ''' <summary>
    ''' Index of the column named txtColor, or -1 when there is none.
    ''' </summary>
    Private m_ColorColumn As Integer = -1
    ''' <summary>
    ''' Check the current selection. Make sure the move-up and move-down buttons are enabled and disabled
    ''' correctly and that the selection did not include a new focus row.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView1.SelectionChanged
        Dim doSomething As Boolean = True
        ' The handling of a rejected item in CurrentCellChanged leaves its row here, so the cursor
        ' returns to the item that failed validation.
        If m_CheckSelfErrorRow >= 0 Then
            ' Reset before moving the cell: the move raises SelectionChanged again.
            Dim errorRow As Integer = m_CheckSelfErrorRow
            m_CheckSelfErrorRow = -1
            DataGridView1.CurrentCell = DataGridView1.Item(0, errorRow)
        End If
        ' Moving is disabled with no selection, while editing is blocked, with fewer than two
        ' rows, or with no current row.
        If Not FillSelectedIndices() Then
            doSomething = False
        ElseIf Not m_EditOK Then
            doSomething = False
        ElseIf DataGridView1.Rows.Count < 2 Then
            doSomething = False
        ElseIf DataGridView1.CurrentRow Is Nothing Then
            doSomething = False
        End If
        If Not doSomething Then
            cmdMoveUp.Enabled = False
            cmdMoveDown.Enabled = False
        Else
            ' Up is allowed unless the first selected row is the top row; down is allowed unless
            ' the last selected row is the bottom row.
            cmdMoveUp.Enabled = Not m_SelectedIndices(0) = 0
            cmdMoveDown.Enabled = Not m_SelectedIndices(m_SelectedIndices.Length - 1) = DataGridView1.Rows.Count - 1
        End If
    End Sub
    ''' <summary>
    ''' Collects, in ascending order, every grid row that has at least one selected cell. With no
    ''' selection it leaves a one-element array and returns False, so callers must test the result
    ''' before using the array.
    ''' </summary>
    Protected Function FillSelectedIndices() As Boolean
        ReDim m_SelectedIndices(0 To DataGridView1.Rows.Count - 1)
        Dim TheSelectedIndex As Integer = -1
        For tempRow As Integer = 0 To DataGridView1.Rows.Count - 1
            For tempColumn As Integer = 0 To DataGridView1.Columns.Count - 1
                If DataGridView1(tempColumn, tempRow).Selected = True Then
                    TheSelectedIndex = TheSelectedIndex + 1
                    m_SelectedIndices(TheSelectedIndex) = tempRow
                    Exit For
                End If
            Next
        Next
        If TheSelectedIndex = -1 Then
            ReDim m_SelectedIndices(0 To 0)
            Return False
        End If
        ReDim Preserve m_SelectedIndices(0 To TheSelectedIndex)
        Return True
    End Function
    ''' <summary>
    ''' The property name is stored in the column's Tag, which FillDataGridCell and
    ''' DataGridViewNeedsToBeUpdated read back.
    ''' </summary>
    Protected Sub AddDataGridColumn(ByVal columnName As String, ByVal headerText As String, ByVal relativeWidth As Integer, ByVal propertyName As String)
        'Adds a new data grid column to the class level datagridview.

        'Arguments:
        '    columnName:    The name of the column to add.
        '    headerText:    The header text of the column to add.
        '    relativeWidth: the Fill Weight to use for this column. Fill weights are relative sizes to other columns.
        '       All column with the same fill wieght have the same width. If the fill weight is two times bigger,
        '       they are two times as wide.
        '    propertyName:  The name of the property shown in the column.
        '___________________________________________________________________________

        Dim theAddedColumnIndex As Integer = DataGridView1.Columns.Add(columnName, headerText)
        DataGridView1.Columns(theAddedColumnIndex).FillWeight = relativeWidth
        DataGridView1.Columns(theAddedColumnIndex).Tag = propertyName
    End Sub
    Protected Sub AddDataGridColumn(ByVal myDatagridView As DataGridView, ByVal columnName As String, ByVal headerText As String, ByVal relativeWidth As Integer, ByVal propertyName As String)
        'Adds a new data grid column to a specified datagridview.

        'Arguments:
        '    myDatagridView: The datagridview to add a column to.
        '    columnName:    The name of the column to add.
        '    headerText:    The header text of the column to add.
        '    relativeWidth: the Fill Weight to use for this column. Fill weights are relative sizes to other columns.
        '       All column with the same fill wieght have the same width. If the fill weight is two times bigger,
        '       they are two times as wide.
        '    propertyName:  The name of the property shown in the column.
        '___________________________________________________________________________

        Dim theAddedColumnIndex As Integer = myDatagridView.Columns.Add(columnName, headerText)
        myDatagridView.Columns(theAddedColumnIndex).FillWeight = relativeWidth
        myDatagridView.Columns(theAddedColumnIndex).Tag = propertyName
    End Sub
    ''' <summary>
    ''' Rebuilds every row from the alive items that ItemIsCorrectType accepts. CurrentCellChanged
    ''' is suppressed meanwhile, so clearing and adding rows does not run validation. Skipped dead
    ''' or filtered items make grid positions differ from collection indexes.
    ''' </summary>
    Protected Overridable Sub FillDataGrid(ByVal skipUpdatePropertyGrid As Boolean)
        m_FillingDatagrid = True
        m_SkipPropertyGridUpdate = True
        DataGridView1.Rows.Clear()
        For Each item As cModelBase In m_BaseCollection
            If item.Alive AndAlso ItemIsCorrectType(item) Then
                Dim theRowIndex As Integer = DataGridView1.Rows.Add()
                ' The Tag gets the item's collection index from the collection's item-keyed
                ' indexer; all later lookups go through this value.
                DataGridView1.Rows(theRowIndex).Tag = m_BaseCollection(item)
                For Each dgvc As DataGridViewColumn In DataGridView1.Columns
                    FillDataGridCell(item, theRowIndex, dgvc)
                Next
            End If
        Next
        m_SkipPropertyGridUpdate = False
        ' The property grid is rebound once, after the fill, for whatever row ended up current,
        ' unless the caller restores the row itself.
        If Not skipUpdatePropertyGrid Then
            If DataGridView1.Rows.Count > 0 Then
                UpdatePropertyGrid()
            End If
        End If
        m_FillingDatagrid = False
    End Sub
    ''' <summary>
    ''' Subclasses override this to show only one kind of item from a mixed collection; the base
    ''' accepts all.
    ''' </summary>
    Protected Overridable Function ItemIsCorrectType(ByVal item As cModelBase) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Formats the property named by the column's Tag. Nothing gives an empty cell on the form's
    ''' back color, Doubles are shown in display units, Booleans as yes/no text, and enums by
    ''' description. A Color only tints the cell and leaves its value unset. Any other type throws.
    ''' </summary>
    Protected Sub FillDataGridCell(ByVal item As cModelBase, ByVal rowIndex As Integer, ByVal column As DataGridViewColumn)
        Dim propertyValue As Object = cReflectionHelper.GetPropertyValue(item, CType(column.Tag, String))
        If propertyValue Is Nothing Then
            DataGridView1(column.Index, rowIndex).Value = ""
            DataGridView1(column.Index, rowIndex).Style.BackColor = Me.BackColor
        ElseIf TypeOf propertyValue Is String Then
            DataGridView1(column.Index, rowIndex).Value = CType(propertyValue, String)
        ElseIf TypeOf propertyValue Is Integer Then
            DataGridView1(column.Index, rowIndex).Value = CType(propertyValue, String)
        ElseIf TypeOf propertyValue Is Double Then
            Dim myType As cDisplayUnit.eType = cReflectionHelper.GetUnitsType(item, CType(column.Tag, String))
            DataGridView1(column.Index, rowIndex).Value = cDisplayUnit.GetDisplayValue(CDblXV(propertyValue), myType)
        ElseIf TypeOf propertyValue Is Boolean Then
            DataGridView1(column.Index, rowIndex).Value = DBYesNo(CType(propertyValue, Boolean))
        ElseIf TypeOf propertyValue Is Color Then
            DataGridView1(column.Index, rowIndex).Style.BackColor = CType(propertyValue, Color)
        ElseIf propertyValue.GetType.IsEnum Then
            DataGridView1(column.Index, rowIndex).Value = cEnumTypeConverter.GetEnumDescription(propertyValue, False)
        Else
            Throw New cException(cException.eType.ProgramBug, "Property value type not supported in method")
        End If
    End Sub
    ''' <summary>
    ''' Draws the application icon scaled to the whole picture box. The bitmap is made from the icon
    ''' and disposed after each paint.
    ''' </summary>
    Protected Overridable Sub picBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picBox.Paint
        Dim theImage As Image
        Using theIcon As Icon = My.Resources.ZenleLixBridge
            theImage = theIcon.ToBitmap
        End Using
        e.Graphics.DrawImage(theImage, 0, 0, picBox.Width, picBox.Height)
        theImage.Dispose()
    End Sub
    ''' <summary>
    ''' Runs CheckSelf on the item being left, since m_CurrentIndex still names it at this point. On
    ''' failure it records that item's grid row for SelectionChanged, then snapshots and binds the
    ''' new current row.
    ''' </summary>
    Protected Overridable Sub DataGridView1_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridView1.CurrentCellChanged
        Dim setCheckSelfErrorRow As Boolean = False
        If m_SkipPropertyGridUpdate Then Exit Sub
        If Not CheckSelf() Then
            setCheckSelfErrorRow = True
            For Each r As DataGridViewRow In DataGridView1.Rows
                If CType(r.Tag, Integer) = m_CurrentIndex Then m_CheckSelfErrorRow = r.Index
            Next
        End If
        SaveCurrentRowForResetChanges()
        HighlightRow()
        UpdatePropertyGrid()
    End Sub
    ''' <summary>
    ''' With a color column, selects every cell of the current row (row 0 if there is none) except
    ''' the color cell, so the row looks selected while its color stays visible.
    ''' </summary>
    Private Sub HighlightRow()
        If m_ColorColumn >= 0 Then
            Dim wRow As Integer = 0
            If DataGridView1.CurrentRow IsNot Nothing Then wRow = DataGridView1.CurrentRow.Index
            For tempColumn As Integer = 0 To DataGridView1.Columns.Count - 1
                If tempColumn = m_ColorColumn Then
                    DataGridView1(tempColumn, wRow).Selected = False
                Else
                    DataGridView1(tempColumn, wRow).Selected = True
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Takes a snapshot of the current item before it can be edited and makes it the current index.
    ''' The reset button state comes from the reset tracker for that index.
    ''' </summary>
    Private Sub SaveCurrentRowForResetChanges()
        Dim theRow As DataGridViewRow = DataGridView1.CurrentRow
        If theRow Is Nothing Then Exit Sub
        Dim theIndex As Integer = CType(theRow.Tag, Integer)
        m_ResetChanges.AboutToChange(m_BaseCollection(theIndex))
        m_CurrentIndex = theIndex
        cmdResetChanges.Enabled = m_ResetChanges(m_CurrentIndex)
    End Sub
    ''' <summary>
    ''' Dialog used by CheckSelf. It lists only alive, non-blank cMessageInfo messages, numbered
    ''' from 1.
    ''' </summary>
    Private Class fMessagesForCheckSelf
        Inherits fMessages
        Public Sub New(ByVal model As cModel)
            MyBase.New(model)
        End Sub
        Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            mnuErrors.Visible = False
            mnuWarnings.Visible = False
            mnuInfos.Visible = False
        End Sub
        ''' <summary>
        ''' Builds the RTF text by hand: a header, a heading line, then each message numbered and
        ''' escaped so RTF control characters in messages are not treated as markup. The text box is
        ''' hidden while it fills.
        ''' </summary>
        Protected Overrides Sub FillMessagesRTF()

            Dim my_Message As String
            Dim temp As Integer = 0
            Dim tempStringBuilder As New StringBuilder

            SetScreenMousePointer(Cursors.WaitCursor)
            RichTextBox1.Visible = False
            RichTextBox1.Clear()

            'add rich text header information. Use \par only text to put in a new paragraph
            tempStringBuilder.Append("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Microsoft Sans Serif;}}" & vbLf)
            tempStringBuilder.Append("\viewkind4\uc1\pard\lang1033\f0\fs17")

            If Model IsNot Nothing Then
                my_Message = "The following errors were detected:"
                Dim tempSB As StringBuilder = ReplaceLineFeeds(my_Message)
                tempStringBuilder.Append(tempSB.ToString & "\par\par ")
                For Each myError As cMessage In Model.Messages
                    If myError.Alive And Not Trim(myError.Message) = "" Then
                        If TypeOf myError Is cMessageInfo Then
                            temp += 1
                            ' The number given to the message is stored on it as well as printed.
                            myError.ItemNumber = temp
                            tempSB = ReplaceLineFeeds(CStr(myError.ItemNumber) & "." & Space(1) & EscapeRtf(myError.Message))
                            tempStringBuilder.Append(tempSB.ToString & "\par ")
                        End If
                    End If
                Next
            Else
                my_Message = "Errors were detected" 'default text

            End If

            RichTextBox1.Rtf = tempStringBuilder.ToString

            RichTextBox1.Visible = True

            RichTextBox1.Select(0, 0)

            SetScreenMousePointer(Cursors.Default)

        End Sub
    End Class
    Protected m_IsResizing As Boolean = False
    ''' <summary>
    ''' Gives focus to the split container after the user drags the splitter, but not during
    ''' designer setup or a form resize, when layout code moves the splitter.
    ''' </summary>
    Protected Overridable Sub SplitContainer1_SplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        If Not m_IsInitializeComponent AndAlso Not m_IsResizing Then
            SplitContainer1.Select()
        End If
    End Sub
    Protected Overridable Sub SplitContainer2_SplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer2.SplitterMoved
        If Not m_IsInitializeComponent AndAlso Not m_IsResizing Then
            SplitContainer2.Select()
        End If
    End Sub
    ''' <summary>
    ''' Marks a user resize so the splitter handlers do not steal focus while the form is being
    ''' resized.
    ''' </summary>
    Protected Overridable Sub Me_ResizeBegin(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        m_IsResizing = True
    End Sub

    Protected Overridable Sub Me_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        m_IsResizing = False
    End Sub
#End Region 'DataGridView Handlers

#Region "Property Grid Handlers"
    ''' <summary>
    ''' Validates the current item. Model messages are cleared first, so anything left after the
    ''' item's CheckSelf came from that check. Any messages, or no model at all, show the dialog and
    ''' return False. With no current item, or while checks are suspended, it returns True.
    ''' </summary>
    Protected Overridable Function CheckSelf() As Boolean

        If m_SkipCheckSelf Then Return True

        If m_CurrentIndex >= 0 Then
            If Model IsNot Nothing Then Model.Messages.Clear()
            m_BaseCollection(m_CurrentIndex).CheckSelf()
            Dim displayMessages As Boolean = False
            If Model IsNot Nothing Then
                If Model.Messages.Count > 0 Then displayMessages = True
            Else
                displayMessages = True
            End If
            If displayMessages Then
                Dim form As New fMessagesForCheckSelf(Model)
                form.Text = cI18N.GT("Messages for item", Me.Name) & Space(1) & CType(m_CurrentIndex, String)
                form.ShowDialog()
                form.Dispose()
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Binds the current row's item to the property grid and records its collection index. With no
    ''' current row it clears the grid, sets m_CurrentIndex to -1 and disables Reset Changes.
    ''' </summary>
    Protected Overridable Sub UpdatePropertyGrid()
        Dim theRow As DataGridViewRow = DataGridView1.CurrentRow
        If theRow IsNot Nothing Then
            Dim rowIndex As Integer = CType(theRow.Tag, Integer)
            m_CurrentIndex = rowIndex
            Dim item As cModelBase = m_BaseCollection(rowIndex)
            item.SetAttributesForPropertyGrid()
            item.BoundPropertyGrid = PropertyGrid1
            PropertyGrid1.SelectedObject = item
            PropertyGrid1.Update()
        Else
            PropertyGrid1.SelectedObject = Nothing
            PropertyGrid1.Update()
            m_CurrentIndex = -1
            cmdResetChanges.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Sets the edit buttons from m_EditOK and the row count, then runs the selection handler to
    ''' set the move buttons as well.
    ''' </summary>
    Protected Overridable Sub SetButtons()

        cmdAdd.Enabled = m_EditOK
        cmdAddCopy.Enabled = DataGridView1.Rows.Count > 0 And m_EditOK
        cmdDelete.Enabled = DataGridView1.Rows.Count > 0 And m_EditOK
        cmdResetDefaults.Enabled = m_EditOK
        DataGridView1_SelectionChanged(Nothing, Nothing)

    End Sub
#End Region 'Property Grid Handlers

#Region "TabControl Handlers"
    Protected Overridable Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl1.SelectedIndexChanged

    End Sub
#End Region 'TabControl Handlers

#Region "cDescriptionAttribute object"
    ''' <summary>
    ''' Description attribute that reports fDefineBase to its base class as the type it belongs to.
    ''' </summary>
    Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)

            MyBase.New(Description)

        End Sub

        Protected Overrides ReadOnly Property MyType() As Type

            Get
                Return GetType(fDefineBase)
            End Get
        End Property
    End Class
#End Region 'cDescriptionAttribute object

End Class
#End Region 'Classes
