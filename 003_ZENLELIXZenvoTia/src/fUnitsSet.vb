' Edits the model's current display unit set in a grid with one row per visible unit type, grouped
' under bold section header rows. The columns hold the length, force and temperature units, the
' unit label, decimal places, significant figures and zero tolerance. Me_Load snapshots the set,
' builds the tool strip controls and fills the grid. Unit cells change through the cboUnits
' overlay: DataGridView1_CellClick positions and fills it, and cboUnits_SelectedIndexChanged
' writes the choice back. The three numeric columns go through CellValidating and then
' CellValidated, which share ValidationWasSuccessful. Every change goes straight into
' Model.CurrentDisplayUnitSet after an undo entry, and Cancel puts back a clone of the load-time
' snapshot.
Imports System.Windows.Forms
Imports System.Drawing
Imports ZENLELIX.MathFunctions

''' <summary>
''' Row Tag holds the cDisplayUnit.eType of a data row or an empty string for a section header row,
''' and the Trim(Tag) = "" tests in the handlers rely on that to skip header rows. Cell colors also
''' carry state: the label cell in column 4 is White only when special unit names exist, and
''' CellClick requires that before it allows editing.
''' </summary>
Public Class fUnitsSet : Inherits fFormBase

    ''' <summary>
    ''' Shadows hides any base member with the same name. WithEvents lets cmdQuick_Click attach
    ''' through its Handles clause once Me_Load assigns the button.
    ''' </summary>
    Private Shadows WithEvents cmdQuickDropDown As ToolStripDropDownButton
    ''' <summary>
    ''' WithEvents lets cmdNamed_Click attach through its Handles clause once Me_Load assigns the
    ''' button.
    ''' </summary>
    Private Shadows WithEvents cmdNamed As ToolStripButton

    ''' <summary>
    ''' Passed to AddZenleLixToolStripOKandCancelButtons in Me_Load together with the OK and Cancel
    ''' click handlers.
    ''' </summary>
    Private Shadows cmdOK As cZenleLixToolStripButton
    Private Shadows cmdCancel As cZenleLixToolStripButton
    Private chkExpand As cZenleLixToolStripCheckBox
    ''' <summary>
    ''' Kept so chkExpand_CheckChanged can restore this tooltip after blanking it while the form is
    ''' expanded.
    ''' </summary>
    Private m_ChkExpandToolTipText As String
    Private chkArchitectural As cZenleLixToolStripCheckBox
    ''' <summary>
    ''' Kept for the same blank-and-restore step in chkExpand_CheckChanged as the Expand tooltip.
    ''' </summary>
    Private m_ChkArchitecturalToolTipText As String
    Private cboArchitecturalPrecision As cZenleLixToolStripComboBox
    ''' <summary>
    ''' Given to the precision combo as its tooltip when Me_Load creates it.
    ''' </summary>
    Private m_CboArchitecturalPrecisionToolTipText As String

    Private m_Length As cUnits.eLength
    Private m_Force As cUnits.eForce
    Private m_Temperature As cUnits.eTemperature
    ''' <summary>
    ''' Column of the cell that opened cboUnits (1 to 4). DataGridView1_CellClick sets it, and
    ''' cboUnits_SelectedIndexChanged reads it to choose which unit property the selection changes.
    ''' </summary>
    Private m_CboBoxColumnIndex As Integer
    ''' <summary>
    ''' Cleared at the end of Me_Load after the grid has been filled, so rows added while loading do
    ''' not push undo entries through DataGridView1_CellValueChanged.
    ''' </summary>
    Private m_SkipDatGridCellChangedEvent As Boolean = True ' always skip until load completes
    ''' <summary>
    ''' Height at load time, after centering; chkExpand_CheckChanged returns to it when the Expand
    ''' check box is cleared.
    ''' </summary>
    Protected m_SaveOriginalFormHeight As Integer
    ''' <summary>
    ''' Maps each translated drop-down text to one of the Quick constants. cmdQuick_Click looks up
    ''' the clicked item's text here, so item texts and keys must stay identical. A duplicate text
    ''' would throw, because Dictionary.Add rejects an existing key.
    ''' </summary>
    Private m_QuickDictionaryList As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' These values are stored in m_QuickDictionaryList and dispatched by the Select Case in
    ''' cmdQuick_Click, so each one needs a matching Case there.
    ''' </summary>
    Private Const QuickConsistent As Integer = 0
    Private Const QuickUS As Integer = 1
    Private Const QuickMetricSI As Integer = 2
    Private Const QuickMetricMKS As Integer = 3
    Private Const QuickMetricMicro As Integer = 4
    ''' <summary>
    ''' When the caller sets this before loading, Me_Load hides the form and moves it far off-screen
    ''' instead of centering it.
    ''' </summary>
    Public DoNotCenterForm As Boolean = False

    ''' <summary>
    ''' Snapshot taken at load. cmdCancel_Click restores a clone of it, which discards every edit
    ''' made while the form was open.
    ''' </summary>
    Private m_SavedDisplayUnitSet As cDisplayUnitSet

    ''' <summary>
    ''' The model goes to the fFormBase constructor, and everything here then works on
    ''' Model.CurrentDisplayUnitSet.
    ''' </summary>
    Public Sub New(ByVal model As cModel)
        MyBase.New(model)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The order matters in three places. The snapshot is taken before anything can edit the set.
    ''' The tool strip controls exist before the architectural settings are applied to them. The
    ''' grid is filled before m_SkipDatGridCellChangedEvent is cleared.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        SetHelpExternal()
        m_SavedDisplayUnitSet = Model.CurrentDisplayUnitSet.Clone()

        ' Placing the form at Left -100000 keeps it out of view while it still loads.
        If DoNotCenterForm Then
            Me.Visible = False
            Me.Left = -100000
        Else
            CenterForm()
        End If
        m_SaveOriginalFormHeight = Me.Height

        Me_Resize(Nothing, Nothing) 'to get the following two resizes to work

        Me.Text = cI18N.GT("Display Units", "fUnitsSet")
        m_UndoText = Me.Text

        '--Init toolStrip Buttons

        ' add quick dropdown
        cmdQuickDropDown = New ToolStripDropDownButton
        cmdQuickDropDown.Name = "cmdQuickDropDown"
        cmdQuickDropDown.Image = My.Resources.tsQuickUnitsSets
        cmdQuickDropDown.ToolTipText = cI18N.GT("Set the units set quickly", "fUnitsSet")
        ' Hides the image column of the drop-down menu, since its items are text only.
        DirectCast(cmdQuickDropDown.DropDown, ToolStripDropDownMenu).ShowImageMargin = False
        ' The quick and named buttons are created in code and appended to ToolStrip1 after the
        ' items the designer placed there.
        ToolStrip1.Items.Add(cmdQuickDropDown)
        ' now need to populate the quickDictionary list with the display text and then a integer that the menu_item click
        ' event will associate with each option.  we will use a case statement and constant integers so it is easy to follow
        ' and to add more options in the future
        m_QuickDictionaryList.Add(cI18N.GT("Consistent Units", "fUnitsSet"), QuickConsistent)
        m_QuickDictionaryList.Add(cI18N.GT("US Defaults", "fUnitsSet"), QuickUS)
        m_QuickDictionaryList.Add(cI18N.GT("Metric SI Defaults", "fUnitsSet"), QuickMetricSI)
        m_QuickDictionaryList.Add(cI18N.GT("Metric MKS Defaults", "fUnitsSet"), QuickMetricMKS)
        'add Metric Micro to the dictionary only if it is one of the available default units set types
        Dim eDefaultUnitsSetTypeList() As String = cEnumTypeConverter.GetEnumDescriptionList(GetType(cDisplayUnit.eDefaultUnitsSetType))
        ' Metric Micro is offered only when its description appears among the descriptions of
        ' eDefaultUnitsSetType, so the menu follows the types that enum provides.
        If eDefaultUnitsSetTypeList.Contains(cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eDefaultUnitsSetType.MetricMicro)) Then
            m_QuickDictionaryList.Add(cI18N.GT("Metric Micro Defaults", "fUnitsSet"), QuickMetricMicro)
        End If
        '' add the items in the dictionary to the dropdown
        Dim kvp As KeyValuePair(Of String, Integer)
        ' One item is added per key, in dictionary enumeration order, with the key text as the
        ' item text.
        For Each kvp In m_QuickDictionaryList
            cmdQuickDropDown.DropDownItems.Add(kvp.Key)
        Next

        ' set Menu Item names
        Dim tsi As ToolStripItem
        ' Each item's Name is set to its translated text, so item names change with the language.
        For Each tsi In cmdQuickDropDown.DropDownItems
            tsi.Name = tsi.Text
        Next


        'add the named sets button
        cmdNamed = New ToolStripButton
        cmdNamed.Name = "cmdNamed"
        cmdNamed.Image = My.Resources.tsNamedUnitsSets
        cmdNamed.ToolTipText = cI18N.GT("Open, save and modify named units sets", "fUnitsSet")
        ToolStrip1.Items.Add(cmdNamed)

        m_ChkExpandToolTipText = cI18N.GT("Toggles form height between default height and screen height", "fUnitsSet")

        m_ChkArchitecturalToolTipText = cI18N.GT("Displays absolute distance dimensions using architectural units, e.g., 24'-0""", "fUnitsSet")

        m_CboArchitecturalPrecisionToolTipText = cI18N.GT("Sets the precision to which architectural dimensions are displayed.", "fUnitsSet")

        '--Add xToolStripOKandCancelButtons to ToolStrip2
        AddZenleLixToolStripOKandCancelButtons(ToolStrip2, AddressOf cmdOK_Click, AddressOf cmdCancel_Click,
                                          cmdOK, cmdCancel)

        '--Add Other Controls to ToolStrip2
        AddZenleLixToolStripCheckBox("chkExpand", cI18N.GT("Expand Form", "fUnitsSet"), m_ChkExpandToolTipText,
                                AddressOf chkExpand_CheckChanged, ToolStrip2, chkExpand)

        ' The architectural check box and the precision combo go on ToolStrip2 next to Expand, and
        ' their handlers write straight into Model.CurrentDisplayUnitSet.
        AddZenleLixToolStripCheckBox("chkArchitectural", cI18N.GT("Use Architectural Dimensioning", "fUnitsSet"),
                                m_ChkArchitecturalToolTipText, AddressOf chkArchitectural_CheckChanged, ToolStrip2, chkArchitectural)

        ' The precision combo starts empty; its items are added below, after the architectural
        ' state has been applied.
        AddZenleLixToolStripComboBox("cboArchitecturalPrecision", m_CboArchitecturalPrecisionToolTipText,
                               AddressOf cboArchitecturalPrecision_SelectedIndexChanged, ToolStrip2, cboArchitecturalPrecision)

        '' turn off the escape button because it is only needed to capture the keystroke NOT the form closure
        cmdEscapeButton.Left = -10000

        'Init Architectural Items
        chkArchitectural.Checked = Model.CurrentDisplayUnitSet.UseArchitecturalDimensioning
        ' The precision combo shows only while architectural dimensioning is on.
        ' SetChkArchitecturalVisibility later also hides both controls when absolute distances are
        ' not in inches or feet.
        cboArchitecturalPrecision.Visible = chkArchitectural.Checked

        ' Items run from a whole inch down to 1/256 inch. Each item's position is used directly as
        ' the ArchitecturalDimensioningPrecision value, both when reading it here and when writing
        ' it back, so this order must follow the order of those values.
        cboArchitecturalPrecision.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnitSet.eArchitecturalDimensionPrecision.Inch))
        cboArchitecturalPrecision.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnitSet.eArchitecturalDimensionPrecision.HalfInch))
        cboArchitecturalPrecision.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnitSet.eArchitecturalDimensionPrecision.QuarterInch))
        cboArchitecturalPrecision.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnitSet.eArchitecturalDimensionPrecision.EighthInch))
        cboArchitecturalPrecision.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnitSet.eArchitecturalDimensionPrecision.SixteenthInch))
        cboArchitecturalPrecision.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnitSet.eArchitecturalDimensionPrecision.ThirtySecondInch))
        cboArchitecturalPrecision.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnitSet.eArchitecturalDimensionPrecision.SixtyForthInch))
        cboArchitecturalPrecision.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnitSet.eArchitecturalDimensionPrecision.OneTwentyEighthInch))
        cboArchitecturalPrecision.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnitSet.eArchitecturalDimensionPrecision.TwoFiftySixthInch))

        ' The stored precision value is used as the combo position. For example, a value of 2
        ' selects the third item added above.
        cboArchitecturalPrecision.SelectedIndex = Model.CurrentDisplayUnitSet.ArchitecturalDimensioningPrecision

        ' The unit combo stays hidden until a unit cell is clicked.
        cboUnits.Visible = False

        ' Columns must exist before rows are added. FillDataGrid also sets the architectural
        ' controls' visibility from the absolute distance unit.
        Me.InitializeDataGrid()
        Me.FillDataGrid()

        ' From here on, each change to a grid value pushes an undo entry.
        m_SkipDatGridCellChangedEvent = False


    End Sub

    ''' <summary>
    ''' Moving the current cell to the first cell ends an edit in progress. The pending value then
    ''' passes through CellValidating and CellValidated and reaches the model before the form
    ''' closes.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        If DataGridView1.CurrentCell.IsInEditMode Then
            DataGridView1.CurrentCell = DataGridView1(0, 0)
        End If
        ' OtherModelChanged is raised on every OK, whether or not anything was edited.
        OtherModelChanged = True
        CheckUndoForOK()
        DoFormOK()
    End Sub

    ''' <summary>
    ''' Every edit goes straight into Model.CurrentDisplayUnitSet, so cancelling puts a clone of the
    ''' load-time snapshot back in its place.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        'restore the saved DisplayUnitSet
        Model.CurrentDisplayUnitSet = m_SavedDisplayUnitSet.Clone()
        ' These steps run before the undo check, so the model already holds the restored set when
        ' CheckUndoForCancel runs.
        Model.CurrentDisplayUnitSet.Container = Model
        Model.CurrentDisplayUnitSet.SetListContainers()

        CheckUndoForCancel()
        DoFormCancelled()
    End Sub

    ''' <summary>
    ''' Escape takes the same restore-and-cancel path as the Cancel button.
    ''' </summary>
    Private Sub cmdEscapeButton_Click(sender As Object, e As EventArgs) Handles cmdEscapeButton.Click
        cmdCancel_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Expanding fills the full working-area height and moves the form to its top. Collapsing
    ''' restores the load-time height and centers the form vertically. For example, with a working
    ''' area at top 0 that is 1040 high and a 600-high form, Top becomes 0 + (1040 - 600) / 2 = 220.
    ''' </summary>
    Public Overridable Sub chkExpand_CheckChanged(ByVal sender As System.Object, e As System.EventArgs)
        If chkExpand.Checked Then
            Me.Height = My.Computer.Screen.WorkingArea.Height
            Me.Top = My.Computer.Screen.WorkingArea.Top

            ' The tooltips of both check boxes are blanked while expanded and put back from the
            ' stored texts on collapse.
            chkExpand.ToolTipText = ""
            chkArchitectural.ToolTipText = ""

        Else
            Me.Height = m_SaveOriginalFormHeight
            Me.Top = CInt(My.Computer.Screen.WorkingArea.Top + (My.Computer.Screen.WorkingArea.Height - Me.Height) / 2)

            chkExpand.ToolTipText = m_ChkExpandToolTipText
            chkArchitectural.ToolTipText = m_ChkArchitecturalToolTipText

        End If

    End Sub

    ''' <summary>
    ''' Writes the choice into the current set at once, so only Cancel's load-time snapshot undoes
    ''' it. While checked, the label is longer, and the tool strip lays out again to fit it.
    ''' </summary>
    Public Sub chkArchitectural_CheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Model.CurrentDisplayUnitSet.UseArchitecturalDimensioning = chkArchitectural.Checked
        cboArchitecturalPrecision.Visible = chkArchitectural.Checked

        If chkArchitectural.Checked Then
            chkArchitectural.Text = cI18N.GT("Use Architectural Dimensioning with Precision", "fUnitsSet")
            Me.ToolStrip2.PerformLayout()
        Else
            chkArchitectural.Text = cI18N.GT("Use Architectural Dimensioning", "fUnitsSet")
        End If
    End Sub

    ''' <summary>
    ''' The selected position is stored directly as the precision value, which relies on the item
    ''' order built in Me_Load.
    ''' </summary>
    Public Sub cboArchitecturalPrecision_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Model.CurrentDisplayUnitSet.ArchitecturalDimensioningPrecision = cboArchitecturalPrecision.SelectedIndex
    End Sub

    ''' <summary>
    ''' Called from FillDataGrid and after the AbsDist unit changes in
    ''' cboUnits_SelectedIndexChanged. For example, switching AbsDist from ft to mm hides both
    ''' controls but leaves the stored UseArchitecturalDimensioning flag unchanged.
    ''' </summary>
    Private Sub SetChkArchitecturalVisibility()
        'architectural dimensions only makes sense for inch and ft
        Dim isVisible As Boolean = False
        Select Case Model.CurrentDisplayUnitSet.Units(cDisplayUnit.eType.AbsDist).Length
            Case cUnits.eLength.inch, cUnits.eLength.ft
                isVisible = True
            Case Else
                isVisible = False
        End Select

        chkArchitectural.Visible = isVisible
        ' The precision combo needs both conditions: absolute distance in inches or feet, and the
        ' check box checked.
        cboArchitecturalPrecision.Visible = isVisible And chkArchitectural.Checked

    End Sub

    ''' <summary>
    ''' Keeps the grid filling the space between the tool strips. Example at dpiScaleY 1.5: with
    ''' ToolStrip2.Top at 500 and Panel1.Top at 40, Panel1 is 500 - 40 - 6 = 454 high. With a
    ''' 25-high ToolStrip1, the grid is 454 - 25 - 10 = 419, because CInt rounds 10.5 to the even
    ''' 10.
    ''' </summary>
    Protected Overridable Sub Me_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Me.Panel1.Height = Me.ToolStrip2.Top - Me.Panel1.Top - CInt(4 * Me.dpiScaleY)
        Me.DataGridView1.Height = Me.Panel1.Height - Me.ToolStrip1.Height - CInt(7 * Me.dpiScaleY)

    End Sub

    ''' <summary>
    ''' Builds the eight columns in a fixed order: 0 item, 1 length, 2 force, 3 temperature, 4 units
    ''' label, 5 decimal places, 6 significant figures, 7 zero tolerance. CellClick, AddDataRow,
    ''' FillCboUnits and SetUnitLabelCellBackColorAndText address columns by these positions, so
    ''' inserting a column shifts them all.
    ''' </summary>
    Protected Overridable Sub InitializeDataGrid()

        ' The width figures become fill weights, so each column gets a share of the grid width.
        ' The item column gets 210 of the 860 total, about a quarter.
        AddDataGridColumn("txtItem", cI18N.GT("Item", "fUnitsSet"), 210)
        AddDataGridColumn("txtLengthUnit", cI18N.GT("Length Unit", "fUnitsSet"), 70)
        AddDataGridColumn("txtForceUnit", cI18N.GT("Force Unit", "fUnitsSet"), 60)
        AddDataGridColumn("txtTempUnit", cI18N.GT("Temperature Unit", "fUnitsSet"), 80)
        AddDataGridColumn("txtUnitsLabel", cI18N.GT("Units Label", "fUnitsSet"), 150)
        AddDataGridColumn("txtDecimalPlaces", cI18N.GT("Decimal Places", "fUnitsSet"), 70)
        AddDataGridColumn("txtMinSigFigures", cI18N.GT("Minimum Significant Figures", "fUnitsSet"), 120)
        AddDataGridColumn("txtZeroTolerance", cI18N.GT("Zero Tolerance", "fUnitsSet"), 100)

        With DataGridView1
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .AllowUserToResizeColumns = True   '--This is an example of what you would need to change if you wanted to keep 
            ' the column widths constant. 
            .AllowUserToResizeRows = False    '--also disable row sizing so the data grid view does not look so awkward
            .AllowDrop = False
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            .ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            ' Fill mode is what turns the fill weights into proportional widths.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Row header width scales with the horizontal DPI factor, for example 45 pixels at
            ' 1.5.
            .RowHeadersWidth = CInt(30 * dpiScaleX)

            'The following lines make the rows very slightly smaller
            .RowTemplate.Height = .RowTemplate.Height - 4
        End With

        ' Every column except the item text is centered. Sorting is disabled on all columns
        ' because the grouping depends on row order: each header row sits directly above its
        ' items.
        For index As Integer = 0 To DataGridView1.Columns.Count - 1
            With DataGridView1.Columns(index)
                If index > 0 Then
                    .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                End If
                .DefaultCellStyle.ForeColor = SystemColors.WindowText
                .SortMode = DataGridViewColumnSortMode.NotSortable  '--to disable sorting, NotSortable = disabled
            End With
        Next

        ' These Tags give the unit type used in validation. CellValidating reads them and checks
        ' decimal places and significant figures as integers, and zero tolerance as a real number.
        DataGridView1.Columns("txtDecimalPlaces").Tag = cDisplayUnit.eType.UnitlessInteger
        DataGridView1.Columns("txtMinSigFigures").Tag = cDisplayUnit.eType.UnitlessInteger
        DataGridView1.Columns("txtZeroTolerance").Tag = cDisplayUnit.eType.UnitlessDouble

        ' The unit columns are read-only, so they change only through the cboUnits overlay; the
        ' three numeric columns stay editable in place.
        DataGridView1.Columns("txtItem").ReadOnly = True
        DataGridView1.Columns("txtLengthUnit").ReadOnly = True
        DataGridView1.Columns("txtForceUnit").ReadOnly = True
        DataGridView1.Columns("txtTempUnit").ReadOnly = True
        DataGridView1.Columns("txtUnitsLabel").ReadOnly = True

        Me.FillDataGrid()

    End Sub

    ''' <summary>
    ''' The relative width becomes the column's FillWeight, which only matters while
    ''' AutoSizeColumnsMode is Fill.
    ''' </summary>
    Protected Sub AddDataGridColumn(ByVal columnName As String, ByVal headerText As String, ByVal relativeWidth As Integer)

        Dim index As Integer = DataGridView1.Columns.Add(columnName, headerText)
        DataGridView1.Columns(index).FillWeight = CSng(relativeWidth)

    End Sub

    ''' <summary>
    ''' Clears and rebuilds every row from Model.CurrentDisplayUnitSet. Each group records the row
    ''' count before adding its items, then inserts a bold header at that index only if at least one
    ''' item was visible. For example, a group starting at row 5 that adds rows 5 to 7 gets its
    ''' header at 5, pushing its items to 6 to 8. A group whose types are all hidden leaves no
    ''' header.
    ''' </summary>
    Public Sub FillDataGrid()

        DataGridView1.Rows.Clear()

        Dim localHeaderText As String = String.Empty
        Dim localRowIndex As Integer = -1
        Dim localItemsAdded As Boolean = False

        localHeaderText = cI18N.GT("Structure Dimensions", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        ' AddDataRow only ever sets this flag to True, so it has to be reset before each group.
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.AbsDist, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.RelDist, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.StructureArea, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Angles, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)


        localHeaderText = cI18N.GT("Section Dimensions", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.Length, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Length2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Length3, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Length4, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Length6, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.RebarAreas, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.RebarAreasOverL, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)


        localHeaderText = cI18N.GT("Displacements", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.DisplTrans, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.DisplRot, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Drift, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.LengthOverRad, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.RadOverLength, localItemsAdded)    '--add new rad/length option

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)


        localHeaderText = cI18N.GT("Forces", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.Force, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.FOverL, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.FOverL2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Moment, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.MomentOverL, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.TempAbsolute, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.TempChange, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.TempOverL, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)


        localHeaderText = cI18N.GT("Stresses", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.Modulus, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.StressInput, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.StressOutput, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Strain, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Expansion, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)


        localHeaderText = cI18N.GT("Stiffness", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.StiffnessTrans, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.StiffnessRot, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.StiffnessTransRot, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.StiffnessTransOverL, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.StiffnessRotOverL, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.StiffnessTransOverL2, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)

        localHeaderText = cI18N.GT("Time Related", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.Period, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Frequency, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.AccelTrans, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.AccelRot, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.VelocityTrans, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.VelocityRot, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.OtherTime, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)

        localHeaderText = cI18N.GT("Mass and Weight", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.Mass, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.MassOverL, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.MassOverL2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.MassOverL3, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Weight, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.WeightOverL, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.WeightOverL2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.WeightOverL3, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.WeightTimesL2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.RotInert, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Length5, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)

        localHeaderText = cI18N.GT("Modal Factors", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.ModParTrans, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.ModParRot, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.ModStiff, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.ParMassRatio, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.ModMass, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)

        localHeaderText = cI18N.GT("Damping Items", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.DampEffTrans, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.DampEffRot, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.DampTransRot, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.DampNLTrans, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.DampNLRot, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.DampEffTransOverL, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.DampEffTransOverL2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.DampRatio, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)

        localHeaderText = cI18N.GT("Miscellaneous", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.OneOverLength, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.OneOverLength2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.PriceOverWeight, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Energy, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.ThermCoeff, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.SliderRate, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.DemandCapacityRatio, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.ReinforcementRatio, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)

        localHeaderText = cI18N.GT("Heat Transfer", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.Power, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.PowerOverTemp, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.PowerOverTemp4, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.PowerOverL, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.PowerOverL2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.PowerOverL3, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.PowerOverTempL, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.PowerOverTemp4L, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.PowerOverTempL2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.PowerOverTemp4L2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.EnergyOverTemp, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.EnergyOverTempL3, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.TempOverTime, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)

        localHeaderText = cI18N.GT("Special Items", "fUnitsSet")
        localRowIndex = DataGridView1.Rows.Count
        localItemsAdded = False

        Me.AddDataRow(cDisplayUnit.eType.FrequencyRadPerSec, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.EigenValue, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.kM, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.mph, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.kpa, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.mps, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.rpm, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Text, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.TextYesNo, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.UnitlessInteger, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.UnitlessDouble, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.UnitlessPercent, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.UnitlessOneOverSec, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.UnitlessOneOverSec2, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.psf, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.ft, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.Pa, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.kgOverMeter3, localItemsAdded)
        Me.AddDataRow(cDisplayUnit.eType.m, localItemsAdded)

        If localItemsAdded Then Me.InsertSectionHeaderRow(localRowIndex, localHeaderText)

        ' Runs after the rows exist, so the architectural controls follow the AbsDist unit now in
        ' the set, including after cmdQuick_Click replaces the set.
        SetChkArchitecturalVisibility()

    End Sub

    ''' <summary>
    ''' Shared gray for the item column and header rows; gray unit cells also mark values that
    ''' cannot be edited.
    ''' </summary>
    Private lightGrayColor As Color = Color.LightGray

    ''' <summary>
    ''' Header rows get an empty-string Tag, which is how the handlers tell them from data rows, and
    ''' they are read-only in every column. The bold font is built from the cell's inherited font,
    ''' so it keeps the grid's typeface and size.
    ''' </summary>
    Private Sub InsertSectionHeaderRow(ByVal RowIndex As Integer, ByVal Text As String)

        DataGridView1.Rows.Insert(RowIndex, New Object() {Text})
        DataGridView1.Rows(RowIndex).Tag = ""
        DataGridView1.Rows(RowIndex).ReadOnly = True
        With DataGridView1.Rows(RowIndex).Cells(0)
            .Style.Font = New Font(.InheritedStyle.Font, FontStyle.Bold)
        End With
        For colIndex As Integer = 0 To DataGridView1.Columns.Count - 1
            DataGridView1.Rows(RowIndex).Cells(colIndex).Style.BackColor = lightGrayColor
        Next
    End Sub

    ''' <summary>
    ''' Adds one row for a unit type unless the set marks that type hidden from this form. The
    ''' length cell shows the special length description when one is set, in place of the base
    ''' length. Unit columns that do not apply stay blank and gray, and CellClick treats blank cells
    ''' as not editable.
    ''' </summary>
    Private Sub AddDataRow(ByVal MyUnitsType As cDisplayUnit.eType, ByRef ItemWasAdded As Boolean)

        If Not Model.CurrentDisplayUnitSet.Units(MyUnitsType).VisibleInUnitsForm Then Exit Sub

        Dim WorkString As String = ""
        Dim length As String = ""
        Dim force As String = ""
        Dim temperature As String = ""
        Dim specialUnits As String = ""
        Dim genericName As String = ""
        Dim newRowIndex As Integer

        ' Four leading spaces indent item names under the bold section headers.
        WorkString = Space(4) & cDisplayUnit.Description(MyUnitsType)

        With Model.CurrentDisplayUnitSet.Units(MyUnitsType)
            If Not (.Length = cUnits.eLength.NotApplicable) Then
                length = cEnumTypeConverter.GetEnumDescription(.Length)
                If Not (.LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable) Then
                    length = cEnumTypeConverter.GetEnumDescription(.LengthUnitSpecial)
                End If
            End If

            If Not (.Force = cUnits.eForce.NotApplicable) Then force = cEnumTypeConverter.GetEnumDescription(.Force)
            If Not (.Temperature = cUnits.eTemperature.NotApplicable) Then temperature = cEnumTypeConverter.GetEnumDescription(.Temperature)

            genericName = cDisplayUnit.Name(MyUnitsType, .Length, .Force, .Temperature, .LengthUnitSpecial, .SpecialUnitName, True)
            ' The values go in column order: item, length, force, temperature, label, decimal
            ' places, significant figures, zero tolerance.
            newRowIndex = DataGridView1.Rows.Add(WorkString, length, force, temperature, genericName, .NumberDecimalPlaces, .NumberSignificantFigures, .ZeroTolerance)
            ' Later handlers cast this Tag back to the unit type to find the unit.
            DataGridView1.Rows(newRowIndex).Tag = MyUnitsType
            DataGridView1.Rows(newRowIndex).Cells(0).Style.BackColor = lightGrayColor

            ' Columns 1 to 3 are the unit columns, and a blank one means that unit does not apply
            ' to this type.
            For columnIndex = 1 To 3
                If Trim$(DataGridView1.Rows(newRowIndex).Cells(columnIndex).Value) = "" Then
                    DataGridView1.Rows(newRowIndex).Cells(columnIndex).Style.BackColor = System.Drawing.Color.LightGray
                End If
            Next columnIndex

            ' Recomputes the label and sets the White or gray state of column 4 that CellClick
            ' checks.
            SetUnitLabelCellBackColorAndText(newRowIndex)

            ItemWasAdded = True

        End With

    End Sub

    ''' <summary>
    ''' Column 4 turns White when GetSpecialUnitsNames reports special names for the type, and gray
    ''' otherwise. DataGridView1_CellClick uses exactly that White test before offering special
    ''' names, so this color is part of the editing logic.
    ''' </summary>
    Private Sub SetUnitLabelCellBackColorAndText(ByVal RowIndex As Integer)
        Dim WorkColor As System.Drawing.Color
        Dim MyUnitsType As cDisplayUnit.eType = DirectCast(DataGridView1.Rows(RowIndex).Tag, cDisplayUnit.eType)
        WorkColor = System.Drawing.Color.LightGray
        Dim genericName As String = ""

        Dim Count As Integer = 0
        Dim SpecialNames() As String = Nothing


        If Model.CurrentDisplayUnitSet.Units(MyUnitsType).GetSpecialUnitsNames(Count, SpecialNames) Then WorkColor = System.Drawing.Color.White

        With Model.CurrentDisplayUnitSet.Units(MyUnitsType)
            genericName = cDisplayUnit.Name(MyUnitsType, .Length, .Force, .Temperature, .LengthUnitSpecial, .SpecialUnitName, True)
        End With

        DataGridView1.Rows(RowIndex).Cells(4).Style.BackColor = WorkColor
        DataGridView1.Rows(RowIndex).Cells(4).Value = genericName

    End Sub

    ''' <summary>
    ''' Opens the unit combo over a clicked unit cell. The combo is hidden instead for column 0 and
    ''' columns 5 to 7. It is also hidden for header cells (row index -1), blank cells (units that
    ''' do not apply, and section header rows) and label cells that are not White.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick

        '--Make sure that the click is a valid cell and that the cell in not null.  Display the cboUnits
        '  combobox if the click is a valid cell and the cell is not null.
        If e.ColumnIndex >= 1 AndAlso e.ColumnIndex <= 4 AndAlso e.RowIndex >= 0 Then
            If Trim$(DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) = "" Then
                cboUnits.Visible = False
            Else

                Dim doEdit As Boolean = True

                If e.ColumnIndex = 4 Then '- special name
                    If DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.BackColor <> System.Drawing.Color.White Then
                        doEdit = False
                    End If
                End If

                If doEdit Then
                    Dim Rect As Rectangle
                    ' The combo is placed over the cell using the cell's displayed rectangle,
                    ' offset by the grid's own position on its container.
                    Rect = DataGridView1.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
                    cboUnits.Top = DataGridView1.Top + Rect.Top
                    cboUnits.Left = DataGridView1.Left + Rect.Left
                    cboUnits.Width = Rect.Width
                    ' Only the length cell of the RebarAreasOverL row offers the area-per-length
                    ' choices.
                    Dim includeRebarAreasOverLItems As Boolean = (e.ColumnIndex = 1 And CInt(DataGridView1.Rows(e.RowIndex).Tag) = cDisplayUnit.eType.RebarAreasOverL)
                    ' The row index goes into cboUnits.Tag before FillCboUnits runs, because the
                    ' column 4 branch of FillCboUnits reads it from there.
                    cboUnits.Tag = e.RowIndex
                    Me.FillCboUnits(e.ColumnIndex, includeRebarAreasOverLItems)
                    ' Preselects the item matching the cell text, ignoring case. SkipEvent around
                    ' the assignment stops cboUnits_SelectedIndexChanged from treating it as a
                    ' user choice and adding an undo entry. If no item matches, nothing is
                    ' preselected.
                    For i As Integer = 0 To cboUnits.Items.Count - 1
                        If StrComp(cboUnits.Items(i), DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, vbTextCompare) = 0 Then
                            SkipEvent = True
                            cboUnits.SelectedIndex = i
                            SkipEvent = False
                            Exit For
                        End If
                    Next
                    cboUnits.Visible = True
                    ' Saved for cboUnits_SelectedIndexChanged, which runs when the user picks an
                    ' item.
                    m_CboBoxColumnIndex = e.ColumnIndex
                Else
                    cboUnits.Visible = False
                End If
            End If
        Else
            cboUnits.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' The combo was placed from the cell rectangle at click time, so a column resize hides it
    ''' rather than leaving it over the wrong cell.
    ''' </summary>
    Private Sub DataGridView1_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DataGridView1.ColumnWidthChanged
        cboUnits.Visible = False
    End Sub

    ''' <summary>
    ''' Scrolling moves the cells away from the combo's fixed position, so it is hidden here as
    ''' well.
    ''' </summary>
    Private Sub DataGridView1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles DataGridView1.Scroll
        cboUnits.Visible = False
    End Sub

    ''' <summary>
    ''' Lists the choices for the clicked column. The item texts are enum descriptions, and
    ''' cboUnits_SelectedIndexChanged maps them back by comparing against the same descriptions, so
    ''' both places must list matching values.
    ''' </summary>
    Private Sub FillCboUnits(ByVal ColumnIndex As Integer, Optional ByVal IncludeRebarAreasOverLItems As Boolean = False)

        cboUnits.Items.Clear()

        Select Case ColumnIndex
            Case 1 ' length unit 

                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.inch))
                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.ft))
                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.mm))
                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.cm))
                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eLength.m))

                ' Each of these entries pairs an area with a length; selecting one in
                ' cboUnits_SelectedIndexChanged also sets the matching base length.
                If IncludeRebarAreasOverLItems Then
                    cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.in2Overft))
                    cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.mm2Overm))
                    cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.cm2Overm))
                End If

            Case 2 ' force unit 

                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.lb))
                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kip))
                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.N))
                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kN))
                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kgf))
                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eForce.tonf))

            Case 3

                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.F))
                cboUnits.Items.Add(cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.C))

            ' Column 4 lists the generic name first, then SpecialNames(1) through
            ' SpecialNames(Count). cboUnits_SelectedIndexChanged stores SelectedIndex as
            ' SpecialUnitName, so position 0 is the generic name and position n is
            ' SpecialNames(n). If the type has no special names, the list stays empty.
            Case 4

                Dim RowIndex As Integer = cboUnits.Tag
                Dim MyUnitsType As cDisplayUnit.eType = DirectCast(DataGridView1.Rows(RowIndex).Tag, cDisplayUnit.eType)

                Dim Count As Integer = 0
                Dim SpecialNames() As String = Nothing
                If Model.CurrentDisplayUnitSet.Units(MyUnitsType).GetSpecialUnitsNames(Count, SpecialNames) Then
                    With Model.CurrentDisplayUnitSet.Units(MyUnitsType)
                        cboUnits.Items.Add(cDisplayUnit.Name(MyUnitsType, .Length, .Force, .Temperature, .LengthUnitSpecial, False))
                        For I As Integer = 1 To Count
                            cboUnits.Items.Add(SpecialNames(I))
                        Next I
                    End With
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Applies the picked item to the unit in the row held by cboUnits.Tag, choosing the property
    ''' by m_CboBoxColumnIndex, then refreshes the label cell and hides the combo. The undo entry is
    ''' added before any property changes, so it records the set as it was.
    ''' </summary>
    Private Sub cboUnits_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboUnits.SelectedIndexChanged

        ' DataGridView1_CellClick sets SkipEvent while it preselects the current value.
        If SkipEvent Then Exit Sub

        Dim RowIndex As Integer = cboUnits.Tag
        Dim MyUnitsType As cDisplayUnit.eType = DirectCast(DataGridView1.Rows(RowIndex).Tag, cDisplayUnit.eType)

        ' Update the data in the cell and the data grid box
        Me.UndoGroup.Add(New cUndoAboutToModify(Model.CurrentDisplayUnitSet))

        With Model.CurrentDisplayUnitSet.Units(MyUnitsType)
            Select Case m_CboBoxColumnIndex
                ' Each plain length clears any special length. Each special entry also sets the
                ' base length; for example, choosing mm2Overm sets Length to mm as well.
                Case 1 ' LengthLabel
                    Select Case cboUnits.Text
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.inch)
                            .Length = cUnits.eLength.inch
                            .LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.ft)
                            .Length = cUnits.eLength.ft
                            .LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.micron)
                            .Length = cUnits.eLength.micron
                            .LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.mm)
                            .Length = cUnits.eLength.mm
                            .LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.cm)
                            .Length = cUnits.eLength.cm
                            .LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eLength.m)
                            .Length = cUnits.eLength.m
                            .LengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
                        Case cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.in2Overft)
                            .Length = cUnits.eLength.inch
                            .LengthUnitSpecial = cDisplayUnit.eLengthSpecial.in2Overft
                        Case cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.mm2Overm)
                            .Length = cUnits.eLength.mm
                            .LengthUnitSpecial = cDisplayUnit.eLengthSpecial.mm2Overm
                        Case cEnumTypeConverter.GetEnumDescription(cDisplayUnit.eLengthSpecial.cm2Overm)
                            .Length = cUnits.eLength.cm
                            .LengthUnitSpecial = cDisplayUnit.eLengthSpecial.cm2Overm

                    End Select
                    ' The cell takes the combo text, and the label is then recomputed from the new
                    ' units.
                    DataGridView1.Rows(RowIndex).Cells(m_CboBoxColumnIndex).Value = cboUnits.Text
                    SetUnitLabelCellBackColorAndText(RowIndex)
                Case 2 ' ForceLabel
                    Select Case cboUnits.Text
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.lb)
                            .Force = cUnits.eForce.lb
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kip)
                            .Force = cUnits.eForce.kip
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.N)
                            .Force = cUnits.eForce.N
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kN)
                            .Force = cUnits.eForce.kN
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.kgf)
                            .Force = cUnits.eForce.kgf
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eForce.tonf)
                            .Force = cUnits.eForce.tonf
                    End Select
                    DataGridView1.Rows(RowIndex).Cells(m_CboBoxColumnIndex).Value = cboUnits.Text
                    SetUnitLabelCellBackColorAndText(RowIndex)
                ' The temperature case updates only its own cell here; the common step after the
                ' Select refreshes the label.
                Case 3 ' TempLabel
                    Select Case cboUnits.Text
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.F)
                            .Temperature = cUnits.eTemperature.F
                        Case cEnumTypeConverter.GetEnumDescription(cUnits.eTemperature.C)
                            .Temperature = cUnits.eTemperature.C
                    End Select
                    DataGridView1.Rows(RowIndex).Cells(m_CboBoxColumnIndex).Value = cboUnits.Text
                Case 4 'special unit name
                    ' The position is stored directly: 0 for the generic name, otherwise the index
                    ' into the special names listed by FillCboUnits.
                    .SpecialUnitName = cboUnits.SelectedIndex
            End Select
        End With
        ' Rebuilds the label text after every column case, including a special name chosen in
        ' column 4.
        With Model.CurrentDisplayUnitSet.Units(MyUnitsType)
            DataGridView1.Rows(RowIndex).Cells(4).Value = cDisplayUnit.Name(MyUnitsType, .Length, .Force, .Temperature, .LengthUnitSpecial, .SpecialUnitName)
        End With

        ' Hide the combobox
        cboUnits.Visible = False

        ' A new absolute distance unit can make architectural dimensioning available or
        ' unavailable.
        If MyUnitsType = cDisplayUnit.eType.AbsDist Then
            SetChkArchitecturalVisibility()
        End If

    End Sub

    'This procedure is a placeholder function. All it does is make sure
    '  the data portion of the Structure will be updated with a valid value.
    Private Sub DataGridView1_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged

        ' Update the data in the cell and the data grid box
        If m_SkipDatGridCellChangedEvent Then Exit Sub
        'NOTE m_SkipDatGridCellChangedEvent = True until the form has loaded
        Me.UndoGroup.Add(New cUndoAboutToModify(Model.CurrentDisplayUnitSet))
        ' Any cell value change after loading, whether typed or set in code, adds an undo entry
        ' for the current set.
        Exit Sub

    End Sub

    ''' <summary>
    ''' Looks up the clicked text in m_QuickDictionaryList, and unknown text does nothing.
    ''' Consistent units opens fConsistentUnits and, unless it is cancelled, passes its length,
    ''' force and temperature on. The other choices pass NotApplicable for all three and leave the
    ''' choice to the default type. The set is then reset by
    ''' cDisplayUnit.UpdateCurrentUnitsToDefaults and the grid refilled.
    ''' </summary>
    Public Sub cmdQuick_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmdQuickDropDown.DropDownItemClicked
        Dim Value As Integer
        Dim DefaultType As cDisplayUnit.eDefaultUnitsSetType
        'Determine which quick dropdown item the user selected based on what the text of the item is
        If m_QuickDictionaryList.TryGetValue(e.ClickedItem.Text, Value) Then
            'display the global units form, pass selected length, force and temperature units, and default state, after user OK reset DisplayUnitSet
            Dim MyLength As cUnits.eLength = cUnits.eLength.NotApplicable
            Dim MyForce As cUnits.eForce = cUnits.eForce.NotApplicable
            Dim MyTemperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable

            Select Case Value
                Case QuickConsistent
                    DefaultType = cDisplayUnit.eDefaultUnitsSetType.Consistent
                    'create form
                    Dim MyFConsistentUnits As fConsistentUnits
                    Dim cConsistentUnits As New cConsistentUnits
                    cConsistentUnits.Container = xApplication.ObjectModel()

                    MyFConsistentUnits = New fConsistentUnits(Model, cConsistentUnits)
                    MyFConsistentUnits.Parent = Me 'set parent property

                    'show dialog of form
                    MyFConsistentUnits.ShowDialog()
                    ' The cancelled flag is read before Dispose, while the dialog object is still
                    ' intact.
                    Dim consistentUnitsCancelled As Boolean = MyFConsistentUnits.FormCancelled
                    MyFConsistentUnits.Dispose()

                    ' Returns before any undo entry is added or any unit is changed when
                    ' the consistent units form was cancelled.
                    If consistentUnitsCancelled Then Exit Sub

                    ' The chosen units are read from the cConsistentUnits object that the dialog
                    ' edited.
                    MyLength = cConsistentUnits.Length
                    MyForce = cConsistentUnits.Force
                    MyTemperature = cConsistentUnits.Temperature
                    'if user presses ok then create new displayUnitSet based on resulting combination of length, force, and temperature units


                Case QuickUS
                    DefaultType = cDisplayUnit.eDefaultUnitsSetType.USCustomary
                Case QuickMetricSI
                    DefaultType = cDisplayUnit.eDefaultUnitsSetType.MetricSI
                Case QuickMetricMKS
                    DefaultType = cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                Case QuickMetricMicro
                    DefaultType = cDisplayUnit.eDefaultUnitsSetType.MetricMicro

            End Select

            ' The undo entry comes before the reset, so it records the set as it was before the
            ' defaults replace it.
            Me.UndoGroup.Add(New cUndoAboutToModify(Model.CurrentDisplayUnitSet))
            cDisplayUnit.UpdateCurrentUnitsToDefaults(DefaultType, MyLength, MyForce, MyTemperature)
            Me.FillDataGrid()
        End If
    End Sub

    ''' <summary>
    ''' Opens the named units sets dialog modally on the model's collection of sets and disposes it
    ''' once it closes.
    ''' </summary>
    Private Sub cmdNamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNamed.Click
        'create input form
        Dim MyFNamedSetUnits As New fNamedSetUnits(Model.DisplayUnitSets)
        MyFNamedSetUnits.Parent = Me 'set parent property
        MyFNamedSetUnits.ShowDialog()
        MyFNamedSetUnits.Dispose()
    End Sub

    ''' <summary>
    ''' Shift plus double-click on a decimal places, significant figures or zero tolerance cell of a
    ''' data row hands that cell to the application calculator. Column and row header cells and
    ''' section header rows are skipped.
    ''' </summary>
    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        If (My.Computer.Keyboard.ShiftKeyDown) Then
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            With DataGridView1.Columns(e.ColumnIndex)
                Select Case .Name
                    Case "txtDecimalPlaces", "txtMinSigFigures", "txtZeroTolerance"
                        If Trim(DataGridView1.Rows(e.RowIndex).Tag) = "" Then Exit Sub
                        xApplication.Calculator.CalculatorFromDatGridShiftDoubleClick(DataGridView1, e.ColumnIndex, e.RowIndex)
                End Select
            End With
        End If

    End Sub

    ''' <summary>
    ''' Shift+Enter on the same three numeric columns opens the calculator for the current cell,
    ''' matching the Shift double-click path.
    ''' </summary>
    Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown

        If (My.Computer.Keyboard.ShiftKeyDown) Then
            If e.KeyCode = Keys.Enter Then
                With DataGridView1.Columns(DataGridView1.CurrentCell.ColumnIndex)
                    Select Case .Name
                        Case "txtDecimalPlaces", "txtMinSigFigures", "txtZeroTolerance"
                            If Trim(DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex).Tag) = "" Then Exit Sub
                            xApplication.Calculator.CalculatorFromDatGridShiftDoubleClick(DataGridView1, DataGridView1.CurrentCell.ColumnIndex, DataGridView1.CurrentCell.RowIndex)
                    End Select
                End With
            End If

        End If

    End Sub

    ''' <summary>
    ''' Validates the three numeric columns and records the result in ValidationWasSuccessful for
    ''' DataGridView1_CellValidated. It never sets e.Cancel, so focus can leave the cell, and
    ''' CellValidated handles a failure by restoring the model value. Every other column counts as
    ''' successful.
    ''' </summary>
    Private Sub DataGridView1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridView1.CellValidating

        Dim MyUnitsType As cDisplayUnit.eType

        ValidationWasSuccessful = True

        With DataGridView1.Columns(e.ColumnIndex)
            Select Case .Name
                Case "txtDecimalPlaces", "txtMinSigFigures", "txtZeroTolerance"

                    If Trim$(DataGridView1.Rows(e.RowIndex).Tag) = "" Then Exit Sub

                    ' The unit type comes from the column Tag set in InitializeDataGrid, not from
                    ' the row, and the calculator settings take the units of that type.
                    MyUnitsType = DataGridView1.Columns(e.ColumnIndex).Tag
                    'the unit type
                    xApplication.Calculator.Settings.CalculatorUnitType = MyUnitsType
                    'the units
                    xApplication.Calculator.Settings.DBInteractiveColumnUnits.Length = Model.CurrentDisplayUnitSet.Units(MyUnitsType).Length
                    xApplication.Calculator.Settings.DBInteractiveColumnUnits.Force = Model.CurrentDisplayUnitSet.Units(MyUnitsType).Force
                    xApplication.Calculator.Settings.DBInteractiveColumnUnits.Temperature = Model.CurrentDisplayUnitSet.Units(MyUnitsType).Temperature
                    xApplication.Calculator.Settings.LengthUnitSpecial = Model.CurrentDisplayUnitSet.Units(MyUnitsType).LengthUnitSpecial

                    Dim MyString As String = e.FormattedValue.ToString
                    ' CheckNum is asked for an integer when the column type is UnitlessInteger,
                    ' which covers decimal places and significant figures.
                    If Not cDisplayUnit.CheckNum(MyString, MyUnitsType = cDisplayUnit.eType.UnitlessInteger) Then
                        ValidationErrorMessageForDataGridView(sender, e.FormattedValue.ToString & Space(1) & "is an illegal value!")
                        ValidationWasSuccessful = False
                    Else
                        ' When the calculator produced the value, the edit is ended and MyString
                        ' is written into the cell.
                        If xApplication.Calculator.Settings.IsCalculatedValue Then
                            DataGridView1.EndEdit()
                            DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value = MyString
                        End If

                        'check index types
                        Select Case DataGridView1.Columns(e.ColumnIndex).Name
                            ' Range examples: 11 decimal places fails and 10 passes; 0 significant
                            ' figures fails and 1 passes; a zero tolerance of -0.001 fails and 0
                            ' passes.
                            Case "txtDecimalPlaces" 'No need to check double type because the check is already done above
                                If xMath.CLngX(MyString) < 0 Or xMath.CLngX(MyString) > 10 Then
                                    ValidationErrorMessageForDataGridView(sender, "Number of decimal places must be between 0 and 10, inclusive!")
                                    ValidationWasSuccessful = False
                                End If
                            Case "txtMinSigFigures" 'No need to check double type because the check is already done above
                                If xMath.CLngX(MyString) < 1 Or xMath.CLngX(MyString) > 10 Then
                                    ValidationErrorMessageForDataGridView(sender, "Number of significant figures must be between 1 and 10, inclusive!")
                                    ValidationWasSuccessful = False
                                End If
                            Case "txtZeroTolerance"
                                If xMath.CDblX(MyString) < 0 Then
                                    ValidationErrorMessageForDataGridView(sender, "Zero tolerance can not be negative!")
                                    ValidationWasSuccessful = False
                                End If
                        End Select
                    End If
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Runs after DataGridView1_CellValidating and acts on its ValidationWasSuccessful. A valid
    ''' value is written into the row's unit. An invalid one is replaced by the unit's current
    ''' value, the edit is ended and the cell reselected.
    ''' </summary>
    Private Sub DataGridView1_CellValidated(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DataGridView1.CellValidated

        Dim CellText As String = ""
        Dim TestTol As Double

        With DataGridView1.Columns(e.ColumnIndex)
            Select Case DataGridView1.Columns(e.ColumnIndex).Name
                Case "txtDecimalPlaces", "txtMinSigFigures", "txtZeroTolerance"
                    If Trim$(DataGridView1.Rows(e.RowIndex).Tag) = "" Then Exit Sub
                    With Model.CurrentDisplayUnitSet.Units(DirectCast(DataGridView1.Rows(e.RowIndex).Tag, cDisplayUnit.eType))
                        If Me.ValidationWasSuccessful Then

                            CellText = CStr(DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value)

                            Select Case DataGridView1.Columns(e.ColumnIndex).Name
                                Case "txtDecimalPlaces" 'An integer must be used.
                                    .NumberDecimalPlaces = CInt(CellText)

                                    ' This is half a unit in the first digit past the last shown
                                    ' decimal: 3 decimal places gives 5 × 10^-4 = 0.0005, and 0
                                    ' decimal places gives 0.5.
                                    TestTol = 5 * (10 ^ (-1 * (.NumberDecimalPlaces + 1)))

                                    'This is performed so that zero tolerance will not be test in the DB portion
                                    '  of the ATSM program as being zero.  The ATSM program forces all numbers
                                    '  less than the zero tolerance to zero.
                                    If .ZeroTolerance > TestTol Then       '-26-01-99
                                        ' This only lowers the tolerance. With 3 decimal places, a
                                        ' tolerance of 0.001 becomes 0.0005 and the cell shows the
                                        ' new value, while 0.0001 is kept.
                                        .ZeroTolerance = TestTol
                                        DataGridView1.Item(DataGridView1.Columns("txtZeroTolerance").Index, e.RowIndex).Value = .ZeroTolerance
                                    End If

                                Case "txtMinSigFigures" 'An integer must be used.
                                    ' CInt and CDbl here rely on the number and range checks that
                                    ' CellValidating already passed.
                                    .NumberSignificantFigures = CInt(CellText)
                                Case "txtZeroTolerance"
                                    .ZeroTolerance = CDbl(CellText)
                            End Select
                        Else
                            ' The model still holds the last valid value, so writing it back
                            ' discards the rejected text.
                            Select Case DataGridView1.Columns(e.ColumnIndex).Name
                                Case "txtDecimalPlaces" 'An integer must be used
                                    DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value = .NumberDecimalPlaces
                                Case "txtMinSigFigures" 'An integer must be used
                                    DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value = .NumberSignificantFigures
                                Case "txtZeroTolerance"
                                    DataGridView1.Item(e.ColumnIndex, e.RowIndex).Value = .ZeroTolerance
                            End Select
                            ' Ending the edit and reselecting leaves the user on the cell that was
                            ' rejected.
                            DataGridView1.EndEdit()
                            DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
                        End If
                    End With
            End Select
        End With

    End Sub

End Class
