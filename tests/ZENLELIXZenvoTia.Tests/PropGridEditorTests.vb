Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Reflection
Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia
Imports ZENLELIX.ZenvoTia.RightButtonClickHelper

''' <summary>
''' A host's model object: a pier group with a section shape picked from a registered list and the
''' other assignment sets it groups, picked from two adjacent list boxes.
''' </summary>
Public Class cEditorPierGroup : Inherits cAssignSet
    ''' <summary>
    ''' Holds the stored value from the registered list (such as 10, 20 or 30), not its display
    ''' string.
    ''' </summary>
    Private m_Shape As Integer
    ''' <summary>
    ''' Holds indexes into the model's AssignSets. The members editor turns them into names for
    ''' display and back into indexes on OK.
    ''' </summary>
    Private m_Members As New cListOfInteger

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(value As cEditorPierGroup)
        ' Clone goes through this constructor. The members are passed to a new cListOfInteger
        ' rather than the field being assigned directly.
        MyBase.New(value)
        m_Shape = value.m_Shape
        m_Members = New cListOfInteger(value.m_Members)
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cEditorPierGroup(Me)
    End Function

    ''' <summary>
    ''' The editor supplies the drop-down, and the converter maps between the stored integer and its
    ''' display string. Both look up the list registered under this type's FullName and the property
    ''' name "Shape", as the first test registers it.
    ''' </summary>
    <Browsable(True), Editor(GetType(cListBoxEditor), GetType(UITypeEditor)), TypeConverter(GetType(cListBoxConverter))>
    Public Property Shape As Integer
        Get
            Return m_Shape
        End Get
        Set(value As Integer)
            m_Shape = value
        End Set
    End Property

    <Browsable(True), Editor(GetType(cEditorPierMembersEditor), GetType(UITypeEditor))>
    Public Property Members As cListOfInteger
        Get
            Return m_Members
        End Get
        Set(value As cListOfInteger)
            m_Members = value
        End Set
    End Property
End Class

''' <summary>The host's editor for the group's members: the model's other sets on the left, the chosen on the right.</summary>
Public Class cEditorPierMembersEditor
    Inherits cSelectFromAdjacentListBoxesEditor(Of cEditorPierGroup, cListOfInteger)

    Protected Overrides Function FillFullList(fullList As List(Of String)) As Boolean
        ' Offers the names of every live set except the group itself. In the theory the model
        ' holds A, B, C and G, and A is already chosen, yet the dialog lists only B and C.
        For Each s As cModelNamed In ParentObj.Model.AssignSets
            If s.Alive AndAlso s IsNot ParentObj Then fullList.Add(s.Name)
        Next
        ' False is returned when there is nothing to offer.
        Return fullList.Count > 0
    End Function

    Protected Overrides Sub FillSelectedList(selectedList As List(Of String))
        For Each i In Obj.Items
            ' Obj is the list being edited, and each of its indexes is shown as that set's name.
            selectedList.Add(ParentObj.Model.AssignSets(i).Name)
        Next
    End Sub

    Protected Overrides Function NewEditorForm() As fSelectFromAdjacentListBoxes
        Return New fSelectFromAdjacentListBoxes(ParentObj.Model)
    End Function

    Protected Overrides Sub DoEditorFormOK()
        ' Obj is cleared first so that members moved out of the chosen list are dropped. Each
        ' chosen name is then turned back into an index with GetIndex before the base OK handling
        ' runs.
        Obj.Clear()
        For Each name In SelectedList
            Obj.Add(ParentObj.Model.AssignSets.GetIndex(name))
        Next
        MyBase.DoEditorFormOK()
    End Sub
End Class

''' <summary>A host's dialog for a pier group, on fPropGridBase.</summary>
Public Class fEditorPierGroup : Inherits fPropGridBase
    Private ReadOnly m_Group As cEditorPierGroup
    ''' <summary>
    ''' Counts PropertyValueChanged calls. The theory expects one after OK and none after Cancel.
    ''' </summary>
    Public ChangedCount As Integer

    Public Sub New(group As cEditorPierGroup)
        MyBase.New(group)
        m_Group = group
    End Sub

    Public ReadOnly Property Grid As PropertyGrid
        Get
            Return PropertyGrid1
        End Get
    End Property

    Protected Overrides Sub InitializeForm()
        ' The grid edits the group object itself, so committed edits land in the same instance
        ' that the tests assert on.
        PropertyGrid1.SelectedObject = m_Group
    End Sub

    Protected Overrides Sub PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs)
        ChangedCount += 1
    End Sub
End Class

''' <summary>A host's object bound to plain controls: a footing with a width in length units and a length unit.</summary>
Public Class cEditorFooting
    ''' <summary>
    ''' The DisplayName becomes the label text and the Description becomes its tooltip. The value is
    ''' a length shown in display units and must be greater than 0, which is why -5 is refused in
    ''' the binding test.
    ''' </summary>
    <DisplayName("Footing Width"), Description("Width of the footing across the wall.")>
    <cUnit(cDisplayUnit.eType.Length, cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo, 0.0)>
    Public Property Width As Double

    <DisplayName("Drawing Unit")>
    Public Property Unit As cUnits.eLength = cUnits.eLength.inch
End Class

''' <summary>A host's object with a design integer that the user has not specified yet.</summary>
Public Class cEditorBay
    ''' <summary>
    ''' The calculator editor edits this value. It is unitless and may not be below 0, and the
    ''' cDesignInteger starts with no specified value.
    ''' </summary>
    <Editor(GetType(cCalculatorEditor), GetType(UITypeEditor)), cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.CanNotBeLessThan, 0R, 0)>
    Public Property Bays As New cDesignInteger
End Class

''' <summary>
''' xUnit runs the tests of one collection one at a time. These tests share
''' fFormBase.ListBoxEditorDatas and the application object model.
''' </summary>
<Collection("ZenvoTia core")>
Public Class PropGridEditorTests
    Private Shared Function Context(row As GridItem) As ITypeDescriptorContext
        ' The cast relies on the grid's rows also implementing ITypeDescriptorContext, and it
        ' throws if a row does not.
        Return DirectCast(row, ITypeDescriptorContext)
    End Function

    Private Shared Function Edit(row As GridItem, provider As IServiceProvider) As Object
        ' The row's own UITypeEditor is called with the row as context, as the grid does when its
        ' button is pressed. The result is only returned; the caller commits it through
        ' PropGridUi.Commit.
        Dim editor = DirectCast(row.PropertyDescriptor.GetEditor(GetType(UITypeEditor)), UITypeEditor)
        Return editor.EditValue(Context(row), provider, row.Value)
    End Function

    <Fact>
    Public Sub ListBoxEditorOffersTheRegisteredStringsAndItsConverterMapsThemToValues()
        Dim model = CoreFixture.NewModel()
        ' In the list registered below, 20 is paired with "Hexagonal".
        Dim group As New cEditorPierGroup With {.Shape = 20}
        model.AssignSets.Add(group)
        ' The shared registration list is cleared so that lists registered by earlier tests cannot
        ' match.
        fFormBase.ListBoxEditorDatas.Clear()
        ' As a host registers the list: display strings paired with stored values, sorted by the control.
        Dim unused As New cListBoxEditorData(GetType(cEditorPierGroup).FullName, "Shape", "fEditorPierGroup",
                                             {"Round", "Hexagonal", "Square"}, {10, 20, 30}, 1)
        Using form As New fEditorPierGroup(group)
            form.Show()
            Application.DoEvents()
            Dim row = PropGridUi.Row(form.Grid, "Shape")
            Assert.Equal("Hexagonal", row.PropertyDescriptor.Converter.ConvertToString(Context(row), row.Value))

            Dim pick As New PropGridDropDownPick("Square")
            Dim picked = Edit(row, pick)
            ' The strings were registered as Round, Hexagonal, Square and are offered sorted. Each
            ' string stays paired with its own value, so "Square" still yields 30.
            Assert.Equal({"Hexagonal", "Round", "Square"}, pick.Offered)
            Assert.Equal(Of Object)(30, picked)
            PropGridUi.Commit(row, picked)
            Assert.Equal(30, group.Shape)

            ' Typed text is looked up among the display strings, without regard to case.
            PropGridUi.Commit(PropGridUi.Row(form.Grid, "Shape"), "round")
            Assert.Equal(10, group.Shape)

            ' With no list registered for the property, the drop-down is empty and the value stays.
            fFormBase.ListBoxEditorDatas.Clear()
            ' The edit returns the current value, 10.
            Assert.Equal(Of Object)(10, Edit(PropGridUi.Row(form.Grid, "Shape"), New PropGridDropDownPick("Round")))
            form.cmdCancel_Click(Nothing, Nothing)
        End Using
        ' The list is cleared again so this registration does not carry over to other tests.
        fFormBase.ListBoxEditorDatas.Clear()
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub AdjacentListBoxesEditorSetsTheChosenMembersOnOKAndKeepsThemOnCancel(cancel As Boolean)
        Dim model = CoreFixture.NewModel()
        For Each name In {"A", "B", "C"}
            model.AssignSets.Add(New cAssignSet With {.Name = name})
        Next
        Dim group As New cEditorPierGroup With {.Name = "G"}
        ' The member list is tied to the model's AssignSets before the group is added.
        group.Members.NamedCollection = model.AssignSets
        model.AssignSets.Add(group)
        ' GetIndex looks up A's position rather than assuming it.
        group.Members.Add(model.AssignSets.GetIndex("A"))

        Using form As New fEditorPierGroup(group)
            form.Show()
            Application.DoEvents()
            Dim available As String() = Nothing, chosen As String() = Nothing
            ' The script runs against the dialog while Edit is blocked inside the modal dialog.
            ' Check is called once Edit has returned.
            Using dialog = DialogScript.For(Of fSelectFromAdjacentListBoxes)(
                Sub(f)
                    available = f.ListBox1.Items.Cast(Of String).ToArray()
                    chosen = f.ListBox2.Items.Cast(Of String).ToArray()
                    ' The user clicks C in the available list, then the add arrow.
                    f.ListBox1.SelectedItem = "C"
                    ' Setting SelectedItem raises no Click. Control.OnClick is protected, so
                    ' reflection is used to raise the list box's Click as a user's click would.
                    GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.ListBox1, {EventArgs.Empty})
                    f.cmdAdd.PerformClick()
                    ' OK and Cancel are tool strip items, so the button is found by name among
                    ' ToolStrip1's items.
                    Dim button = f.ToolStrip1.Items.Cast(Of ToolStripItem).First(Function(i) i.Name = If(cancel, "cmdCancel", "cmdOK"))
                    button.PerformClick()
                End Sub)
                ' No service provider is passed because this editor opens a modal dialog rather
                ' than a drop-down.
                Edit(PropGridUi.Row(form.Grid, "Members"), Nothing)
                dialog.Check()
            End Using
            Assert.Equal({"B", "C"}, available)
            Assert.Equal({"A"}, chosen)
            Dim expected = If(cancel, {"A"}, {"A", "C"})
            Assert.Equal(expected, group.Members.Items.Select(Function(i) model.AssignSets(i).Name).ToArray())
            ' OK tells the dialog that the value changed, as a grid edit does.
            Assert.Equal(If(cancel, 0, 1), form.ChangedCount)
            form.cmdCancel_Click(Nothing, Nothing)
        End Using
    End Sub

    <Fact>
    Public Sub CalculatorEditorStartsAtTheGridValueAndRefusesAResultBelowTheMinimum()
        CoreFixture.NewModel()
        Using host As New GraphHost()
            ' The calculator should open showing the grid value, "5".
            host.Graph.SnapTolerance = 5
            Using grid As New PropertyGrid With {.SelectedObject = host.Graph}
                Dim row = PropGridUi.Row(grid, "Snap Tolerance")
                Dim shown As String = ""
                Using dialog = DialogScript.For(Of fCalculator)(
                    Sub(f)
                        Dim formula = DirectCast(f.Controls.Find("txtFormula", True)(0), TextBox)
                        shown = formula.Text
                        ' SQR(16) is 4, so the formula evaluates to 2 * 4 = 8.
                        formula.Text = "2*SQR(16)"
                        DirectCast(f.Controls.Find("cmdCalculate", True)(0), Button).PerformClick()
                        DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                    End Sub)
                    Dim result = Edit(row, Nothing)
                    dialog.Check()
                    Assert.Equal("5", shown)
                    Assert.Equal(Of Object)(8, result)
                    PropGridUi.Commit(row, result)
                End Using
                Assert.Equal(8, host.Graph.SnapTolerance)

                ' The tolerance can not be less than 0: the user is told and the value is kept.
                Using dialog = DialogScript.For(Of fCalculator)(
                    Sub(f)
                        DirectCast(f.Controls.Find("txtFormula", True)(0), TextBox).Text = "-3"
                        DirectCast(f.Controls.Find("cmdCalculate", True)(0), Button).PerformClick()
                        DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                    End Sub), answer As New MessageBoxAnswer("OK")
                    Dim result = Edit(PropGridUi.Row(grid, "Snap Tolerance"), Nothing)
                    dialog.Check()
                    Assert.Equal("OK", answer.Answered)
                    ' The refused result leaves the edit returning the earlier value, 8.
                    Assert.Equal(Of Object)(8, result)
                End Using
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CalculatorEditorSetsADesignIntegerThatHasNoValueYet()
        CoreFixture.NewModel()
        Dim bay As New cEditorBay
        Using grid As New PropertyGrid With {.SelectedObject = bay}
            Using dialog = DialogScript.For(Of fCalculator)(
                Sub(f)
                    DirectCast(f.Controls.Find("txtFormula", True)(0), TextBox).Text = "3"
                    DirectCast(f.Controls.Find("cmdCalculate", True)(0), Button).PerformClick()
                    DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                End Sub)
                Dim result = Edit(PropGridUi.Row(grid, "Bays"), Nothing)
                dialog.Check()
                ' The editor returns the same cDesignInteger instance, changed in place, with its
                ' specified value set to 3.
                Assert.Same(bay.Bays, result)
                Assert.Equal(3, bay.Bays.SpecifiedValue)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub NullableYesNoDropDownOffersProgramDeterminedAsNothing()
        Dim converter As New cYesNoNullableTypeConverter
        Dim values = converter.GetStandardValues(Nothing).Cast(Of Object)().ToList()
        ' The third standard value is Nothing, displayed as "Program Determined".
        Assert.Equal({"No", "Yes", "Program Determined"}, values.Select(Function(v) converter.ConvertToString(v)))
        Assert.Null(values(2))
    End Sub

    <Fact>
    Public Sub GraphConvertersShowAndReadEnumDescriptionsYesNoAndCheckedNumbers()
        CoreFixture.NewModel()
        Using host As New GraphHost()
            host.Graph.SnapType = cGraph.eSnapType.None
            host.Graph.SnapColoredDot = True
            host.Graph.SnapTolerance = 5
            Using grid As New PropertyGrid With {.SelectedObject = host.Graph}
                ' Gives a row's display string through that row's own converter and context.
                Dim text = Function(label As String)
                               Dim r = PropGridUi.Row(grid, label)
                               Return r.PropertyDescriptor.Converter.ConvertToString(Context(r), r.Value)
                           End Function
                ' cEnumTypeConverter: the member's description both ways.
                Dim snapType = PropGridUi.Row(grid, "Snap Type")
                Dim functionText = cEnumTypeConverter.GetEnumDescription(cGraph.eSnapType.ToPlotFunctionLine)
                Assert.Equal(cEnumTypeConverter.GetEnumDescription(cGraph.eSnapType.None), text("Snap Type"))
                ' The description string converts back to its enum member, which is then
                ' committed.
                PropGridUi.Commit(snapType, snapType.PropertyDescriptor.Converter.ConvertFromString(Context(snapType), functionText))
                Assert.Equal(cGraph.eSnapType.ToPlotFunctionLine, host.Graph.SnapType)

                ' cYesNoTypeConverter: Yes/No in any case; anything else is refused.
                Assert.Equal("Yes", text("Show Colored Dot at Snap"))
                Dim dot = PropGridUi.Row(grid, "Show Colored Dot at Snap")
                PropGridUi.Commit(dot, dot.PropertyDescriptor.Converter.ConvertFromString(Context(dot), "no"))
                Assert.False(host.Graph.SnapColoredDot)
                ' Any text other than a case-insensitive Yes or No raises cException.
                Assert.Throws(Of cException)(Function() dot.PropertyDescriptor.Converter.ConvertFromString(Context(dot), "Maybe"))

                ' cGlobalConverter: a number is taken, one below the minimum or not a number keeps the value.
                Assert.Equal("5", text("Snap Tolerance"))
                PropGridUi.Commit(PropGridUi.Row(grid, "Snap Tolerance"), "7")
                Assert.Equal(7, host.Graph.SnapTolerance)
                Using answer As New MessageBoxAnswer("OK")
                    ' -1 is below the minimum of 0 and "seven" is not a number, so both commits
                    ' leave the value at 7.
                    PropGridUi.Commit(PropGridUi.Row(grid, "Snap Tolerance"), "-1")
                    PropGridUi.Commit(PropGridUi.Row(grid, "Snap Tolerance"), "seven")
                End Using
                Assert.Equal(7, host.Graph.SnapTolerance)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TextBoxBindingShowsNameUnitAndValueInDisplayUnitsAndRefusesOutOfRange()
        Dim model = CoreFixture.NewModel()
        ' Lengths are shown in millimetres.
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.mm
        Dim footing As New cEditorFooting With {.Width = 10.0}
        Using form As New Form, tip As New ToolTip
            Dim name As New Label, box As New TextBox, unit As New Label
            form.Controls.AddRange({name, box, unit})
            Dim changed As New List(Of String)
            Dim binding As New cTextBoxDataBinding(name, box, unit, tip, footing, "Width", form.Name)
            binding.OnTextBoxChanged(Sub(c, p) changed.Add(c & "." & p))
            form.Show()
            Application.DoEvents()
            Assert.Equal("Footing Width", name.Text)
            Assert.Equal("Width of the footing across the wall.", tip.GetToolTip(name))
            Assert.Equal("mm", unit.Text)
            ' The stored 10 is shown as 254, that is 10 x 25.4.
            Assert.Equal("254", box.Text.Trim())

            ' Leaving the box validates it, which writes the entry through the binding.
            box.Text = "508"
            Assert.True(form.ValidateChildren())
            ' 508 mm becomes 508 / 25.4 = 20 in the stored unit, checked to 9 decimal places.
            Assert.Equal(20.0, footing.Width, 9)
            ' The callback receives the class name and the property name.
            Assert.Equal({"cEditorFooting.Width"}, changed)

            Using answer As New MessageBoxAnswer("OK")
                box.Text = "-5"
                ' -5 fails the greater-than-0 check, so validation fails and a message box
                ' appears. The width stays 20 and the callback does not run a second time.
                Assert.False(form.ValidateChildren())
                Assert.Equal("OK", answer.Answered)
            End Using
            Assert.Equal(20.0, footing.Width, 9)
            Assert.Single(changed)
        End Using
    End Sub

    <Fact>
    Public Sub ComboAndRadioBindingsShowEnumDescriptionsAndWriteThePickedMember()
        CoreFixture.NewModel()
        Dim footing As New cEditorFooting
        ' The combo items and radio buttons follow this order. Index 0 is inch, the footing's
        ' default.
        Dim members As Object() = {cUnits.eLength.inch, cUnits.eLength.ft, cUnits.eLength.mm}
        Using form As New Form
            Dim combo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
            Dim label As New Label
            Dim radios = {New RadioButton, New RadioButton, New RadioButton}
            form.Controls.Add(combo) : form.Controls.Add(label)
            form.Controls.AddRange(radios)
            form.Show()

            Dim comboBinding As New cComboBoxDataBindingToEnum
            Assert.True(comboBinding.Initialize(combo, members, label, footing, "Unit", form.Name))
            Dim radioBinding As New cRadioButtonDataBindingToEnum
            Assert.True(radioBinding.Initialize(radios, members, footing, "Unit", form.Name))
            Dim calls As Integer
            comboBinding.OnComboBoxSelectedIndexChanged(Sub() calls += 1)
            ' Each combo callback adds 1 and each radio callback adds 10, so the expected total of
            ' 11 means one combo call and one radio call.
            radioBinding.OnRadioButtonCheckedChanged(Sub() calls += 10)

            Dim texts = members.Select(Function(m) cEnumTypeConverter.GetEnumDescription(m)).ToArray()
            Assert.Equal(texts, combo.Items.Cast(Of String).ToArray())
            Assert.Equal(texts, radios.Select(Function(r) r.Text).ToArray())
            Assert.Equal("Drawing Unit", label.Text)
            Assert.Equal(0, combo.SelectedIndex)
            Assert.True(radios(0).Checked)

            combo.SelectedIndex = 2
            Assert.Equal(cUnits.eLength.mm, footing.Unit)
            radios(1).Checked = True
            Assert.Equal(cUnits.eLength.ft, footing.Unit)
            Assert.Equal(11, calls)

            ' A member the data source lacks is reported, not thrown.
            Assert.False(New cComboBoxDataBindingToEnum().Initialize(New ComboBox, members, Nothing, footing, "Depth", form.Name))
        End Using
    End Sub

    <Fact>
    Public Sub DictionaryAdapterShowsEachKeyAsARowAndEditsLandInTheDictionary()
        Dim span As New GridProperty("Span", "Geometry", "Clear span.") With {.DefaultValue = 6.0}
        Dim label As New GridProperty("Label") With {.IsReadOnly = True}
        ' With no category, Bars falls into the "Other" category that is passed to the adapter, as
        ' Label does.
        Dim count As New GridProperty("Bars", Nothing) With {.DefaultValue = 4}
        Dim data As New Dictionary(Of GridProperty, Object) From {{span, 7.5}, {label, "B1"}, {count, Nothing}}
        Using form As New Form, grid As New PropertyGrid With {.Dock = DockStyle.Fill}
            form.Controls.Add(grid)
            grid.SelectedObject = New DictionaryPropertyGridAdapter(data, "Other")
            form.Show()
            Application.DoEvents()

            Dim spanRow = PropGridUi.Row(grid, "Span")
            Assert.Equal("Geometry", spanRow.Parent.Label)
            Assert.Equal("Clear span.", spanRow.PropertyDescriptor.Description)
            Assert.Equal(Of Object)(7.5, spanRow.Value)
            Assert.Equal("Other", PropGridUi.Row(grid, "Label").Parent.Label)
            Assert.True(PropGridUi.Row(grid, "Label").PropertyDescriptor.IsReadOnly)
            ' With no value the row takes the type of its default.
            Assert.Equal(GetType(Integer), PropGridUi.Row(grid, "Bars").PropertyDescriptor.PropertyType)

            ' The text "8.25" is converted to Double, the type of the row's value 7.5, and stored
            ' into the dictionary.
            PropGridUi.Commit(spanRow, "8.25")
            Assert.Equal(Of Object)(8.25, data(span))
            ' ResetValue writes the property's DefaultValue, 6.0, back into the dictionary.
            spanRow.PropertyDescriptor.ResetValue(Nothing)
            Assert.Equal(Of Object)(6.0, data(span))
        End Using
    End Sub
End Class
