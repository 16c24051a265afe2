Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

''' <summary>
''' The xUnit collection keeps these tests from running in parallel with each other, which matters
''' because they change shared application state such as xApplication.Calculator.Settings and
''' xApplication.DisplayUnitSettings.
''' </summary>
<Collection("ZenvoTia core")>
Public Class UnitsTests
    ''' <summary>A model with database units lb, in, F (the default) and lengths shown in mm.</summary>
    Private Shared Function ModelShowingMillimetres() As cObjectModel
        Dim model = CoreFixture.NewModel()
        ' Only the current set's Length entry changes, so other unit types keep their default
        ' units.
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.mm
        Return model
    End Function

    <Fact>
    Public Sub DisplayValueIsConvertedFromDatabaseUnitsAndBack()
        ' The returned model is discarded because the static cDisplayUnit calls below pick up the
        ' mm setting without being given the model.
        ModelShowingMillimetres()
        ' 100 in = 2540 mm.
        Assert.Equal("2540 mm", cDisplayUnit.GetDisplayValue(100.0, cDisplayUnit.eType.Length, True))
        ' SetDisplayValue runs the conversion the other way: 254 mm / 25.4 gives 10 in in database
        ' units.
        Assert.Equal(10.0, CDbl(cDisplayUnit.SetDisplayValue("254", cDisplayUnit.eType.Length)), 9)
        ' Text is never converted.
        Assert.Equal("254", cDisplayUnit.GetDisplayValue(" 254 ", cDisplayUnit.eType.Text))
    End Sub

    <Fact>
    Public Sub ConvertedValueGoesBetweenUnitSystems()
        ' A fresh model still resets shared state, although both unit systems here are passed to
        ' the call explicitly.
        CoreFixture.NewModel()
        Dim us As New cUnits With {.Length = cUnits.eLength.ft, .Force = cUnits.eForce.kip}
        Dim si As New cUnits With {.Length = cUnits.eLength.m, .Force = cUnits.eForce.kN}
        ' 10 ft x 0.3048 gives 3.048 m; only the units named for the Length type are used.
        Assert.Equal(3.048, cDisplayUnit.GetConvertedValue(10.0, cDisplayUnit.eType.Length, us, si), 9)
        ' 1 kip/ft2 = 4.4482216 kN / 0.09290304 m2 = 47.880 kPa.
        Assert.Equal(4.4482216152605 / 0.09290304, cDisplayUnit.GetConvertedValue(1.0, cDisplayUnit.eType.StressInput, us, si), 4)
    End Sub

    <Fact>
    Public Sub FormatNumShowsTheDisplayValueWithTheSetsDecimals()
        Dim model = ModelShowingMillimetres()
        ' The decimal-place count belongs to the Length entry of the current set, so it affects
        ' only Length values.
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).NumberDecimalPlaces = 2
        ' 1.5 in = 38.1 mm.
        Assert.Equal("38.10", CStr(cDisplayUnit.FormatNum(1.5, cDisplayUnit.eType.Length)).Trim())
    End Sub

    <Fact>
    Public Sub FeetInchesAndFractionSplitsALength()
        Dim model = CoreFixture.NewModel()
        Dim feet, inches, numerator, denominator As Integer
        ' 40.375 in splits as 36 in (3 ft), then 4 whole inches, then 0.375, which is 3/8.
        Dim value As Double = 40.375
        Assert.True(cDisplayUnit.GetFeetInchesAndFraction(model, value, feet, inches, numerator, denominator, False))
        Assert.Equal({3, 4, 3, 8}, {feet, inches, numerator, denominator})
    End Sub

    <Fact>
    Public Sub UnitsTextSetsTheUnitsAndTheConversionFactor()
        Dim model = CoreFixture.NewModel()
        ' The display unit is built on its own with the model rather than taken from the current
        ' set.
        Dim moment As New cDisplayUnit(cDisplayUnit.eType.Moment, False, model)
        ' "kN-m" is split into a force part and a length part, which the next two assertions read
        ' back.
        Assert.True(moment.SetUnitsFromUnitsText("kN-m"))
        Assert.Equal(cUnits.eLength.m, moment.Length)
        Assert.Equal(cUnits.eForce.kN, moment.Force)
        ' 1 lb-in = 4.4482216 N x 0.0254 m = 1.1298e-4 kN-m.
        Assert.Equal(4.4482216152605 * 0.0254 / 1000, moment.ConversionFactor, 10)
    End Sub

    ''' <summary>
    ''' Checks typed text the way a table checks a cell (fTableDisplay.ValidateDatGridCell): the calculator
    ''' gets the column's units first, then CheckNum parses the text into them.
    ''' </summary>
    Private Shared Function CheckCell(model As cModel, ByRef text As String) As Boolean
        ' The calculator settings below are copied from the current Length set, so CheckNum parses
        ' into whatever units the model shows.
        Dim lengths = model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length)
        With xApplication.Calculator.Settings
            .CalculatorUnitType = cDisplayUnit.eType.Length
            .DBInteractiveColumnUnits.Length = lengths.Length
            .DBInteractiveColumnUnits.Force = lengths.Force
            .DBInteractiveColumnUnits.Temperature = lengths.Temperature
            .LengthUnitSpecial = lengths.LengthUnitSpecial
        End With
        ' The settings must be filled in before this call; text is passed ByRef, and on success it
        ' is rewritten as the bare number in the column's units.
        Return cDisplayUnit.CheckNum(text, False, True)
    End Function

    <Fact>
    Public Sub TextWithUnitsIsParsedIntoTheColumnsUnits()
        Dim model = CoreFixture.NewModel()
        Dim text = "2ft"
        Assert.True(CheckCell(model, text))
        ' The default length unit is inches, so 2 ft becomes 24.
        Assert.Equal(24.0, CDbl(text), 9)
        text = "5'6"""
        Assert.True(CheckCell(model, text))
        ' Feet and inch marks together give 5 x 12 + 6 = 66 in.
        Assert.Equal(66.0, CDbl(text), 9)
        text = "2 parsecs"
        ' An unknown unit name makes the check fail.
        Assert.False(CheckCell(model, text))
        text = "5'6.5"""
        Assert.True(CheckCell(model, text))
        ' A decimal in the inches part is kept: 5 x 12 + 6.5 = 66.5.
        Assert.Equal(66.5, CDbl(text), 9)
        text = "5'6.5.5"""
        ' A second decimal point makes the number invalid.
        Assert.False(CheckCell(model, text))
    End Sub

    <Fact>
    Public Sub UnitsDialogQuickDefaultsChangeTheSetAndCancelRestoresIt()
        Dim model = CoreFixture.NewModel()
        ' The lambda reads the set each time it is called, so values before and after Cancel can
        ' be compared.
        Dim lengths = Function() model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length
        Dim chosen As cUnits.eLength
        Using form As New fUnitsSet(model)
            form.Show()
            ' DoEvents lets the shown form handle its pending messages before its handlers are
            ' called.
            Application.DoEvents()
            ' The handler is called directly, and the menu item's text chooses which defaults to
            ' apply.
            form.cmdQuick_Click(Nothing, New ToolStripItemClickedEventArgs(New ToolStripMenuItem("Metric SI Defaults")))
            ' This value is read while the dialog is still open, before Cancel.
            chosen = lengths()
            ClickTool(form, "Cancel")
        End Using
        Assert.Equal(cUnits.eLength.mm, chosen)
        ' After Cancel the length unit is back to the default inches, although mm was chosen in
        ' the dialog.
        Assert.Equal(cUnits.eLength.inch, lengths())
    End Sub

    <Fact>
    Public Sub UnitsDialogOpenedAndClosedWithOKLeavesNoUndo()
        Dim model = CoreFixture.NewModel()
        Using form As New fUnitsSet(model)
            form.Show()
            Application.DoEvents()
            ClickTool(form, "OK")
        End Using
        ' Opening the dialog and pressing OK with no changes adds no entry to the undo stack.
        Assert.Equal(0, model.UndoStackCount)
    End Sub

    <Fact>
    Public Sub ConsistentUnitsDialogGivesEveryLengthTheChosenUnit()
        Dim model = CoreFixture.NewModel()
        ' The script runs against the fConsistentUnits dialog when it opens, setting m and kN on
        ' the grid's object and then pressing OK.
        Using dialog = DialogScript.For(Of fConsistentUnits)(
            Sub(f)
                Dim grid = TableUi.AllControls(f).OfType(Of PropertyGrid)().First()
                Dim consistent = DirectCast(grid.SelectedObject, cConsistentUnits)
                consistent.Length = cUnits.eLength.m
                consistent.Force = cUnits.eForce.kN
                ClickTool(f, "OK")
            End Sub)
            Using form As New fUnitsSet(model)
                form.Show()
                Application.DoEvents()
                ' This menu choice is what opens the fConsistentUnits dialog that the script
                ' answers.
                form.cmdQuick_Click(Nothing, New ToolStripItemClickedEventArgs(New ToolStripMenuItem("Consistent Units")))
                ClickTool(form, "OK")
            End Using
            dialog.Check()
        End Using
        Assert.Equal(cUnits.eLength.m, model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length)
        ' AbsDist is a separate type from Length, yet it also receives metres.
        Assert.Equal(cUnits.eLength.m, model.CurrentDisplayUnitSet(cDisplayUnit.eType.AbsDist).Length)
        Assert.Equal(cUnits.eForce.kN, model.CurrentDisplayUnitSet(cDisplayUnit.eType.Force).Force)
    End Sub

    <Fact>
    Public Sub NamedUnitsSetOpensAsTheCurrentDisplayUnits()
        Dim model = CoreFixture.NewModel()
        ' A named set saved while lengths were shown in metres; the current set is back in inches.
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.m
        ' The named set is built from the current set while it is in metres.
        Dim site As New cDisplayUnitSet(model.CurrentDisplayUnitSet)
        site.Name = "Site"
        model.DisplayUnitSets.Add(site)
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.inch
        Dim listed As String = ""
        Using form As New fUnitsNamedSet(model)
            form.Show()
            Application.DoEvents()
            ' The list's selected entry is read before Open, so it shows which named set the form
            ' selects first.
            listed = DirectCast(form.Controls.Find("ListBox1", True)(0), ListBox).SelectedItem.ToString()
            ClickTool(form, "Open")
            ClickTool(form, "OK")
        End Using
        Assert.Equal("Site", listed)
        Assert.Equal(cUnits.eLength.m, model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length)
        ' The current set is a copy: changing it leaves the named set as saved.
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.ft
        Assert.Equal(cUnits.eLength.m, site(cDisplayUnit.eType.Length).Length)
    End Sub

    <Fact>
    Public Sub ArchitecturalInchesCarryIntoTheNextFootAndAMetricAbsDistIsShownAsANumber()
        Dim model = CoreFixture.NewModel()
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.inch
        ' AbsDist also has to be in inches here for the call below to give the feet-and-inches
        ' text.
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.AbsDist).Length = cUnits.eLength.inch
        ' 35.7 in = 2 ft 11.7 in; whole inches round to 12, which is one more foot.
        Assert.Equal("3' - 0''", cDisplayUnit.FormatNumberForScreenDisplay(model, 35.7, cDisplayUnit.eType.Length, False, True, True))
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.AbsDist).Length = cUnits.eLength.mm
        ' With AbsDist in mm, the same call gives the same text as GetDisplayValue does for
        ' Length, not a feet-and-inches form.
        Assert.Equal(cDisplayUnit.GetDisplayValue(30.0, cDisplayUnit.eType.Length),
                     cDisplayUnit.FormatNumberForScreenDisplay(model, 30.0, cDisplayUnit.eType.Length, False, False, True))
    End Sub

    <Fact>
    Public Sub ExcelUnitsReadTonfWithAMetricLengthWrittenTogether()
        CoreFixture.NewModel()
        Dim units As cUnits = Nothing
        Dim special As cDisplayUnit.eLengthSpecial
        ' In "tonfCM" the force comes first and the length is written in capitals.
        Assert.True(cDisplayUnit.GetExcelUnits("tonfCM", cDisplayUnit.eType.Moment, units, special, True))
        Assert.Equal(cUnits.eLength.cm, units.Length)
        Assert.Equal(cUnits.eForce.tonf, units.Force)
        ' In "Mtonf" the length comes first, so both orders are read.
        Assert.True(cDisplayUnit.GetExcelUnits("Mtonf", cDisplayUnit.eType.Moment, units, special, True))
        Assert.Equal(cUnits.eLength.m, units.Length)
        Assert.Equal(cUnits.eForce.tonf, units.Force)
    End Sub

    <Fact>
    Public Sub NonlinearDampingAndTemperatureShownUnformattedAreConvertedLikeTheFormattedValue()
        Dim model = CoreFixture.NewModel()
        ' An exponent of 1 gives damping units of force x (s/length)^1, which the comment below
        ' works through.
        xApplication.DisplayUnitSettings.NLDampCExp = 1
        Dim damp = model.CurrentDisplayUnitSet(cDisplayUnit.eType.DampNLTrans)
        damp.Force = cUnits.eForce.kN
        damp.Length = cUnits.eLength.m
        ' 1000 lb*(s/in)^1 = 4.4482216 kN / 0.0254 m = 175.127 kN*(s/m)^1, formatted or not.
        Assert.Equal("175.127", CStr(cDisplayUnit.FormatNum(1000.0, cDisplayUnit.eType.DampNLTrans)).Trim())
        ' The unformatted value is converted just as FormatNum converts it, to within 3 decimals.
        Assert.Equal(175.127, CDbl(cDisplayUnit.GetDisplayValueWithNoFormatting(1000.0, cDisplayUnit.eType.DampNLTrans)), 3)
        ' With no conversion, the database value is returned as text unchanged.
        Assert.Equal("1000", cDisplayUnit.GetDisplayValueWithNoConversion(1000.0, cDisplayUnit.eType.DampNLTrans))
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.TempAbsolute).Temperature = cUnits.eTemperature.C
        ' 212 F is shown as 100 C, formatted or not; shown with no conversion it stays 212.
        Assert.Equal(100.0, CDbl(cDisplayUnit.GetDisplayValueWithNoFormatting(212.0, cDisplayUnit.eType.TempAbsolute)), 9)
        Assert.Equal("212", cDisplayUnit.GetDisplayValueWithNoConversion(212.0, cDisplayUnit.eType.TempAbsolute))
        CoreFixture.NewModel() ' a fresh application puts the exponent back to 0
    End Sub
End Class
