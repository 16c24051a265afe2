Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

''' <summary>A model object of a host program: an assignment set with a span in length units.</summary>
Public Class cTestBeam : Inherits cAssignSet
    ''' <summary>
    ''' Span in database length units. With inches used for both database and display, 3000 shows as
    ''' "3000".
    ''' </summary>
    Private m_Span As Double

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Clone uses this copy constructor. The base handles the inherited members, then the span is
    ''' copied.
    ''' </summary>
    Public Sub New(value As cTestBeam)
        MyBase.New(value)
        m_Span = value.m_Span
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cTestBeam(Me)
    End Function

    ''' <summary>
    ''' A span of zero or less is refused. InvalidEntryIsRefusedWithTheTablesMessage checks the
    ''' message this produces.
    ''' </summary>
    <Browsable(True)>
    <cUnit(cDisplayUnit.eType.Length, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0.0)>
    <System.ComponentModel.Description("Clear span of the beam.")>
    Public Property Span As Double
        Get
            Return m_Span
        End Get
        Set(value As Double)
            m_Span = value
        End Set
    End Property
End Class

''' <summary>A host program's table of the beams (the model's assignment sets).</summary>
<DisplayName("Beams")>
Public Class cBeamTable : Inherits cTable
    ''' <summary>
    ''' As with the pier table, rows come from AssignSets, cells are always editable, and the
    ''' columns are set at once.
    ''' </summary>
    Public Sub New()
        MyBase.New("AssignSets", False)
        EditableType = eEditable.Always
        SetColumns()
    End Sub

    Public Overrides Sub SetColumns()
        AddColumn(Of cTestBeam, String)("Name", Function(o) o.Name)
        AddColumn(Of cTestBeam, Double)("Span", Function(o) o.Span)
        ' Notes is a text column with no units, which is why the export's units row has empty
        ' cells for Name and Notes.
        AddColumn(Of cTestBeam, String)("Notes", Function(o) o.Notes)
    End Sub

    Public Overrides Function CanBeFilledFrom(myObject As cModelBase) As Boolean
        Return TypeOf myObject Is cTestBeam
    End Function

    Public Overrides Function Clone() As cModelBase
        Dim copy As New cBeamTable()
        copy.InitializeMeFrom(Me)
        Return copy
    End Function
End Class

''' <summary>Runs a script on a dialog once it is open in its modal loop, then closes it.</summary>
Public Class DialogScript
    Implements IDisposable
    ''' <summary>
    ''' The timer polls every 50 ms on the UI thread. A Windows Forms timer still ticks while a
    ''' modal dialog runs its own message loop, which is how a script reaches a dialog opened by a
    ''' blocking call.
    ''' </summary>
    Private ReadOnly m_Timer As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Failure keeps any exception from the script so that Check can rethrow it on the test's own
    ''' stack instead of losing it inside a timer tick.
    ''' </summary>
    Public Property Failure As Exception
    ''' <summary>
    ''' Ran records whether the dialog was found at all; a test may assert that it stayed False.
    ''' </summary>
    Public Property Ran As Boolean

    ''' <summary>
    ''' The wrapper casts the found form to T, so each script is written against the dialog's own
    ''' type.
    ''' </summary>
    Public Shared Function [For](Of T As Form)(script As Action(Of T)) As DialogScript
        Return New DialogScript(GetType(T), Sub(f) script(DirectCast(f, T)))
    End Function

    Private Sub New(formType As Type, script As Action(Of Form))
        AddHandler m_Timer.Tick,
            Sub()
                ' Picks the first open form of the requested type or a derived type. A form that
                ' is not visible yet is left for a later tick.
                Dim form As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) formType.IsInstanceOfType(f))
                If form Is Nothing OrElse Not form.Visible Then Return
                ' The timer is stopped first so the script runs only once, even if it is slow or
                ' opens further forms.
                m_Timer.Stop()
                Ran = True
                Try
                    script(form)
                Catch ex As Exception
                    Failure = ex
                End Try
                ' The form is closed only if the script left it open. Closing it ends its modal
                ' loop, which lets the blocking call return.
                If Not form.IsDisposed AndAlso form.Visible Then form.Close()
            End Sub
        m_Timer.Start()
    End Sub

    ''' <summary>
    ''' Call this after the blocking call returns. It fails if the dialog never appeared, and
    ''' rethrows the script's exception with the original as the inner exception.
    ''' </summary>
    Public Sub Check()
        Assert.True(Ran, "dialog did not open")
        If Failure IsNot Nothing Then Throw New Exception("in dialog: " & Failure.Message, Failure)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the timer stops the polling, which a dialog that never opened would otherwise
        ' leave running.
        m_Timer.Dispose()
    End Sub
End Class

Public Module TableUi
    ''' <summary>
    ''' Finds the control named datGrid anywhere under the form. The tests use it on the table
    ''' dialog and on its filter, visibility and sort dialogs; the index throws if no such control
    ''' exists.
    ''' </summary>
    Public Function Grid(form As Form) As DataGridView
        Return DirectCast(form.Controls.Find("datGrid", True)(0), DataGridView)
    End Function

    ''' <summary>
    ''' Searches every tool strip on the form, including nested drop-down items. If nothing matches,
    ''' it throws with the name, so a renamed item shows up as a clear failure.
    ''' </summary>
    Public Function MenuItem(form As Form, name As String) As ToolStripMenuItem
        For Each strip In AllControls(form).OfType(Of ToolStrip)()
            Dim found = FindItem(strip.Items, name)
            If found IsNot Nothing Then Return found
        Next
        Throw New Exception("no menu item " & name)
    End Function

    Private Function FindItem(items As ToolStripItemCollection, name As String) As ToolStripMenuItem
        For Each item As ToolStripItem In items
            ' An item found by name is cast to a menu item; a same-named item of another kind
            ' makes the cast throw.
            If item.Name = name Then Return DirectCast(item, ToolStripMenuItem)
            ' A drop-down item's children are searched depth first, before the next sibling.
            Dim dropDown = TryCast(item, ToolStripDropDownItem)
            If dropDown IsNot Nothing Then
                Dim found = FindItem(dropDown.DropDownItems, name)
                If found IsNot Nothing Then Return found
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns every descendant, each parent before its children, as a finished list. Callers can
    ''' therefore enumerate it while focus moves.
    ''' </summary>
    Public Function AllControls(parent As Control) As IEnumerable(Of Control)
        Dim list As New List(Of Control)
        For Each c As Control In parent.Controls
            list.Add(c)
            list.AddRange(AllControls(c))
        Next
        Return list
    End Function

    ''' <summary>
    ''' Returns the beams in argument order, named B1, B2 and so on, with notes "note 0", "note 1"
    ''' and so on, the texts the export test expects.
    ''' </summary>
    Public Function Beams(model As cModel, ParamArray spans() As Double) As List(Of cTestBeam)
        ' The host registers its assembly once (a second entry would make every table twice).
        If Not cObjectFactory.AssemblyList.Any(Function(t) t.Assembly Is GetType(cBeamTable).Assembly) Then
            cObjectFactory.InitializeAssemblyList({GetType(cBeamTable)})
        End If
        Dim list As New List(Of cTestBeam)
        For i As Integer = 0 To spans.Length - 1
            Dim beam As New cTestBeam With {.Span = spans(i), .Notes = "note " & i}
            beam.Name = "B" & (i + 1)
            model.AssignSets.Add(beam)
            list.Add(beam)
        Next
        Return list
    End Function

    ''' <summary>Shows the beam table in fTableDisplay as a host does, running script in the dialog.</summary>
    Public Sub ShowBeamTable(model As cModel, script As Action(Of fTableDisplay))
        ShowTable(Of cBeamTable)(model, script)
    End Sub

    ''' <summary>Shows a table of type T in fTableDisplay as a host does, running script in the dialog.</summary>
    Public Sub ShowTable(Of T As cTable)(model As cModel, script As Action(Of fTableDisplay))
        ' A new table collection over the model, as a host builds one for the dialog.
        Dim tables As New cTableCollection With {.Container = model}
        ' The script is armed before DisplayTables because that call shows the dialog modally and
        ' returns only after the script has closed it.
        Using run = DialogScript.For(Of fTableDisplay)(script)
            ' The host hands the dialog one undo group for all of its edits.
            Dim group As cUndoGroup = Nothing
            tables.DisplayTables(GetType(T), cUserTableItemCollection.eTableType.none,
                                 Function()
                                     ' The group is made on the first request, and the same group
                                     ' is returned after that, so every edit of this dialog undoes
                                     ' together. A dialog that never asks creates no undo step.
                                     If group Is Nothing Then group = model.StartNextUndo("Edit Tables")
                                     Return group
                                 End Function)
            ' Checked after DisplayTables returns, so a failed script or a dialog that never
            ' opened fails the test here.
            run.Check()
        End Using
    End Sub

    ''' <summary>Types text into a cell of the shown table as a user does, and leaves the cell.</summary>
    Public Sub TypeIntoCell(form As fTableDisplay, row As Integer, column As String, text As String)
        DirectCast(form.Controls.Find("chkEdit", True)(0), CheckBox).Checked = True
        Dim grid = TableUi.Grid(form)
        grid.CurrentCell = grid.Rows(row).Cells(column)
        ' BeginEdit(True) selects the cell's text, so setting the editing control's text replaces
        ' it whole.
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
        ' Marking the cell dirty makes EndEdit parse and commit the text instead of treating the
        ' cell as unchanged.
        grid.NotifyCurrentCellDirty(True)
        grid.EndEdit()
    End Sub

    ''' <summary>
    ''' Types letters, digits and spaces, vbCr for Return and vbTab for Tab, into the control that
    ''' has the keyboard as the message loop hands keys on: the key down goes through the control's
    ''' pre-processing (where Return and Tab are dialog keys), then its character follows.
    ''' </summary>
    Public Sub TypeKeys(form As Form, text As String)
        Dim wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each ch As Char In text
            ' The focused control is looked up again for each character, because a key such as Tab
            ' or Return can move the keyboard, and an edit can put an editing control in front of
            ' the grid.
            Dim target = AllControls(form).FirstOrDefault(Function(c) c.Focused)
            If target Is Nothing Then Throw New Exception("no control has the keyboard for " & ch)
            ' Other characters map through their upper-case code. For example, '3' is 51, which is
            ' Keys.D3, and 'm' becomes 'M', 77, which is Keys.M. ChrW(27) maps to Keys.Escape the
            ' same way.
            Dim key = If(ch = vbCr, Keys.Return, If(ch = vbTab, Keys.Tab, CType(AscW(Char.ToUpper(ch)), Keys)))
            For Each m In {Message.Create(target.Handle, &H100, New IntPtr(key), IntPtr.Zero), Message.Create(target.Handle, &H102, New IntPtr(AscW(ch)), IntPtr.Zero)}
                ' If pre-processing consumes the key down, the character message is not sent, so
                ' the key is not handled twice.
                If target.PreProcessControlMessage(m) = PreProcessControlState.MessageProcessed Then Exit For
                wndProc.Invoke(target, New Object() {m})
            Next
        Next
    End Sub

    ''' <summary>Clicks the tool-strip button of the given name (or text) on a form.</summary>
    Public Sub ClickTool(form As Form, name As String)
        ' Only the top-level items of each strip are matched, not drop-down entries. Text is
        ' compared with its & mnemonic markers removed, so "&OK" matches "OK".
        For Each strip In TableUi.AllControls(form).OfType(Of ToolStrip)()
            For Each item As ToolStripItem In strip.Items
                If item.Name = name OrElse (item.Text IsNot Nothing AndAlso item.Text.Replace("&", "") = name) Then
                    item.PerformClick()
                    Return
                End If
            Next
        Next
        Throw New Exception("no tool button " & name)
    End Sub
End Module

<Collection("ZenvoTia core")>
Public Class TablesTests
    <Fact>
    Public Sub DisplayTablesShowsOneRowPerModelObjectWithUnitCaptions()
        Dim model = CoreFixture.NewModel()
        TableUi.Beams(model, 3000, 4500, 6000)
        Dim rows As New List(Of String)
        Dim caption As String = ""
        TableUi.ShowBeamTable(model,
            Sub(form)
                Dim grid = TableUi.Grid(form)
                For Each row As DataGridViewRow In grid.Rows
                    If Not row.IsNewRow Then rows.Add(CStr(row.Cells("Name").FormattedValue) & "=" & CStr(row.Cells("Span").FormattedValue))
                Next
                caption = grid.Columns("Span").HeaderText
            End Sub)
        ' Database and display units are both inches in this model, so the spans show unchanged.
        Assert.Equal({"B1=3000", "B2=4500", "B3=6000"}, rows)
        ' The caption carries the column's display units on its second line.
        Assert.Equal("Span" & vbLf & "in", caption)
    End Sub

    <Fact>
    Public Sub EditedCellIsCommittedToTheModelWithUndoAndUndone()
        Dim model = CoreFixture.NewModel()
        Dim beams = TableUi.Beams(model, 3000, 4500, 6000)
        TableUi.ShowBeamTable(model,
            Sub(form)
                ' 36 typed with inches shown is stored as 36 in. B2's unchanged 4500 shows that
                ' the other rows are left alone.
                TypeIntoCell(form, 0, "Span", "36")
                DirectCast(form.Controls.Find("cmdCommit", True)(0), Button).PerformClick()
            End Sub)
        Assert.Equal(36.0, beams(0).Span, 6)
        Assert.Equal(4500.0, beams(1).Span, 6)
        model.Undo()
        ' Undo puts the copy taken before the import back into the collection.
        Assert.Equal(3000.0, DirectCast(model.AssignSets(0), cTestBeam).Span, 6)
    End Sub

    <Fact>
    Public Sub UnitTextPastedIntoACellIsParsedToTheColumnUnits()
        ' Mono's grid never raises CellParsing for typed text; Ctrl+V runs the table's own parsing.
        Dim model = CoreFixture.NewModel()
        Dim beams = TableUi.Beams(model, 3000, 4500)
        TableUi.ShowBeamTable(model,
            Sub(form)
                Dim grid = TableUi.Grid(form)
                grid.CurrentCell = grid.Rows(0).Cells("Span")
                Clipboard.SetText("2ft")
                ' Ctrl+V is delivered by calling the grid's protected OnKeyDown through
                ' reflection. "2ft" parsed into the inch column becomes 24.
                grid.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New KeyEventArgs(Keys.Control Or Keys.V)})
                DirectCast(form.Controls.Find("cmdCommit", True)(0), Button).PerformClick()
            End Sub)
        Assert.Equal(24.0, beams(0).Span, 6)
        Assert.Equal(4500.0, beams(1).Span, 6)
    End Sub

    <Fact>
    Public Sub PasteRunningPastTheLastRowStillReportsTheRefusedValues()
        Dim model = CoreFixture.NewModel()
        Dim beams = TableUi.Beams(model, 3000, 4500)
        Dim answered As String = Nothing
        TableUi.ShowBeamTable(model,
            Sub(form)
                Dim grid = TableUi.Grid(form)
                ' Pasting starts at row 0 and moves down one row per line of the clipboard text.
                grid.CurrentCell = grid.Rows(0).Cells("Span")
                ' The first value is refused, the third has no row left.
                Clipboard.SetText("-5" & vbLf & "2ft" & vbLf & "3ft")
                Using answer As New MessageBoxAnswer("OK")
                    grid.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New KeyEventArgs(Keys.Control Or Keys.V)})
                    ' Answered is read inside the Using block, before the answer object is
                    ' disposed.
                    answered = answer.Answered
                End Using
                DirectCast(form.Controls.Find("cmdCommit", True)(0), Button).PerformClick()
            End Sub)
        ' -5 breaks the span minimum, so B1 keeps 3000. "2ft" goes to B2 as 24 in, and "3ft" has
        ' no row left.
        Assert.Equal("OK", answered)
        Assert.Equal(3000.0, beams(0).Span, 6)
        Assert.Equal(24.0, beams(1).Span, 6)
    End Sub

    <Fact>
    Public Sub CleanRebuildsTheDataSetFromTheAddedTables()
        Dim model = CoreFixture.NewModel()
        TableUi.Beams(model, 3000)
        Dim tables As New cTableCollection With {.Container = model}
        ' Adding the table by type and then cleaning must leave the data set with exactly one
        ' table, the same object the cTable holds.
        tables.Add(GetType(cBeamTable))
        tables.Clean()
        Assert.Same(tables(0).DataTable, tables.DataSet.Tables.Cast(Of DataTable)().Single())
    End Sub

    <Fact>
    Public Sub InvalidEntryIsRefusedWithTheTablesMessage()
        Dim model = CoreFixture.NewModel()
        Dim beams = TableUi.Beams(model, 3000, 4500)
        Dim message As String = ""
        TableUi.ShowBeamTable(model,
            Sub(form)
                Using errorDialog = DialogScript.For(Of fInputError)(Sub(f) message = String.Join(" ", TableUi.AllControls(f).Select(Function(c) c.Text)))
                    ' -5 breaks Span's rule that it cannot be 0 or less.
                    TypeIntoCell(form, 1, "Span", "-5")
                    errorDialog.Check()
                End Using
                ' Checked inside the dialog: the grid cell, and not only the model, must keep 4500
                ' right after the refusal.
                Assert.Equal(4500.0, CDbl(TableUi.Grid(form).Rows(1).Cells("Span").Value))
            End Sub)
        Assert.Contains("Value can not be less than or equal to 0", message)
        Assert.Equal(4500.0, beams(1).Span)
    End Sub
End Class

<Collection("ZenvoTia core")>
Public Class TablesExportTests
    ''' <summary>The cTable the dialog shows (its copy of the host's table).</summary>
    Public Shared Function ShownTable(form As fTableDisplay) As cTable
        ' The grid is bound to a BindingSource over a DataSet, and its DataMember names the shown
        ' table. That DataTable carries its cTable under the "TableData" extended property.
        Dim source = DirectCast(TableUi.Grid(form).DataSource, BindingSource)
        Return DirectCast(DirectCast(source.DataSource, DataSet).Tables(source.DataMember).ExtendedProperties("TableData"), cTable)
    End Function

    <Fact>
    Public Sub ExportToExcelWritesTitleHeadersUnitsAndRows()
        Dim model = CoreFixture.NewModel()
        TableUi.Beams(model, 3000, 4500)
        ' A new temp folder for each run, so the single CSV found there must be the one this
        ' export wrote.
        Dim folder = Path.Combine(Path.GetTempPath(), "zt-excel-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("OFFICE_STANDIN_DIR", folder)
        Try
            ' Should Excel not start, its message box is answered so that the test fails instead of waiting.
            Using New MessageBoxAnswer("OK")
                TableUi.ShowBeamTable(model, Sub(form) TableUi.MenuItem(form, "FileExportCurrentTableToExcel").PerformClick())
            End Using
            ' Single fails if the export wrote no file or more than one.
            Dim sheet = Directory.GetFiles(folder, "*.csv").Single()
            Assert.EndsWith("_Beams.csv", sheet)
            ' The expected lines are the title, the column names, the units (inches for Span,
            ' empty for the text columns), then one row per beam.
            Assert.Equal({"TABLE:  Beams,,", "Name,Span,Notes", ",in,", "B1,3000,note 0", "B2,4500,note 1"},
                         File.ReadAllLines(sheet))
        Finally
            ' Cleared in Finally so that no later test writes into this folder.
            Environment.SetEnvironmentVariable("OFFICE_STANDIN_DIR", Nothing)
        End Try
    End Sub
End Class

<Collection("ZenvoTia core")>
Public Class TablesViewTests
    ''' <summary>
    ''' The new-row placeholder and any rows a filter hides are left out. The order follows the
    ''' grid, so a sort shows up here.
    ''' </summary>
    Private Shared Function VisibleNames(form As fTableDisplay) As String()
        Return TableUi.Grid(form).Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow AndAlso r.Visible).
            Select(Function(r) CStr(r.Cells("Name").Value)).ToArray()
    End Function

    Private Shared Sub Click(form As Form, buttonName As String)
        DirectCast(form.Controls.Find(buttonName, True)(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub FilterHelperKeepsOnlyRowsThatMeetTheColumnCondition()
        Dim model = CoreFixture.NewModel()
        TableUi.Beams(model, 3000, 4500, 6000)
        Dim shown As String() = Nothing
        Dim filter As String = ""
        TableUi.ShowBeamTable(model,
            Sub(form)
                Using dialog = DialogScript.For(Of fTableFilter)(
                    Sub(f)
                        DirectCast(f.Controls.Find("chkHelper", True)(0), CheckBox).Checked = True
                        Dim helper = TableUi.Grid(f)
                        ' The helper grid has one row per table column. The Span row gets "> 4000"
                        ' in display inches.
                        Dim spanRow = helper.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("txtColumnName").Value) = "Span")
                        spanRow.Cells("cboOperator").Value = ">"
                        spanRow.Cells("txtValue").Value = "4000"
                        Click(f, "cmdOK")
                    End Sub)
                    TableUi.MenuItem(form, "FilterApplySQLFilter").PerformClick()
                    dialog.Check()
                End Using
                shown = VisibleNames(form)
                filter = DirectCast(TableUi.Grid(form).DataSource, BindingSource).Filter
            End Sub)
        Assert.Equal({"B2", "B3"}, shown)
        ' Contains is used so the assert does not depend on any text around the Span condition.
        Assert.Contains("Span > 4000", filter)
    End Sub

    <Fact>
    Public Sub ColumnVisibilityDialogHidesTheUncheckedColumn()
        Dim model = CoreFixture.NewModel()
        TableUi.Beams(model, 3000, 4500)
        Dim notesVisible As Boolean = True
        Dim columnVisible As Boolean = True
        TableUi.ShowBeamTable(model,
            Sub(form)
                Using dialog = DialogScript.For(Of fTableColumnVisibility)(
                    Sub(f)
                        Dim rows = TableUi.Grid(f).Rows.Cast(Of DataGridViewRow)()
                        ' Only the Notes row is unchecked. The test then checks both the grid
                        ' column and the shown cTable's own flag.
                        rows.Single(Function(r) CStr(r.Cells("txtColumnName").Value) = "Notes").Cells("chkVisible").Value = False
                        Click(f, "cmdOK")
                    End Sub)
                    TableUi.MenuItem(form, "OptionsSetColumnVisibility").PerformClick()
                    dialog.Check()
                End Using
                notesVisible = TableUi.Grid(form).Columns("Notes").Visible
                columnVisible = TablesExportTests.ShownTable(form).Column("Notes").ColumnVisible
            End Sub)
        Assert.False(notesVisible)
        Assert.False(columnVisible)
    End Sub

    <Fact>
    Public Sub ConditionalFormatColoursTheCellsThatMeetItsCondition()
        Dim model = CoreFixture.NewModel()
        TableUi.Beams(model, 3000, 4500, 6000)
        Dim colours As New List(Of Color)
        TableUi.ShowBeamTable(model,
            Sub(form)
                ' What the conditional-format dialog leaves on the shown table's column: "Span > 4000"
                ' in the column's display units, with a cell colour.
                Dim span = TablesExportTests.ShownTable(form).Column("Span")
                ' Index 0 is the column's first conditional-format condition; the operator, the
                ' value and the colour switch are all set on that index.
                span(0) = cTable.eTableOperation.GreaterThan
                ' The value is in the column's display units. With inches shown, 4000 means 4000
                ' in, so B2 (4500) and B3 (6000) meet it and B1 (3000) does not.
                span.ConditionalFormatValue1ConvertedToTableDisplayUnits(0) = "4000"
                span.ConditionalFormatChangeCellBackColor(0) = True
                Dim grid = TableUi.Grid(form)
                For Each row As DataGridViewRow In grid.Rows
                    If row.IsNewRow Then Continue For
                    Dim cell = row.Cells("Span")
                    ' Reading FormattedValue runs the grid's formatting for the cell before the
                    ' back colour is read. The test never sets Cyan, so that colour comes from the
                    ' table's own setting for condition 0.
                    Dim unused = cell.FormattedValue
                    colours.Add(cell.Style.BackColor)
                Next
            End Sub)
        Assert.Equal({Color.Empty, Color.Cyan, Color.Cyan}, colours)
    End Sub

    <Fact>
    Public Sub SortDialogOrdersRowsByTheChosenColumn()
        Dim model = CoreFixture.NewModel()
        TableUi.Beams(model, 4500, 3000, 6000)
        Dim shown As String() = Nothing
        TableUi.ShowBeamTable(model,
            Sub(form)
                Using dialog = DialogScript.For(Of fTableSort)(
                    Sub(f)
                        Dim levels = TableUi.Grid(f)
                        ' Row 0 of the sort grid is the first sort level. Column 1 takes the
                        ' column name, and column 2 takes the order as the enum's description
                        ' text.
                        levels.Item(1, 0).Value = "Span"
                        levels.Item(2, 0).Value = cEnumTypeConverter.GetEnumDescription(fTableSort.eSortOrder.Descending, False)
                        Click(f, "cmdOK")
                    End Sub)
                    TableUi.MenuItem(form, "SortApplySort").PerformClick()
                    dialog.Check()
                End Using
                shown = VisibleNames(form)
            End Sub)
        ' Spans 4500, 3000 and 6000 sorted descending give 6000 (B3), 4500 (B1), then 3000 (B2).
        Assert.Equal({"B3", "B1", "B2"}, shown)
    End Sub

    <Fact>
    Public Sub ColumnUnitsOverwriteShowsTheColumnInItsOwnUnitsUntilRemoved()
        Dim model = CoreFixture.NewModel()
        TableUi.Beams(model, 3000)
        Dim own As String = "", caption As String = "", back As String = ""
        TableUi.ShowBeamTable(model,
            Sub(form)
                ' What the column-units dialog leaves on the column: feet instead of the set's inches.
                Dim span = TablesExportTests.ShownTable(form).Column("Span")
                ' With UseDisplayUnits False, the column uses its own unit and decimals instead of
                ' the model's set.
                span.UseDisplayUnits = False
                span.CurrentLengthUnit = cUnits.eLength.ft
                span.CurrentNumberDecimalPlaces = 1
                Dim grid = TableUi.Grid(form)
                own = CStr(grid.Rows(0).Cells("Span").FormattedValue)
                TableUi.MenuItem(form, "UnitsRemoveOverwritesFromCurrentTable").PerformClick()
                ' After the overwrites are removed, the column is back in inches, so the grid
                ' reads the stored 3000 again.
                back = CStr(TableUi.Grid(form).Rows(0).Cells("Span").FormattedValue)
            End Sub)
        ' 3000 in = 250 ft.
        Assert.Equal(250.0, CDbl(own), 9)
        Assert.Equal("3000", back)
    End Sub

    <Fact>
    Public Sub PercentageFilterKeepsTheTopPercentOfTheColumn()
        Dim model = CoreFixture.NewModel()
        TableUi.Beams(model, 3000, 6000, 1500, 4500)
        Dim shown As String() = Nothing
        TableUi.ShowBeamTable(model,
            Sub(form)
                Using dialog = DialogScript.For(Of fTablePercentageFilter)(
                    Sub(f)
                        ' The dialog's PropertyGrid edits a cTablePercentageFilter. Only Percent
                        ' is changed, and the dialog's other defaults are kept.
                        Dim filter = DirectCast(TableUi.AllControls(f).OfType(Of PropertyGrid)().First().SelectedObject, cTablePercentageFilter)
                        filter.Percent = 50
                        ClickTool(f, "OK")
                    End Sub)
                    TableUi.MenuItem(form, "FilterApplyPercentageFilter").PerformClick()
                    dialog.Check()
                End Using
                shown = VisibleNames(form)
            End Sub)
        ' The dialog opens on "Top Percent" of the first numeric column, Span: the upper half.
        Assert.Equal({"B2", "B4"}, shown)
    End Sub
End Class

''' <summary>The host's user-defined table: its columns come from the user's cUserTableItemCollection.</summary>
<DisplayName(cTable.UserTableDefaultName)>
Public Class cBeamUserTable : Inherits cTable
    ''' <summary>
    ''' Unlike cBeamTable, this constructor does not call SetColumns; the columns come from
    ''' UserTableItemCollection.
    ''' </summary>
    Public Sub New()
        MyBase.New("AssignSets", False)
    End Sub

    Public Overrides Sub SetColumns()
        SetColumnsForUserTable(UserTableItemCollection)
    End Sub

    Public Overrides Function CanBeFilledFrom(myObject As cModelBase) As Boolean
        Return TypeOf myObject Is cTestBeam
    End Function

    Public Overrides Function Clone() As cModelBase
        Dim copy As New cBeamUserTable()
        copy.InitializeMeFrom(Me)
        Return copy
    End Function
End Class

''' <summary>Tells the library which table class shows the host's user tables.</summary>
Public Class cTestUserTableClassType : Inherits cUserTableClassType
    ''' <summary>
    ''' Both lookups return cBeamUserTable for any table type, so defining and showing every user
    ''' table use the same class.
    ''' </summary>
    Public Overrides Function GetUserTableClassTypeForTableDefinition(myUserTableType As cUserTableItemCollection.eTableType) As Type
        Return GetType(cBeamUserTable)
    End Function

    Public Overrides Function GetUserTableClassTypeForTableDisplay(myUserTableType As cUserTableItemCollection.eTableType) As Type
        Return GetType(cBeamUserTable)
    End Function

    Public Overrides Function Clone() As cModelBase
        Return New cTestUserTableClassType()
    End Function
End Class

<Collection("ZenvoTia core")>
Public Class UserTablesTests
    ''' <summary>
    ''' Builds one selected user-table column: field names the grid column, ordinal sets its place,
    ''' and path lists the properties read from each cTestBeam.
    ''' </summary>
    Private Shared Function Item(field As String, ordinal As Integer, ParamArray path() As String) As cUserTableItem
        ' Level 0 of a user-table path is the class the tree starts from; the properties follow.
        Dim made As New cUserTableItem("cTestBeam", "Beam")
        For Each part In path
            made.AddSubPropertyAndSubDisplayName(part, part)
        Next
        made.FieldName = field
        ' Ordinal orders the columns: below, Beam with 0 comes before Length with 1, even though
        ' Beam is added second.
        made.Ordinal = ordinal
        made.Selected = True
        Return made
    End Function

    <Fact>
    Public Sub UserTableShowsTheChosenPropertiesInTheUsersOrder()
        Dim model = CoreFixture.NewModel()
        TableUi.Beams(model, 3000, 4500)
        Dim userTable As New cUserTableItemCollection(cUserTableItemCollection.eTableType.FrameObjectDefinitions, "My Beams")
        userTable.Add(Item("Length", 1, "Span"))
        userTable.Add(Item("Beam", 0, "Name"))
        model.UserTableData.Add(userTable)
        Dim names As String() = Nothing, rows As New List(Of String), title As String = ""
        Dim tables As New cTableCollection With {.Container = model}
        Using dialog = DialogScript.For(Of fTableDisplay)(
            Sub(form)
                Dim grid = TableUi.Grid(form)
                names = grid.Columns.Cast(Of DataGridViewColumn)().OrderBy(Function(c) c.DisplayIndex).Select(Function(c) c.Name).ToArray()
                For Each row As DataGridViewRow In grid.Rows
                    If Not row.IsNewRow Then rows.Add(CStr(row.Cells("Beam").Value) & "=" & CStr(row.Cells("Length").Value))
                Next
                title = form.Text
            End Sub)
            ' No table class and no undo-group function are passed. The user-table type alone
            ' picks what is shown, and the user table's name becomes the title.
            tables.DisplayTables(Nothing, cUserTableItemCollection.eTableType.FrameObjectDefinitions, Nothing)
            dialog.Check()
        End Using
        Assert.Equal("Table:  My Beams", title)
        Assert.Equal({"Beam", "Length"}, names)
        Assert.Equal({"B1=3000", "B2=4500"}, rows)
    End Sub
End Class

''' <summary>A host's list editor (fTableList is the base the program's list dialogs derive from).</summary>
Public Class fTestList : Inherits fTableList
    Public Sub New(model As cModel)
        MyBase.New(model)
    End Sub
End Class

<Collection("ZenvoTia core")>
Public Class TableListTests
    <Fact>
    Public Sub ListGridShowsValuesInDisplayUnitsAndReturnsTheEditedList()
        Dim model = CoreFixture.NewModel()
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.mm
        ' Column 0 is text with default "S0"; column 1 is a length in inches with default 0.
        Dim list As New fTableList.cItemList(False, False, True)
        list.AddColumnInfo("Story", cDisplayUnit.eType.Text, "S0", GetType(String))
        list.AddColumnInfo("Height", cDisplayUnit.eType.Length, 0.0, GetType(Double))
        list.AddRow("S2", 120.0)
        list.AddRow("S1", 100.0)
        Dim heightShown As String = ""
        Using form As New fTestList(model) With {.ItemList = list}
            form.Show()
            Application.DoEvents()
            ' 100 in = 2540 mm.
            heightShown = CStr(form.DataGridView1.Rows(1).Cells(1).FormattedValue)
            ' cmdAdd appends a row of the column defaults, so the list grows from 2 rows to 3,
            ' ending with "S0".
            ClickTool(form, "cmdAdd")
            ClickTool(form, "OK")
        End Using
        Assert.Equal("2540", heightShown)
        Assert.Equal(3, list.RowCount)
        Assert.Equal({"S2", "S1", "S0"}, Enumerable.Range(0, 3).Select(Function(r) CStr(list.CellValues(0, r))).ToArray())
        ' S1's 100 in comes back unchanged after being shown in millimetres and passed through OK.
        Assert.Equal(100.0, CDbl(list.CellValues(1, 1)))
    End Sub

    <Fact>
    Public Sub PastePastTheLastRowAddsDefaultRowsAndTextEntriesAreKept()
        Dim model = CoreFixture.NewModel()
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.mm
        Dim list As New fTableList.cItemList(False, False, True)
        list.AddColumnInfo("Story", cDisplayUnit.eType.Text, "S0", GetType(String))
        list.AddColumnInfo("Height", cDisplayUnit.eType.Length, 0.0, GetType(Double))
        list.AddRow("S2", 120.0)
        list.AddRow("S1", 100.0)
        ' The error-dialog script does nothing, and DialogScript closes the dialog if it appears.
        ' Ran then tells whether any entry was refused.
        Using errorDialog = DialogScript.For(Of fInputError)(Sub(f) Return)
            Using form As New fTestList(model) With {.ItemList = list}
                form.Show()
                Application.DoEvents()
                Dim grid = form.DataGridView1
                ' Two heights pasted from the last row: the second one goes into a new row.
                grid.CurrentCell = grid.Rows(1).Cells(1)
                ' In millimetres, 254 mm is 10 in for S1, and 508 mm is 20 in for the row the
                ' paste adds past the end.
                Clipboard.SetText("254" & vbNewLine & "508")
                grid.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New KeyEventArgs(Keys.Control Or Keys.V)})
                ' A story name typed into the text column.
                grid.CurrentCell = grid.Rows(0).Cells(0)
                grid.BeginEdit(True)
                grid.EditingControl.Text = "S9"
                grid.NotifyCurrentCellDirty(True)
                grid.EndEdit()
                ClickTool(form, "OK")
            End Using
            ' No entry may be refused, neither the pasted heights nor the typed name.
            Assert.False(errorDialog.Ran)
        End Using
        ' The new row holds the default story name.
        Assert.Equal({"S9", "S1", "S0"}, Enumerable.Range(0, list.RowCount).Select(Function(r) CStr(list.CellValues(0, r))).ToArray())
    End Sub
End Class
