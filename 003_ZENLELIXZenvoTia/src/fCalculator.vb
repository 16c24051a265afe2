'---------------------------------------------------------------------------------------
' Namespace: ZENLELIX.ZenvoTia
' Class:     fCalculator
'---------------------------------------------------------------------------------------
'
' Summary of fCalculator:
'   Calculator class.
'
'---------------------------------------------------------------------------------------

#Region "Imports statements"

Imports System.Windows.Forms

#End Region  'Imports statements

''' <summary>
''' Runs a formula calculator dialog. The typed formula is evaluated by
''' xApplication.Calculator.CalculateFormula, the double it yields is kept in Result and shown
''' through FormatResult, and OK hands the result back through xApplication.Calculator.Settings.
''' That Settings object is the state shared with the rest of the program: Load reads the units,
''' panel visibility, saved format choices, starting input and memory texts from it, and cmdOK_Click
''' writes them back before DoFormOK. Unit handling runs in a fixed order: SetCalculatorUnits
''' chooses CalculatorUnits, Load divides the incoming value by the factor ConvertUnits derives, and
''' OK multiplies the result by that factor. The View, Edit, Angles and Close menus are built in
''' code by SetupMenuStrip, and the View items toggle three optional group boxes whose layout
''' SetFormSize recomputes after each change.
''' </summary>
Public Class fCalculator
  Inherits fFormBase

  ''' <summary>
  ''' Holds the last value produced by CalculateFormula, before any formatting or unit conversion.
  ''' cmdOK_Click reads it for the percentage format, where txtResult shows the value times 100 with
  ''' a trailing "%". The Clear Result and Clear All items reset it to 0.
  ''' </summary>
  Private Result As Double

#Region "Contructor"
  ''' <summary>
  ''' The model is handed to fFormBase, and later code reads Model and checks it for Nothing before
  ''' use. SetupMenuStrip must run after InitializeComponent because it adds the strip to the form's
  ''' Controls, and Load relies on the menu items it creates, such as DegreesToolStripMenuItem.
  ''' </summary>
  Public Sub New(ByVal model As cModel)
    MyBase.New(model)

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

    ' Create the menus & shortcut keys
    SetupMenuStrip()
  End Sub
#End Region 'Contructor

#Region "Overrides"
#Region "Me_KeyPress"
  ''' <summary>
  ''' Handles Enter at form level: when the formula box inside GroupBoxCalculate has focus,
  ''' character 13 runs the same calculation as the Calculate button. txtFormula_KeyPress also
  ''' reacts to Enter in that box and marks the key handled. The box is found by its control name,
  ''' so renaming txtFormula in the designer breaks this lookup.
  ''' </summary>
  Protected Overrides Sub Me_KeyPress(ByVal EventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
    'Tests for Enter key stroke -----------------------------------------
    If Me.GroupBoxCalculate.Controls("txtFormula").Focused And e.KeyChar = Chr(13) Then
      ' A fresh EventArgs is passed because cmdCalculate_Click uses neither of its arguments.
      cmdCalculate_Click(EventSender, New System.EventArgs())
    End If
  End Sub
#End Region  'Me_KeyPress
#End Region 'Overrides

#Region "Load"
  '----------------------------------------------------------------------------------------
  ' Form Load
  '----------------------------------------------------------------------------------------
  Public Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' The explicit Left and Top set after SetFormSize replace this placement once the final height
    ' is known.
    Me.CenterForm(False, False)

    SetHelpExternal()

    ' Marks the calculator as open in the shared settings; cmdOK_Click and cmdCancel_Click both
    ' clear the flag again before closing.
    xApplication.Calculator.Settings.CalculatorIsRunning = True

    ' Degrees is the default angle mode, and the saved choice below replaces it only when
    ' CalculatorDefaultsSaved is set. cmdCalculate_Click reads DegreesToolStripMenuItem.Checked,
    ' so the pair must not end up both checked or both clear.
    DegreesToolStripMenuItem.Checked = True
    RadiansToolStripMenuItem.Checked = False

    ' The format and decimal lists must be filled before the saved indices are applied further
    ' down; otherwise assigning SelectedIndex would be out of range. InitializeFunctions selects
    ' the first category, which in turn fills cboFunction and its help text through the
    ' SelectedIndexChanged handlers.
    InitializeFormats()
    InitializeFunctions()

    ' Each optional group box and its View menu check mark follow the same persisted flag, and
    ' SetFormSize then reads those flags to stack the visible boxes.
    GroupBoxFormat.Visible = xApplication.Calculator.Settings.FormatShowing
    FormatToolStripMenuItem.Checked = xApplication.Calculator.Settings.FormatShowing

    GroupBoxFunction.Visible = xApplication.Calculator.Settings.FunctionShowing
    FunctionsToolStripMenuItem.Checked = xApplication.Calculator.Settings.FunctionShowing

    GroupBoxMemory.Visible = xApplication.Calculator.Settings.MemoryShowing
    MemoryToolStripMenuItem.Checked = xApplication.Calculator.Settings.MemoryShowing

    SetFormSize()

    ' Centres the form horizontally in the working area and puts its top at a fifth of the area's
    ' height. For example, a 1920 by 1040 working area and a 600 pixel wide form give Left 660 and
    ' Top 208.
    Me.Left = (My.Computer.Screen.WorkingArea.Width - Me.Width) / 2
    Me.Top = 0.2 * My.Computer.Screen.WorkingArea.Height

    ' Length choices are the five plain units; the three area-per-length entries are appended only
    ' for the RebarAreasOverL unit type. Units are mapped back by comparing display text, so these
    ' entries must produce exactly the texts matched in SetCboLengthUnit and cmdOK_Click.
    cboLengthUnit.Items.Clear()
    cboLengthUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.inch, False))
    cboLengthUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.ft, False))
    cboLengthUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.mm, False))
    cboLengthUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.cm, False))
    cboLengthUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.m, False))
    If xApplication.Calculator.Settings.CalculatorUnitType = cDisplayUnit.eType.RebarAreasOverL Then
      cboLengthUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.in2Overft, False))
      cboLengthUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.mm2Overm, False))
      cboLengthUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.cm2Overm, False))
    End If

    ' The force and temperature lists follow the same text-matching rule, checked against
    ' SetCboForceUnit, SetCboTemperatureUnit and cmdOK_Click.
    cboForceUnit.Items.Clear()
    cboForceUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.lb, False))
    cboForceUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kip, False))
    cboForceUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.N, False))
    cboForceUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kN, False))
    cboForceUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kgf, False))
    cboForceUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.tonf, False))

    cboTemperatureUnit.Items.Clear()
    cboTemperatureUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.F, False))
    cboTemperatureUnit.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.C, False))

    ' CalculatorUnits must be chosen before the combo boxes below are set from it.
    SetCalculatorUnits()

    With xApplication.Calculator.Settings
      ' A special area-per-length unit is restored only for RebarAreasOverL; otherwise the plain
      ' unit is shown, with inch, lb and F used whenever the stored part is NotApplicable.
      ' Assigning Text can select a list entry and so raise cboUnits_SelectedIndexChanged, which
      ' writes the chosen unit back into CalculatorUnits.
      If .CalculatorUnitType = cDisplayUnit.eType.RebarAreasOverL And .LengthUnitSpecial <> cDisplayUnit.eLengthSpecial.NotApplicable Then
        cboLengthUnit.Text = cEnumTypeConverter.GetEnumDescription(.LengthUnitSpecial, False)
      ElseIf .CalculatorUnits.Length = cUnits.eLength.NotApplicable Then
        cboLengthUnit.Text = cEnumTypeConverter.GetEnumDescription(cUnits.eLength.inch, False)
      Else
        cboLengthUnit.Text = cEnumTypeConverter.GetEnumDescription(.CalculatorUnits.Length, False)
      End If

      If .CalculatorUnits.Force = cUnits.eForce.NotApplicable Then
        cboForceUnit.Text = cEnumTypeConverter.GetEnumDescription(cUnits.eForce.lb, False)
      Else
        cboForceUnit.Text = cEnumTypeConverter.GetEnumDescription(.CalculatorUnits.Force, False)
      End If

      If .CalculatorUnits.Temperature = cUnits.eTemperature.NotApplicable Then
        cboTemperatureUnit.Text = cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.F, False)
      Else
        cboTemperatureUnit.Text = cEnumTypeConverter.GetEnumDescription(.CalculatorUnits.Temperature, False)
      End If
    End With

    ' Hides the unit combos that the current unit type does not use and restacks the rest. This
    ' needs the lists already filled.
    SetCboUnitVisibility()

    With xApplication.Calculator.Settings
      If .CalculatorDefaultsSaved Then
        ' Saved choices are applied only after OK has been pressed at least once. The stored
        ' eFormat value is used directly as a list index, so this relies on InitializeFormats
        ' adding the four formats in the enum's order. CalculatorDecimals is the index of the
        ' decimals list, which equals the decimal count.
        cboFormat.SelectedIndex = .CalculatorFormat
        cboDecimal.SelectedIndex = .CalculatorDecimals
        chkThousands.Checked = .CalculatorThousands

        If .CalculatorInDegrees Then
          DegreesToolStripMenuItem.Checked = True
          RadiansToolStripMenuItem.Checked = False
        Else
          DegreesToolStripMenuItem.Checked = False
          RadiansToolStripMenuItem.Checked = True
        End If
      End If
    End With

    ' The caption names the angle mode, so it is built after the saved angle choice has been
    ' applied.
    SetGroupBoxCalculateCaption()

    ' Rescales CalculatorInput before it is shown. For ordinary unit types this divides by the
    ' conversion factor, and cmdOK_Click later multiplies the result by it: with a factor of 12,
    ' an input of 24 appears as 2.
    ConvertUnits(False)
    txtFormula.Text = xApplication.Calculator.Settings.CalculatorInput

    If Len(txtFormula.Text) >= 1 Then
      txtFormula.SelectionStart = 0
      txtFormula.SelectionLength = Len(txtFormula.Text)
    End If

    ' Memory texts get back into the settings only through OK, so memory edits made before a
    ' Cancel are lost.
    txtMemory1.Text = xApplication.Calculator.Settings.Memory1
    txtMemory2.Text = xApplication.Calculator.Settings.Memory2

    ' txtResult_TextChanged enables Copy Result again as soon as a non-blank result appears.
    CopyResultToolStripMenuItem.Enabled = False

    ' Leaves the caret after the last character with nothing selected, so typing appends to the
    ' restored input.
    txtFormula.Focus()
    txtFormula.Select(Len(txtFormula.Text), 0)
  End Sub
#End Region  'Load

#Region "Buttons"
#Region "cmdOK"
  ''' <summary>
  ''' Returns the result and saves the dialog's choices. The order matters: CalculatorUnits is
  ''' rewritten from the combo boxes before ConvertUnits(True), because ConvertUnits builds its
  ''' factor against CalculatorUnits. Every step writes to the shared settings before DoFormOK
  ''' closes the form.
  ''' </summary>
  Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
    Dim ErrMsg As String
    Dim SelectedUnit As String

    ' Pressing OK without calculating first evaluates the formula now, so the returned value
    ' matches the formula box.
    If txtResult.Text = "" Then
      cmdCalculate_Click(sender, New System.EventArgs)
    End If

    ' The box is still empty only if the calculation produced no text. In that case the empty
    ' string is returned as the result and unit conversion is skipped, but format, decimals, angle
    ' mode and memory are still saved below.
    If txtResult.Text = "" Then
      xApplication.Calculator.Settings.CalculatorResult = txtResult.Text
    Else
      ' Error text from cmdCalculate_Click starts with "#Err" and fails IsNumeric, so it reaches
      ' the message branch and the dialog stays open. In percentage format, shown text such as
      ' "12.50%" is accepted once the trailing % is removed.
      If IsNumeric(txtResult.Text) OrElse (cboFormat.SelectedIndex = 2 AndAlso IsNumeric(txtResult.Text.TrimEnd("%"c))) Then
        If cboFormat.SelectedIndex = 2 Then
          ' The percentage text is the value times 100, rounded to the chosen decimals, so the
          ' unrounded Result is stored instead. The "R" format gives a string that parses back to
          ' the same double.
          xApplication.Calculator.Settings.CalculatorResult = Result.ToString("R")
        Else
          xApplication.Calculator.Settings.CalculatorResult = txtResult.Text
        End If

        ' Each combo's display text is matched against the enum descriptions to recover the unit.
        ' Text that matches no case leaves the stored unit unchanged.
        SelectedUnit = cboLengthUnit.Text
        Select Case SelectedUnit
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.inch, False)
            xApplication.Calculator.Settings.CalculatorUnits.Length = cUnits.eLength.inch
            xApplication.Calculator.Settings.LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.ft, False)
            xApplication.Calculator.Settings.CalculatorUnits.Length = cUnits.eLength.ft
            xApplication.Calculator.Settings.LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.mm, False)
            xApplication.Calculator.Settings.CalculatorUnits.Length = cUnits.eLength.mm
            xApplication.Calculator.Settings.LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.cm, False)
            xApplication.Calculator.Settings.CalculatorUnits.Length = cUnits.eLength.cm
            xApplication.Calculator.Settings.LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.m, False)
            xApplication.Calculator.Settings.CalculatorUnits.Length = cUnits.eLength.m
            xApplication.Calculator.Settings.LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable

          ' Area-per-length choices store their base length unit together with the special flag:
          ' mm2Overm keeps Length = mm and LengthUnitSpecial = mm2Overm. Plain choices reset the
          ' flag to NotApplicable.
          Case cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.in2Overft, False)
            xApplication.Calculator.Settings.CalculatorUnits.Length = cUnits.eLength.inch
            xApplication.Calculator.Settings.LengthUnitSpecial = cDisplayUnit.eLengthSpecial.in2Overft
          Case cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.mm2Overm, False)
            xApplication.Calculator.Settings.CalculatorUnits.Length = cUnits.eLength.mm
            xApplication.Calculator.Settings.LengthUnitSpecial = cDisplayUnit.eLengthSpecial.mm2Overm
          Case cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.cm2Overm, False)
            xApplication.Calculator.Settings.CalculatorUnits.Length = cUnits.eLength.cm
            xApplication.Calculator.Settings.LengthUnitSpecial = cDisplayUnit.eLengthSpecial.cm2Overm
        End Select

        SelectedUnit = cboForceUnit.Text
        Select Case SelectedUnit
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.lb, False)
            xApplication.Calculator.Settings.CalculatorUnits.Force = cUnits.eForce.lb
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kip, False)
            xApplication.Calculator.Settings.CalculatorUnits.Force = cUnits.eForce.kip
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.N, False)
            xApplication.Calculator.Settings.CalculatorUnits.Force = cUnits.eForce.N
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kN, False)
            xApplication.Calculator.Settings.CalculatorUnits.Force = cUnits.eForce.kN
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kgf, False)
            xApplication.Calculator.Settings.CalculatorUnits.Force = cUnits.eForce.kgf
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.tonf, False)
            xApplication.Calculator.Settings.CalculatorUnits.Force = cUnits.eForce.tonf
        End Select

        SelectedUnit = cboTemperatureUnit.Text
        Select Case SelectedUnit
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.F, False)
            xApplication.Calculator.Settings.CalculatorUnits.Temperature = cUnits.eTemperature.F
          Case cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.C, False)
            xApplication.Calculator.Settings.CalculatorUnits.Temperature = cUnits.eTemperature.C
        End Select

        ' CalculatorResult currently holds the text shown in txtResult, or the unscaled value for
        ' the percentage format. This call converts it into the caller's units and formats it again.
        ConvertUnits(True)
        ' A percentage is returned as the plain value it shows, e.g. "12.50%" as 0.125.
        With xApplication.Calculator.Settings
          ' The IsNumeric test keeps error text such as "#Err: Formatting error" from ConvertUnits
          ' as it is, instead of trying to divide it.
          If cboFormat.SelectedIndex = 2 AndAlso IsNumeric(.CalculatorResult.TrimEnd("%"c)) Then .CalculatorResult = CStr(CDbl(.CalculatorResult.TrimEnd("%"c)) / 100)
        End With
      Else
        ' A non-numeric result saves nothing and leaves the dialog open, so the formula can be
        ' corrected.
        ErrMsg = "There is an error in the calculated formula!"
        cPgmMsgBox.Display(ErrMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "", False)
        Exit Sub
      End If
    End If

    ' The format is recovered from the list text rather than from the index; text that matches
    ' nothing leaves CalculatorFormat as it was.
    SelectedUnit = cboFormat.Text
    Select Case SelectedUnit
      Case cEnumTypeConverter.GetEnumDescription(Calculator.eFormat.General, False)
        xApplication.Calculator.Settings.CalculatorFormat = Calculator.eFormat.General
      Case cEnumTypeConverter.GetEnumDescription(Calculator.eFormat.Number, False)
        xApplication.Calculator.Settings.CalculatorFormat = Calculator.eFormat.Number
      Case cEnumTypeConverter.GetEnumDescription(Calculator.eFormat.Percentage, False)
        xApplication.Calculator.Settings.CalculatorFormat = Calculator.eFormat.Percentage
      Case cEnumTypeConverter.GetEnumDescription(Calculator.eFormat.Scientific, False)
        xApplication.Calculator.Settings.CalculatorFormat = Calculator.eFormat.Scientific
    End Select

    ' Decimals are stored as the list index, which is the decimal count because the list holds 0
    ' to 14 in order.
    xApplication.Calculator.Settings.CalculatorDecimals = cboDecimal.SelectedIndex
    xApplication.Calculator.Settings.CalculatorThousands = chkThousands.Checked
    xApplication.Calculator.Settings.CalculatorInDegrees = DegreesToolStripMenuItem.Checked
    ' Setting this flag makes the next Load restore format, decimals, thousands separator and
    ' angle mode.
    xApplication.Calculator.Settings.CalculatorDefaultsSaved = True

    ' PreviousCalculatorUnits is the second choice in SetCalculatorUnits, used next time when the
    ' interactive column units are all NotApplicable.
    xApplication.Calculator.Settings.PreviousCalculatorUnits = xApplication.Calculator.Settings.CalculatorUnits.Clone
    xApplication.Calculator.Settings.Memory1 = txtMemory1.Text
    xApplication.Calculator.Settings.Memory2 = txtMemory2.Text
    ' The running flag is cleared before DoFormOK closes the form.
    xApplication.Calculator.Settings.CalculatorIsRunning = False

    Call DoFormOK()
  End Sub
#End Region  'cmdOK

#Region "cmdCancel"
  ''' <summary>
  ''' Closes without writing result, units, format or memory. Panel visibility changed through the
  ''' View menu stays changed, because those handlers write the settings immediately.
  ''' </summary>
  Public Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    xApplication.Calculator.Settings.CalculatorIsRunning = False
    Call DoFormCancelled()
  End Sub
#End Region  'cmdCancel

#Region "cmdCalculate"
  ''' <summary>
  ''' Evaluates the formula with the angle mode taken from the Degrees menu item, then puts either
  ''' the formatted value or an error text into txtResult. Enter in the formula box, the form
  ''' KeyPress override and cmdOK_Click all reuse this handler.
  ''' </summary>
  Private Sub cmdCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCalculate.Click
    Dim sErr As String
    Dim FResult As String

    sErr = ""
    FResult = ""

    ' On success the computed value is in the Result field, which cmdOK_Click reads again for the
    ' percentage format; on failure sErr carries the reason.
    If xApplication.Calculator.CalculateFormula(txtFormula.Text, DegreesToolStripMenuItem.Checked, 0, True, Result, sErr) Then
      ' When formatting fails, the result box gets an error text that cmdOK_Click rejects through
      ' IsNumeric.
      If FormatResult(Result, FResult) Then
        txtResult.Text = FResult
      Else
        txtResult.Text = cI18N.GT("#Err: Formatting error", "fCalculator")
      End If
    Else
      ' The error text does not parse as a number, so OK refuses it until the formula is
      ' corrected.
      txtResult.Text = cI18N.GT("#Err: ", "fCalculator") & sErr
      Beep()
    End If
  End Sub
#End Region  'cmdCalculate

#Region "cmdRecall"
  ''' <summary>
  ''' Both Recall buttons share this handler, and the sender picks the memory box. The memory text
  ''' replaces the current selection in the formula, or is inserted at the caret when nothing is
  ''' selected.
  ''' </summary>
  Private Sub cmdRecall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRecall1.Click, cmdRecall2.Click
    Dim msg As String
    Dim CursorLocation As Integer
    Dim SelectionLength As Integer

    Dim BeforeText As String
    Dim AfterText As String
    Dim MemoryText As String

    ' This new TextBox stays in use only if the sender is neither Recall button; its empty text
    ' then ends the handler at the check below.
    Dim memoryBox As New TextBox

    BeforeText = ""
    MemoryText = ""
    AfterText = ""

    If sender.Equals(cmdRecall1) Then
      memoryBox = txtMemory1
    ElseIf sender.Equals(cmdRecall2) Then
      memoryBox = txtMemory2
    End If

    '"Recall 1" can not be done if there is nothing in Memory1
    If memoryBox.Text = "" Then
      msg = "There is nothing in Memory1!"
      cPgmMsgBox.Display(msg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "", False)
      Exit Sub
    End If

    MemoryText = memoryBox.Text

    ' Splices around the selection with 1-based Mid. For the formula "2*x+1" with SelectionStart 2
    ' and SelectionLength 1, BeforeText is "2*" and AfterText is Mid(text, 4, 2) = "+1", so
    ' recalling "3.5" gives "2*3.5+1".
    CursorLocation = txtFormula.SelectionStart
    SelectionLength = txtFormula.SelectionLength
    BeforeText = Mid(txtFormula.Text, 1, CursorLocation)
    AfterText = Mid(txtFormula.Text, CursorLocation + SelectionLength + 1, Len(txtFormula.Text) - CursorLocation - SelectionLength)

    txtFormula.Text = BeforeText & MemoryText & AfterText

    txtFormula.Focus()
    ' The caret goes right after the inserted text, which is position 5 in the example above.
    txtFormula.SelectionStart = Len(BeforeText & MemoryText)
    txtFormula.SelectionLength = 0
  End Sub
#End Region  'cmdRecall

#Region "cmdMemory"
  ''' <summary>
  ''' Stores the displayed result text as it is, including any thousands separators, % sign or error
  ''' text. An empty result box leaves the memory unchanged.
  ''' </summary>
  Private Sub cmdMemory1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMemory1.Click
    If txtResult.Text = "" Then
      Exit Sub
    End If
    txtMemory1.Text = txtResult.Text
  End Sub

  ''' <summary>
  ''' The second memory follows the same rule.
  ''' </summary>
  Private Sub cmdMemory2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMemory2.Click
    If txtResult.Text = "" Then
      Exit Sub
    End If
    txtMemory2.Text = txtResult.Text
  End Sub
#End Region  'cmdMemory

#Region "cmdInsert"
  ''' <summary>
  ''' Inserts the selected function template in place of the formula's selection, using the same
  ''' splice as cmdRecall_Click.
  ''' </summary>
  Private Sub cmdInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInsert.Click
    Dim CursorLocation As Integer
    Dim SelectionLength As Integer

    Dim BeforeText As String
    Dim AfterText As String

    CursorLocation = txtFormula.SelectionStart
    SelectionLength = txtFormula.SelectionLength
    BeforeText = Mid(txtFormula.Text, 1, CursorLocation)

    AfterText = Mid$(txtFormula.Text, CursorLocation + SelectionLength + 1, Len(txtFormula.Text) - CursorLocation - SelectionLength)
    txtFormula.Text = BeforeText & cboFunction.SelectedItem.ToString & AfterText

    txtFormula.Focus()
    ' Steps back two characters so the caret lands inside the parentheses. Inserting "SQR( )" into
    ' an empty formula gives length 6, so the caret ends at 4, just after "(".
    txtFormula.SelectionStart = Len(BeforeText & cboFunction.SelectedItem.ToString) - 2
    txtFormula.SelectionLength = 0
  End Sub
#End Region  'cmdInsert


#Region "btnUnitsClicked"
  ''' <summary>
  ''' Runs when any of the three unit combos changes. If the formula is a plain number, it is
  ''' rescaled by the factor between the combo selection and CalculatorUnits, which still holds the
  ''' previous choice; only then is the new choice recorded. That order matters because ConvertUnits
  ''' reads CalculatorUnits as the old units. Formulas that are expressions are not rescaled, and
  ''' only the unit is recorded.
  ''' </summary>
  Private Sub cboUnits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLengthUnit.SelectedIndexChanged, cboForceUnit.SelectedIndexChanged, cboTemperatureUnit.SelectedIndexChanged
    Call ToolTipComboBox(ToolTip1, sender)

    With xApplication.Calculator.Settings
      If IsNumeric(txtFormula.Text) Then
        ' UnitsBoxWasClicked makes ConvertUnits take its source units from the combo boxes and
        ' multiply CalculatorInput by the factor. The flag is cleared right after, so later calls
        ' use the normal path.
        .UnitsBoxWasClicked = True
        .CalculatorInput = xMath.CDblX(txtFormula.Text)
        Call ConvertUnits(False)
        txtFormula.Text = .CalculatorInput
        .UnitsBoxWasClicked = False
      End If

      ' Only the combo that raised the event writes its unit back. SetCboLengthUnit also updates
      ' LengthUnitSpecial through its second ByRef argument.
      If sender.Equals(cboLengthUnit) Then
        SetCboLengthUnit(.CalculatorUnits.Length, .LengthUnitSpecial)
      ElseIf sender.Equals(cboForceUnit) Then
        SetCboForceUnit(.CalculatorUnits.Force)
      ElseIf sender.Equals(cboTemperatureUnit) Then
        SetCboTemperatureUnit(.CalculatorUnits.Temperature)
      End If
    End With
  End Sub
#End Region  'btnUnitsClicked

#Region "cboType"
  ''' <summary>
  ''' Fills the function list for the chosen category. The case numbers follow the order in which
  ''' InitializeFunctions adds the categories. Within each case, the item order must match the
  ''' function indices in cboFunction_SelectedIndexChanged, which picks the help text by position.
  ''' </summary>
  Private Sub cboType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboType.SelectedIndexChanged

    Call ToolTipComboBox(ToolTip1, sender)

    Select Case cboType.SelectedIndex
      Case 0 'Basic Math"
        cboFunction.Items.Clear()
        cboFunction.Items.Add("ABS( )")
        cboFunction.Items.Add("EVEN( )")
        cboFunction.Items.Add("EXP( )")
        cboFunction.Items.Add("FACT( )")
        cboFunction.Items.Add("LOG10( )")
        cboFunction.Items.Add("LN( )")
        cboFunction.Items.Add("M1( )")
        cboFunction.Items.Add("M2( )")
        cboFunction.Items.Add("MOD( )")
        cboFunction.Items.Add("ODD( )")
        cboFunction.Items.Add("PI()")
        cboFunction.Items.Add("RNDDN( )")
        cboFunction.Items.Add("RNDUP( )")
        cboFunction.Items.Add("SQR( )")
        cboFunction.Items.Add("TRUNC( )")
        ' Selecting the first template raises cboFunction_SelectedIndexChanged, so the help box is
        ' refreshed for the new list.
        cboFunction.SelectedIndex = 0
      Case 1 'Trigonometry"
        cboFunction.Items.Clear()
        cboFunction.Items.Add("SIN( )")
        cboFunction.Items.Add("COS( )")
        cboFunction.Items.Add("TAN( )")
        cboFunction.Items.Add("SEC( )")
        cboFunction.Items.Add("CSC( )")
        cboFunction.Items.Add("COT( )")
        cboFunction.Items.Add("ASIN( )")
        cboFunction.Items.Add("ACOS( )")
        cboFunction.Items.Add("ATAN( )")
        cboFunction.Items.Add("ASEC( )")
        cboFunction.Items.Add("ACSC( )")
        cboFunction.Items.Add("ACOT( )")
        cboFunction.SelectedIndex = 0
      Case 2 'Length Conversions
        cboFunction.Items.Clear()
        cboFunction.Items.Add("IN2FT( )")
        cboFunction.Items.Add("IN2MM( )")
        cboFunction.Items.Add("IN2CM( )")
        cboFunction.Items.Add("IN2M( )")
        cboFunction.Items.Add("FT2IN( )")
        cboFunction.Items.Add("FT2MM( )")
        cboFunction.Items.Add("FT2CM( )")
        cboFunction.Items.Add("FT2M( )")
        cboFunction.Items.Add("MM2IN( )")
        cboFunction.Items.Add("MM2FT( )")
        cboFunction.Items.Add("MM2CM( )")
        cboFunction.Items.Add("MM2M( )")
        cboFunction.Items.Add("CM2IN( )")
        cboFunction.Items.Add("CM2FT( )")
        cboFunction.Items.Add("CM2MM( )")
        cboFunction.Items.Add("CM2M( )")
        cboFunction.Items.Add("M2IN( )")
        cboFunction.Items.Add("M2FT( )")
        cboFunction.Items.Add("M2MM( )")
        cboFunction.Items.Add("M2CM( )")
        cboFunction.SelectedIndex = 0
      Case 3 'Force Conversions
        cboFunction.Items.Clear()
        cboFunction.Items.Add("LB2K( )")
        cboFunction.Items.Add("LB2N( )")
        cboFunction.Items.Add("LB2KN( )")
        cboFunction.Items.Add("LB2KGF( )")
        cboFunction.Items.Add("LB2MT( )")
        cboFunction.Items.Add("K2LB( )")
        cboFunction.Items.Add("K2N( )")
        cboFunction.Items.Add("K2KN( )")
        cboFunction.Items.Add("K2KGF( )")
        cboFunction.Items.Add("K2MT( )")
        cboFunction.Items.Add("N2LB( )")
        cboFunction.Items.Add("N2K( )")
        cboFunction.Items.Add("N2KN( )")
        cboFunction.Items.Add("N2KGF( )")
        cboFunction.Items.Add("N2MT( )")
        cboFunction.Items.Add("KN2LB( )")
        cboFunction.Items.Add("KN2K( )")
        cboFunction.Items.Add("KN2N( )")
        cboFunction.Items.Add("KN2KGF( )")
        cboFunction.Items.Add("KN2MT( )")
        cboFunction.Items.Add("KGF2LB( )")
        cboFunction.Items.Add("KGF2K( )")
        cboFunction.Items.Add("KGF2N( )")
        cboFunction.Items.Add("KGF2KN( )")
        cboFunction.Items.Add("KGF2MT( )")
        cboFunction.Items.Add("MT2LB( )")
        cboFunction.Items.Add("MT2K( )")
        cboFunction.Items.Add("MT2N( )")
        cboFunction.Items.Add("MT2KN( )")
        cboFunction.Items.Add("MT2KGF( )")
        cboFunction.SelectedIndex = 0
      Case 4 'Temp Conversions
        cboFunction.Items.Clear()
        cboFunction.Items.Add("F2C( )")
        cboFunction.Items.Add("C2F( )")
        cboFunction.Items.Add("DF2DC( )")
        cboFunction.Items.Add("DC2DF( )")
        cboFunction.SelectedIndex = 0
      Case 5 'Angle Conversions"
        cboFunction.Items.Clear()
        cboFunction.Items.Add("D2R( )")
        cboFunction.Items.Add("R2D( )")
        cboFunction.SelectedIndex = 0
      Case 6 'Hyperbolic Trigonometry"
        cboFunction.Items.Clear()
        cboFunction.Items.Add("HSIN( )")
        cboFunction.Items.Add("HCOS( )")
        cboFunction.Items.Add("HTAN( )")
        cboFunction.Items.Add("HSEC( )")
        cboFunction.Items.Add("HCSC( )")
        cboFunction.Items.Add("HCOT( )")
        cboFunction.Items.Add("AHSIN( )")
        cboFunction.Items.Add("AHCOS( )")
        cboFunction.Items.Add("AHTAN( )")
        cboFunction.Items.Add("AHSEC( )")
        cboFunction.Items.Add("AHCSC( )")
        cboFunction.Items.Add("AHCOT( )")
        cboFunction.SelectedIndex = 0
    End Select

  End Sub
#End Region  'cboType

#Region "cboFunction"
  ''' <summary>
  ''' Shows help for the selected function, chosen by the pair of category index and function index.
  ''' M2, and any index without a case, leave the help box empty.
  ''' </summary>
  Private Sub cboFunction_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFunction.SelectedIndexChanged
    Dim msg As String = ""
    Dim HelpMsg As String = ""

    ToolTipComboBox(ToolTip1, sender)

    Select Case cboType.SelectedIndex
      Case 0 'Basic Math"
        Select Case cboFunction.SelectedIndex
          Case 0 'Abs
            msg = "Returns the absolute value of a number." & ControlChars.CrLf
            msg &= "Example:  ABS(-3.4) = 3.4"
          Case 1 'Even
            msg = "Rounds up (away from zero) to the nearest even integer." & ControlChars.CrLf
            msg &= "Example:  EVEN(2.6) = 4"
          Case 2 'Exp
            msg = "Returns e (the base of natural logarithms equal to "
            msg &= "approximately 2.718282.) raised to a power." & ControlChars.CrLf
            msg &= "Example:  EXP(2.5) = 12.1825"
          Case 3 'Fact
            msg = "Returns the factorial of a number between 0 and 170, inclusive." & ControlChars.CrLf
            msg &= "Example:  FACT(4) = 24"
          Case 4 'Log
            msg = "Returns the logarithm base 10 of a number." & ControlChars.CrLf
            msg &= "Example:  LOG(1.5) = 0.1761"
          Case 5 'LN
            msg = "Returns the natural logarithm (logarithm base e) of a number." & ControlChars.CrLf
            msg &= "Example:  LN(1.5) = 0.4055"
          Case 6 'M1
            msg = "Returns the contents of Memory 1. Do not put anything in the parenthesis." & ControlChars.CrLf
          Case 7 'M2
            ' no help for M2
          Case 8 'Mod
            msg = "Converts numbers to integers, divides two integers and returns the remainder." & ControlChars.CrLf
            msg &= "Example:  10MOD(3) = 1"
          Case 9 'Odd
            msg = "Rounds up (away from zero) to the nearest odd integer." & ControlChars.CrLf
            msg &= "Example:  ODD(3.2) = 5"
          Case 10 'PI
            msg = "Returns the constant System.Math.PI. Do not put anything in the parenthesis." & ControlChars.CrLf
            msg &= "Example:  PI() = 3.14159265358979"
          Case 11 'RNDDN
            msg = "Rounds a number down to an integer, toward zero." & ControlChars.CrLf
            msg &= "Example:  RNDDN(3.2) = 3"
          Case 12 'RNDUP
            msg = "Rounds a number uo to an integer, away from zero." & ControlChars.CrLf
            msg &= "Example:  RNDUP(3.2) = 4"
          Case 13 'SQR
            msg = "Returns the square root of a number." & ControlChars.CrLf
            msg &= "Example:  SQR(25) = 5"
          Case 14 'Trunc
            msg = "Removes the decimal portion of a number." & ControlChars.CrLf
            msg &= "Example:  TRUNC(-3.227) = -3"
        End Select
      Case 1 'Trigonometry
        Select Case cboFunction.SelectedIndex
          Case 0 'Sin
            msg = "Returns the sine of an angle." & ControlChars.CrLf
            msg &= "Example:  In degrees, SIN(90) = 1"
          Case 1 ' Cos
            msg = "Returns the cosine of an angle." & ControlChars.CrLf
            msg &= "Example:  In degrees, COS(0) = 1"
          Case 2 'Tan
            msg = "Returns the tangent of an angle." & ControlChars.CrLf
            msg &= "Example:  In degrees, TAN(0) = 0"
          Case 3 'Sec
            msg = "Returns the secant of an angle. Returns an error if "
            msg &= "the cosine of the angle is zero." & ControlChars.CrLf
            msg &= "Example:  In degrees, SEC(45) = 1.4142"
          Case 4 ' Csc
            msg = "Returns the cosecant of an angle. Returns an error if "
            msg &= "the sine of the angle is zero." & ControlChars.CrLf
            msg &= "Example:  In degrees, CSC(45) = 1.414"
          Case 5 ' Cot
            msg = "Returns the cotangent of an angle. Returns an error if "
            msg &= "the tangent of the angle is zero." & ControlChars.CrLf
            msg &= "Example:  In degrees, COT(45) = 1"
          Case 6 ' Asin
            msg = "Returns the arcsine of a number whose absolute value is smaller than 1. "
            msg &= "The arcsine is the angle whose sine is number. "
            msg &= "The returned angle is between -90 and 90 degrees. " & ControlChars.CrLf
            msg &= "Example:  In degrees, ASIN(0.5) = 30"
          Case 7 ' Acos
            msg = "Returns the arccosine of a number whose absolute value is smaller than 1. "
            msg &= "The arccosine is the angle whose cosine is number. "
            msg &= "The returned angle is between 0 and 180 degrees. " & ControlChars.CrLf
            msg &= "Example:  In degrees, ACOS(0.5) = 60"
          Case 8 'Atan
            msg = "Returns the arctangent of a number. " & ControlChars.CrLf
            msg &= "The arctangent is the angle whose tangent is number. "
            msg &= "The returned angle is between -90 and 90 degrees. " & ControlChars.CrLf
            msg &= "Example:  In degrees, ATAN(0.5) = 26.565"
          Case 9 ' Asec
            msg = "Returns the arcsecant of a number whose absolute value is greater than 1. "
            msg &= "The arcsecant is the angle whose secant is number. "
            msg &= "The returned angle is between 0 and 180 degrees. " & ControlChars.CrLf
            msg &= "Example:  In degrees, ASEC(1.5) = 48.190"
          Case 10 ' Acsc
            msg = "Returns the arccosecant of a number whose absolute value is greater than 1. "
            msg &= "The arccosecant is the angle whose cosecant is number. "
            msg &= "The returned angle is between -90 and 90 degrees. " & ControlChars.CrLf
            msg &= "Example:  In degrees, ACSC(1.5) = 41.810"
          Case 11 ' Acot 
            msg = "Returns the arccotangent of a number. "
            msg &= "The arccotangent is the angle whose cotangent is number. "
            msg &= "The returned angle is between 0 and 180 degrees. " & ControlChars.CrLf
            msg &= "Example:  In degrees, ACOT(1.5) = 33.690"
        End Select
      Case 2 'Length Conversions
        Select Case cboFunction.SelectedIndex
          Case 0 'IN2FT
            msg = "Converts a length in inches to a length in feet." & ControlChars.CrLf
            msg &= "Example:  IN2FT(12) = 1"
          Case 1 'IN2MM
            msg = "Converts a length in inches to a length in millimeters." & ControlChars.CrLf
            msg &= "Example:  IN2MM(12) = 304.8"
          Case 2 'IN2CM
            msg = "Converts a length in inches to a length in centimeters." & ControlChars.CrLf
            msg &= "Example:  IN2CM(12) = 30.48"
          Case 3 'IN2M
            msg = "Converts a length in inches to a length in meters." & ControlChars.CrLf
            msg &= "Example:  IN2M(12) = .3048"
          Case 4 'FT2IN
            msg = "Converts a length in feet to a length in inches." & ControlChars.CrLf
            msg &= "Example:  FT2IN(1) = 12"
          Case 5 'FT2MM
            msg = "Converts a length in feet to a length in millimeters." & ControlChars.CrLf
            msg &= "Example:  FT2MM(1) = 304.8"
          Case 6 'FT2CM
            msg = "Converts a length in feet to a length in centimeters." & ControlChars.CrLf
            msg &= "Example:  FT2CM(1) = 30.48"
          Case 7 'FT2M
            msg = "Converts a length in feet to a length in meters." & ControlChars.CrLf
            msg &= "Example:  FT2M(1) = 0.3048"
          Case 8 'MM2IN
            msg = "Converts a length in millimeters to a length in inches." & ControlChars.CrLf
            msg &= "Example:  MM2IN(304.8) = 12"
          Case 9 'MM2FT
            msg = "Converts a length in millimeters to a length in feet." & ControlChars.CrLf
            msg &= "Example:  MM2FT(304.8) = 1"
          Case 10 'MM2CM
            msg = "Converts a length in millimeters to a length in centimeters." & ControlChars.CrLf
            msg &= "Example:  MM2CM(304.8) = 30.48"
          Case 11 'MM2M
            msg = "Converts a length in millimeters to a length in meters." & ControlChars.CrLf
            msg &= "Example:  MM2M(304.8) = 0.3048"
          Case 12 'CM2IN
            msg = "Converts a length in centimeters to a length in inches." & ControlChars.CrLf
            msg &= "Example:  CM2IN(30.48) = 12"
          Case 13 'CM2FT
            msg = "Converts a length in centimeters to a length in feet." & ControlChars.CrLf
            msg &= "Example:  CM2FT(30.48) = 1"
          Case 14 'CM2MM
            msg = "Converts a length in centimeters to a length in millimeters." & ControlChars.CrLf
            msg &= "Example:  CM2MM(30.48) = 304.8"
          Case 15 'CM2M()
            msg = "Converts a length in centimeters to a length in meters." & ControlChars.CrLf
            msg &= "Example:  CM2M(30.48) = 0.3048"
          Case 16 'M2IN
            msg = "Converts a length in meters to a length in inches." & ControlChars.CrLf
            msg &= "Example:  M2IN(0.3048) = 12"
          Case 17 'M2FT
            msg = "Converts a length in meters to a length in feet." & ControlChars.CrLf
            msg &= "Example:  M2FT(0.3048) = 1"
          Case 18 'M2MM
            msg = "Converts a length in meters to a length in millimeters." & ControlChars.CrLf
            msg &= "Example:  M2MM(0.3048) = 304.8"
          Case 19 'M2CM
            msg = "Converts a length in meters to a length in centimeters." & ControlChars.CrLf
            msg &= "Example:  M2CM(0.3048) = 30.48"
        End Select
      Case 3 'Force Conversions
        Select Case cboFunction.SelectedIndex
          Case 0 ' LB2K 
            msg = "Converts a force in pounds to a force in kips." & ControlChars.CrLf
            msg &= "Example:  LB2K(1000) = 1"
          Case 1 ' LB2N 
            msg = "Converts a force in pounds to a force in newtons." & ControlChars.CrLf
            msg &= "Example:  LB2N(1000) = 4448.222"
          Case 2 ' LB2KN 
            msg = "Converts a force in pounds to a force in kilonewtons." & ControlChars.CrLf
            msg &= "Example:  LB2KN(1000) = 4.448222"
          Case 3 ' LB2KGF 
            msg = "Converts a force in pounds to a force in kilograms." & ControlChars.CrLf
            msg &= "Example:  LB2KGF(1000) = 453.5924"
          Case 4 ' LB2MT 
            msg = "Converts a force in pounds to a force in metric tons." & ControlChars.CrLf
            msg &= "Example:  LB2MT(1000) = 0.4535924"
          Case 5 ' KIP2LB 
            msg = "Converts a force in kips to a force in pounds." & ControlChars.CrLf
            msg &= "Example:  K2LB(1) = 1000"
          Case 6 ' KIP2N 
            msg = "Converts a force in kips to a force in newtons." & ControlChars.CrLf
            msg &= "Example:  K2N(1) = 4448.222"
          Case 7 ' KIP2KN 
            msg = "Converts a force in kips to a force in kilonewtons." & ControlChars.CrLf
            msg &= "Example:  K2KN(1) = 4.448222"
          Case 8 ' KIP2KGF 
            msg = "Converts a force in kips to a force in kilograms." & ControlChars.CrLf
            msg &= "Example:  K2KGF(1) = 453.5924"
          Case 9 ' KIP2MT 
            msg = "Converts a force in kips to a force in metric tons." & ControlChars.CrLf
            msg &= "Example:  K2MT(1) = 0.4535924"
          Case 10 ' N2LB 
            msg = "Converts a force in newtons to a force in pounds." & ControlChars.CrLf
            msg &= "Example:  N2LB(4448.222) = 1000"
          Case 11 ' N2KIP 
            msg = "Converts a force in newtons to a force in kips." & ControlChars.CrLf
            msg &= "Example:  N2K(4448.222) = 1"
          Case 12 ' N2KN 
            msg = "Converts a force in newtons to a force in kilonewtons." & ControlChars.CrLf
            msg &= "Example:  N2KN(4448.222) = 4.448222"
          Case 13 ' N2KGF 
            msg = "Converts a force in newtons to a force in kilograms." & ControlChars.CrLf
            msg &= "Example:  N2KGF(4448.222) = 453.5924"
          Case 14 ' N2MT 
            msg = "Converts a force in newtons to a force in metric tons." & ControlChars.CrLf
            msg &= "Example:  N2MT(4448.222) = 0.4535924"
          Case 15 ' KN2LB 
            msg = "Converts a force in kilonewtons to a force in pounds." & ControlChars.CrLf
            msg &= "Example:  KN2LB(4.448222) = 1000"
          Case 16 ' KN2K 
            msg = "Converts a force in kilonewtons to a force in kips." & ControlChars.CrLf
            msg &= "Example:  KN2K(4.448222) = 1"
          Case 17 ' KN2N 
            msg = "Converts a force in kilonewtons to a force in newtons." & ControlChars.CrLf
            msg &= "Example:  KN2N(4.448222) = 4448.222"
          Case 18 ' KN2KGF 
            msg = "Converts a force in kilonewtons to a force in kilograms." & ControlChars.CrLf
            msg &= "Example:  KN2KGF(4.448222) = 453.5924"
          Case 19 ' KN2MT 
            msg = "Converts a force in kilonewtons to a force in metric tons." & ControlChars.CrLf
            msg &= "Example:  KN2MT(4.448222) = 0.4535924"
          Case 20 ' KGF2LB 
            msg = "Converts a force in kilograms to a force in pounds." & ControlChars.CrLf
            msg &= "Example:  KGF2LB(453.5924) = 1000"
          Case 21 ' KGF2KIP 
            msg = "Converts a force in kilograms to a force in kips." & ControlChars.CrLf
            msg &= "Example:  KGF2K(453.5924) = 1"
          Case 22 ' KGF2N 
            msg = "Converts a force in kilograms to a force in newtons." & ControlChars.CrLf
            msg &= "Example:  KGF2N(453.5924) = 4448.222"
          Case 23 ' KGF2KN 
            msg = "Converts a force in kilograms to a force in kilonewtons." & ControlChars.CrLf
            msg &= "Example:  KGF2KN(453.5924) = 4.448222"
          Case 24 ' KGF2MT 
            msg = "Converts a force in kilograms to a force in metric tons." & ControlChars.CrLf
            msg &= "Example:  KGF2MT(453.5924) = 0.4535924"
          Case 25 ' MT2LB 
            msg = "Converts a force in metric tons to a force in pounds." & ControlChars.CrLf
            msg &= "Example:  MT2LB(0.4535924) = 1000"
          Case 26 ' MT2KIP 
            msg = "Converts a force in metric tons to a force in kips." & ControlChars.CrLf
            msg &= "Example:  MT2K(0.4535924) = 1"
          Case 27 ' MT2N 
            msg = "Converts a force in metric tons to a force in newtons." & ControlChars.CrLf
            msg &= "Example:  MT2N(0.4535924) = 4448.222"
          Case 28 ' MT2KN 
            msg = "Converts a force in metric tons to a force in kilonewtons." & ControlChars.CrLf
            msg &= "Example:  MT2KN(0.4535924) = 4.448222"
          Case 29 ' MT2KGF 
            msg = "Converts a force in metric tons to a force in kilograms." & ControlChars.CrLf
            msg &= "Example:  MT2KGF(0.4535924) = 453.5924"
        End Select
      Case 4 'Temperature Conversions
        Select Case cboFunction.SelectedIndex
          Case 0 'F2C
            msg = "Converts a temperature VALUE in Fahrenheit to a temperature VALUE in Centigrade." & ControlChars.CrLf
            msg &= "Example:  F2C(32) = 0"
          Case 1 'C2F
            msg = "Converts a temperature VALUE in Centigrade to a temperature VALUE in Fahrenheit." & ControlChars.CrLf
            msg &= "Example:  C2F(100) = 212"
          Case 2 'DF2DC
            msg = "Converts a temperature CHANGE in Fahrenheit to a temperature CHANGE in Centigrade." & ControlChars.CrLf
            msg &= "Example:  DF2DC(32) = 17.778"
          Case 3 'DC2DF
            msg = "Converts a temperature CHANGE in Centigrade to a temperature CHANGE in Fahrenheit." & ControlChars.CrLf
            msg &= "Example:  DC2DF(100) = 180"
        End Select
      Case 5 'Angle Conversions
        Select Case cboFunction.SelectedIndex
          Case 0 ' D2R
            msg = "Converts an angle in degrees to an angle in radians." & ControlChars.CrLf
            msg &= "Example:  D2R(45) = 0.7854"
          Case 1 ' R2D 
            msg = "Converts an angle in radians to an angle in degrees." & ControlChars.CrLf
            msg &= "Example:  R2D(1) = 57.296"
        End Select
      Case 6 ' Hyperbolic Trigonometry
        Select Case cboFunction.SelectedIndex
          Case 0 ' Hsin
            msg = "Returns the hyperbolic sine of a number." & ControlChars.CrLf
            msg &= "Example:  HSIN(0.5) = 0.521"
          Case 1 ' Hcos
            msg = "Returns the hyperbolic cosine of a number." & ControlChars.CrLf
            msg &= "Example:  HCOS(0.5) = 1.128"
          Case 2 ' Htan
            msg = "Returns the hyperbolic tangent of a number." & ControlChars.CrLf
            msg &= "Example:  HTAN(0.5) = 0.462"
          Case 3 ' Hsec
            msg = "Returns the hyperbolic secant of a number. " & ControlChars.CrLf
            msg &= "Example:  HSEC(0.5) = 0.887"
          Case 4 ' Hcsc
            msg = "Returns the hyperbolic cosecant of a number. Returns an error if "
            msg &= "the number is zero." & ControlChars.CrLf
            msg &= "Example:  HCSC(0.5) = 1.919"
          Case 5 ' Hcot
            msg = "Returns the cotangent of a number. Returns an error if "
            msg &= "the number is zero." & ControlChars.CrLf
            msg &= "Example:  HCOT(0.5) = 2.164"
          Case 6 ' Ahsin
            msg = "Returns the inverse hyperbolic sine of a number. " & ControlChars.CrLf
            msg &= "Example:  AHSIN(0.5) = 0.481"
          Case 7 ' Ahcos
            msg = "Returns the inverse hyperbolic cosine of any number greater than or equal to 1. " & ControlChars.CrLf
            msg &= "Example:  AHCOS(1.5) = 0.962"
          Case 8 ' Ahtan
            msg = "Returns the inverse hyperbolic tangent of a number "
            msg &= "whose absolute value is less than 1. " & ControlChars.CrLf
            msg &= "Example:  AHTAN(0.5) = 0.549"
          Case 9 ' Ahsec
            msg = "Returns the inverse hyperbolic secant of a number "
            msg &= "whose absolute value is less than or equal to 1. "
            msg &= "The number can not be equal to zero. " & ControlChars.CrLf
            msg &= "Example:  AHSEC(0.5) = 1.317"
          Case 10 ' Ahcsc
            msg = "Returns the inverse hyperbolic arccosecant of any number "
            msg &= "not equal to zero. " & ControlChars.CrLf
            msg &= "Example:  AHCSC(0.5) = 1.444"
          Case 11 ' Ahcot
            msg = "Returns the inverse hyperbolic cotangent of a number "
            msg &= "whose absolute value is greater than 1. " & ControlChars.CrLf
            msg &= "Example:  AHCOT(1.5) = 0.805"
        End Select
    End Select
    ' HelpMsg starts empty, so the help box gets exactly msg.
    HelpMsg = HelpMsg & msg
    txtFunction.Text = HelpMsg
  End Sub
#End Region  'cboFunction

#End Region  'Buttons

#Region "Comboboxes"
#Region "InitializeFormats"
  '----------------------------------------------------------------------------------------
  ' Initialize Format and Decimal Comboxes
  '----------------------------------------------------------------------------------------
  Private Sub InitializeFormats()
    Dim decimalCount As Integer

    ' format controls
    cboFormat.Items.Clear()
    ' The four formats are added in the order that FormatResult's case numbers expect: 0 General,
    ' 1 Number, 2 Percentage, 3 Scientific. Load and cmdOK_Click also rely on index 2 being
    ' Percentage.
    cboFormat.Items.Add(cEnumTypeConverter.GetEnumDescription(Calculator.eFormat.General, False))
    cboFormat.Items.Add(cEnumTypeConverter.GetEnumDescription(Calculator.eFormat.Number, False))
    cboFormat.Items.Add(cEnumTypeConverter.GetEnumDescription(Calculator.eFormat.Percentage, False))
    cboFormat.Items.Add(cEnumTypeConverter.GetEnumDescription(Calculator.eFormat.Scientific, False))
    cboFormat.SelectedIndex = 0

    ' decimal controls
    cboDecimal.Items.Clear()
    ' The list position equals the decimal count, 0 to 14, which is exactly the range
    ' GetDecimalFormat handles.
    For decimalCount = 0 To 14
      cboDecimal.Items.Add(decimalCount.ToString)
    Next decimalCount
    ' Two decimals is the default until Load applies saved choices.
    cboDecimal.SelectedIndex = 2

    ' checkbox for thousands seperator
    chkThousands.Checked = False
  End Sub
#End Region 'InitializeFormats

#Region "InitializeFunctions"
  '----------------------------------------------------------------------------------------
  ' Initialize Function Type Comboxe
  '----------------------------------------------------------------------------------------
  Private Sub InitializeFunctions()

    ' The category order sets the case numbers used by cboType_SelectedIndexChanged and
    ' cboFunction_SelectedIndexChanged, so inserting a category means renumbering both.
    cboType.Items.Clear()
    cboType.Items.Add("Basic Math")
    cboType.Items.Add("Trigonometry")
    cboType.Items.Add("Length Conversions")
    cboType.Items.Add("Force Conversions")
    cboType.Items.Add("Temp Conversions")
    cboType.Items.Add("Angle Conversions")
    cboType.Items.Add("Hyperbolic Trigonometry")
    ' Selecting the first category raises cboType_SelectedIndexChanged, which fills the function
    ' list.
    cboType.SelectedIndex = 0
  End Sub
#End Region  'InitializeFunctions
#End Region  'Comboboxes

#Region "SetFormSize"
  '----------------------------------------------------------------------------------------
  ' Set the form size
  '----------------------------------------------------------------------------------------
  Private Sub SetFormSize()
    ' Stacks the visible optional group boxes under GroupBoxCalculate in the fixed order Format,
    ' Function, Memory, each Voffset below the previous one. It then sets the form height and
    ' places OK and Cancel from the lowest visible box. Hidden boxes keep their old Top.
    Dim FormExtra As Integer
    Dim Hoffset As Integer
    Dim Voffset As Integer

    ' The pixel gaps scale with dpiScaleY. At a scale of 1, with GroupBoxCalculate at Top 30 and
    ' Height 100 and only Memory shown (Height 80), Memory goes to 136, the form height to 136 +
    ' 80 + 126 = 342, OK and Cancel to 234, and GroupBox1's height to 274.
    FormExtra = 126 * dpiScaleY
    Hoffset = 18 * dpiScaleY
    Voffset = 6 * dpiScaleY

    ' The eight branches cover each show/hide combination, and each ends with the same three steps
    ' keyed to the lowest visible box.
    If xApplication.Calculator.Settings.FormatShowing Then
      GroupBoxFormat.Top = GroupBoxCalculate.Top + GroupBoxCalculate.Height + Voffset
      If xApplication.Calculator.Settings.FunctionShowing Then
        GroupBoxFunction.Top = GroupBoxFormat.Top + GroupBoxFormat.Height + Voffset
        If xApplication.Calculator.Settings.MemoryShowing Then
          GroupBoxMemory.Top = GroupBoxFunction.Top + GroupBoxFunction.Height + Voffset
          Me.Height = GroupBoxMemory.Top + GroupBoxMemory.Height + FormExtra
          cmdOK.Top = GroupBoxMemory.Top + GroupBoxMemory.Height + Hoffset
          cmdCancel.Top = cmdOK.Top
        Else
          Me.Height = GroupBoxFunction.Top + GroupBoxFunction.Height + FormExtra
          cmdOK.Top = GroupBoxFunction.Top + GroupBoxFunction.Height + Hoffset
          cmdCancel.Top = cmdOK.Top
        End If
      Else
        If xApplication.Calculator.Settings.MemoryShowing Then
          GroupBoxMemory.Top = GroupBoxFormat.Top + GroupBoxFormat.Height + Voffset
          Me.Height = GroupBoxMemory.Top + GroupBoxMemory.Height + FormExtra
          cmdOK.Top = GroupBoxMemory.Top + GroupBoxMemory.Height + Hoffset
          cmdCancel.Top = cmdOK.Top
        Else
          Me.Height = GroupBoxFormat.Top + GroupBoxFormat.Height + FormExtra
          cmdOK.Top = GroupBoxFormat.Top + GroupBoxFormat.Height + Hoffset
          cmdCancel.Top = cmdOK.Top
        End If
      End If
    Else
      If xApplication.Calculator.Settings.FunctionShowing Then
        GroupBoxFunction.Top = GroupBoxCalculate.Top + GroupBoxCalculate.Height + Voffset
        If xApplication.Calculator.Settings.MemoryShowing Then
          GroupBoxMemory.Top = GroupBoxFunction.Top + GroupBoxFunction.Height + Voffset
          Me.Height = GroupBoxMemory.Top + GroupBoxMemory.Height + FormExtra
          cmdOK.Top = GroupBoxMemory.Top + GroupBoxMemory.Height + Hoffset
          cmdCancel.Top = cmdOK.Top
        Else
          Me.Height = GroupBoxFunction.Top + GroupBoxFunction.Height + FormExtra
          cmdOK.Top = GroupBoxFunction.Top + GroupBoxFunction.Height + Hoffset
          cmdCancel.Top = cmdOK.Top
        End If
      Else
        If xApplication.Calculator.Settings.MemoryShowing Then
          GroupBoxMemory.Top = GroupBoxCalculate.Top + GroupBoxCalculate.Height + Voffset
          Me.Height = GroupBoxMemory.Top + GroupBoxMemory.Height + FormExtra
          cmdOK.Top = GroupBoxMemory.Top + GroupBoxMemory.Height + Hoffset
          cmdCancel.Top = cmdOK.Top
        Else
          Me.Height = GroupBoxCalculate.Top + GroupBoxCalculate.Height + FormExtra
          cmdOK.Top = GroupBoxCalculate.Top + GroupBoxCalculate.Height + Hoffset
          cmdCancel.Top = cmdOK.Top
        End If
      End If
    End If

    ' GroupBox1 tracks the form height, 68 scaled pixels shorter.
    GroupBox1.Height = Me.Height - 68 * dpiScaleY
  End Sub
#End Region  'SetFormSize

#Region "SetGroupBoxCalculateCaption"
  '----------------------------------------------------------------------------------------
  ' Set the Calculate Groupbox text caption 
  '----------------------------------------------------------------------------------------
  Private Sub SetGroupBoxCalculateCaption()
    ' Builds the caption from the units of the current display unit set for CalculatorUnitType,
    ' named without any special length unit, plus the angle mode. It shows that display set, not
    ' the combo selection, and is rebuilt whenever Degrees or Radians is toggled.
    Dim msg As String
    Dim du As cDisplayUnit

    msg = "Calculate Formula    (Textbox Units:  "

    du = xApplication.ObjectModel.CurrentDisplayUnitSet(xApplication.Calculator.Settings.CalculatorUnitType)
    msg &= cDisplayUnit.Name(xApplication.Calculator.Settings.CalculatorUnitType, _
                             du.Length, _
                             du.Force, _
                             du.Temperature, _
                             cDisplayUnit.eLengthSpecial.NotApplicable, _
                             0, _
                             False)
    du = Nothing

    msg &= ";    Angles Used in Trig Functions:  "
    If DegreesToolStripMenuItem.Checked Then
      msg &= "Degrees)"
    Else
      msg &= "Radians)"
    End If

    GroupBoxCalculate.Text = msg
  End Sub
#End Region  'SetGroupBoxCalculateCaption

#Region "FormatResult"
  '----------------------------------------------------------------------------------------
  ' Format the result
  '----------------------------------------------------------------------------------------
  Private Function FormatResult(ByVal Result As Double, ByRef FResult As String) As Boolean
    ' Turns a value into text according to the format list index and the decimals index. At 2
    ' decimals, with no thousands separator and an English culture, 1234.5678 gives "1234.57" as
    ' Number, "123456.78%" as Percentage and "1.23E+03" as Scientific. The Result parameter
    ' shadows the field of the same name. The function returns False only when GetDecimalFormat
    ' does, and as written GetDecimalFormat returns True in every case.
    Dim DecimalFormat As String
    Dim Multiplier As Double
    Dim Exponent As Long

    DecimalFormat = ""
    FormatResult = False
    ' Exponent holds the decimals index, that is, the number of decimal places.
    Exponent = cboDecimal.SelectedIndex

    ' format the result ----------------------------------------------------
    Select Case cboFormat.SelectedIndex
      ' An index of -1 means no format is selected; both -1 and General use the double's default
      ' ToString. An index above 3 matches no case, which leaves FResult as the caller passed it
      ' while still returning True.
      Case -1, 0
        'Do not format
        FResult = Result.ToString
      Case 1 'Number
        If Not GetDecimalFormat(Exponent, chkThousands.Checked, DecimalFormat) Then
          Return False
        End If
        FResult = Result.ToString(DecimalFormat)

      Case 2 'Percentage
        If Not GetDecimalFormat(Exponent, chkThousands.Checked, DecimalFormat) Then
          Return False
        End If
        ' A percentage is the value times 100 with the same decimal pattern, so 0.125 at two
        ' decimals becomes "12.50%". cmdOK_Click undoes this through the stored Result.
        Multiplier = Result * 100
        FResult = Multiplier.ToString(DecimalFormat) & "%"

      ' Appending "E+00" to the pattern gives scientific notation with an explicit exponent sign
      ' and at least two exponent digits.
      Case 3 'Scientific
        If Not GetDecimalFormat(Exponent, chkThousands.Checked, DecimalFormat) Then
          Return False
        End If
        FResult = Result.ToString(DecimalFormat & "E+00")
    End Select
    ' end format result ----------------------------------------------------

    Return True
  End Function
#End Region  'FormatResult

#Region "GetDecimalFormat"
  '----------------------------------------------------------------------------------------
  ' Get the format property for calculator output
  '----------------------------------------------------------------------------------------
  Private Function GetDecimalFormat(ByVal DecPlaces As Long, ByVal Thousands As Boolean, _
                                   ByRef DecimalFormat As String) As Boolean

    ' Builds a custom numeric format string: "0" or "#,##0" for the integer part and, for 1 to 14
    ' places, a point followed by that many zeros. For example, 3 places with thousands gives
    ' "#,##0.000". Counts below 0 or above 14 hit the empty cases and leave DecimalFormat as the
    ' caller set it.
    Select Case DecPlaces
      Case Is > 14
      Case Is < 0
      Case 0
        If Thousands Then
          DecimalFormat = "#,##0"
        Else
          DecimalFormat = "0"
        End If
      Case 1
        If Thousands Then
          DecimalFormat = "#,##0.0"
        Else
          DecimalFormat = "0.0"
        End If
      Case 2
        If Thousands Then
          DecimalFormat = "#,##0.00"
        Else
          DecimalFormat = "0.00"
        End If
      Case 3
        If Thousands Then
          DecimalFormat = "#,##0.000"
        Else
          DecimalFormat = "0.000"
        End If
      Case 4
        If Thousands Then
          DecimalFormat = "#,##0.0000"
        Else
          DecimalFormat = "0.0000"
        End If
      Case 5
        If Thousands Then
          DecimalFormat = "#,##0.00000"
        Else
          DecimalFormat = "0.00000"
        End If
      Case 6
        If Thousands Then
          DecimalFormat = "#,##0.000000"
        Else
          DecimalFormat = "0.000000"
        End If
      Case 7
        If Thousands Then
          DecimalFormat = "#,##0.0000000"
        Else
          DecimalFormat = "0.0000000"
        End If
      Case 8
        If Thousands Then
          DecimalFormat = "#,##0.00000000"
        Else
          DecimalFormat = "0.00000000"
        End If
      Case 9
        If Thousands Then
          DecimalFormat = "#,##0.000000000"
        Else
          DecimalFormat = "0.000000000"
        End If
      Case 10
        If Thousands Then
          DecimalFormat = "#,##0.0000000000"
        Else
          DecimalFormat = "0.0000000000"
        End If
      Case 11
        If Thousands Then
          DecimalFormat = "#,##0.00000000000"
        Else
          DecimalFormat = "0.00000000000"
        End If
      Case 12
        If Thousands Then
          DecimalFormat = "#,##0.000000000000"
        Else
          DecimalFormat = "0.000000000000"
        End If
      Case 13
        If Thousands Then
          DecimalFormat = "#,##0.0000000000000"
        Else
          DecimalFormat = "0.0000000000000"
        End If
      Case 14
        If Thousands Then
          DecimalFormat = "#,##0.00000000000000"
        Else
          DecimalFormat = "0.00000000000000"
        End If
    End Select

    ' Every path reaches this line, so success is reported for any count.
    Return True
  End Function
#End Region ' GetDecimalFormat

#Region "SetCalculatorUnits"
  '----------------------------------------------------------------------------------------
  ' Set the units used in the calculator
  '----------------------------------------------------------------------------------------
  Public Sub SetCalculatorUnits()
    ' Picks CalculatorUnits by priority: DBInteractiveColumnUnits when any of its three parts is
    ' set, else the PreviousCalculatorUnits saved by the last OK, else the model's DatabaseUnits,
    ' else a new cUnits.
    Dim FoundUnits As Boolean
    Dim MyUnits As cUnits

    ' Set Default Units
    FoundUnits = False
    With xApplication.Calculator.Settings
      MyUnits = .DBInteractiveColumnUnits
      ' Or, not OrElse, so all three tests run. One part being set is enough: a length of mm with
      ' force and temperature NotApplicable still selects these units.
      If MyUnits.Length <> cUnits.eLength.NotApplicable Or MyUnits.Force <> cUnits.eForce.NotApplicable _
        Or MyUnits.Temperature <> cUnits.eTemperature.NotApplicable Then
        FoundUnits = True
        .CalculatorUnits = cObjectFactory.Clone(Of cUnits)(.DBInteractiveColumnUnits)
      End If
      MyUnits = Nothing

      If Not FoundUnits Then
        MyUnits = .PreviousCalculatorUnits
        If MyUnits.Length <> cUnits.eLength.NotApplicable Or MyUnits.Force <> cUnits.eForce.NotApplicable _
          Or MyUnits.Temperature <> cUnits.eTemperature.NotApplicable Then
          FoundUnits = True
          .CalculatorUnits = cObjectFactory.Clone(Of cUnits)(.PreviousCalculatorUnits)
        End If
        MyUnits = Nothing
      End If
      If Not FoundUnits Then
        ' Model can be Nothing, and then a default-constructed cUnits is used.
        If Not Model Is Nothing Then
          .CalculatorUnits = cObjectFactory.Clone(Of cUnits)(Model.DatabaseUnits)
        Else
          .CalculatorUnits = New cUnits()
        End If
      End If
    End With
  End Sub
#End Region ' SetCalculatorUnits

#Region "SetCboLengthUnit"
  '----------------------------------------------------------------------------------------
  ' Set the length unit combobox control's name and values
  '----------------------------------------------------------------------------------------
  Private Sub SetCboLengthUnit(ByRef MyLengthUnit As cUnits.eLength, ByRef MyLengthUnitSpecial As cDisplayUnit.eLengthSpecial)
    ' Maps the length combo's text back to a length unit and a special flag through the ByRef
    ' arguments. When callers pass properties, VB writes the values back into those properties
    ' after the call. Text that matches no description leaves both arguments as passed.
    Dim SelectedUnit As String

    'Calculator Length Unit
    SelectedUnit = cboLengthUnit.Text
    Select Case SelectedUnit
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.inch, False)
        MyLengthUnit = cUnits.eLength.inch
        MyLengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.ft, False)
        MyLengthUnit = cUnits.eLength.ft
        MyLengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.mm, False)
        MyLengthUnit = cUnits.eLength.mm
        MyLengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.cm, False)
        MyLengthUnit = cUnits.eLength.cm
        MyLengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.m, False)
        MyLengthUnit = cUnits.eLength.m
        MyLengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable

      ' Special units carry their base length, matching the mapping in cmdOK_Click.
      Case cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.in2Overft, False)
        MyLengthUnit = cUnits.eLength.inch
        MyLengthUnitSpecial = cDisplayUnit.eLengthSpecial.in2Overft
      Case cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.mm2Overm, False)
        MyLengthUnit = cUnits.eLength.mm
        MyLengthUnitSpecial = cDisplayUnit.eLengthSpecial.mm2Overm
      Case cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.cm2Overm, False)
        MyLengthUnit = cUnits.eLength.cm
        MyLengthUnitSpecial = cDisplayUnit.eLengthSpecial.cm2Overm
    End Select
  End Sub
#End Region  'SetCboLengthUnit


#Region "SetCboForceUnit"
  '----------------------------------------------------------------------------------------
  ' Set the force unit combobox control's name and values
  '----------------------------------------------------------------------------------------
  Private Sub SetCboForceUnit(ByRef MyForceUnit As cUnits.eForce)
    ' Uses the same text matching for force; unmatched text leaves MyForceUnit unchanged.
    Dim SelectedUnit As String

    'Calculator Force Unit
    SelectedUnit = cboForceUnit.Text
    Select Case SelectedUnit
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.lb, False)
        MyForceUnit = cUnits.eForce.lb
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kip, False)
        MyForceUnit = cUnits.eForce.kip
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.N, False)
        MyForceUnit = cUnits.eForce.N
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kN, False)
        MyForceUnit = cUnits.eForce.kN
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kgf, False)
        MyForceUnit = cUnits.eForce.kgf
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.tonf, False)
        MyForceUnit = cUnits.eForce.tonf
    End Select
  End Sub
#End Region  ' SetCboForceUnit

#Region "SetCboUnitVisibility"
  ''' <summary>
  ''' Hides the unit combos and labels that the calculator's unit type does not use, then restacks
  ''' the visible ones from the top. Text unit types hide all three. Otherwise, each part of the
  ''' model's current display set that is NotApplicable hides its pair. Without a model nothing is
  ''' hidden, and all three are placed.
  ''' </summary>
  Private Sub SetCboUnitVisibility()
    Dim y As Integer
    Dim ControlsShowing As Integer
    Dim MyUnitType As cDisplayUnit.eType

    With xApplication.Calculator.Settings
      MyUnitType = .CalculatorUnitType
      ControlsShowing = 3
    End With
    If cDisplayUnit.UnitsTypeIsText(MyUnitType) Then
      cboLengthUnit.Visible = False
      cboForceUnit.Visible = False
      cboTemperatureUnit.Visible = False
      lblLengthUnit.Visible = False
      lblForceUnit.Visible = False
      lblTemperatureUnit.Visible = False
      ControlsShowing = 0
    ElseIf Not Model Is Nothing Then
      With Model.CurrentDisplayUnitSet(MyUnitType)
        If .Length = cUnits.eLength.NotApplicable Then
          cboLengthUnit.Visible = False
          lblLengthUnit.Visible = False
          ControlsShowing -= 1
        End If
        If .Force = cUnits.eForce.NotApplicable Then
          cboForceUnit.Visible = False
          lblForceUnit.Visible = False
          ControlsShowing -= 1
        End If
        If .Temperature = cUnits.eTemperature.NotApplicable Then
          cboTemperatureUnit.Visible = False
          lblTemperatureUnit.Visible = False
          ControlsShowing -= 1
        End If
      End With
    End If

    ' The starting height depends on how many combos remain: 15 scaled pixels for three, 12.5
    ' above txtFormula for two, and level with txtFormula for one. With none left there is nothing
    ' to place.
    Select Case ControlsShowing
      Case 3
        y = CInt(15 * dpiScaleY)
      Case 2
        ' CInt rounds half to even, so at a scale of 1 the offset is 12. With txtFormula.Top at
        ' 40, the first combo goes to 28 and the second to 53, each label 3 pixels lower.
        y = txtFormula.Top - CInt(12.5 * dpiScaleY)
      Case 1
        y = txtFormula.Top
      Case Else
        Exit Sub
    End Select

    ' The combos stack in the fixed order length, force, temperature, 25 scaled pixels apart.
    If cboLengthUnit.Visible Then
      cboLengthUnit.Top = y
      lblLengthUnit.Top = y + CInt(3 * dpiScaleY)
      y += CInt(25 * dpiScaleY)
    End If
    If cboForceUnit.Visible Then
      cboForceUnit.Top = y
      lblForceUnit.Top = y + CInt(3 * dpiScaleY)
      y += CInt(25 * dpiScaleY)
    End If
    If cboTemperatureUnit.Visible Then
      cboTemperatureUnit.Top = y
      lblTemperatureUnit.Top = y + CInt(3 * dpiScaleY)
    End If
  End Sub
#End Region  'SetCboUnitVisibility

#Region "SetCboTemperatureUnit"
  '----------------------------------------------------------------------------------------
  ' Set the temperature unit combobox control's name and values
  '----------------------------------------------------------------------------------------
  Private Sub SetCboTemperatureUnit(ByRef MyTemperatureUnit As cUnits.eTemperature)
    ' Maps the temperature combo's text to F or C; unmatched text leaves MyTemperatureUnit as
    ' passed.
    Dim SelectedUnit As String

    'Calculator Temperature Unit
    SelectedUnit = cboTemperatureUnit.Text
    Select Case SelectedUnit
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.F, False)
        MyTemperatureUnit = cUnits.eTemperature.F
      Case cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.C, False)
        MyTemperatureUnit = cUnits.eTemperature.C
    End Select
  End Sub
#End Region  ' SetCboTemperatureUnit

#Region "ConvertUnits"
  '----------------------------------------------------------------------------------------
  ' Convert Units
  '----------------------------------------------------------------------------------------
  Public Sub ConvertUnits(ByVal ConversionForResults As Boolean)
    ' Rescales either CalculatorInput or CalculatorResult between a source unit set and
    ' CalculatorUnits. Ordinary unit types use one factor from cDisplayUnit.SetConversionFactor:
    ' the input is multiplied after a combo click and divided when loading, and the result is
    ' multiplied on OK. Absolute temperature and DampNLTrans go through their own converters
    ' instead. A converted result is always formatted again with FormatResult.
    Dim ConversionFactor As Double
    Dim SourceUnit As cUnits
    Dim TargetUnit As cDisplayUnit
    Dim ResultStr As String
    Dim LengthSpecial As cDisplayUnit.eLengthSpecial

    ' Determine source unit
    SourceUnit = New cUnits
    LengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable

    ResultStr = ""

    With xApplication.Calculator.Settings
      ' In the clicked path, SourceUnit starts as a new cUnits and each part is filled from its
      ' combo; a part whose combo text matches nothing keeps the value of the new cUnits.
      If .UnitsBoxWasClicked Then
        SetCboLengthUnit(SourceUnit.Length, LengthSpecial)
        SetCboForceUnit(SourceUnit.Force)
        SetCboTemperatureUnit(SourceUnit.Temperature)
      ' DB interactive column units win when any part is set, the same first priority as in
      ' SetCalculatorUnits; otherwise SpecialCalculatorUnits is used, falling back to
      ' CalculatorUnits when all its parts are NotApplicable.
      ElseIf .DBInteractiveColumnUnits.Length <> cUnits.eLength.NotApplicable Or .DBInteractiveColumnUnits.Force <> cUnits.eForce.NotApplicable _
      Or .DBInteractiveColumnUnits.Temperature <> cUnits.eTemperature.NotApplicable Then
        SourceUnit = .DBInteractiveColumnUnits.Clone
        LengthSpecial = .LengthUnitSpecial
      Else
        SourceUnit = .SpecialCalculatorUnits.Clone
        If SourceUnit.Length = cUnits.eLength.NotApplicable And SourceUnit.Force = cUnits.eForce.NotApplicable _
        And SourceUnit.Temperature = cUnits.eTemperature.NotApplicable Then SourceUnit = .CalculatorUnits.Clone
        LengthSpecial = .LengthUnitSpecial
      End If

      ' Determine target unit
      TargetUnit = New cDisplayUnit(.CalculatorUnitType, True, Model)
      ' TargetUnit starts from the source parts and the special length flag. SetConversionFactor
      ' then relates them to CalculatorUnits, and the resulting ConversionFactor is what the
      ' ordinary branch applies.
      TargetUnit.Length = SourceUnit.Length
      TargetUnit.Force = SourceUnit.Force
      TargetUnit.Temperature = SourceUnit.Temperature
      TargetUnit.LengthUnitSpecial = LengthSpecial
      TargetUnit.SetConversionFactor(.CalculatorUnits.Length, .CalculatorUnits.Force, .CalculatorUnits.Temperature)
      ConversionFactor = TargetUnit.ConversionFactor

      ' Convert
      If .CalculatorUnitType = cDisplayUnit.eType.TempAbsolute Then
        ' Absolute temp conversions (special)
        If .UnitsBoxWasClicked Then
          ' Temp units box was clicked
          .CalculatorInput = cDisplayUnit.ConvertAbsTempUnits(.CalculatorInput, .CalculatorUnits.Temperature, SourceUnit.Temperature)
        Else
          ' Absolute temperatures need an offset as well as a scale (32 F is 0 C), so they go
          ' through ConvertAbsTempUnits. The result call passes CalculatorUnits then SourceUnit,
          ' the reverse of the input call below, so the two undo each other.
          If ConversionForResults Then
            ' Want to convert the result
            .CalculatorResult = cDisplayUnit.ConvertAbsTempUnits(xMath.CDblX(.CalculatorResult), .CalculatorUnits.Temperature, SourceUnit.Temperature)
            ' The converted number is formatted again with the current format and decimals. A
            ' formatting failure stores an error text, which the percentage step in cmdOK_Click
            ' leaves as it is.
            If FormatResult(xMath.CDblX(.CalculatorResult), ResultStr) Then .CalculatorResult = ResultStr Else .CalculatorResult = "#Err: Formatting error"
          Else
            ' Want to convert the formula
            .CalculatorInput = cDisplayUnit.ConvertAbsTempUnits(.CalculatorInput, SourceUnit.Temperature, .CalculatorUnits.Temperature)
          End If
        End If
      ' DampNLTrans values also need a dedicated routine, which takes both length and force units.
      ' As with temperature, the result call and the input call swap SourceUnit and
      ' CalculatorUnits.
      ElseIf .CalculatorUnitType = cDisplayUnit.eType.DampNLTrans Then
        ' Damper and viscous NonLinear coefficient conversions (special)
        If .UnitsBoxWasClicked Then
          ' Units box was clicked
          .CalculatorInput = cDisplayUnit.ConvertDampNLTrans(.CalculatorInput, .CalculatorUnits.Length, .CalculatorUnits.Force, SourceUnit.Length, SourceUnit.Force)
        Else
          If ConversionForResults Then
            ' Want to convert the result
            .CalculatorResult = cDisplayUnit.ConvertDampNLTrans(xMath.CDblX(.CalculatorResult), .CalculatorUnits.Length, .CalculatorUnits.Force, SourceUnit.Length, SourceUnit.Force)
            If FormatResult(xMath.CDblX(.CalculatorResult), ResultStr) Then .CalculatorResult = ResultStr Else .CalculatorResult = "#Err: Formatting error"
          Else
            ' Want to convert the Formula
            .CalculatorInput = cDisplayUnit.ConvertDampNLTrans(.CalculatorInput, SourceUnit.Length, SourceUnit.Force, .CalculatorUnits.Length, .CalculatorUnits.Force)
          End If
        End If
      Else
        ' Regular conversions (non-special)
        If .UnitsBoxWasClicked Then
          ' Units box was clicked
          .CalculatorInput *= ConversionFactor
        Else
          ' For ordinary types the result is multiplied by the factor and the input is divided.
          ' With a factor of 1000, an incoming 2500 shows as 2.5, and a result of 2.5 goes back as
          ' 2500.
          If ConversionForResults Then
            ' Want to convert the result
            .CalculatorResult = xMath.CDblX(.CalculatorResult) * ConversionFactor
            If FormatResult(xMath.CDblX(.CalculatorResult), ResultStr) Then .CalculatorResult = ResultStr Else .CalculatorResult = "#Err: Formatting error"
          Else
            ' Want to convert the Formula
            .CalculatorInput /= ConversionFactor
          End If
        End If
      End If
    End With

  End Sub
#End Region  '  ConvertUnits

#Region "Menustrip section"

#Region "Set Menustrip"
  ''' <summary>
  ''' Builds the menu bar in code. The click handlers bind through Handles clauses, which attach
  ''' when these WithEvents fields are assigned, so the items must be created here before any click
  ''' can reach them.
  ''' </summary>
  Private Sub SetupMenuStrip()
    'Define MenuStrip controls
    Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
    Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.FormatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.FunctionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.MemoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
    Me.ShowAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.HideAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
    Me.AlwaysOnTopToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ClearFormulaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ClearResultToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ClearMemoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ClearAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
    Me.CopyResultToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.AnglesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.DegreesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.RadiansToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.OKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.CancelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    ' Add Menu to form -----------------------------------------------------
    Me.MenuStrip1.SuspendLayout()
    ' Layout is suspended while the items are added and sized, and resumed once at the end.
    Me.SuspendLayout()

    ' Main Menu ------------------------------------------------------------
    Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() _
                                 {Me.ViewToolStripMenuItem, _
                                  Me.EditToolStripMenuItem, _
                                  Me.AnglesToolStripMenuItem, _
                                  Me.CloseToolStripMenuItem})

    Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
    Me.MenuStrip1.Name = "MenuStrip1"
    Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(2, 2, 0, 2)
    Me.MenuStrip1.Size = New System.Drawing.Size(637, 24)
    Me.MenuStrip1.TabIndex = 2
    Me.MenuStrip1.Text = "MenuStrip1"

    ' View Menu ------------------------------------------------------------
    Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() _
                                 {Me.FormatToolStripMenuItem, _
                                   Me.FunctionsToolStripMenuItem, _
                                   Me.MemoryToolStripMenuItem, _
                                   Me.ToolStripSeparator1, _
                                   Me.ShowAllToolStripMenuItem, _
                                   Me.HideAllToolStripMenuItem, _
                                   Me.ToolStripSeparator2, _
                                   Me.AlwaysOnTopToolStripMenuItem})

    Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
    Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
    Me.ViewToolStripMenuItem.Text = "&View"

    Me.FormatToolStripMenuItem.Name = "FormatToolStripMenuItem"
    Me.FormatToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
    Me.FormatToolStripMenuItem.Text = "&Format"

    Me.FunctionsToolStripMenuItem.Name = "FunctionsToolStripMenuItem"
    Me.FunctionsToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
    Me.FunctionsToolStripMenuItem.Text = "Fu&nctions"

    Me.MemoryToolStripMenuItem.Name = "MemoryToolStripMenuItem"
    Me.MemoryToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
    Me.MemoryToolStripMenuItem.Text = "&Memory"

    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(151, 6)

    Me.ShowAllToolStripMenuItem.Name = "ShowAllToolStripMenuItem"
    Me.ShowAllToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
    Me.ShowAllToolStripMenuItem.Text = "Show &All"

    Me.HideAllToolStripMenuItem.Name = "HideAllToolStripMenuItem"
    Me.HideAllToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
    Me.HideAllToolStripMenuItem.Text = "&Hide All"

    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    Me.ToolStripSeparator2.Size = New System.Drawing.Size(151, 6)

    Me.AlwaysOnTopToolStripMenuItem.Name = "AlwaysOnTopToolStripMenuItem"
    Me.AlwaysOnTopToolStripMenuItem.Size = New System.Drawing.Size(154, 22)
    Me.AlwaysOnTopToolStripMenuItem.Text = "Always On &Top"

    ' Edit Menu ------------------------------------------------------------
    Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() _
                                                    {Me.ClearFormulaToolStripMenuItem, _
                                                    Me.ClearResultToolStripMenuItem, _
                                                    Me.ClearMemoryToolStripMenuItem, _
                                                    Me.ClearAllToolStripMenuItem, _
                                                    Me.ToolStripSeparator4, _
                                                    Me.CopyResultToolStripMenuItem})

    Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
    Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
    Me.EditToolStripMenuItem.Text = "&Edit"

    Me.ClearFormulaToolStripMenuItem.Name = "ClearFormulaToolStripMenuItem"
    Me.ClearFormulaToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
    Me.ClearFormulaToolStripMenuItem.Text = "Clear &Formula"

    Me.ClearResultToolStripMenuItem.Name = "ClearResultToolStripMenuItem"
    Me.ClearResultToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
    Me.ClearResultToolStripMenuItem.Text = "Clear &Result"

    Me.ClearMemoryToolStripMenuItem.Name = "ClearMemoryToolStripMenuItem"
    Me.ClearMemoryToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
    Me.ClearMemoryToolStripMenuItem.Text = "Clear &Memory"

    Me.ClearAllToolStripMenuItem.Name = "ClearAllToolStripMenuItem"
    Me.ClearAllToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
    Me.ClearAllToolStripMenuItem.Text = "Clear &All"

    Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
    Me.ToolStripSeparator4.Size = New System.Drawing.Size(175, 6)

    Me.CopyResultToolStripMenuItem.Name = "CopyResultToolStripMenuItem"
    ' Ctrl+R copies the result. A shortcut on a disabled item does nothing, so it works only after
    ' txtResult_TextChanged has enabled the item.
    Me.CopyResultToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
    Me.CopyResultToolStripMenuItem.Size = New System.Drawing.Size(178, 22)
    Me.CopyResultToolStripMenuItem.Text = "&Copy Result"

    ' Angles Menu ----------------------------------------------------------
    Me.AnglesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() _
                                                     {Me.DegreesToolStripMenuItem, _
                                                     Me.RadiansToolStripMenuItem})
    Me.AnglesToolStripMenuItem.Name = "AnglesToolStripMenuItem"
    Me.AnglesToolStripMenuItem.Size = New System.Drawing.Size(55, 20)
    Me.AnglesToolStripMenuItem.Text = "&Angles"

    ' Degrees and Radians do not use CheckOnClick; their click handlers set the check marks
    ' themselves.
    Me.DegreesToolStripMenuItem.Name = "DegreesToolStripMenuItem"
    Me.DegreesToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
    Me.DegreesToolStripMenuItem.Text = "&Degrees"

    Me.RadiansToolStripMenuItem.Name = "RadiansToolStripMenuItem"
    Me.RadiansToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
    Me.RadiansToolStripMenuItem.Text = "&Radians"

    ' Close Menu -----------------------------------------------------------
    Me.CloseToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() _
                                                    {Me.OKToolStripMenuItem, _
                                                    Me.CancelToolStripMenuItem})
    Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
    Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
    Me.CloseToolStripMenuItem.Text = "&Close"

    Me.OKToolStripMenuItem.Name = "OKToolStripMenuItem"
    Me.OKToolStripMenuItem.Size = New System.Drawing.Size(110, 22)
    Me.OKToolStripMenuItem.Text = "&OK"

    Me.CancelToolStripMenuItem.Name = "CancelToolStripMenuItem"
    Me.CancelToolStripMenuItem.Size = New System.Drawing.Size(110, 22)
    Me.CancelToolStripMenuItem.Text = "&Cancel"

    ' The strip is added after InitializeComponent, and SetChildIndex moves it to the front of the
    ' z-order among the form's controls.
    Me.Controls.Add(Me.MenuStrip1)
    Me.Controls.SetChildIndex(Me.MenuStrip1, 0)

    Me.MenuStrip1.ResumeLayout(False)
    Me.MenuStrip1.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()
  End Sub
#End Region

#Region "Format"
  ''' <summary>
  ''' Each View toggle flips the persisted flag, the check mark and the group box together, then
  ''' relayouts. The flag is written at once, so the choice survives even when the dialog is
  ''' cancelled.
  ''' </summary>
  Private Sub FormatToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FormatToolStripMenuItem.Click
    If xApplication.Calculator.Settings.FormatShowing Then
      xApplication.Calculator.Settings.FormatShowing = False
      FormatToolStripMenuItem.Checked = False
      GroupBoxFormat.Visible = False
    Else
      xApplication.Calculator.Settings.FormatShowing = True
      FormatToolStripMenuItem.Checked = True
      GroupBoxFormat.Visible = True
    End If
    ' SetFormSize must run after the visibility change because it reads the settings flags, not
    ' the Visible properties.
    SetFormSize()
  End Sub
#End Region

#Region "Functions"
  Private Sub FunctionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FunctionsToolStripMenuItem.Click
    If xApplication.Calculator.Settings.FunctionShowing Then
      xApplication.Calculator.Settings.FunctionShowing = False
      FunctionsToolStripMenuItem.Checked = False
      GroupBoxFunction.Visible = False
    Else
      xApplication.Calculator.Settings.FunctionShowing = True
      FunctionsToolStripMenuItem.Checked = True
      GroupBoxFunction.Visible = True
    End If
    SetFormSize()
  End Sub
#End Region

#Region "Memory"
  Private Sub MemoryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MemoryToolStripMenuItem.Click
    If xApplication.Calculator.Settings.MemoryShowing Then
      xApplication.Calculator.Settings.MemoryShowing = False
      MemoryToolStripMenuItem.Checked = False
      GroupBoxMemory.Visible = False
    Else
      xApplication.Calculator.Settings.MemoryShowing = True
      MemoryToolStripMenuItem.Checked = True
      GroupBoxMemory.Visible = True
    End If
    SetFormSize()
  End Sub
#End Region

#Region "Show All / Hide All"
  ''' <summary>
  ''' Show All and Hide All set all three flags, check marks and boxes at once, then relayout.
  ''' </summary>
  Private Sub ShowAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowAllToolStripMenuItem.Click
    xApplication.Calculator.Settings.FormatShowing = True
    xApplication.Calculator.Settings.FunctionShowing = True
    xApplication.Calculator.Settings.MemoryShowing = True
    FormatToolStripMenuItem.Checked = True
    FunctionsToolStripMenuItem.Checked = True
    MemoryToolStripMenuItem.Checked = True
    GroupBoxFormat.Visible = True
    GroupBoxFunction.Visible = True
    GroupBoxMemory.Visible = True
    SetFormSize()
  End Sub

  Private Sub HideAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideAllToolStripMenuItem.Click
    xApplication.Calculator.Settings.FormatShowing = False
    xApplication.Calculator.Settings.FunctionShowing = False
    xApplication.Calculator.Settings.MemoryShowing = False
    FormatToolStripMenuItem.Checked = False
    FunctionsToolStripMenuItem.Checked = False
    MemoryToolStripMenuItem.Checked = False
    GroupBoxFormat.Visible = False
    GroupBoxFunction.Visible = False
    GroupBoxMemory.Visible = False
    SetFormSize()
  End Sub
#End Region

#Region "OK / CANCEL"
  ''' <summary>
  ''' The Close menu's OK and Cancel reuse the button handlers, so both paths save or discard the
  ''' same state.
  ''' </summary>
  Private Sub OKToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKToolStripMenuItem.Click
    cmdOK_Click(sender, New System.EventArgs())
  End Sub

  Private Sub CancelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelToolStripMenuItem.Click
    cmdCancel_Click(sender, New System.EventArgs())
  End Sub
#End Region

#Region "Degrees / Radians"
  ''' <summary>
  ''' Clicking Degrees when it is already checked switches to radians, and the reverse, so exactly
  ''' one of the pair stays checked. The caption is refreshed to show the new mode, and the next
  ''' calculation picks it up.
  ''' </summary>
  Private Sub DegreesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DegreesToolStripMenuItem.Click
    If DegreesToolStripMenuItem.Checked Then
      DegreesToolStripMenuItem.Checked = False
      RadiansToolStripMenuItem.Checked = True
    Else
      DegreesToolStripMenuItem.Checked = True
      RadiansToolStripMenuItem.Checked = False
    End If
    SetGroupBoxCalculateCaption()
  End Sub

  ''' <summary>
  ''' Mirrors the Degrees handler.
  ''' </summary>
  Private Sub RadiansToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadiansToolStripMenuItem.Click
    If RadiansToolStripMenuItem.Checked Then
      RadiansToolStripMenuItem.Checked = False
      DegreesToolStripMenuItem.Checked = True
    Else
      RadiansToolStripMenuItem.Checked = True
      DegreesToolStripMenuItem.Checked = False
    End If
    SetGroupBoxCalculateCaption()
  End Sub
#End Region
#End Region

#Region "TextBoxes"
#Region "Formula Enter key"
  ''' <summary>
  ''' Enter in the formula box calculates instead of being typed, and Handled stops the key from
  ''' reaching the text box.
  ''' </summary>
  Private Sub txtFormula_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFormula.KeyPress
    If e.KeyChar = Chr(13) Then
      e.Handled = True
      cmdCalculate_Click(sender, New System.EventArgs())
      ' Focus moves to OK, so a second Enter presses the OK button and returns the result.
      cmdOK.Focus()
    End If
  End Sub
#End Region  'Formula Enter key

#Region "txtFormula / txtMemory / txtFunction"
  ''' <summary>
  ''' Refreshes the tooltip text for the box whose text changed; the function and memory boxes below
  ''' do the same.
  ''' </summary>
  Private Sub txtFormula_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFormula.TextChanged
    Call ToolTipTextBox(ToolTip1, sender)
  End Sub

  Private Sub txtFunction_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFunction.TextChanged
    Call ToolTipTextBox(ToolTip1, sender)
  End Sub

  Private Sub txtMemory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMemory1.TextChanged, txtMemory2.TextChanged
    Call ToolTipTextBox(ToolTip1, sender)
  End Sub
#End Region  'txtFormula / txtMemory

#Region "txtResults"
  ''' <summary>
  ''' Copy Result is enabled only for non-blank text, because Clipboard.SetText rejects an empty
  ''' string.
  ''' </summary>
  Private Sub txtResult_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtResult.TextChanged
    Call ToolTipTextBox(ToolTip1, sender)

    If Trim(txtResult.Text) = "" Then
      CopyResultToolStripMenuItem.Enabled = False
    Else
      CopyResultToolStripMenuItem.Enabled = True
    End If
  End Sub
#End Region  'txtResults

#End Region  'Edit Control Text Code" 

#Region "Menus"

#Region "Edit: Clear Formula / Result / Memory / All"
  ''' <summary>
  ''' Clearing the formula leaves the last result and the Result field in place.
  ''' </summary>
  Private Sub ClearFormulaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearFormulaToolStripMenuItem.Click
    txtFormula.Text = ""
  End Sub

  ''' <summary>
  ''' Result is zeroed along with the text. OK calculates again when the box is empty, so it does
  ''' not use the cleared value.
  ''' </summary>
  Private Sub ClearResultToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearResultToolStripMenuItem.Click
    txtResult.Text = ""
    Result = 0
  End Sub

  Private Sub ClearMemoryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearMemoryToolStripMenuItem.Click
    txtMemory1.Text = ""
    txtMemory2.Text = ""
  End Sub

  ''' <summary>
  ''' Clear All combines the three clears. The cleared memory texts reach the settings only if OK is
  ''' pressed afterwards.
  ''' </summary>
  Private Sub ClearAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearAllToolStripMenuItem.Click
    txtFormula.Text = ""
    txtResult.Text = ""
    Result = 0
    txtMemory1.Text = ""
    txtMemory2.Text = ""
  End Sub
#End Region  'Edit

#Region "Edit: Copy"
  ''' <summary>
  ''' Copies the displayed text, with its formatting and any % sign, not the unformatted Result.
  ''' </summary>
  Private Sub CopyResultToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyResultToolStripMenuItem.Click
    System.Windows.Forms.Clipboard.SetText(txtResult.Text)
  End Sub
#End Region  'Edit: Copy

#Region "Always on top"
  ''' <summary>
  ''' TopMost is toggled directly and the check mark is copied from it, so the two stay in step.
  ''' This choice is not stored in Settings.
  ''' </summary>
  Private Sub AlwaysOnTopToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlwaysOnTopToolStripMenuItem.Click
    Me.TopMost = Not (Me.TopMost)
    AlwaysOnTopToolStripMenuItem.Checked = Me.TopMost
  End Sub
#End Region  'Always on top

#End Region  'Menus

End Class
