Partial Class fTableDisplay
    Inherits ZENLELIX.ZenvoTia.fFormBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fTableDisplay))
        Me.cboTable = New System.Windows.Forms.ComboBox()
        Me.datGrid = New System.Windows.Forms.DataGridView()
        Me.BindingNavigator1 = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorAddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorDeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.BindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtDescription = New System.Windows.Forms.RichTextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileExportCurrentTableToExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileExportCurrentTableToAccess = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.FileExportAllTablesToExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileExportAllTablesToAccess = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.FileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditEditingEnabled = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditAddNewRow = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditAddCopyOfRow = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditDeleteRow = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditCommitChanges = New System.Windows.Forms.ToolStripMenuItem()
        Me.FilterMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.FilterApplySQLFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.FilterRemoveSQLFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.FilterSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.FilterApplyPercentageFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.FilterRemovePercentageFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortApplySort = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortRemoveSort = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormatMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormatApplyConditionalFormat = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormatRemoveConditionalFormat = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnitsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnitsDisplayUnits = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnitsSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.UnitsSetDisplayUnitsOverwritesForColumn = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnitsSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.UnitsRemoveDisplayUnitsOverwrites = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnitsRemoveOverwritesFromCurrentColumn = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnitsRemoveOverwritesFromCurrentTable = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnitsRemoveOverwritesFromAllTables = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsAutosizeColumnWidth = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.OptionsRowHeadersVisible = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsAlternateRowBackcolors = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.OptionsSetColumnVisibility = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsSetAllColumnsVisible = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.OptionsResetColumnOrder = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.RightButtonPopUp = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PopUpSetDisplayUnitsOverwritesForColumn = New System.Windows.Forms.ToolStripMenuItem()
        Me.PopUpSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PopUpHideColumn = New System.Windows.Forms.ToolStripMenuItem()
        Me.PopUpSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.PopUpSetColumnWidthToFitData = New System.Windows.Forms.ToolStripMenuItem()
        Me.chkEdit = New System.Windows.Forms.CheckBox()
        Me.cmdCommit = New System.Windows.Forms.Button()
        CType(Me.datGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingNavigator1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BindingNavigator1.SuspendLayout()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.RightButtonPopUp.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboTable
        '
        Me.cboTable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTable.FormattingEnabled = True
        Me.cboTable.Location = New System.Drawing.Point(590, 2)
        Me.cboTable.Name = "cboTable"
        Me.cboTable.Size = New System.Drawing.Size(400, 21)
        Me.cboTable.TabIndex = 0
        '
        'datGrid
        '
        Me.datGrid.AllowUserToAddRows = False
        Me.datGrid.AllowUserToDeleteRows = False
        Me.datGrid.AllowUserToOrderColumns = True
        Me.datGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.datGrid.Dock = System.Windows.Forms.DockStyle.Top
        Me.datGrid.Location = New System.Drawing.Point(0, 24)
        Me.datGrid.Name = "datGrid"
        Me.datGrid.ReadOnly = True
        Me.datGrid.Size = New System.Drawing.Size(992, 310)
        Me.datGrid.TabIndex = 1
        '
        'BindingNavigator1
        '
        Me.BindingNavigator1.AddNewItem = Me.BindingNavigatorAddNewItem
        Me.BindingNavigator1.CountItem = Me.BindingNavigatorCountItem
        Me.BindingNavigator1.DeleteItem = Me.BindingNavigatorDeleteItem
        Me.BindingNavigator1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BindingNavigator1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorSeparator, Me.BindingNavigatorPositionItem, Me.BindingNavigatorCountItem, Me.BindingNavigatorSeparator1, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.BindingNavigatorSeparator2, Me.BindingNavigatorAddNewItem, Me.BindingNavigatorDeleteItem})
        Me.BindingNavigator1.Location = New System.Drawing.Point(0, 510)
        Me.BindingNavigator1.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me.BindingNavigator1.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me.BindingNavigator1.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me.BindingNavigator1.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me.BindingNavigator1.Name = "BindingNavigator1"
        Me.BindingNavigator1.PositionItem = Me.BindingNavigatorPositionItem
        Me.BindingNavigator1.Size = New System.Drawing.Size(992, 25)
        Me.BindingNavigator1.TabIndex = 2
        Me.BindingNavigator1.Text = "BindingNavigator1"
        '
        'BindingNavigatorAddNewItem
        '
        Me.BindingNavigatorAddNewItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorAddNewItem.Image = CType(resources.GetObject("BindingNavigatorAddNewItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorAddNewItem.Name = "BindingNavigatorAddNewItem"
        Me.BindingNavigatorAddNewItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorAddNewItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorAddNewItem.Text = "Add new"
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Size = New System.Drawing.Size(35, 22)
        Me.BindingNavigatorCountItem.Text = "of {0}"
        Me.BindingNavigatorCountItem.ToolTipText = "Total number of items"
        '
        'BindingNavigatorDeleteItem
        '
        Me.BindingNavigatorDeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorDeleteItem.Image = CType(resources.GetObject("BindingNavigatorDeleteItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorDeleteItem.Name = "BindingNavigatorDeleteItem"
        Me.BindingNavigatorDeleteItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorDeleteItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorDeleteItem.Text = "Delete"
        '
        'BindingNavigatorMoveFirstItem
        '
        Me.BindingNavigatorMoveFirstItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem.Name = "BindingNavigatorMoveFirstItem"
        Me.BindingNavigatorMoveFirstItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveFirstItem.Text = "Move first"
        '
        'BindingNavigatorMovePreviousItem
        '
        Me.BindingNavigatorMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        Me.BindingNavigatorMovePreviousItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMovePreviousItem.Text = "Move previous"
        '
        'BindingNavigatorSeparator
        '
        Me.BindingNavigatorSeparator.Name = "BindingNavigatorSeparator"
        Me.BindingNavigatorSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'BindingNavigatorPositionItem
        '
        Me.BindingNavigatorPositionItem.AccessibleName = "Position"
        Me.BindingNavigatorPositionItem.AutoSize = False
        Me.BindingNavigatorPositionItem.Name = "BindingNavigatorPositionItem"
        Me.BindingNavigatorPositionItem.Size = New System.Drawing.Size(50, 21)
        Me.BindingNavigatorPositionItem.Text = "0"
        Me.BindingNavigatorPositionItem.ToolTipText = "Current position"
        '
        'BindingNavigatorSeparator1
        '
        Me.BindingNavigatorSeparator1.Name = "BindingNavigatorSeparator1"
        Me.BindingNavigatorSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'BindingNavigatorMoveNextItem
        '
        Me.BindingNavigatorMoveNextItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem.Name = "BindingNavigatorMoveNextItem"
        Me.BindingNavigatorMoveNextItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveNextItem.Text = "Move next"
        '
        'BindingNavigatorMoveLastItem
        '
        Me.BindingNavigatorMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        Me.BindingNavigatorMoveLastItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveLastItem.Text = "Move last"
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        Me.BindingNavigatorSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(489, 447)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(66, 22)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(383, 447)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 22)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.SystemColors.Window
        Me.txtDescription.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtDescription.Location = New System.Drawing.Point(0, 462)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ReadOnly = True
        Me.txtDescription.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(992, 48)
        Me.txtDescription.TabIndex = 56
        Me.txtDescription.Text = ""
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.EditMenu, Me.FilterMenu, Me.SortMenu, Me.FormatMenu, Me.UnitsMenu, Me.OptionMenu})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(992, 24)
        Me.MenuStrip1.TabIndex = 57
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileMenu
        '
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileExportCurrentTableToExcel, Me.FileExportCurrentTableToAccess, Me.FileSeparator1, Me.FileExportAllTablesToExcel, Me.FileExportAllTablesToAccess, Me.FileSeparator2, Me.FileExit})
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.Size = New System.Drawing.Size(37, 20)
        Me.FileMenu.Text = "File"
        '
        'FileExportCurrentTableToExcel
        '
        Me.FileExportCurrentTableToExcel.Name = "FileExportCurrentTableToExcel"
        Me.FileExportCurrentTableToExcel.Size = New System.Drawing.Size(235, 22)
        Me.FileExportCurrentTableToExcel.Text = "Export Current Table to Excel"
        '
        'FileExportCurrentTableToAccess
        '
        Me.FileExportCurrentTableToAccess.Name = "FileExportCurrentTableToAccess"
        Me.FileExportCurrentTableToAccess.Size = New System.Drawing.Size(235, 22)
        Me.FileExportCurrentTableToAccess.Text = "Export Current Table to Access"
        '
        'FileSeparator1
        '
        Me.FileSeparator1.Name = "FileSeparator1"
        Me.FileSeparator1.Size = New System.Drawing.Size(232, 6)
        '
        'FileExportAllTablesToExcel
        '
        Me.FileExportAllTablesToExcel.Name = "FileExportAllTablesToExcel"
        Me.FileExportAllTablesToExcel.Size = New System.Drawing.Size(235, 22)
        Me.FileExportAllTablesToExcel.Text = "Export All Tables to Excel"
        '
        'FileExportAllTablesToAccess
        '
        Me.FileExportAllTablesToAccess.Name = "FileExportAllTablesToAccess"
        Me.FileExportAllTablesToAccess.Size = New System.Drawing.Size(235, 22)
        Me.FileExportAllTablesToAccess.Text = "Export All Tables to Access"
        '
        'FileSeparator2
        '
        Me.FileSeparator2.Name = "FileSeparator2"
        Me.FileSeparator2.Size = New System.Drawing.Size(232, 6)
        '
        'FileExit
        '
        Me.FileExit.Name = "FileExit"
        Me.FileExit.Size = New System.Drawing.Size(235, 22)
        Me.FileExit.Text = "Exit"
        '
        'EditMenu
        '
        Me.EditMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditEditingEnabled, Me.EditSeparator1, Me.EditAddNewRow, Me.EditAddCopyOfRow, Me.EditSeparator2, Me.EditDeleteRow, Me.EditSeparator3, Me.EditCommitChanges})
        Me.EditMenu.Name = "EditMenu"
        Me.EditMenu.Size = New System.Drawing.Size(39, 20)
        Me.EditMenu.Text = "Edit"
        '
        'EditEditingEnabled
        '
        Me.EditEditingEnabled.Name = "EditEditingEnabled"
        Me.EditEditingEnabled.Size = New System.Drawing.Size(167, 22)
        Me.EditEditingEnabled.Text = "Editing Enabled"
        '
        'EditSeparator1
        '
        Me.EditSeparator1.Name = "EditSeparator1"
        Me.EditSeparator1.Size = New System.Drawing.Size(164, 6)
        '
        'EditAddNewRow
        '
        Me.EditAddNewRow.Name = "EditAddNewRow"
        Me.EditAddNewRow.Size = New System.Drawing.Size(167, 22)
        Me.EditAddNewRow.Text = "Add New Row"
        '
        'EditAddCopyOfRow
        '
        Me.EditAddCopyOfRow.Name = "EditAddCopyOfRow"
        Me.EditAddCopyOfRow.Size = New System.Drawing.Size(167, 22)
        Me.EditAddCopyOfRow.Text = "Add Copy of Row"
        '
        'EditSeparator2
        '
        Me.EditSeparator2.Name = "EditSeparator2"
        Me.EditSeparator2.Size = New System.Drawing.Size(164, 6)
        '
        'EditDeleteRow
        '
        Me.EditDeleteRow.Name = "EditDeleteRow"
        Me.EditDeleteRow.Size = New System.Drawing.Size(167, 22)
        Me.EditDeleteRow.Text = "Delete Row"
        '
        'EditSeparator3
        '
        Me.EditSeparator3.Name = "EditSeparator3"
        Me.EditSeparator3.Size = New System.Drawing.Size(164, 6)
        '
        'EditCommitChanges
        '
        Me.EditCommitChanges.Name = "EditCommitChanges"
        Me.EditCommitChanges.Size = New System.Drawing.Size(167, 22)
        Me.EditCommitChanges.Text = "Commit Changes"
        '
        'FilterMenu
        '
        Me.FilterMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FilterApplySQLFilter, Me.FilterRemoveSQLFilter, Me.FilterSeparator1, Me.FilterApplyPercentageFilter, Me.FilterRemovePercentageFilter})
        Me.FilterMenu.Name = "FilterMenu"
        Me.FilterMenu.Size = New System.Drawing.Size(45, 20)
        Me.FilterMenu.Text = "Filter"
        '
        'FilterApplySQLFilter
        '
        Me.FilterApplySQLFilter.Name = "FilterApplySQLFilter"
        Me.FilterApplySQLFilter.Size = New System.Drawing.Size(208, 22)
        Me.FilterApplySQLFilter.Text = "Apply SQL Filter..."
        '
        'FilterRemoveSQLFilter
        '
        Me.FilterRemoveSQLFilter.Name = "FilterRemoveSQLFilter"
        Me.FilterRemoveSQLFilter.Size = New System.Drawing.Size(208, 22)
        Me.FilterRemoveSQLFilter.Text = "Remove SQL Filter"
        '
        'FilterSeparator1
        '
        Me.FilterSeparator1.Name = "FilterSeparator1"
        Me.FilterSeparator1.Size = New System.Drawing.Size(205, 6)
        '
        'FilterApplyPercentageFilter
        '
        Me.FilterApplyPercentageFilter.Name = "FilterApplyPercentageFilter"
        Me.FilterApplyPercentageFilter.Size = New System.Drawing.Size(208, 22)
        Me.FilterApplyPercentageFilter.Text = "Apply Percentage Filter..."
        '
        'FilterRemovePercentageFilter
        '
        Me.FilterRemovePercentageFilter.Name = "FilterRemovePercentageFilter"
        Me.FilterRemovePercentageFilter.Size = New System.Drawing.Size(208, 22)
        Me.FilterRemovePercentageFilter.Text = "Remove Percentage Filter"
        '
        'SortMenu
        '
        Me.SortMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SortApplySort, Me.SortRemoveSort})
        Me.SortMenu.Name = "SortMenu"
        Me.SortMenu.Size = New System.Drawing.Size(40, 20)
        Me.SortMenu.Text = "Sort"
        '
        'SortApplySort
        '
        Me.SortApplySort.Name = "SortApplySort"
        Me.SortApplySort.Size = New System.Drawing.Size(141, 22)
        Me.SortApplySort.Text = "Apply Sort..."
        '
        'SortRemoveSort
        '
        Me.SortRemoveSort.Name = "SortRemoveSort"
        Me.SortRemoveSort.Size = New System.Drawing.Size(141, 22)
        Me.SortRemoveSort.Text = "Remove Sort"
        '
        'FormatMenu
        '
        Me.FormatMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FormatApplyConditionalFormat, Me.FormatRemoveConditionalFormat})
        Me.FormatMenu.Name = "FormatMenu"
        Me.FormatMenu.Size = New System.Drawing.Size(57, 20)
        Me.FormatMenu.Text = "Format"
        '
        'FormatApplyConditionalFormat
        '
        Me.FormatApplyConditionalFormat.Name = "FormatApplyConditionalFormat"
        Me.FormatApplyConditionalFormat.Size = New System.Drawing.Size(223, 22)
        Me.FormatApplyConditionalFormat.Text = "Apply Conditional Format..."
        '
        'FormatRemoveConditionalFormat
        '
        Me.FormatRemoveConditionalFormat.Name = "FormatRemoveConditionalFormat"
        Me.FormatRemoveConditionalFormat.Size = New System.Drawing.Size(223, 22)
        Me.FormatRemoveConditionalFormat.Text = "Remove Conditional Format"
        '
        'UnitsMenu
        '
        Me.UnitsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UnitsDisplayUnits, Me.UnitsSeparator1, Me.UnitsSetDisplayUnitsOverwritesForColumn, Me.UnitsSeparator2, Me.UnitsRemoveDisplayUnitsOverwrites})
        Me.UnitsMenu.Name = "UnitsMenu"
        Me.UnitsMenu.Size = New System.Drawing.Size(46, 20)
        Me.UnitsMenu.Text = "Units"
        '
        'UnitsDisplayUnits
        '
        Me.UnitsDisplayUnits.Name = "UnitsDisplayUnits"
        Me.UnitsDisplayUnits.Size = New System.Drawing.Size(293, 22)
        Me.UnitsDisplayUnits.Text = "Modify/Show Display Units..."
        '
        'UnitsSeparator1
        '
        Me.UnitsSeparator1.Name = "UnitsSeparator1"
        Me.UnitsSeparator1.Size = New System.Drawing.Size(290, 6)
        '
        'UnitsSetDisplayUnitsOverwritesForColumn
        '
        Me.UnitsSetDisplayUnitsOverwritesForColumn.Name = "UnitsSetDisplayUnitsOverwritesForColumn"
        Me.UnitsSetDisplayUnitsOverwritesForColumn.Size = New System.Drawing.Size(293, 22)
        Me.UnitsSetDisplayUnitsOverwritesForColumn.Text = "Set Display Units Overwrites for Column..."
        '
        'UnitsSeparator2
        '
        Me.UnitsSeparator2.Name = "UnitsSeparator2"
        Me.UnitsSeparator2.Size = New System.Drawing.Size(290, 6)
        '
        'UnitsRemoveDisplayUnitsOverwrites
        '
        Me.UnitsRemoveDisplayUnitsOverwrites.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UnitsRemoveOverwritesFromCurrentColumn, Me.UnitsRemoveOverwritesFromCurrentTable, Me.UnitsRemoveOverwritesFromAllTables})
        Me.UnitsRemoveDisplayUnitsOverwrites.Name = "UnitsRemoveDisplayUnitsOverwrites"
        Me.UnitsRemoveDisplayUnitsOverwrites.Size = New System.Drawing.Size(293, 22)
        Me.UnitsRemoveDisplayUnitsOverwrites.Text = "Remove Display Units Overwrites"
        '
        'UnitsRemoveOverwritesFromCurrentColumn
        '
        Me.UnitsRemoveOverwritesFromCurrentColumn.Name = "UnitsRemoveOverwritesFromCurrentColumn"
        Me.UnitsRemoveOverwritesFromCurrentColumn.Size = New System.Drawing.Size(191, 22)
        Me.UnitsRemoveOverwritesFromCurrentColumn.Text = "From Current Column"
        '
        'UnitsRemoveOverwritesFromCurrentTable
        '
        Me.UnitsRemoveOverwritesFromCurrentTable.Name = "UnitsRemoveOverwritesFromCurrentTable"
        Me.UnitsRemoveOverwritesFromCurrentTable.Size = New System.Drawing.Size(191, 22)
        Me.UnitsRemoveOverwritesFromCurrentTable.Text = "From Current Table"
        '
        'UnitsRemoveOverwritesFromAllTables
        '
        Me.UnitsRemoveOverwritesFromAllTables.Name = "UnitsRemoveOverwritesFromAllTables"
        Me.UnitsRemoveOverwritesFromAllTables.Size = New System.Drawing.Size(191, 22)
        Me.UnitsRemoveOverwritesFromAllTables.Text = "From All Tables"
        '
        'OptionMenu
        '
        Me.OptionMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsAutosizeColumnWidth, Me.OptionsSeparator1, Me.OptionsRowHeadersVisible, Me.OptionsAlternateRowBackcolors, Me.OptionsSeparator2, Me.OptionsSetColumnVisibility, Me.OptionsSetAllColumnsVisible, Me.OptionsSeparator3, Me.OptionsResetColumnOrder})
        Me.OptionMenu.Name = "OptionMenu"
        Me.OptionMenu.Size = New System.Drawing.Size(61, 20)
        Me.OptionMenu.Text = "Options"
        '
        'OptionsAutosizeColumnWidth
        '
        Me.OptionsAutosizeColumnWidth.Name = "OptionsAutosizeColumnWidth"
        Me.OptionsAutosizeColumnWidth.Size = New System.Drawing.Size(208, 22)
        Me.OptionsAutosizeColumnWidth.Text = "Autosize Column Widths"
        '
        'OptionsSeparator1
        '
        Me.OptionsSeparator1.Name = "OptionsSeparator1"
        Me.OptionsSeparator1.Size = New System.Drawing.Size(205, 6)
        '
        'OptionsRowHeadersVisible
        '
        Me.OptionsRowHeadersVisible.Name = "OptionsRowHeadersVisible"
        Me.OptionsRowHeadersVisible.Size = New System.Drawing.Size(208, 22)
        Me.OptionsRowHeadersVisible.Text = "Row Headers Visible"
        '
        'OptionsAlternateRowBackcolors
        '
        Me.OptionsAlternateRowBackcolors.Name = "OptionsAlternateRowBackcolors"
        Me.OptionsAlternateRowBackcolors.Size = New System.Drawing.Size(208, 22)
        Me.OptionsAlternateRowBackcolors.Text = "Alternate Row Backcolors"
        '
        'OptionsSeparator2
        '
        Me.OptionsSeparator2.Name = "OptionsSeparator2"
        Me.OptionsSeparator2.Size = New System.Drawing.Size(205, 6)
        '
        'OptionsSetColumnVisibility
        '
        Me.OptionsSetColumnVisibility.Name = "OptionsSetColumnVisibility"
        Me.OptionsSetColumnVisibility.Size = New System.Drawing.Size(208, 22)
        Me.OptionsSetColumnVisibility.Text = "Set Column Visibility..."
        '
        'OptionsSetAllColumnsVisible
        '
        Me.OptionsSetAllColumnsVisible.Name = "OptionsSetAllColumnsVisible"
        Me.OptionsSetAllColumnsVisible.Size = New System.Drawing.Size(208, 22)
        Me.OptionsSetAllColumnsVisible.Text = "Set All Columns Visible"
        '
        'OptionsSeparator3
        '
        Me.OptionsSeparator3.Name = "OptionsSeparator3"
        Me.OptionsSeparator3.Size = New System.Drawing.Size(205, 6)
        '
        'OptionsResetColumnOrder
        '
        Me.OptionsResetColumnOrder.Name = "OptionsResetColumnOrder"
        Me.OptionsResetColumnOrder.Size = New System.Drawing.Size(208, 22)
        Me.OptionsResetColumnOrder.Text = "Reset Column Order"
        '
        'lblInfo
        '
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.Location = New System.Drawing.Point(220, 511)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(772, 22)
        Me.lblInfo.TabIndex = 58
        Me.lblInfo.Text = "Filtered: Yes        Sorted: Yes       Columns Reordered: Yes        Column" & _
    "s Visible: 33 of 33"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RightButtonPopUp
        '
        Me.RightButtonPopUp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PopUpSetDisplayUnitsOverwritesForColumn, Me.PopUpSeparator1, Me.PopUpHideColumn, Me.PopUpSeparator2, Me.PopUpSetColumnWidthToFitData})
        Me.RightButtonPopUp.Name = "RightButtonPopUp"
        Me.RightButtonPopUp.Size = New System.Drawing.Size(294, 82)
        '
        'PopUpSetDisplayUnitsOverwritesForColumn
        '
        Me.PopUpSetDisplayUnitsOverwritesForColumn.Name = "PopUpSetDisplayUnitsOverwritesForColumn"
        Me.PopUpSetDisplayUnitsOverwritesForColumn.Size = New System.Drawing.Size(293, 22)
        Me.PopUpSetDisplayUnitsOverwritesForColumn.Text = "Set Display Units Overwrites for Column..."
        '
        'PopUpSeparator1
        '
        Me.PopUpSeparator1.Name = "PopUpSeparator1"
        Me.PopUpSeparator1.Size = New System.Drawing.Size(290, 6)
        '
        'PopUpHideColumn
        '
        Me.PopUpHideColumn.Name = "PopUpHideColumn"
        Me.PopUpHideColumn.Size = New System.Drawing.Size(293, 22)
        Me.PopUpHideColumn.Text = "Hide Column"
        '
        'PopUpSeparator2
        '
        Me.PopUpSeparator2.Name = "PopUpSeparator2"
        Me.PopUpSeparator2.Size = New System.Drawing.Size(290, 6)
        '
        'PopUpSetColumnWidthToFitData
        '
        Me.PopUpSetColumnWidthToFitData.Name = "PopUpSetColumnWidthToFitData"
        Me.PopUpSetColumnWidthToFitData.Size = New System.Drawing.Size(293, 22)
        Me.PopUpSetColumnWidthToFitData.Text = "Set Column Width to Fit Data"
        '
        'chkEdit
        '
        Me.chkEdit.Location = New System.Drawing.Point(480, 2)
        Me.chkEdit.Name = "chkEdit"
        Me.chkEdit.Size = New System.Drawing.Size(110, 22)
        Me.chkEdit.TabIndex = 60
        Me.chkEdit.Text = "Editing Enabled"
        Me.chkEdit.UseVisualStyleBackColor = True
        '
        'cmdCommit
        '
        Me.cmdCommit.Location = New System.Drawing.Point(370, 2)
        Me.cmdCommit.Name = "cmdCommit"
        Me.cmdCommit.Size = New System.Drawing.Size(100, 22)
        Me.cmdCommit.TabIndex = 62
        Me.cmdCommit.Text = "Commit Changes"
        Me.cmdCommit.UseVisualStyleBackColor = True
        '
        'fTableDisplay
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(992, 535)
        Me.Controls.Add(Me.cmdCommit)
        Me.Controls.Add(Me.chkEdit)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.datGrid)
        Me.Controls.Add(Me.cboTable)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.BindingNavigator1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fTableDisplay"
        Me.ShowInTaskbar = False
        Me.Text = "TableDisplay"
        CType(Me.datGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingNavigator1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BindingNavigator1.ResumeLayout(False)
        Me.BindingNavigator1.PerformLayout()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.RightButtonPopUp.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
