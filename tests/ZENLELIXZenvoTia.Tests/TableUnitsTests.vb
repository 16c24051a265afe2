Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

''' <summary>A host program's column: a height in length units and an axial load in force units.</summary>
Public Class cTestPier : Inherits cAssignSet
    ''' <summary>
    ''' Height in database length units, which are inches in these tests. With feet displayed, 144
    ''' shows as 12.
    ''' </summary>
    Private m_Height As Double
    ''' <summary>
    ''' Axial load in database force units, which are pounds here. With kip displayed, 50000 shows
    ''' as 50.
    ''' </summary>
    Private m_Load As Double

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Clone uses this copy constructor. The base copy handles the inherited members, then both
    ''' unit-bearing fields are copied so the clone carries the same values.
    ''' </summary>
    Public Sub New(value As cTestPier)
        MyBase.New(value)
        m_Height = value.m_Height
        m_Load = value.m_Load
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cTestPier(Me)
    End Function

    ''' <summary>
    ''' The cUnit attribute ties Height to the length display type and refuses zero or negative
    ''' entries. Load below has no minimum, so only a Height entry can be refused for range.
    ''' </summary>
    <Browsable(True)>
    <cUnit(cDisplayUnit.eType.Length, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0.0)>
    Public Property Height As Double
        Get
            Return m_Height
        End Get
        Set(value As Double)
            m_Height = value
        End Set
    End Property

    <Browsable(True)>
    <cUnit(cDisplayUnit.eType.Force)>
    Public Property Load As Double
        Get
            Return m_Load
        End Get
        Set(value As Double)
            m_Load = value
        End Set
    End Property

End Class

''' <summary>The host's table of its columns.</summary>
<DisplayName("Columns")>
Public Class cPierTable : Inherits cTable
    ''' <summary>
    ''' Rows come from the model's AssignSets collection, the one Piers fills. SetColumns runs here
    ''' so that a new table already has its three columns.
    ''' </summary>
    Public Sub New()
        MyBase.New("AssignSets", False)
        EditableType = eEditable.Always
        SetColumns()
    End Sub

    ''' <summary>
    ''' The tests look up grid cells by these column names ("Height", "Load").
    ''' </summary>
    Public Overrides Sub SetColumns()
        AddColumn(Of cTestPier, String)("Name", Function(o) o.Name)
        AddColumn(Of cTestPier, Double)("Height", Function(o) o.Height)
        AddColumn(Of cTestPier, Double)("Load", Function(o) o.Load)
    End Sub

    ''' <summary>
    ''' Only cTestPier objects become rows; other objects in the collection are passed over.
    ''' </summary>
    Public Overrides Function CanBeFilledFrom(myObject As cModelBase) As Boolean
        Return TypeOf myObject Is cTestPier
    End Function

    ''' <summary>
    ''' The new table gets its columns in its constructor, then InitializeMeFrom copies this table's
    ''' state onto it.
    ''' </summary>
    Public Overrides Function Clone() As cModelBase
        Dim copy As New cPierTable()
        copy.InitializeMeFrom(Me)
        Return copy
    End Function
End Class

''' <summary>
''' Tables whose display units (ft, kip) differ from the database units (in, lb): four columns
''' C1..C4 of 12, 10, 15 and 8 ft carrying 50, 125, 80 and 20 kip.
''' </summary>
<Collection("ZenvoTia core")>
Public Class TableUnitsTests
    ''' <summary>
    ''' Each test starts from a model whose database units are checked to be inches and pounds,
    ''' since every expected number assumes them. The display units are switched to feet and kip, so
    ''' each shown or typed value has to be converted.
    ''' </summary>
    Private Shared Function NewModel() As cObjectModel
        Dim model = CoreFixture.NewModel()
        Assert.Equal(cUnits.eLength.inch, model.DatabaseUnits.Length)
        Assert.Equal(cUnits.eForce.lb, model.DatabaseUnits.Force)
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.ft
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Force).Force = cUnits.eForce.kip
        Return model
    End Function

    Private Shared Function Piers(model As cModel) As List(Of cTestPier)
        ' The test assembly is registered only if it is not listed yet, since another test class
        ' in the same collection may have registered it first.
        If Not cObjectFactory.AssemblyList.Any(Function(t) t.Assembly Is GetType(cPierTable).Assembly) Then
            cObjectFactory.InitializeAssemblyList({GetType(cPierTable)})
        End If
        ' Heights are in inches and loads in pounds: 144 in is 12 ft and 50000 lb is 50 kip, the
        ' values for C1.
        Dim heights() As Double = {144, 120, 180, 96}
        Dim loads() As Double = {50000, 125000, 80000, 20000}
        Dim list As New List(Of cTestPier)
        For i As Integer = 0 To 3
            ' Each pier goes both into AssignSets, which the table reads, and into the returned
            ' list, so a test can check the very objects the table edits.
            Dim pier As New cTestPier With {.Height = heights(i), .Load = loads(i)}
            pier.Name = "C" & (i + 1)
            model.AssignSets.Add(pier)
            list.Add(pier)
        Next
        Return list
    End Function

    ' The list editor's items: two stories and their heights (144 and 120 in).
    Private Shared Function StoryList() As fTableList.cItemList
        ' Column 0 holds text with default "S0" and column 1 a length in database inches with
        ' default 0. CellValues is indexed by column first, then by row.
        Dim list As New fTableList.cItemList(False, False, True)
        list.AddColumnInfo("Story", cDisplayUnit.eType.Text, "S0", GetType(String))
        list.AddColumnInfo("Height", cDisplayUnit.eType.Length, 0.0, GetType(Double))
        list.AddRow("S1", 144.0)
        list.AddRow("S2", 120.0)
        Return list
    End Function

    <Fact>
    Public Sub TypedValuesAreStoredInDatabaseUnits()
        Dim model = NewModel()
        Dim piers = TableUnitsTests.Piers(model)
        ' The first row is read before any edit: 144 in and 50000 lb must show as 12 and 50. Then
        ' 12.5 ft typed into C1 must be stored as 150 in, and 95 kip into C2 as 95000 lb.
        Dim shown As String = ""
        TableUi.ShowTable(Of cPierTable)(model,
            Sub(form)
                shown = CStr(TableUi.Grid(form).Rows(0).Cells("Height").FormattedValue) & "/" & CStr(TableUi.Grid(form).Rows(0).Cells("Load").FormattedValue)
                TypeIntoCell(form, 0, "Height", "12.5")
                TypeIntoCell(form, 1, "Load", "95")
                ' cmdCommit writes the grid's edits to the pier objects, which the asserts read
                ' after the dialog has closed.
                DirectCast(form.Controls.Find("cmdCommit", True)(0), Button).PerformClick()
            End Sub)
        Assert.Equal("12/50", shown)
        Assert.Equal(150.0, piers(0).Height, 6)
        Assert.Equal(95000.0, piers(1).Load, 6)
        Assert.Equal(120.0, piers(1).Height, 6)
    End Sub

    <Fact>
    Public Sub ListEditorStoresTypedValuesInDatabaseUnits()
        Dim model = NewModel()
        Dim list = StoryList()
        ' Show opens the list editor modelessly so the test drives it directly. DoEvents lets
        ' queued window messages run before the grid is touched.
        Using form As New fTestList(model) With {.ItemList = list}
            form.Show()
            Application.DoEvents()
            Dim grid = form.DataGridView1
            ' Row 1, column 1 is S2's height, 120 in, shown as 10 ft. The typed 30 replaces it.
            grid.CurrentCell = grid.Rows(1).Cells(1)
            grid.BeginEdit(True)
            grid.EditingControl.Text = "30"
            ' Marking the cell dirty before EndEdit makes the grid treat the typed text as a
            ' change to commit.
            grid.NotifyCurrentCellDirty(True)
            grid.EndEdit()
            ' OK hands the edited values back into list, which the assert reads after the form is
            ' disposed.
            ClickTool(form, "OK")
        End Using
        ' 30 ft = 360 in; the row left alone keeps its 144 in.
        Assert.Equal({144.0, 360.0}, {CDbl(list.CellValues(1, 0)), CDbl(list.CellValues(1, 1))})
    End Sub

    <Fact>
    Public Sub FilterKeepsTheRowsThatMeetItInDisplayUnits()
        Dim model = NewModel()
        Piers(model)
        Dim shown As String() = Nothing
        Dim filter As String = ""
        TableUi.ShowTable(Of cPierTable)(model,
            Sub(form)
                Using dialog = DialogScript.For(Of fTableFilter)(
                    Sub(f)
                        ' chkHelper switches the filter dialog to its per-column rows. The Height
                        ' row then gets the operator and the value, given in display feet.
                        DirectCast(f.Controls.Find("chkHelper", True)(0), CheckBox).Checked = True
                        Dim helper = TableUi.Grid(f)
                        Dim row = helper.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("txtColumnName").Value) = "Height")
                        row.Cells("cboOperator").Value = "<"
                        row.Cells("txtValue").Value = "12.5"
                        DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                    End Sub)
                    ' The DialogScript is armed before this click because the click opens the
                    ' filter dialog modally and returns only once the dialog is closed.
                    TableUi.MenuItem(form, "FilterApplySQLFilter").PerformClick()
                    dialog.Check()
                End Using
                ' Both the new-row placeholder and the rows the filter hides are skipped.
                shown = TableUi.Grid(form).Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow AndAlso r.Visible).
                    Select(Function(r) CStr(r.Cells("Name").Value)).ToArray()
                ' The filter string is read from the grid's BindingSource, so the assert sees the
                ' condition converted to the stored inches, not the typed feet.
                filter = DirectCast(TableUi.Grid(form).DataSource, BindingSource).Filter
            End Sub)
        ' 12.5 ft = 150 in: C1 (12 ft), C2 (10 ft) and C4 (8 ft) stay.
        Assert.Equal("Height < 150", filter)
        Assert.Equal({"C1", "C2", "C4"}, shown)
    End Sub

    <Fact>
    Public Sub ColumnUnitsDialogShowsTheColumnInItsOwnUnitsUntilRemoved()
        Dim model = NewModel()
        Piers(model)
        Dim caption As String = "", own As String() = Nothing, back As String() = Nothing
        ' The heights lambda reads the formatted Height text of each data row, so it reflects
        ' whatever units the column shows at that moment.
        Dim heights = Function(form As fTableDisplay) TableUi.Grid(form).Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                          Select(Function(r) CStr(r.Cells("Height").FormattedValue)).ToArray()
        TableUi.ShowTable(Of cPierTable)(model,
            Sub(form)
                Dim grid = TableUi.Grid(form)
                ' Making a Height cell current makes Height the column that the units overwrite
                ' applies to.
                grid.CurrentCell = grid.Rows(0).Cells("Height")
                TableUi.MenuItem(form, "UnitsMenu").PerformClick()
                Using dialog = DialogScript.For(Of fTableColumnUnits)(
                    Sub(f)
                        ' Length Unit: mm from its drop-down, then Number Decimal Places: 0.
                        Dim units = TableUi.AllControls(f).OfType(Of PropertyGrid)().First()
                        ' With millimetres and no decimals, 12 ft = 3657.6 mm shows as "3658" and
                        ' 8 ft = 2438.4 mm as "2438".
                        PropGridUi.CommitPick(units, "Length Unit", "mm")
                        PropGridUi.Commit(PropGridUi.Row(units, "Number Decimal Places"), "0")
                        ClickTool(f, "OK")
                    End Sub)
                    TableUi.MenuItem(form, "UnitsSetDisplayUnitsOverwritesForColumn").PerformClick()
                    dialog.Check()
                End Using
                caption = TableUi.Grid(form).Columns("Height").HeaderText
                own = heights(form)
                ' Removing the overwrites returns the column to the model's display feet, so the
                ' same rows read 12, 10, 15 and 8 again.
                TableUi.MenuItem(form, "UnitsRemoveOverwritesFromCurrentTable").PerformClick()
                back = heights(form)
            End Sub)
        Assert.Equal("Height" & vbLf & "mm", caption)
        Assert.Equal({"3658", "3048", "4572", "2438"}, own)
        Assert.Equal({"12", "10", "15", "8"}, back)
    End Sub

    <Fact>
    Public Sub ConditionalFormatDialogColoursTheCellsThatMeetItsConditionInDisplayUnits()
        Dim model = NewModel()
        Piers(model)
        Dim colours As Color() = Nothing
        TableUi.ShowTable(Of cPierTable)(model,
            Sub(form)
                Dim grid = TableUi.Grid(form)
                ' Making a Load cell current makes Load the column whose conditions the
                ' conditional-format dialog edits.
                grid.CurrentCell = grid.Rows(0).Cells("Load")
                Using dialog = DialogScript.For(Of fTableConditionalFormatting)(
                    Sub(f)
                        ' Condition 1 of the Load column: > 60 (kip), cell background yellow.
                        Dim condition = DirectCast(f.Controls.Find("PropertyGrid1", True)(0), PropertyGrid)
                        PropGridUi.CommitPick(condition, "Operator", ">")
                        ' 60 is entered in the display unit, kip. Against the stored pounds it
                        ' stands for 60000 lb, so 80000 lb is coloured and 50000 lb is not.
                        PropGridUi.Commit(PropGridUi.Row(condition, "Value"), "60")
                        PropGridUi.Commit(PropGridUi.Row(condition, "Change Cell Background Color"), "Yes")
                        PropGridUi.Commit(PropGridUi.Row(condition, "Cell Background Color"), Color.Yellow)
                        DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                    End Sub)
                    TableUi.MenuItem(form, "FormatApplyConditionalFormat").PerformClick()
                    dialog.Check()
                End Using
                colours = TableUi.Grid(form).Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).
                    Select(Function(r)
                               ' Reading FormattedValue runs the grid's formatting for the cell
                               ' before its back colour is read. The value itself is discarded.
                               Dim unused = r.Cells("Load").FormattedValue
                               Return r.Cells("Load").Style.BackColor
                           End Function).ToArray()
            End Sub)
        ' 125 kip and 80 kip are over 60 kip; 50 kip and 20 kip are not.
        Assert.Equal({Color.Empty, Color.Yellow, Color.Yellow, Color.Empty}, colours)
    End Sub

    ' Typed entries, Return, Tab and Escape, and the header's units line, as a user meets them.

    <Fact>
    Public Sub TypedUnitTextIsStoredAndABadEntryGetsTheTablesMessage()
        Dim model = NewModel()
        Dim piers = TableUnitsTests.Piers(model)
        Dim message As String = "", editing As Boolean = True
        TableUi.ShowTable(Of cPierTable)(model,
            Sub(form)
                ' Editing is ticked on before typing, as a user would before entering values.
                DirectCast(form.Controls.Find("chkEdit", True)(0), CheckBox).Checked = True
                Dim grid = TableUi.Grid(form)
                grid.CurrentCell = grid.Rows(0).Cells("Height")
                ' Focus matters because TypeKeys sends each key to whichever control holds the
                ' keyboard.
                grid.Focus()
                ' "3m" carries its own unit: 3 m is 118.110236 in, and that is what gets stored
                ' whatever unit the column shows.
                TypeKeys(form, "3m" & vbCr)
                grid.CurrentCell = grid.Rows(1).Cells("Load")
                ' The script only gathers the texts of every control on the error dialog.
                ' DialogScript closes the dialog afterwards.
                Using errorDialog = DialogScript.For(Of fInputError)(Sub(f) message = String.Join(" ", TableUi.AllControls(f).Select(Function(c) c.Text)))
                    TypeKeys(form, "abc" & vbCr)
                    errorDialog.Check()
                End Using
                ' This is read after the error dialog is gone: the refused cell must have left
                ' edit mode.
                editing = grid.IsCurrentCellInEditMode
                ' A real mouse click moves the current cell. This shows the grid still takes input
                ' after the refusal.
                ClickCell(grid.Rows(2).Cells("Height"))
                TypeKeys(form, "7" & vbCr)
                DirectCast(form.Controls.Find("cmdCommit", True)(0), Button).PerformClick()
            End Sub)
        Dim list = StoryList()
        EditList(model, list,
            Sub(form, grid)
                ' Here the script closes the error dialog itself. The keys go into row 0's height,
                ' where EditList left the keyboard.
                Using errorDialog = DialogScript.For(Of fInputError)(Sub(f) f.Close())
                    TypeKeys(form, "abc" & vbCr)
                    errorDialog.Check()
                End Using
                ClickCell(grid.Rows(1).Cells(1))
                TypeKeys(form, "7" & vbCr)
            End Sub)
        ' 3 m = 118.11 in; "abc" is refused with the table's message and the cell leaves its edit;
        ' once the message is closed the grid takes the next entry, 7 ft = 84 in, in both forms.
        Assert.Equal(118.110236, piers(0).Height, 6)
        Assert.Contains("Illegal value!", message)
        Assert.False(editing)
        Assert.Equal(125000.0, piers(1).Load)
        Assert.Equal(84.0, piers(2).Height)
        Assert.Equal({144.0, 84.0}, {CDbl(list.CellValues(1, 0)), CDbl(list.CellValues(1, 1))})
    End Sub

    <Fact>
    Public Sub ListEditorReturnAndTabEndTheEditAndLeaveTheKeyboardWithTheGrid()
        Dim model = NewModel()
        Dim list = StoryList()
        EditList(model, list,
            Sub(form, grid)
                ' Tab after 24 must commit 24 ft = 288 in into row 0 and end the edit while the
                ' grid keeps the keyboard.
                TypeKeys(form, "24" & vbTab)
                Assert.False(grid.IsCurrentCellInEditMode)
                grid.CurrentCell = grid.Rows(1).Cells(1)
                TypeKeys(form, "3m" & vbCr)
                Assert.False(grid.IsCurrentCellInEditMode)
            End Sub)
        ' 24 ft = 288 in, 3 m = 118.11 in.
        Assert.Equal({288.0, 118.110236}, {CDbl(list.CellValues(1, 0)), Math.Round(CDbl(list.CellValues(1, 1)), 6)})
    End Sub

    ''' <summary>
    ''' Opens the list editor on list with the keyboard in the first row's second cell, runs the
    ''' user's steps and clicks OK.
    ''' </summary>
    Private Shared Sub EditList(model As cModel, list As fTableList.cItemList, steps As Action(Of fTestList, DataGridView))
        ' Show keeps the form modeless, and DoEvents lets queued messages run before the grid is
        ' used.
        Using form As New fTestList(model) With {.ItemList = list}
            form.Show()
            Application.DoEvents()
            Dim grid = form.DataGridView1
            ' Column 1 is the length column, so the steps start on row 0's height, 144 in.
            grid.CurrentCell = grid.Rows(0).Cells(1)
            grid.Focus()
            steps(form, grid)
            ' OK is clicked last so that the edited rows always reach list, even when the steps
            ' only typed.
            ClickTool(form, "OK")
        End Using
    End Sub

    ' A left click in the middle of a cell, as the window system hands it to the grid.
    Private Shared Sub ClickCell(cell As DataGridViewCell)
        Dim grid = cell.DataGridView
        ' The rectangle is in grid client coordinates, which are the coordinates the mouse
        ' messages carry.
        Dim box = grid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, False)
        ' The cell centre is packed with y in the high 16 bits and x in the low 16. A box at (10,
        ' 20) sized 100 by 22 gives y 31 and x 60, which packs to (31 << 16) Or 60 = 2031676.
        Dim at As New IntPtr((box.Y + box.Height \ 2) << 16 Or (box.X + box.Width \ 2))
        ' WndProc is protected, so it is reached by reflection to deliver the messages as the
        ' window system would.
        Dim wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        wndProc.Invoke(grid, New Object() {Message.Create(grid.Handle, &H201, New IntPtr(1), at)})
        wndProc.Invoke(grid, New Object() {Message.Create(grid.Handle, &H202, IntPtr.Zero, at)})
    End Sub

    <Fact>
    Public Sub EscapeCancelsTheEditAndLeavesTheKeyboardWithTheGrid()
        Dim model = NewModel()
        Dim piers = TableUnitsTests.Piers(model)
        TableUi.ShowTable(Of cPierTable)(model,
            Sub(form)
                DirectCast(form.Controls.Find("chkEdit", True)(0), CheckBox).Checked = True
                Dim grid = TableUi.Grid(form)
                grid.CurrentCell = grid.Rows(0).Cells("Height")
                grid.Focus()
                ' ChrW(27) is sent as the Escape key, which must drop "xyz" from the cell without
                ' storing it.
                TypeKeys(form, "xyz" & ChrW(27))
                ClickCell(grid.Rows(2).Cells("Height"))
                TypeKeys(form, "7" & vbCr)
                DirectCast(form.Controls.Find("cmdCommit", True)(0), Button).PerformClick()
            End Sub)
        Dim list = StoryList()
        EditList(model, list,
            Sub(form, grid)
                TypeKeys(form, "xyz" & ChrW(27))
                ClickCell(grid.Rows(1).Cells(1))
                TypeKeys(form, "7" & vbCr)
            End Sub)
        ' 7 ft = 84 in; the cells left with Escape keep their 144 in.
        Assert.Equal({144.0, 84.0}, {piers(0).Height, piers(2).Height})
        Assert.Equal({144.0, 84.0}, {CDbl(list.CellValues(1, 0)), CDbl(list.CellValues(1, 1))})
    End Sub

    <Fact>
    Public Sub ColumnHeadersShowTheNameAndTheUnitsLine()
        Dim model = NewModel()
        Piers(model)
        Dim lines As Integer
        TableUi.ShowTable(Of cPierTable)(model,
            Sub(form)
                Dim grid = TableUi.Grid(form)
                ' The grid is drawn into a bitmap of its own size so that the header's pixels can
                ' be inspected.
                Using shot As New Bitmap(grid.Width, grid.Height)
                    grid.DrawToBitmap(shot, New Rectangle(Point.Empty, grid.Size))
                    ' The rows of the Load header that hold ink, and the text lines they make.
                    Dim header = grid.GetCellDisplayRectangle(grid.Columns("Load").Index, -1, False)
                    ' Keeps each pixel row of the Load header cell in which some pixel is darker
                    ' than brightness 0.4. The scan stays 2 px in from either side so the cell's
                    ' edges are not counted.
                    Dim inked = Enumerable.Range(header.Top, header.Height).Where(
                        Function(y) Enumerable.Range(header.Left + 2, header.Width - 4).Any(Function(x) shot.GetPixel(x, y).GetBrightness() < 0.4)).ToList()
                    ' A text line starts at each inked row whose row above is not inked. For
                    ' example, inked rows 5 to 9 and 14 to 18 give two starts, 5 and 14.
                    lines = inked.Where(Function(y) Not inked.Contains(y - 1)).Count()
                End Using
            End Sub)
        ' "Load" and "kip".
        Assert.Equal(2, lines)
    End Sub
End Class
