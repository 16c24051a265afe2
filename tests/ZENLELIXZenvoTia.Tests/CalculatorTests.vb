Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

''' <summary>
''' Puts the class in the same xUnit collection as the other core test classes, so they run one
''' after another while sharing the static xApplication state that CoreFixture.NewModel resets.
''' </summary>
<Collection("ZenvoTia core")>
Public Class CalculatorTests
    <Fact>
    Public Sub FormulaWithFunctionsInDegreesAndRadians()
        ' Resets xApplication so that xApplication.Calculator belongs to a fresh model.
        CoreFixture.NewModel()
        Dim result As Double, err As String = ""
        ' The second argument True reads angles in degrees: SIN(30) = 0.5, SQR(16) = 4, so 2*0.5 +
        ' 4 = 5, and the error text comes back as "OK".
        Assert.True(xApplication.Calculator.CalculateFormula("2*SIN(30)+SQR(16)", True, 0, False, result, err))
        Assert.Equal(5.0, result, 9)
        Assert.Equal("OK", err)
        ' With False the angle is in radians: COS(π) = -1.
        Assert.True(xApplication.Calculator.CalculateFormula("COS(PI())", False, 0, False, result, err))
        Assert.Equal(-1.0, result, 9)
    End Sub

    <Fact>
    Public Sub InvalidFormulaReturnsItsErrorAndKeepsTheResult()
        CoreFixture.NewModel()
        ' The result starts at 7 so the last assertion can show that a failed formula leaves the
        ' ByRef result untouched.
        Dim result As Double = 7, err As String = ""
        ' The parenthesis is never closed and the last operand is missing.
        Assert.False(xApplication.Calculator.CalculateFormula("2*(3+", True, 0, False, result, err))
        Assert.NotEqual("OK", err)
        Assert.Equal(7.0, result)
    End Sub

    <Fact>
    Public Sub UnitConversionNamedWithM2AndChainedPowers()
        ' A standalone Calculator, so no model is set up.
        Dim calc As New Calculator
        Dim result As Double, err As String = ""
        ' M2IN is a function name, not the memory M2 followed by IN.
        Assert.True(calc.CalculateFormula("M2IN(1)", False, 0, False, result, err))
        ' One metre in inches: 1 / 0.0254 ≈ 39.370079, compared to 6 decimals.
        Assert.Equal(1 / 0.0254, result, 6)
        ' Powers fold left to right: (2^3)^2.
        Assert.True(calc.CalculateFormula("2^3^2", False, 0, False, result, err))
        ' Folding right to left would give 2^9 = 512 instead, so 64 tells the two orders apart.
        Assert.Equal(64.0, result, 9)
    End Sub

    <Fact>
    Public Sub CloneAfterAFormulaWithBadSyntax()
        Dim calc As New Calculator
        Dim result As Double, err As String = ""
        Assert.True(calc.CalculateFormula("1+1", False, 0, False, result, err))
        Assert.False(calc.CalculateFormula("(1)+(2)*/3", False, 0, False, result, err))
        Assert.NotNull(calc.Clone())
    End Sub

    <Fact>
    Public Sub ShiftDoubleClickOnATextBoxOpensTheCalculatorAndWritesItsResult()
        Dim model = CoreFixture.NewModel()
        ' The Length unit combo on the calculator should then show mm, as checked at the end.
        model.CurrentDisplayUnitSet(cDisplayUnit.eType.Length).Length = cUnits.eLength.mm
        ' The box is tagged as a length field, and its text 100 is what the calculator opens with
        ' as its formula.
        Dim box As New TextBox With {.Tag = "Length", .Text = "100"}
        Dim formulaShown As String = "", lengthUnit As String = ""
        ' The script acts as the user on the calculator form: it records what the form opened
        ' with, then replaces the formula with 2*SQR(16) = 8, presses Calculate and then OK.
        Using dialog = DialogScript.For(Of fCalculator)(
            Sub(f)
                Dim formula = DirectCast(f.Controls.Find("txtFormula", True)(0), TextBox)
                formulaShown = formula.Text
                lengthUnit = f.Controls.Find("cboLengthUnit", True)(0).Text
                formula.Text = "2*SQR(16)"
                DirectCast(f.Controls.Find("cmdCalculate", True)(0), Button).PerformClick()
                DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
            End Sub)
            ' The form's double-click handler has seen Shift held down (SkipShiftKeyDownCheck).
            Assert.True(fFormBase.TextBoxDoubleClickShared(model, box, True))
            dialog.Check()
        End Using
        Assert.Equal("100", formulaShown)
        Assert.Equal(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.mm, False), lengthUnit)
        ' The value from the OK button is written back into the box.
        Assert.Equal(8.0, CDbl(box.Text), 9)
    End Sub

    <Fact>
    Public Sub PercentageFormatWritesBackThePlainValue()
        Dim model = CoreFixture.NewModel()
        Dim box As New TextBox With {.Tag = "Length", .Text = "1"}
        Using dialog = DialogScript.For(Of fCalculator)(
            Sub(f)
                ' Selects the third format entry, under which 1/8 is shown as the "12.50%" the
                ' message answer below expects.
                DirectCast(f.Controls.Find("cboFormat", True)(0), ComboBox).SelectedIndex = 2
                f.Controls.Find("txtFormula", True)(0).Text = "1/8"
                DirectCast(f.Controls.Find("cmdCalculate", True)(0), Button).PerformClick()
                DirectCast(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
            End Sub)
            ' Answers the error box that an OK refusing "12.50%" would show.
            Using answer As New MessageBoxAnswer("OK")
                Assert.True(fFormBase.TextBoxDoubleClickShared(model, box, True))
            End Using
            dialog.Check()
        End Using
        ' The box receives 0.125, the plain value, not the 12.5 of the percentage display.
        Assert.Equal(0.125, CDbl(box.Text), 9)
    End Sub
End Class
