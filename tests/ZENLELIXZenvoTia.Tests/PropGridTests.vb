Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

''' <summary>A host's model object: a pier with a height in length units that must stay above zero.</summary>
Public Class cPropGridPier : Inherits cAssignSet
    ''' <summary>
    ''' Stored in the model's base length unit, which the tests' numbers show to be inches: the grid
    ''' shows 10 as 254 mm and writes 508 mm back as 20. The conversion to and from the display unit
    ''' is done by the converter and unit attribute on Height, not here.
    ''' </summary>
    Private m_Height As Double

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Copy constructor used by Clone. The base copy constructor runs first, then the height is
    ''' copied. A field added to this class must also be copied here, or clones lose it.
    ''' </summary>
    Public Sub New(value As cPropGridPier)
        MyBase.New(value)
        m_Height = value.m_Height
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cPropGridPier(Me)
    End Function

    ''' <summary>
    ''' Browsable puts Height in the grid, and cPropertyGridConverter turns display text into stored
    ''' values and back. cUnit marks it as a length with a strict lower bound of 0, so 0 and below
    ''' are refused. The first test relies on this: committing -5 leaves the height unchanged and
    ''' yields "Value must be greater than 0".
    ''' </summary>
    <Browsable(True)>
    <TypeConverter(GetType(cPropertyGridConverter))>
    <cUnit(cDisplayUnit.eType.Length, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0.0)>
    Public Property Height As Double
        Get
            Return m_Height
        End Get
        Set(value As Double)
            m_Height = value
        End Set
    End Property
End Class

''' <summary>A host's dialog for one pier, built on fPropGridBase as the library's own dialogs are.</summary>
Public Class fPropGridPier : Inherits fPropGridBase
    Private ReadOnly m_Pier As cPropGridPier

    ''' <summary>
    ''' The same pier goes to the base form and into m_Pier, so the grid edits the object that the
    ''' model's AssignSets holds.
    ''' </summary>
    Public Sub New(pier As cPropGridPier)
        MyBase.New(pier)
        m_Pier = pier
        Me.Text = "Pier"
    End Sub

    ''' <summary>
    ''' Exposes the base form's PropertyGrid1 so the tests can find rows and commit values without
    ''' going through the UI.
    ''' </summary>
    Public ReadOnly Property Grid As PropertyGrid
        Get
            Return PropertyGrid1
        End Get
    End Property

    ''' <summary>
    ''' Runs SetHelpExternal before binding the grid. The F1 test depends on it: there the program
    ''' control's SetHelpExternal gives this form the pier help ID.
    ''' </summary>
    Protected Overrides Sub InitializeForm()
        Me.SetHelpExternal()
        PropertyGrid1.SelectedObject = m_Pier
    End Sub

    ''' <summary>The hook that runs once the form's undo group is set: the pier is about to be edited.</summary>
    Protected Overrides Sub InitializeFormAfterUndoGroupIsSet()
        ' Records the pier's state before editing, so Cancel can restore it. The index is looked
        ' up by Name, so the pier must already be in Model.AssignSets under that name, as
        ' PierInModel arranges with "P1"; in the first test Cancel then brings the height back
        ' from 20 to 10.
        UndoGroup.Add(New cUndoAboutToModify(Model.AssignSets, Model.AssignSets.GetIndex(m_Pier.Name)))
    End Sub
End Class

''' <summary>A host's program control: its help file and the help topics of its forms.</summary>
Public Class cPropGridHelpHost : Inherits cProgramControl
    Public Const PierHelpID As Integer = 4711
    ''' <summary>
    ''' The temp folder holds both the help file name and the topic page that the F1 test writes, so
    ''' GetHelpFileName and the viewer's page path resolve to the same directory.
    ''' </summary>
    Public Shared ReadOnly HelpFolder As String = Path.Combine(Path.GetTempPath(), "PropGridHelp")

    Public Overrides Function GetHelpFileName() As String
        Return Path.Combine(HelpFolder, "host.chm")
    End Function

    ''' <summary>
    ''' Only PierHelpID maps to a topic ("pier_dialog"); every other ID gives an empty string.
    ''' </summary>
    Public Overrides Function FillHelpID2HelpString(inID As Integer) As String
        Return If(inID = PierHelpID, "pier_dialog", "")
    End Function

    ''' <summary>
    ''' Only fPropGridPier forms get a help ID; any other form is left as it is.
    ''' </summary>
    Public Overrides Sub SetHelpExternal(ByRef myForm As Form, ByRef myHelpProvider As HelpProvider)
        If TypeOf myForm Is fPropGridPier Then xHelp.SetHelp(myForm, myHelpProvider, PierHelpID)
    End Sub
End Class

''' <summary>Works a PropertyGrid as a user does under Mono.</summary>
Public Module PropGridUi
    ''' <summary>
    ''' Climbs from the selected item to the root, then collects every descendant depth-first, each
    ''' parent before its children; the root itself is not in the list. SelectedGridItem must not be
    ''' Nothing, so the form has to be shown and its messages pumped first.
    ''' </summary>
    Public Function Rows(grid As PropertyGrid) As List(Of GridItem)
        Dim root As GridItem = grid.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        Dim list As New List(Of GridItem)
        ' The lambda calls itself through the captured variable walk, which is assigned before the
        ' first call on the next lines.
        Dim walk As Action(Of GridItem) = Sub(item)
                                              For Each child As GridItem In item.GridItems
                                                  list.Add(child)
                                                  walk(child)
                                              Next
                                          End Sub
        walk(root)
        Return list
    End Function

    ''' <summary>
    ''' First throws InvalidOperationException when no row has the label. When labels repeat, the
    ''' first one in depth-first order wins.
    ''' </summary>
    Public Function Row(grid As PropertyGrid, label As String) As GridItem
        Return Rows(grid).First(Function(r) r.Label = label)
    End Function

    ''' <summary>Commits typed text (or an editor's value) to a row, as the grid does on Enter.</summary>
    Public Sub Commit(row As GridItem, value As Object)
        ' Looks up, on the row's runtime type, an instance method SetValue(Object, ByRef String),
        ' public or not. If there is none, setValue is Nothing and Invoke fails with
        ' NullReferenceException.
        Dim setValue = row.GetType().GetMethod("SetValue", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic,
                                               Nothing, {GetType(Object), GetType(String).MakeByRefType()}, Nothing)
        setValue.Invoke(row, {value, Nothing})
    End Sub

    ''' <summary>Commits the entry with the given text picked from a row's drop-down, as a user does.</summary>
    Public Sub CommitPick(grid As PropertyGrid, label As String, text As String)
        Dim pickRow = Row(grid, label)
        ' The editor is asked for a value with a PropGridDropDownPick as the service provider, so
        ' the drop-down picks the given text without a user; the returned value is then committed
        ' like typed input.
        Dim editor = DirectCast(pickRow.PropertyDescriptor.GetEditor(GetType(UITypeEditor)), UITypeEditor)
        Commit(pickRow, editor.EditValue(DirectCast(pickRow, ITypeDescriptorContext), New PropGridDropDownPick(text), pickRow.Value))
    End Sub
End Module

''' <summary>The drop-down service the grid hands an editor: picks the entry with the given text.</summary>
Public Class PropGridDropDownPick
    Implements IServiceProvider, IWindowsFormsEditorService
    Private ReadOnly m_Text As String
    ''' <summary>
    ''' Filled only when an editor calls DropDownControl, and empty until then; the tests read it to
    ''' check which entries were offered.
    ''' </summary>
    Public Property Offered As New List(Of String)

    Public Sub New(text As String)
        m_Text = text
    End Sub

    ''' <summary>
    ''' Only the editor service is provided; any other service request gets Nothing.
    ''' </summary>
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        Return If(serviceType Is GetType(IWindowsFormsEditorService), Me, Nothing)
    End Function

    Public Sub DropDownControl(control As Control) Implements IWindowsFormsEditorService.DropDownControl
        ' Expects the editor to drop down a ListBox; any other control throws
        ' InvalidCastException.
        Dim list = DirectCast(control, ListBox)
        Offered = list.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToList()
        ' Selects the entry whose text matches. If the text is not offered, IndexOf gives -1 and
        ' the selection is cleared. The method returns at once, where a real drop-down would wait
        ' for the user.
        list.SelectedIndex = Offered.IndexOf(m_Text)
    End Sub

    ''' <summary>
    ''' Nothing to close, because DropDownControl never opens a window.
    ''' </summary>
    Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
    End Sub

    Public Function ShowDialog(dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
        Return dialog.ShowDialog()
    End Function
End Class

''' <summary>
''' Tests in one xUnit collection run one after another; these tests replace xApplication's model
''' and program control, so running them in parallel would mix that state.
''' </summary>
<Collection("ZenvoTia core")>
Public Class PropGridTests
    ''' <summary>
    ''' Creates a fresh model with mm as the length display unit and adds a pier named "P1". The
    ''' undo entry in fPropGridPier looks the pier up by that name.
    ''' </summary>
    Private Shared Function PierInModel(height As Double) As cPropGridPier
        Dim model = CoreFixture.NewModel()
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.mm
        Dim pier As New cPropGridPier With {.Height = height}
        pier.Name = "P1"
        model.AssignSets.Add(pier)
        Return pier
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub PropGridBaseEditsInDisplayUnitsRefusesOutOfRangeAndCancelRestores(cancel As Boolean)
        Dim pier = PierInModel(10.0)
        Using form As New fPropGridPier(pier)
            ' Showing the form and pumping messages builds the grid rows and sets
            ' SelectedGridItem, which PropGridUi.Rows starts from.
            form.Show()
            Application.DoEvents()
            Dim height = PropGridUi.Row(form.Grid, "Height")
            ' 10 in is shown as 254 mm.
            Assert.Equal("254", height.PropertyDescriptor.Converter.ConvertToString(DirectCast(height, ITypeDescriptorContext), height.Value).Trim())
            ' 508 mm / 25.4 = 20 in, so 20 is stored.
            PropGridUi.Commit(height, "508")
            Assert.Equal(20.0, pier.Height, 9)

            ' An entry at or below the minimum is refused, and the grid holds the message for the user.
            PropGridUi.Commit(PropGridUi.Row(form.Grid, "Height"), "-5")
            ' The refused entry leaves the previous value of 20 in place.
            Assert.Equal(20.0, pier.Height, 9)
            Assert.Contains("Value must be greater than 0", DirectCast(form.Grid, cZenleLixPropertyGridBase).ValidationErrorMessage)

            ' Calls the button handlers directly. Apply keeps 20; Cancel rolls back through the
            ' undo entry recorded before editing, giving 10.
            If cancel Then form.cmdCancel_Click(Nothing, Nothing) Else form.cmdApply_Click(Nothing, Nothing)
        End Using
        ' Reads the pier back from the application's object model. This relies on PierInModel's
        ' pier being the first assign set in that model.
        Dim shown = DirectCast(xApplication.ObjectModel.AssignSets(0), cPropGridPier)
        Assert.Equal(If(cancel, 10.0, 20.0), shown.Height, 9)
    End Sub

    <Fact>
    Public Sub ComboBoxEditorAndEnumConvertersShowAndSetTheUnitByItsDescription()
        Dim model = CoreFixture.NewModel()
        ' As the units dialog sets it up.
        Dim units As New cConsistentUnits With {.Length = cUnits.eLength.inch, .Container = model}
        Using form As New fConsistentUnits(model, units)
            form.Show()
            Application.DoEvents()
            ' Searches all nested controls; indexing (0) throws if no control has that name.
            Dim grid = DirectCast(form.Controls.Find("PropertyGrid1", True)(0), PropertyGrid)
            Dim row = PropGridUi.Row(grid, "Length Unit")
            ' The converter shows the enum by its description, so eLength.inch reads as "in".
            Assert.Equal("in", row.PropertyDescriptor.Converter.ConvertToString(DirectCast(row, ITypeDescriptorContext), row.Value))

            ' The drop-down offers the descriptions (without Not Applicable) and returns the picked unit.
            Dim editor = DirectCast(row.PropertyDescriptor.GetEditor(GetType(UITypeEditor)), UITypeEditor)
            Dim pick As New PropGridDropDownPick("mm")
            Dim picked = editor.EditValue(DirectCast(row, ITypeDescriptorContext), pick, row.Value)
            ' The descriptions are offered in this order, and the Not Applicable entry is left
            ' out.
            Assert.Equal({"in", "ft", "micron", "mm", "cm", "m"}, pick.Offered)
            Assert.Equal(cUnits.eLength.mm, picked)
            ' The picked enum value is committed as it is; the next step commits text instead.
            PropGridUi.Commit(row, picked)
            Assert.Equal(cUnits.eLength.mm, units.Length)

            ' Typed text goes through the combo box converter.
            PropGridUi.Commit(PropGridUi.Row(grid, "Length Unit"), "ft")
            Assert.Equal(cUnits.eLength.ft, units.Length)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PropGridXBaseShowsTheGridWithItsHelpPaneToolbarAndRichComboBox()
        Dim pier = PierInModel(10.0)
        Using form As New fPropGridXBase()
            Dim changed As New List(Of String)
            ' Records the label of every change event, so the later check proves that exactly one
            ' event was raised for the Height commit.
            AddHandler form.PropertyGridX1PropertyValueChanged, Sub(s, e) changed.Add(e.ChangedItem.Label)
            form.RichComboBox1.Indent = 12
            form.RichComboBox1.Items.Add(New ZenleLixRichComboBox.RichComboBoxItem("Piers"))
            form.RichComboBox1.Items.Add(New ZenleLixRichComboBox.RichComboBoxItem("P1", 1))
            ' The pier is selected before the form is shown, so its rows exist once messages are
            ' pumped.
            form.PropertyGridX1.SelectedObject = pier
            form.Show()
            Application.DoEvents()

            Dim combo = form.RichComboBox1
            Assert.Equal(2, combo.Items.Count)
            combo.SelectedIndex = 1
            Assert.Equal("P1", combo.SelectedItem.Text)

            ' The designer's settings reached the grid's own help labels and toolbar.
            Dim grid = form.PropertyGridX1
            Assert.Same(grid, grid.ToolStrip.Parent)
            Assert.Equal("PropertyGridToolBar", grid.ToolStrip.Text)
            Assert.True(grid.DocCommentTitle.Font.Bold)
            Dim height = PropGridUi.Row(grid, "Height")
            ' The help title follows the selection only after the messages below are processed.
            grid.SelectedGridItem = height
            Application.DoEvents()
            Assert.Equal("Height", grid.DocCommentTitle.Text)

            ' 762 mm / 25.4 = 30 in, so 30 is stored and one change event for Height is raised.
            PropGridUi.Commit(height, "762")
            Assert.Equal({"Height"}, changed)
            Assert.Equal(30.0, pier.Height, 9)
        End Using
    End Sub

    <Fact>
    Public Sub AvdGridShowsItemCollectionsUnderTheirCategories()
        Dim size As New ZenleLixAvdPropertyGrid.PropertyItemCategory("Size")
        Dim width As New ZenleLixAvdPropertyGrid.PropertyItemDouble("Width", 12.5) With {.EngineeringUnit = "mm"}
        ' ItemList is keyed by string; the keys are separate from the labels the grid shows.
        size.ItemList.Add("width", width)
        size.ItemList.Add("name", New ZenleLixAvdPropertyGrid.PropertyItemString("Name", "Plate"))
        ' This category starts collapsed, which the test later checks on its grid row.
        Dim look As New ZenleLixAvdPropertyGrid.PropertyItemCategory("Look") With {.Expanded = False}
        Dim visible As New ZenleLixAvdPropertyGrid.PropertyItemBoolean("Visible", True)
        look.ItemList.Add("visible", visible)
        look.ItemList.Add("colour", New ZenleLixAvdPropertyGrid.PropertyItemColor("Colour", Color.Red))

        Using form As New Form(), grid As New ZenleLixAvdPropertyGrid.AvdPropertyGrid With {.Dock = DockStyle.Fill}
            form.Controls.Add(grid)
            ' Categories are added under the keys "1" and "2", and RefreshItems then builds the
            ' grid's rows from them.
            grid.Categories.Add("1", size)
            grid.Categories.Add("2", look)
            grid.RefreshItems()
            form.Show()
            Application.DoEvents()

            Dim rows = PropGridUi.Rows(grid)
            ' Category labels are sorted before comparison, so only which categories exist is
            ' checked, not the order the grid shows them in.
            Assert.Equal({"Look", "Size"}, rows.Where(Function(r) r.GridItemType = GridItemType.Category).Select(Function(r) r.Label).OrderBy(Function(s) s))
            Assert.False(rows.First(Function(r) r.Label = "Look").Expanded)
            Dim widthRow = rows.First(Function(r) r.Label = "Width")
            Assert.Equal("Size", widthRow.Parent.Label)
            ' The row's value is the item's text with its engineering unit, not the bare double.
            Assert.Equal("12.5 mm", widthRow.Value)
            Assert.Equal(Color.Red, rows.First(Function(r) r.Label = "Colour").Value)

            ' Text with its unit is read back through ValueString; Reset goes back to the default.
            PropGridUi.Commit(widthRow, "20 mm")
            Assert.Equal(20.0, width.Value)
            Assert.True(width.Changed)
            ' A Boolean item takes a Boolean value, not text.
            PropGridUi.Commit(rows.First(Function(r) r.Label = "Visible"), False)
            Assert.False(visible.Value)
            ' Resets to the value the item was constructed with, 12.5, after the commit moved it
            ' to 20.
            widthRow.PropertyDescriptor.ResetValue(Nothing)
            Assert.Equal(12.5, width.Value)
        End Using
    End Sub

    <Fact>
    Public Sub AvdImageItemResetsToItsDefaultAfterARefresh()
        ' The item has no file, so Refresh lets go of the current image and loads none.
        Dim logo As New ZenleLixAvdPropertyGrid.PropertyItemImage("Logo", New Bitmap(4, 4), "")
        logo.Refresh()
        Assert.Null(logo.Value)
        logo.SetDefaultValue()
        Assert.Equal(4, logo.Value.Width)
    End Sub

    <Fact>
    Public Sub F1OnAFormOpensTheHelpViewerAtTheTopicTheProgramControlMapsItTo()
        Dim pier = PierInModel(10.0)
        xApplication.ProgramControl = New cPropGridHelpHost
        Directory.CreateDirectory(cPropGridHelpHost.HelpFolder)
        File.WriteAllText(Path.Combine(cPropGridHelpHost.HelpFolder, "pier_dialog.htm"), "Pier dialog help")
        Using form As New fPropGridPier(pier)
            form.Show()
            Application.DoEvents()
            ' What the framework does when the user presses F1 on the form.
            Dim f1 As New HelpEventArgs(Point.Empty)
            GetType(Control).GetMethod("OnHelpRequested", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {f1})
            Assert.True(f1.Handled)
            Dim viewer = Application.OpenForms.OfType(Of ZenleLixHtmlHelpViewer.Viewer3)().Single()
            Assert.Equal("pier_dialog", viewer.Topic)
            Assert.Equal(Path.Combine(cPropGridHelpHost.HelpFolder, "pier_dialog.htm"), viewer.PagePath)
            viewer.Close()
        End Using
    End Sub
End Class
