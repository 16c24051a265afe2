''' <summary>
''' Lets the user choose which table types to show by ticking leaves in a tri-state tree of tables.
''' Program tables are found by reflection: every class four generations below cTable becomes a row
''' whose Level0–Level4 columns give its path in the tree. User tables from the model are added as
''' extra rows. The full program table list is built once and kept in shared state, then filtered
''' per form and loaded into the tree. On OK, ticked leaves are turned into entries in
''' TableCollection, and choices are recorded in the shared m_Selected map and on each user table's
''' Selected flag.
''' </summary>
Public Class fTableTreeBase
    Inherits fFormBase

    ''' <summary>
    ''' Tick state of program tables, keyed by type full name and shared by all instances, so
    ''' choices carry over to the next time the form opens. It is filled only once, with every table
    ''' set to False.
    ''' </summary>
    Shared m_Selected As New SortedDictionary(Of String, Boolean)

    '---------------------------------
    '  Variables
    '---------------------------------

#Region " Variables "
    ''' <summary>
    ''' Group chosen in cboObjectsToShow, stored on OK as the value mapped to the combo's text in
    ''' m_GroupToShowCandidates.
    ''' </summary>
    Public Shared GroupToShow As Integer = 0

    Private WithEvents TriStateTreeView1 As New cTriStateTreeView
    Dim m_CurrentLevel As Integer
    ''' <summary>
    ''' Five slots: slot 0 holds the root text, and slots 1–4 hold the display names along the
    ''' ancestry chain the reflection walk is currently inside.
    ''' </summary>
    Dim m_LevelText(4) As String
    Dim m_CurrentNodeIndex() As Integer
    ''' <summary>
    ''' Receives one entry per ticked leaf on OK and is exposed through TableCollection.
    ''' </summary>
    Dim m_TableCollection As New cTableCollection
    ''' <summary>
    ''' Rows currently loaded in the tree. SetAllSelectedToFalse also reads this table, so it must
    ''' be created in Load before the tree is filled.
    ''' </summary>
    Dim m_DataTable As DataTable

    Protected lblObjectsToShow As ToolStripLabel
    Protected WithEvents cboObjectsToShow As ToolStripComboBox

    Protected separator1 As ToolStripSeparator
    Protected WithEvents cmdCaseCombo As ToolStripButton
    Protected WithEvents chkExposeAll As cZenleLixToolStripCheckBox

    Protected cmdOK As cZenleLixToolStripButton
    Protected cmdCancel As cZenleLixToolStripButton

    Protected m_SelectedObjectsText As String = GT("Selected Objects", "fTableTreeBase")
    Protected m_GroupText As String = GT("Group", "fTableTreeBase")
    ''' <summary>
    ''' Maps combo text to a group number. A derived FillCboObjectsToShow must add a key here for
    ''' each combo item, or OK fails on the lookup.
    ''' </summary>
    Protected m_GroupToShowCandidates As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Full, unfiltered list of program tables, built once by reflection and shared. Each form
    ''' filters it instead of repeating the scan.
    ''' </summary>
    Public Shared ProgramTableData As DataTable

#End Region

    '---------------------------------
    '  Constructor
    '---------------------------------

#Region "Constructor"

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)

        InitializeComponent()

        SetScreenMousePointer(Cursors.WaitCursor)

        SplitContainer1.Panel2Collapsed = True

        TriStateTreeView1.Name = "myTreeView"
        TriStateTreeView1.Dock = DockStyle.Fill
        SplitContainer1.Panel1.Controls.Add(TriStateTreeView1)

        ' Levels derive from m_CurrentLevel, so it must start at 0 before the reflection walk
        ' below.
        m_CurrentLevel = 0
        m_LevelText(0) = GT("All Tables", "fTableTreeBase")


        '  Get the existing Selected table data. If there are no selected values then
        '  create a selected list with one of each table in it.

        FillSelectedList()

        ' FillSelectedList has to run first, because this build reads m_Selected for each program
        ' table's Selected column.
        If ProgramTableData Is Nothing Then
            ' The shared SkipSetColumns flag is held True only while this scan runs and is reset
            ' right after.
            cTable.SkipSetColumns = True
            InitializeDataTable(ProgramTableData)

            FindAllClassesDirectlyInheritingFromAnother(GetType(cTable), ProgramTableData, True)
            cTable.SkipSetColumns = False
        End If

        m_TableCollection.Container = Model

    End Sub

    ''' <summary>
    ''' Seeds m_Selected with every program table type set to False. A scratch table with the
    ''' standard seven columns is built with creatingSelectedList, which skips user tables and the
    ''' fill check.
    ''' </summary>
    Private Sub FillSelectedList()

        ' Runs only for the first form, since m_Selected is shared.
        If m_Selected.Count > 0 Then Exit Sub

        '   Create the selected DataTable

        Dim mySelectedTable As New DataTable
        For i As Integer = 0 To 4
            mySelectedTable.Columns.Add("Level" & CStr(i))
        Next
        mySelectedTable.Columns.Add("TypeID")
        mySelectedTable.Columns.Add("Selected")

        FindAllClassesDirectlyInheritingFromAnother(GetType(cTable), mySelectedTable, True, True)

        For Each row As DataRow In mySelectedTable.Rows
            ' Count − 2 is the TypeID column, which holds the type full name.
            m_Selected.Add(CStr(row(mySelectedTable.Columns.Count - 2)), False)
        Next row

    End Sub

    ''' <summary>
    ''' The order matters. Toolstrips come before SetCaseComboCount, and m_DataTable plus the five
    ''' level formats must exist before the tree is filled and its root selected.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Me.CenterForm(True, False)

        SetToolStrip1()
        SetToolStrip2()
        SetCaseComboCount()
        m_CurrentLevel = 0
        m_LevelText(0) = GT("All Tables", "fTableTreeBase")

        InitializeDataTable(m_DataTable)

        SetNodeLevelFormats()

        FillTriStateTreeView()
        TriStateTreeView1.SelectedNode = TriStateTreeView1.Nodes(0)

        SetScreenMousePointer(Cursors.Default)

    End Sub


    '---------------------------------
    '  Toolstrip Items
    '---------------------------------

#Region "Toolstrip Items"

    Private Sub SetToolStrip1()
        '  Add the Objects To Show Combo to the ToolStrip

        lblObjectsToShow = New ToolStripLabel
        lblObjectsToShow.Text = "Objects To Show"
        ToolStrip1.Items.Add(lblObjectsToShow)

        cboObjectsToShow = New ToolStripComboBox
        cboObjectsToShow.Name = "cboObjectsToShow"
        cboObjectsToShow.ToolTipText = GT("Specify objects to show in tables", "fTableTreeBase")
        cboObjectsToShow.DropDownStyle = ComboBoxStyle.DropDownList
        ToolStrip1.Items.Add(cboObjectsToShow)

        FillCboObjectsToShow()

        '  Separator

        separator1 = New ToolStripSeparator
        ToolStrip1.Items.Add(separator1)

        '  Case Combo

        cmdCaseCombo = New ToolStripButton
        cmdCaseCombo.Name = "cmdCaseCombo"
        cmdCaseCombo.Image = My.Resources.tsAdd
        cmdCaseCombo.Text = ""
        cmdCaseCombo.ToolTipText = GT("Select load cases and combinations", "fTableTreeBase")
        ToolStrip1.Items.Add(cmdCaseCombo)

        ' Toggling this box calls chkExposeAll_CheckedChanged, which rebuilds the tree with or
        ' without the fill check.
        AddZenleLixToolStripCheckBox("chkExposeAll", _
            GT("Expose All Tables", "fTableTreeBase"), "", True, _
            AddressOf chkExposeAll_CheckedChanged, ToolStrip1, chkExposeAll)

    End Sub

    ''' <summary>
    ''' Hook for derived forms to fill the combo and m_GroupToShowCandidates with matching keys.
    ''' </summary>
    Protected Overridable Sub FillCboObjectsToShow()
    End Sub

    Private Sub SetToolStrip2()

        AddZenleLixToolStripOKandCancelButtons(ToolStrip2, _
                                          New EventHandler(AddressOf cmdOK_Click), _
                                          New EventHandler(AddressOf cmdCancel_Click), _
                                          cmdOK, cmdCancel)


    End Sub

#End Region       'Toolstrip Items

#End Region

    '---------------------------------
    '  Form
    '---------------------------------

#Region "Form"

    Private Sub fTableTree_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize

        ' The minimum size is scaled by DPI, so at 150% it becomes 750 × 600.
        Dim My_MinWidth As Integer = CInt(500 * dpiScaleX)
        Dim My_MinHeight As Integer = CInt(400 * dpiScaleY)

        If Me.Width < My_MinWidth Then Me.Width = My_MinWidth
        If Me.Height < My_MinHeight Then Me.Height = My_MinHeight

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As EventArgs)

        ' Clears the selection of every listed row first, so tables that were unticked end up
        ' False.
        SetAllSelectedToFalse()
        ' Starts at the root with level 1, since the root's children are level-1 nodes.
        CheckChildNodeCheckedState(TriStateTreeView1.Nodes(0), 1, m_TableCollection)

        ' Throws if the combo text has no key in m_GroupToShowCandidates.
        GroupToShow = m_GroupToShowCandidates(cboObjectsToShow.Text)

        DoFormOK()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs)

        DoFormCancelled()

    End Sub

    ''' <summary>
    ''' Saves the current ticks into m_Selected and the user tables before rebuilding, so they
    ''' survive the change of filter. Passing Nothing means no tables are added to the collection.
    ''' </summary>
    Private Sub chkExposeAll_CheckedChanged(sender As Object, e As EventArgs)

        SetScreenMousePointer(Cursors.WaitCursor)

        SetAllSelectedToFalse()
        CheckChildNodeCheckedState(TriStateTreeView1.Nodes(0), 1, Nothing)

        FillTriStateTreeView()

        SetScreenMousePointer(Cursors.Default)

    End Sub

#Region "Other Event Overrides"

    ''' <summary>
    ''' Hook for derived forms; the base class does nothing.
    ''' </summary>
    Protected Overridable Sub cmdCaseCombo_Click(sender As Object, e As EventArgs) Handles cmdCaseCombo.Click

    End Sub

#End Region

#End Region

    '---------------------------------
    '  Private Functions
    '---------------------------------

#Region "Private Functions"

    ''' <summary>
    ''' Hook for derived forms to update the case/combination button; empty here.
    ''' </summary>
    Protected Overridable Sub SetCaseComboCount()
    End Sub

    ''' <summary>
    ''' One format for each of the five levels, 0 to 4, matching the Level0–Level4 columns.
    ''' </summary>
    Private Sub SetNodeLevelFormats()

        TriStateTreeView1.NodeLevelFormats.Add(New cTriStateTreeView.cNodeLevelFormat(TriStateTreeView1, False))
        TriStateTreeView1.NodeLevelFormats.Add(New cTriStateTreeView.cNodeLevelFormat(TriStateTreeView1, False))
        TriStateTreeView1.NodeLevelFormats.Add(New cTriStateTreeView.cNodeLevelFormat(TriStateTreeView1, False))
        TriStateTreeView1.NodeLevelFormats.Add(New cTriStateTreeView.cNodeLevelFormat(TriStateTreeView1, False))
        TriStateTreeView1.NodeLevelFormats.Add(New cTriStateTreeView.cNodeLevelFormat(TriStateTreeView1, False))

    End Sub

    ''' <summary>
    ''' Builds a filtered copy of ProgramTableData plus the user tables, sorts it by path, and
    ''' copies the sorted rows into m_DataTable, which the tree is built from.
    ''' </summary>
    Private Sub FillTriStateTreeView()

        Dim myDataTable As DataTable = Nothing
        cTable.SkipSetColumns = True
        InitializeDataTable(myDataTable)
        FindAllClassesDirectlyInheritingFromAnotherQuick(myDataTable, chkExposeAll.Checked)
        cTable.SkipSetColumns = False

        ' An empty filter keeps all rows. The sort groups leaves under their parents.
        Dim filteredDataRows() As DataRow = myDataTable.Select("", "Level1 ASC, Level2 ASC, Level3 ASC, Level4 ASC")

        If filteredDataRows Is Nothing Then
            Exit Sub
        End If

        ' ImportRow copies rows into the existing m_DataTable, so the table keeps its identity
        ' across rebuilds.
        m_DataTable.Clear()
        For i As Integer = 0 To UBound(filteredDataRows)
            m_DataTable.ImportRow(filteredDataRows(i))
        Next i

        TriStateTreeView1.FillTreeFromDataTable(m_DataTable)

        SetDefaultExpansion()

    End Sub

    ''' <summary>
    ''' Opens the root and its direct children, so levels 0 and 1 show and deeper levels stay
    ''' collapsed.
    ''' </summary>
    Private Sub SetDefaultExpansion()

        If TriStateTreeView1.Nodes.Count = 0 Then Exit Sub

        Dim levelOne As TreeNode = TriStateTreeView1.Nodes(0)
        levelOne.Expand()
        For Each oneNode As TreeNode In levelOne.Nodes
            oneNode.Expand()
        Next oneNode


    End Sub

    ''' <summary>
    ''' ByRef: replaces the caller's variable with a new table with columns Level0–Level4 (0–4),
    ''' TypeID (5) and Selected (6).
    ''' </summary>
    Private Sub InitializeDataTable(ByRef myDataTable As DataTable)

        myDataTable = New DataTable

        For i As Integer = 0 To 4
            myDataTable.Columns.Add("Level" & CStr(i))
        Next
        myDataTable.Columns.Add("TypeID")
        myDataTable.Columns.Add("Selected")

    End Sub

    ''' <summary>
    ''' Builds rows from the cached ProgramTableData instead of a new reflection scan, then appends
    ''' one row per model user table.
    ''' </summary>
    Private Sub FindAllClassesDirectlyInheritingFromAnotherQuick(ByVal myDataTable As DataTable, ByVal includeAllTables As Boolean)
        Dim DidIncrement As Boolean = False

        Dim myLevel As Integer = m_CurrentLevel + 1

        DidIncrement = False

        '  First loop is for the program data tables
        For Each fromTable As DataRow In ProgramTableData.Rows

            Dim includeThisOne As Boolean

            ' With Expose All ticked, every program table is kept. Otherwise a table is kept only
            ' if TableCanBeFilled finds data for it.
            includeThisOne = includeAllTables
            If includeThisOne = False Then
                includeThisOne = TableCanBeFilled(CStr(fromTable(5)))
            End If

            If includeThisOne Then

                Dim tempObjectArray As New List(Of Object)

                For i As Integer = 0 To ProgramTableData.Columns.Count - 1
                    tempObjectArray.Add(fromTable(i))
                Next
                ' Column 6 is refreshed from m_Selected, because the cached rows hold the tick
                ' state from when the cache was built.
                tempObjectArray(6) = DBYesNo(m_Selected(CStr(fromTable(5))))

                myDataTable.Rows.Add(tempObjectArray.ToArray)

            End If

        Next

        '  Second loop is for the userTables
        For Each userTable As cUserTableItemCollection In Model.UserTableData

            ' The user table's path comes from its display type's base-class chain. The type
            ' itself sits at Level4 as the table name, with its base at Level3, up to Level1.
            Dim NewRow As DataRow = myDataTable.NewRow

            Dim myType As Type = userTable.GetUserTableClassTypeForTableDisplay
            ' Level0 is copied from the first cached row, which holds the root text.
            NewRow(0) = ProgramTableData.Rows(0)(0)
            NewRow(3) = GetDisplayName(myType.BaseType)
            NewRow(2) = GetDisplayName(myType.BaseType.BaseType)
            NewRow(1) = GetDisplayName(myType.BaseType.BaseType.BaseType)
            NewRow(4) = userTable.TableName
            NewRow(5) = "---UserTable---"

            NewRow(6) = DBYesNo(userTable.Selected)

            myDataTable.Rows.Add(NewRow)

        Next userTable

    End Sub

    ''' <summary>
    ''' Recursive reflection walk over all types in cObjectFactory.AssemblyList. It finds direct
    ''' subclasses of inheritedClassType, records their display names by depth, and adds a row for
    ''' each type at depth 4. User table rows are added only when not building the selected list.
    ''' </summary>
    Private Sub FindAllClassesDirectlyInheritingFromAnother(ByVal inheritedClassType As System.Type, _
                                                           ByVal myDataTable As DataTable, _
                                                           ByVal includeAllTables As Boolean, _
                                                           Optional ByVal creatingSelectedList As Boolean = False)

        Dim DidIncrement As Boolean = False
        ' This call's depth. Suppose a subclass of a cTable subclass is found while m_CurrentLevel
        ' is 1: myLevel is 2.
        Dim myLevel As Integer = m_CurrentLevel + 1

        DidIncrement = False

        For Each assembly As Type In cObjectFactory.AssemblyList

            For Each iType As System.Type In System.Reflection.Assembly.GetAssembly(assembly).GetTypes()

                Dim thisTypeInheritsFromClass As Boolean = False

                If iType.BaseType IsNot Nothing Then

                    If iType.BaseType.Equals(inheritedClassType) Then
                        m_LevelText(myLevel) = GetDisplayName(iType)
                        thisTypeInheritsFromClass = True
                    End If

                    If thisTypeInheritsFromClass Then

                        ' m_CurrentLevel goes up once per call, whatever the number of subclasses
                        ' found, and is restored at the end.
                        If DidIncrement = False Then
                            m_CurrentLevel += 1
                            DidIncrement = True
                        End If

                        m_LevelText(myLevel) = GetDisplayName(iType)

                        ' At depth 4 the type is a leaf. The display name "---UserTable---" marks
                        ' a type whose rows come from the model's user tables and not from the
                        ' type itself.
                        If m_CurrentLevel = 4 Then
                            '  UserTables
                            If StrComp(m_LevelText(myLevel), "---UserTable---", CompareMethod.Text) = 0 Then
                                ' Skipped when building the selected list, so only program types
                                ' are keyed in m_Selected.
                                If creatingSelectedList = False Then

                                    For Each userTable As cUserTableItemCollection In Model.UserTableData

                                        Dim myType As Type = userTable.GetUserTableClassTypeForTableDisplay
                                        If myType.Equals(iType) Then

                                            Dim NewRow As DataRow = myDataTable.NewRow
                                            For i As Integer = 0 To 3
                                                NewRow(i) = m_LevelText(i)
                                            Next
                                            NewRow(4) = userTable.TableName
                                            NewRow(5) = "---UserTable---"
                                            NewRow(6) = DBYesNo(userTable.Selected)

                                            myDataTable.Rows.Add(NewRow)

                                        End If

                                    Next
                                End If

                            Else

                                '  Program Defined Tables
                                Dim NewRow As DataRow = myDataTable.NewRow
                                ' Copies the current ancestry path, root to leaf, into
                                ' Level0–Level4.
                                For i As Integer = 0 To 4
                                    NewRow(i) = m_LevelText(i)
                                Next
                                NewRow(5) = iType.FullName
                                If creatingSelectedList = False Then
                                    NewRow(6) = DBYesNo(m_Selected(CStr(NewRow(5))))
                                End If

                                Dim TableFillsOK As Boolean = False
                                ' Building the selected list or Expose All keeps every table.
                                ' Otherwise the type must pass TableCanBeFilled.
                                If includeAllTables Or creatingSelectedList = True Then
                                    TableFillsOK = True
                                End If

                                If TableFillsOK = False Then
                                    TableFillsOK = TableCanBeFilled(iType)
                                End If

                                If TableFillsOK Then myDataTable.Rows.Add(NewRow)

                            End If

                        End If

                        ' Descends whether or not a row was added, so deeper levels get their
                        ' parent names from m_LevelText.
                        FindAllClassesDirectlyInheritingFromAnother(iType, myDataTable, includeAllTables, creatingSelectedList)

                    End If

                End If

            Next iType

        Next

        ' Restores the depth so sibling types at this level get the right myLevel.
        If DidIncrement Then m_CurrentLevel -= 1

    End Sub

    Private Function TableCanBeFilled(ByVal myType As Type) As Boolean

        Return TableCanBeFilled(myType.FullName)

    End Function

    ''' <summary>
    ''' Creates a table of the named type, binds it to the model, and returns True if it has data to
    ''' show. A null factory result gives False.
    ''' </summary>
    Private Function TableCanBeFilled(ByVal myTypeFullName As String) As Boolean

        Dim oneTable As cTable
        oneTable = DirectCast(cObjectFactory.NewModelObject(myTypeFullName), cTable)
        If oneTable Is Nothing Then Return False

        oneTable.ContainerTemp = Model()

        ' Tables that fill a data object decide this themselves.
        If oneTable.TableFillsDataObject Then
            Return oneTable.TableThatFillsDataObjectCanBeShownInTree()
        Else
            Dim datasource = oneTable.DataSource
            ' For a collection source, any item the table can be filled from is enough, and an
            ' empty collection gives False. Any other source is tested directly.
            Dim MyCollection = TryCast(datasource, IBaseCollection)  'Collection in Model or component added here.
            If MyCollection IsNot Nothing Then
                For Each item As cModelBase In MyCollection
                    If oneTable.CanBeFilledFrom(item) Then Return True
                Next
                Return False
            End If

            Return oneTable.CanBeFilledFrom(datasource)

        End If

    End Function

    ''' <summary>
    ''' Returns the type's own DisplayNameAttribute text, translated by GT with the full name as
    ''' context. Inherited attributes are ignored, and "" is returned when there is none.
    ''' </summary>
    Private Function GetDisplayName(ByVal myType As System.Type) As String

        For Each attr As Attribute In myType.GetCustomAttributes(False)

            Dim myAttribute As System.ComponentModel.DisplayNameAttribute = TryCast(attr, System.ComponentModel.DisplayNameAttribute)

            If myAttribute IsNot Nothing Then

                Dim displayName As String = myAttribute.DisplayName

                Return GT(displayName, myType.FullName)

            End If

        Next

        Return ""

    End Function

    ''' <summary>
    ''' Walks the tree depth-first. Fully unticked branches are skipped, and at level 4 each ticked
    ''' leaf is recorded as selected and, when a collection is given, added to it.
    ''' </summary>
    Private Sub CheckChildNodeCheckedState(ByVal myNode As TreeNode, ByVal level As Integer, ByVal myTableCollection As cTableCollection)

        For Each myChildNode As TreeNode In myNode.Nodes

            If level = 4 Then

                If myChildNode.Checked Then

                    Dim myTypeFullName As String = CStr(myChildNode.Tag)

                    ' User table leaves share one Tag, so the model table is matched by trimmed
                    ' node text and built as a configured table instance.
                    If StrComp(myTypeFullName, "---UserTable---", CompareMethod.Text) = 0 Then
                        For Each userTable As cUserTableItemCollection In Model.UserTableData
                            If StrComp(Trim(myChildNode.Text), userTable.TableName, CompareMethod.Text) = 0 Then

                                Dim myType As Type = userTable.GetUserTableClassTypeForTableDisplay()

                                Dim oneTable As cTable = DirectCast(cObjectFactory.NewModelObject(myType.ToString), cTable)

                                oneTable.TableName = userTable.TableName
                                oneTable.UserTableItemCollection = userTable
                                oneTable.SetColumns()


                                If myTableCollection IsNot Nothing Then
                                    myTableCollection.Add(oneTable)
                                End If

                                userTable.Selected = True
                                Exit For
                            End If
                        Next
                    Else
                        '  Find the system libary that holds this class
                        For Each assembly As Type In cObjectFactory.AssemblyList

                            ' Searches each assembly for the tag's type name, ignoring case, and
                            ' adds the first match.
                            Dim myType As System.Type = System.Reflection.Assembly.GetAssembly(assembly).GetType(myTypeFullName, False, True)

                            If myType IsNot Nothing Then

                                If myTableCollection IsNot Nothing Then
                                    myTableCollection.Add(myType)
                                End If

                                Exit For
                            End If

                        Next

                        ' Set even when no assembly holds the type.
                        m_Selected(myTypeFullName) = True

                    End If


                End If

            Else
                ' Only checked or mixed nodes are descended into.
                If TriStateTreeView1.GetState(myChildNode) = CheckState.Unchecked Then
                    'Do Nothing!
                Else
                    CheckChildNodeCheckedState(myChildNode, level + 1, myTableCollection)
                End If
            End If

        Next myChildNode


    End Sub

    ''' <summary>
    ''' Resets the selection state of every row in m_DataTable, either in m_Selected or on the
    ''' matching user table.
    ''' </summary>
    Private Sub SetAllSelectedToFalse()

        For Each dRow As DataRow In m_DataTable.Rows

            ' Count − 2 is TypeID, and Count − 3 below is Level4, which holds the user table name.
            Dim myTypeFullName As String = CStr(dRow(m_DataTable.Columns.Count - 2))

            If StrComp(myTypeFullName, "---UserTable---", CompareMethod.Text) = 0 Then
                For Each userTable As cUserTableItemCollection In Model.UserTableData
                    Dim tableName As String = CStr(dRow(m_DataTable.Columns.Count - 3))
                    If StrComp(tableName, userTable.TableName, CompareMethod.Text) = 0 Then
                        userTable.Selected = False
                        Exit For
                    End If
                Next
            Else

                m_Selected(myTypeFullName) = False
            End If

        Next dRow

    End Sub

#End Region

    '-----------------------------------------
    '  Public Functions
    '-----------------------------------------

#Region "Public Functions"

    ''' <summary>
    ''' Table types and user table instances the user ticked, filled when OK is clicked.
    ''' </summary>
    Public ReadOnly Property TableCollection() As cTableCollection
        Get
            Return m_TableCollection
        End Get
    End Property

#End Region


End Class
