' Provides the base docking form for the program's dialogs: it scales child controls for screen
' DPI, translates captions through cI18N, checks numbers in text boxes and grid cells against
' their display units using the shared calculator settings, and saves and restores each form
' type's layout. Layouts live in two shared dictionaries keyed by the form's full type name.
' InitialFormSettings is filled once per type by SetFormInitialSettings. LastFormSettings is
' written on every non-minimized close and read by SetFormFromSavedSettings and ShowNonModalForm.
' Text-box checking runs through the protected CurrentTextBox, CurrentTextBoxValue and
' ValidationWasSuccessful fields, which Form_KeyPress, Me_Deactivate and InitializeLivePreview
' pass to CheckFormNumber. Position and size properties are redeclared so that writes reach the
' float window whenever the content floats.
Imports System.Reflection
Imports System.ComponentModel
Imports System.Linq.Expressions

Public Partial Class fFormBaseZero
    Inherits DockContent

    Protected SkipEvent As Boolean
    ''' <summary>
    ''' Text of CurrentTextBox as last accepted. Me_Deactivate and Form_KeyPress compare it with the
    ''' box's live Text to decide whether a check is due, and CheckFormNumber treats an equal text
    ''' as already valid and returns True at once.
    ''' </summary>
    Protected CurrentTextBoxValue As String
    ''' <summary>
    ''' Text box currently being edited. Nothing means no text-box check is pending, so
    ''' Form_KeyPress just moves focus to OK or Cancel, and InitializeLivePreview starts the preview
    ''' without a check.
    ''' </summary>
    Protected CurrentTextBox As TextBox
    ''' <summary>
    ''' Result of the last check, written ByRef by CheckFormNumber. Me_Deactivate reads it to decide
    ''' whether the new text becomes CurrentTextBoxValue or the old baseline is kept.
    ''' </summary>
    Protected ValidationWasSuccessful As Boolean
    Protected SkipValidated As Boolean
    ''' <summary>
    ''' A single character, so it meets the one-character rule that
    ''' ParseStringWithSpecifiedSeparator enforces before splitting.
    ''' </summary>
    Protected Const TEXTBOX_ITEM_SEPARATOR As String = ";"

    ''' <summary>
    ''' Backing field for the form-typed Parent property; nothing else in this class reads or writes
    ''' it.
    ''' </summary>
    Private m_Parent As fFormBaseZero

    ''' <summary>
    ''' One flag shared by all forms and by the calculator helpers. DoFormOK and DoFormCancelled set
    ''' it as they close. CheckFormNumber sets it True before calling TextBoxDoubleClick so that no
    ''' calculator result is written back into the box.
    ''' </summary>
    Private Shared m_FormCancelled As Boolean = False

    ''' <summary>
    ''' 0.0 means not measured yet; dpi_ScaleX and dpi_ScaleY call InitializeDPIScale on first read,
    ''' and that call sets both factors.
    ''' </summary>
    Private Shared m_dpiScaleX As Double = 0.0
    Private Shared m_dpiScaleY As Double = 0.0

    ''' <summary>
    ''' Layout each form type had at its first setup, keyed by the type's full name.
    ''' SetFormInitialSettings adds each type once, ResetFormLayoutToDefault reads it, and
    ''' CenterForm skips its own size scaling and centering for types already present.
    ''' </summary>
    Protected Shared InitialFormSettings As New SortedDictionary(Of String, cFormSettings)
    ''' <summary>
    ''' Layout each form type had when it was last closed, keyed by full type name. Because it is
    ''' shared, a new instance of the same type can reopen where the previous one was.
    ''' </summary>
    Protected Shared LastFormSettings As New SortedDictionary(Of String, cFormSettings)

    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on cmdCollapseExpand_Click wires
    ''' DropDownItemClicked for whatever button is assigned here.
    ''' </summary>
    Protected WithEvents cmdCollapseExpand As ToolStripDropDownButton
    ''' <summary>
    ''' These captions are translated when the field initializers run, which happens before
    ''' InitializeComponent in the constructor body.
    ''' </summary>
    Protected m_CollapseAll As String = cI18N.GT("Collapse All")
    Protected m_ExpandToDefaults As String = cI18N.GT("Expand to Defaults")
    Protected m_ExpandAll As String = cI18N.GT("Expand All")

    ''' <summary>
    ''' Resets the text-box tracking fields after the designer code has created the controls.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        SkipEvent = False
        CurrentTextBoxValue = ""
        CurrentTextBox = Nothing
        ValidationWasSuccessful = False
        SkipValidated = False
    End Sub

    ''' <summary>
    ''' Keeps the debugger from stopping in this method, which runs for every window message the
    ''' form receives.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Without a CancelButton, the system close command goes through normal message handling.
        If Not CancelButton Is Nothing Then
            ' route the system close command (WM_SYSCOMMAND / SC_CLOSE) to the cancel button
            If (m.Msg = 274) AndAlso (m.WParam.ToInt32 = 61536) Then
                ' Clicking Cancel runs the form's own cancel path. Returning without calling the
                ' base keeps the default close from also running.
                CancelButton.PerformClick()
                Exit Sub
            End If
        End If
        MyBase.WndProc(m)
    End Sub

#Region "Me.Activated"
    Private Sub fFormBaseZero_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        On Error Resume Next
    End Sub
#End Region

#Region "Me.KeyPress"
    ''' <summary>
    ''' Hands the tracking fields to Form_KeyPress. CurrentTextBox and ValidationWasSuccessful are
    ''' passed ByRef, so the check's outcome is written straight back into the fields.
    ''' </summary>
    Protected Overridable Sub Me_KeyPress(ByVal EventSender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        Form_KeyPress(CurrentTextBox, CurrentTextBoxValue, ValidationWasSuccessful, e)
    End Sub
#End Region

#Region "Me Parent property"

    ''' <summary>
    ''' Has the same name as Control.Parent, so code holding an fFormBaseZero reference gets this
    ''' form-typed value, while code holding a plain Control reference gets the base property.
    ''' </summary>
    Public Property Parent() As fFormBaseZero
        Get
            Return m_Parent
        End Get
        Set(ByVal Value As fFormBaseZero)
            m_Parent = Value
        End Set
    End Property
#End Region

#Region "Me.Load"
    Private Sub Me_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Translates inner controls on each load, keyed by the form's Name; CenterForm translates
        ' again through StandardFormTextTranslation unless SkipTranslation is set.
        cI18N.DoTranslationForInnerControls(Me.Controls, Me.Name)
    End Sub

#End Region

#Region "Me.Form_Closing (Saving form settings at Close)"
    ''' <summary>
    ''' Snapshots this type's layout into LastFormSettings on each close, so the next instance of
    ''' the same type can be restored to it.
    ''' </summary>
    Private Sub fFormBase_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim formSettings As cFormSettings
        Dim FormName As String = Me.GetType().FullName
        ' A minimized close leaves the previous snapshot as it was. ShowHidden shows forms
        ' minimized, so a form closed while still in that state does not overwrite the snapshot.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        ' An existing entry is refilled in place; SaveFormSettings clears its dictionaries first,
        ' so no values from the earlier save survive.
        If LastFormSettings.ContainsKey(FormName) Then
            formSettings = LastFormSettings(FormName)
        Else
            formSettings = New cFormSettings
            LastFormSettings.Add(FormName, formSettings)
        End If
        ' False makes property-grid widths and description heights be read from the live grids
        ' instead of the overridable defaults.
        SaveFormSettings(formSettings, False)
    End Sub

#End Region

    ''' <summary>
    ''' Checks whether the value in the current textbox changed when the form is deactivated
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Me_Deactivate(sender As System.Object, e As System.EventArgs) Handles MyBase.Deactivate
        ' ValidationErrorMessage sets this flag while its error popup is modal. The deactivation
        ' caused by showing the popup is therefore skipped once and the flag cleared, so the same
        ' box is not checked again while its error is on screen.
        If m_SkipDeactivateCode Then
            m_SkipDeactivateCode = False
        Else
            If Not CurrentTextBox Is Nothing Then
                ' Only a text that differs from the accepted baseline is checked.
                If CurrentTextBoxValue <> CurrentTextBox.Text Then
                    '
                    ' If the value in the text box changed, do a check
                    '
                    Dim LastTextBox As TextBox = CurrentTextBox
                    ' Keep the box and its last good text, because CheckFormNumber and the
                    ' validation events raised below may change the tracking fields.
                    Dim LastTextBoxValue As String = CurrentTextBoxValue
                    ' Runs the unit check, which may show the error popup; the outcome lands in
                    ' ValidationWasSuccessful through the ByRef argument.
                    Me.CheckFormNumber(Me.CurrentTextBox, Me.CurrentTextBoxValue, Me.ValidationWasSuccessful)
                    ' Validate raises Validating and Validated on the active control, so derived
                    ' handlers can run their own range checks.
                    Me.Validate()
                    ' Restore the tracked box in case a handler changed CurrentTextBox during
                    ' validation.
                    CurrentTextBox = LastTextBox
                    ' Accepted text becomes the new baseline. Rejected text keeps the old
                    ' baseline, so the box still differs and is checked again on the next
                    ' deactivation.
                    If ValidationWasSuccessful Then
                        CurrentTextBoxValue = CurrentTextBox.Text
                    Else
                        CurrentTextBoxValue = LastTextBoxValue
                    End If
                End If
            End If
        End If
    End Sub


#Region "Check for DPI scale"

    ''' <summary>
    ''' Values are powers of two so they can be combined with Or; for example, FormLocation Or
    ''' FormSize gives 3.
    ''' </summary>
    <Flags()> _
    Public Enum eSavedFormItems
        FormLocation = 1
        FormSize = 2
        SplitterDistance = 4
    End Enum

#Region "InitializeDPiScale"
    ''' <summary>
    ''' Computes the shared scale factors from the screen DPI relative to 96. On systems other than
    ''' Windows 7, it then replaces them with a factor measured from how tall a 9 pt letter renders,
    ''' while keeping the X to Y ratio.
    ''' </summary>
    Public Shared Sub InitializeDPIScale()

        Const HORZRES = 8
        Const LOGPIXELSX = 88
        Const LOGPIXELSY = 90

        Const VERTRES = 10
        Const DESKTOPHORZRES = 118 ' necessary for large fonts
        Const DESKTOPVERTRES = 117 ' necessary for large fonts

        'get dpi settings
        ' The screen's logical DPI. For example, 120 dpi gives 1.25 and 144 dpi gives 1.5.
        Using screenDpi As Drawing.Graphics = Drawing.Graphics.FromHwnd(IntPtr.Zero)
            ' Graphics.FromHwnd(IntPtr.Zero) gives the desktop's device context, so these are the
            ' screen's DPI values rather than those of one window. When either early exit below is
            ' taken, these plain ratios are the final result.
            m_dpiScaleX = screenDpi.DpiX / 96 ' (96 dpi is 100% scale)
            m_dpiScaleY = screenDpi.DpiY / 96 ' (96 dpi is 100% scale)
        End Using

        ' The comparison depends on the exact text getVersion returns for NT 6.1; on that system
        ' the font measurement below is skipped.
        Dim winProduct As String = getVersion()
        If winProduct = "Windows 7 or Windows Server 2008 R2" Then Exit Sub

        ' A second desktop graphics object is used for measuring; it is disposed by hand on both
        ' the early-exit path and the normal path.
        Dim screenGraphics As Drawing.Graphics = Drawing.Graphics.FromHwnd(IntPtr.Zero)
        Dim measureFont As New Drawing.Font("Segoe UI", 9)
        ' A font put in place of a missing Segoe UI tells nothing of the screen; the ratios stay.
        If measureFont.Name <> "Segoe UI" Then measureFont.Dispose() : screenGraphics.Dispose() : Exit Sub
        ' Height in pixels of one line of the 9 pt measuring font, as MeasureString reports it.
        Dim pixel_height As Single = screenGraphics.MeasureString("A", measureFont).Height
        measureFont.Dispose()
        screenGraphics.Dispose()
        ' Pixels are scaled by 72/96 and then divided by 1.4. For example, a measured height of
        ' 16.8 px gives 16.8 * 72 / 96 / 1.4 = 9.0.
        Dim inches As Single = pixel_height * 72 / 96 / 1.4
        ' With the 9.0 from the example the factor is 1.0; a taller rendered letter gives a
        ' proportionally larger factor.
        Dim fontSizeFactor As Single = inches / 9 'what point size should we use relative to 9pt font?

        ' X keeps its ratio to Y but is rebased onto the font factor. For example, DPI ratios of
        ' 1.25 on both axes with a factor of 1.0 give X = 1.25 * 1.0 / 1.25 = 1.0.
        m_dpiScaleX = m_dpiScaleX * fontSizeFactor / m_dpiScaleY
        ' Y becomes the font factor itself, replacing the DPI ratio computed above.
        m_dpiScaleY = fontSizeFactor
    End Sub
#End Region

#Region "getVersion"
    ''' <summary>
    ''' Maps Environment.OSVersion's platform and major/minor numbers to a display name. It returns
    ''' Nothing for unlisted platforms and unlisted minor numbers, and "Failed" for Win32NT majors
    ''' outside 3 to 6.
    ''' </summary>
    Public Shared Function getVersion() As String
        Dim winVersion As String = Nothing
        Dim myOS As OperatingSystem = Environment.OSVersion

        With myOS
            Select Case .Platform
                Case PlatformID.Win32Windows
                    Select Case .Version.Minor
                        Case 0
                            winVersion = "Windows 95"
                        Case 10
                            If .Version.Revision.ToString() = "2222A" Then
                                winVersion = "Windows 98 Second Edition"
                            Else
                                winVersion = "Windows 98"
                            End If
                        Case 90
                            winVersion = "Windows Me"
                    End Select
                Case PlatformID.Win32NT
                    Select Case .Version.Major
                        Case 3
                            winVersion = "Windows NT 3.51"
                        Case 4
                            winVersion = "Windows NT 4.0"
                        Case 5
                            Select Case .Version.Minor
                                Case 0
                                    winVersion = "Windows 2000"
                                Case 1
                                    winVersion = "Windows XP"
                                Case 2
                                    winVersion = "Windows Server 2003"
                            End Select
                        Case 6
                            Select Case .Version.Minor
                                Case 0
                                    winVersion = "Windows Server 2008"
                                Case 1
                                    winVersion = "Windows 7 or Windows Server 2008 R2"
                                Case 2
                                    winVersion = "Windows 8 or Windows Server 2012"
                                Case 3
                                    winVersion = "Windows 8.1 or Windows Server 2012 R2"
                            End Select
                        ' This branch is reached only under Win32NT; a major version of 10, for
                        ' instance, gives "Failed".
                        Case Else
                            winVersion = "Failed"
                    End Select
            End Select
        End With
        ' Nothing comes back for Win32Windows minors other than 0, 10 and 90, for NT 5.x and 6.x
        ' minors not listed, and for platforms other than the two handled.
        Return winVersion

    End Function

#End Region
#Region "Form_Update()"
    ''' <summary>
    ''' Empty overridable hook. Both parameters are optional, so it can be called directly or
    ''' attached as an event handler.
    ''' </summary>
    Public Overridable Sub DoFormUpdate(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)

    End Sub
#End Region

    ''' <summary>
    ''' The first read of either axis triggers InitializeDPIScale, which fills both shared factors;
    ''' later reads return the stored value.
    ''' </summary>
    Public Shared ReadOnly Property dpi_ScaleX() As Double
        Get
            If m_dpiScaleX = 0 Then
                InitializeDPIScale()
            End If
            Return m_dpiScaleX
        End Get
    End Property

    Public Shared ReadOnly Property dpi_ScaleY() As Double
        Get
            If m_dpiScaleY = 0 Then
                InitializeDPIScale()
            End If
            Return m_dpiScaleY
        End Get
    End Property

    ''' <summary>
    ''' Instance wrappers over the shared factors, for code that reaches them through a form
    ''' reference.
    ''' </summary>
    Public ReadOnly Property dpiScaleX() As Double
        Get
            Return dpi_ScaleX
        End Get
    End Property

    Public ReadOnly Property dpiScaleY() As Double
        Get
            Return dpi_ScaleY
        End Get
    End Property

#End Region


    ''' <summary>
    ''' True here, so DisableWindow and ReenableWindow act; a derived form can return False to stay
    ''' enabled while points are picked on screen.
    ''' </summary>
    Public Overridable ReadOnly Property IsDisabledWhenPickingPointsOnScreen() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "CenterForm"


    ''' <summary>
    ''' Lays the form out while hidden. On a type's first setup it scales the form size and centers
    ''' it on the primary screen. It then sets the icon and caption buttons, scales and recolors
    ''' every child through StandardForm, translates texts, and relabels OK/Cancel for docked use.
    ''' Finally it shows the form unless KeepInvisible is set.
    ''' </summary>
    Protected Sub CenterForm(Optional ByVal KeepInvisible As Boolean = False, Optional ByVal SkipTranslation As Boolean = False)
        'Hide the form while it is laid out
        Me.Visible = False
        ' A floating content is hosted in a separate float window, which is hidden here along with
        ' the content.
        SetContainerFloatingWindowVisible(False)

        Dim captionButtonSizeHeight = Windows.Forms.SystemInformation.CaptionButtonSize.Height
        Dim iconSizeHeight = Windows.Forms.SystemInformation.IconSize.Height

        Dim FormName = Me.GetType().FullName
        ' The test is per type: once SetFormInitialSettings has stored this type, later calls
        ' leave the form's size and position alone here.
        If Not InitialFormSettings.ContainsKey(FormName) Then
            'apply dpi scaling to width and height
            Width = Width * dpi_ScaleX
            ' For example, a 400x300 designer size at factors of 1.25 gives 500x375; the Double
            ' products are rounded to Integer when assigned.
            Height = Height * dpi_ScaleY
            ' ShowHidden sets m_CenterFormHide while it shows a form, so a CenterForm call made
            ' during that Show parks the form far off screen instead.
            If m_CenterFormHide Then
                Left = -100000
            ElseIf Not SuspendCenterForm Then
                ' Centers on the primary screen's working area; a working width of 1920 and a form
                ' width of 500 give Left 710.
                Left = ((Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2)
            End If
            If Not SuspendCenterForm Then Top = ((Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2)
        End If

        ' set icon, controls, and setup the font and background color of the form
        Me.Icon = xApplication.MDIIcon
        ControlBox = True
        MaximizeBox = False
        MinimizeBox = False
        HelpButton = False

        ' Runs on each call, whether or not the form size was scaled above.
        StandardForm(Me)
        If Not SkipTranslation Then StandardFormTextTranslation(Me, Me)

        ' TypeOf Me Is fFormBaseZero holds for every instance, so the deciding test is whether the
        ' form is attached to a DockPanel.
        If TypeOf Me Is fFormBaseZero Then
            With Me
                If Not .DockPanel Is Nothing Then
                    ' Docked forms get Apply and Close captions on cmdOK and cmdCancel unless the
                    ' form has a cmdApply button.
                    FixOKandCancelForNoModalForm(Controls)
                End If
            End With
        End If

        ' The float window is shown again together with the content.
        If Not KeepInvisible Then
            Me.Visible = True
            SetContainerFloatingWindowVisible(True)
        End If
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first. Each recognized control has its Width, Height, Left and
    ''' Top multiplied by the shared DPI factors, and some get fixed colors. TryCast also matches
    ''' subclasses; for example, a TabPage derives from Panel, so it is scaled and colored as a
    ''' panel. The result is always True.
    ''' </summary>
    Protected Function StandardForm(ByVal parent As Control) As Boolean
        Dim cActiveControl As Control
        For Each cActiveControl In parent.Controls
            '
            ' Scale each control based on the screen resolution
            '
            Dim grp As GroupBox = TryCast(cActiveControl, GroupBox)
            If Not grp Is Nothing Then
                grp.Width = grp.Width * dpi_ScaleX
                grp.Height = grp.Height * dpi_ScaleY
                grp.Left = grp.Left * dpi_ScaleX
                grp.Top = grp.Top * dpi_ScaleY
                grp.ForeColor = Color.DarkBlue
            End If
            Dim pnl As Panel = TryCast(cActiveControl, Panel)
            If Not pnl Is Nothing Then
                pnl.Width = pnl.Width * dpi_ScaleX
                pnl.Height = pnl.Height * dpi_ScaleY
                pnl.Left = pnl.Left * dpi_ScaleX
                pnl.Top = pnl.Top * dpi_ScaleY
                pnl.ForeColor = Color.DarkBlue
            End If
            Dim btn As Button = TryCast(cActiveControl, Button)
            If Not btn Is Nothing Then
                btn.Width = btn.Width * dpi_ScaleX
                btn.Height = btn.Height * dpi_ScaleY
                btn.Left = btn.Left * dpi_ScaleX
                btn.Top = btn.Top * dpi_ScaleY
                ' UseVisualStyleBackColor lets the visual style paint the button background rather
                ' than a fixed BackColor.
                btn.UseVisualStyleBackColor = True
                btn.ForeColor = SystemColors.ControlText
            End If
            Dim pptn As RadioButton = TryCast(cActiveControl, RadioButton)
            If Not pptn Is Nothing Then
                pptn.Width = pptn.Width * dpi_ScaleX
                pptn.Height = pptn.Height * dpi_ScaleY
                pptn.Left = pptn.Left * dpi_ScaleX
                pptn.Top = pptn.Top * dpi_ScaleY
                pptn.ForeColor = SystemColors.ControlText
                pptn.AutoSize = True
            End If
            Dim cell As CheckBox = TryCast(cActiveControl, CheckBox)
            If Not cell Is Nothing Then
                cell.Width = cell.Width * dpi_ScaleX
                cell.Height = cell.Height * dpi_ScaleY
                cell.Left = cell.Left * dpi_ScaleX
                cell.Top = cell.Top * dpi_ScaleY
                cell.ForeColor = SystemColors.ControlText
            End If
            Dim cbox As ComboBox = TryCast(cActiveControl, ComboBox)
            If Not cbox Is Nothing Then
                cbox.Width = cbox.Width * dpi_ScaleX
                cbox.Height = cbox.Height * dpi_ScaleY
                cbox.Left = cbox.Left * dpi_ScaleX
                cbox.Top = cbox.Top * dpi_ScaleY
                cbox.ForeColor = SystemColors.ControlText
            End If
            Dim labl As Label = TryCast(cActiveControl, Label)
            If Not labl Is Nothing Then
                labl.Width = labl.Width * dpi_ScaleX
                labl.Height = labl.Height * dpi_ScaleY
                labl.Left = labl.Left * dpi_ScaleX
                labl.Top = labl.Top * dpi_ScaleY
            End If
            Dim txt As TextBox = TryCast(cActiveControl, TextBox)
            If Not txt Is Nothing Then
                txt.Width = txt.Width * dpi_ScaleX
                txt.Height = txt.Height * dpi_ScaleY
                txt.Left = txt.Left * dpi_ScaleX
                txt.Top = txt.Top * dpi_ScaleY
                txt.ForeColor = SystemColors.ControlText
            End If
            Dim ptxt As RichTextBox = TryCast(cActiveControl, RichTextBox)
            If Not ptxt Is Nothing Then
                ptxt.Width = ptxt.Width * dpi_ScaleX
                ptxt.Height = ptxt.Height * dpi_ScaleY
                ptxt.Left = ptxt.Left * dpi_ScaleX
                ptxt.Top = ptxt.Top * dpi_ScaleY
                ptxt.ForeColor = SystemColors.ControlText
            End If
            Dim dgv As DataGridView = TryCast(cActiveControl, DataGridView)
            If Not dgv Is Nothing Then
                dgv.Width = dgv.Width * dpi_ScaleX
                dgv.Height = dgv.Height * dpi_ScaleY
                dgv.Left = dgv.Left * dpi_ScaleX
                dgv.Top = dgv.Top * dpi_ScaleY
                ' Grid columns are not child controls, so the recursion below cannot reach them
                ' and their widths are scaled here.
                For i As Integer = 0 To dgv.Columns.Count - 1
                    dgv.Columns(i).Width = dgv.Columns(i).Width * dpi_ScaleX
                Next
            End If
            Dim dg As DataGrid = TryCast(cActiveControl, DataGrid)
            If Not dg Is Nothing Then
                dg.Width = dg.Width * dpi_ScaleX
                dg.Height = dg.Height * dpi_ScaleY
                dg.Left = dg.Left * dpi_ScaleX
                dg.Top = dg.Top * dpi_ScaleY
            End If
            Dim tabc As TabControl = TryCast(cActiveControl, TabControl)
            If Not tabc Is Nothing Then
                tabc.Width = tabc.Width * dpi_ScaleX
                tabc.Height = tabc.Height * dpi_ScaleY
                tabc.Left = tabc.Left * dpi_ScaleX
                tabc.Top = tabc.Top * dpi_ScaleY
            End If
            Dim pic As PictureBox = TryCast(cActiveControl, PictureBox)
            If Not pic Is Nothing Then
                pic.Width = pic.Width * dpi_ScaleX
                pic.Height = pic.Height * dpi_ScaleY
                pic.Left = pic.Left * dpi_ScaleX
                pic.Top = pic.Top * dpi_ScaleY
            End If
            Dim lst As ListBox = TryCast(cActiveControl, ListBox)
            If Not lst Is Nothing Then
                lst.Width = lst.Width * dpi_ScaleX
                lst.Height = lst.Height * dpi_ScaleY
                lst.Left = lst.Left * dpi_ScaleX
                lst.Top = lst.Top * dpi_ScaleY
                ' Lets items wider than the box be scrolled sideways.
                lst.HorizontalScrollbar = True
            End If
            Dim lvw As ListView = TryCast(cActiveControl, ListView)
            If Not lvw Is Nothing Then
                lvw.Width = lvw.Width * dpi_ScaleX
                lvw.Height = lvw.Height * dpi_ScaleY
                lvw.Left = lvw.Left * dpi_ScaleX
                lvw.Top = lvw.Top * dpi_ScaleY
                ' Column widths are scaled only in Details view.
                If lvw.View = View.Details And Not lvw.Columns Is Nothing Then
                    For Each lvc As ColumnHeader In lvw.Columns
                        lvc.Width = lvc.Width * dpi_ScaleX
                    Next
                End If
            End If
            Dim tree As TreeView = TryCast(cActiveControl, TreeView)
            If Not tree Is Nothing Then
                tree.Width = tree.Width * dpi_ScaleX
                tree.Height = tree.Height * dpi_ScaleY
                tree.Left = tree.Left * dpi_ScaleX
                tree.Top = tree.Top * dpi_ScaleY
            End If
            Dim nup As NumericUpDown = TryCast(cActiveControl, NumericUpDown)
            If Not nup Is Nothing Then
                nup.Width = nup.Width * dpi_ScaleX
                nup.Height = nup.Height * dpi_ScaleY
                nup.Left = nup.Left * dpi_ScaleX
                nup.Top = nup.Top * dpi_ScaleY
            End If
            Dim hsb As HScrollBar = TryCast(cActiveControl, HScrollBar)
            If Not hsb Is Nothing Then
                hsb.Width = hsb.Width * dpi_ScaleX
                hsb.Height = hsb.Height * dpi_ScaleY
                hsb.Left = hsb.Left * dpi_ScaleX
                hsb.Top = hsb.Top * dpi_ScaleY
            End If
            Dim vsb As VScrollBar = TryCast(cActiveControl, VScrollBar)
            If Not vsb Is Nothing Then
                vsb.Width = vsb.Width * dpi_ScaleX
                vsb.Height = vsb.Height * dpi_ScaleY
                vsb.Left = vsb.Left * dpi_ScaleX
                vsb.Top = vsb.Top * dpi_ScaleY
            End If
            Dim tck As TrackBar = TryCast(cActiveControl, TrackBar)
            If Not tck Is Nothing Then
                tck.Width = tck.Width * dpi_ScaleX
                tck.Left = tck.Left * dpi_ScaleX
                tck.Top = tck.Top * dpi_ScaleY
            End If
            Dim pbar As ProgressBar = TryCast(cActiveControl, ProgressBar)
            If Not pbar Is Nothing Then
                pbar.Width = pbar.Width * dpi_ScaleX
                pbar.Height = pbar.Height * dpi_ScaleY
                pbar.Left = pbar.Left * dpi_ScaleX
                pbar.Top = pbar.Top * dpi_ScaleY
            End If
            Dim bnav As BindingNavigator = TryCast(cActiveControl, BindingNavigator)
            If Not bnav Is Nothing Then
                bnav.Width = bnav.Width * dpi_ScaleX
                bnav.Height = bnav.Height * dpi_ScaleY
                bnav.Left = bnav.Left * dpi_ScaleX
                bnav.Top = bnav.Top * dpi_ScaleY

                'this code is required to get the position changer textbox to 
                'appear at the right location at higher resolution.
                If dpi_ScaleX > 1.01 Then
                    ' Padding is a structure, so a copy is edited and then assigned to the count
                    ' item; a left padding of 28 px is applied only when X is scaled above 1.01.
                    Dim bpadding = bnav.Padding
                    bpadding.Left = 28
                    bnav.CountItem.Padding = bpadding
                End If

            End If

            Dim pprop As PropertyGrid = TryCast(cActiveControl, PropertyGrid)
            If Not pprop Is Nothing Then
                pprop.Width = pprop.Width * dpi_ScaleX
                pprop.Height = pprop.Height * dpi_ScaleY
                pprop.Left = pprop.Left * dpi_ScaleX
                pprop.Top = pprop.Top * dpi_ScaleY
            End If


            Dim ptool As ToolStrip = TryCast(cActiveControl, ToolStrip)
            If Not ptool Is Nothing Then
                ptool.Width = ptool.Width * dpi_ScaleX
                ptool.Height = ptool.Height * dpi_ScaleY
                ptool.Left = ptool.Left * dpi_ScaleX
                ptool.Top = ptool.Top * dpi_ScaleY
                ' Toolbar images follow the 20, 24 or 32 px step that ImageScalingSize picks for
                ' the current X factor.
                ptool.ImageScalingSize = ImageScalingSize()
            End If
            Dim ppic As uPicInfo = TryCast(cActiveControl, uPicInfo)
            If Not ppic Is Nothing Then
                ppic.Width = ppic.Width * dpi_ScaleX
                ppic.Height = ppic.Height * dpi_ScaleY
                ppic.Left = ppic.Left * dpi_ScaleX
                ppic.Top = ppic.Top * dpi_ScaleY
            End If

            ' Any control with children is recursed into. Children of container types not listed
            ' above are therefore still scaled, even though the container itself keeps its size.
            If cActiveControl.Controls.Count > 0 Then
                StandardForm(cActiveControl)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Translates the form caption and, recursively, each control's Text, using the form's Name as
    ''' the lookup context. Grid headers, menus and tool strips get their own handling, and web
    ''' browser controls are skipped together with their contents.
    ''' </summary>
    Public Shared Sub StandardFormTextTranslationShared(ByVal myForm As Form, ByVal parent As Control)
        myForm.Text = cI18N.GT(myForm.Text, myForm.Name)
        ' Localize the text in any labels
        For Each cActiveControl As Control In parent.Controls
            If Not TypeOf cActiveControl Is WebBrowser Then
                ' Empty texts are not looked up.
                If Not String.IsNullOrEmpty(cActiveControl.Text) Then

                    cActiveControl.Text = cI18N.GT(cActiveControl.Text, myForm.Name)
                End If

                If TypeOf cActiveControl Is DataGridView Then
                    Dim dgv As DataGridView = DirectCast(cActiveControl, DataGridView)
                    For i As Integer = 0 To dgv.Columns.Count - 1
                        dgv.Columns(i).HeaderText = cI18N.GT(dgv.Columns(i).HeaderText, myForm.Name)
                    Next
                ElseIf TypeOf cActiveControl Is MenuStrip Then
                    ' The form named "mdiMainForm" keeps its menu and tool strip items
                    ' untranslated; only the strip's own Text above is looked up for it.
                    If myForm.Name <> "mdiMainForm" Then
                        Dim ms As MenuStrip = DirectCast(cActiveControl, MenuStrip)
                        ' MenuStrip derives from ToolStrip, so it has to be tested first for its
                        ' items to go through GetAllMenuItems instead of the tool-strip path
                        ' below.
                        GetAllMenuItems(myForm, ms)
                    End If
                ElseIf TypeOf cActiveControl Is ToolStrip Then
                    If myForm.Name <> "mdiMainForm" Then
                        ' useTag False: top-level tool strip items are looked up by their Text,
                        ' while their drop-down children are looked up by Tag.
                        StandardFormTextTranslationMenus(myForm, DirectCast(cActiveControl, ToolStrip).Items, False)
                    End If

                End If

                If cActiveControl.Controls.Count > 0 Then StandardFormTextTranslationShared(myForm, cActiveControl)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Instance entry point used by CenterForm; it forwards to the shared routine.
    ''' </summary>
    Private Sub StandardFormTextTranslation(ByRef myForm As Form, ByRef parent As Control)
        StandardFormTextTranslationShared(myForm, parent)
    End Sub

    ''' <summary>
    ''' Translates each top-level item, and through GetMenuItems each nested ToolStripMenuItem below
    ''' it.
    ''' </summary>
    Public Shared Sub GetAllMenuItems(ByRef myForm As Form, menuStrip As MenuStrip)

        Dim menuItems As ToolStripItem
        For Each menuItems In menuStrip.Items
            GetMenuItems(myForm, menuItems)
        Next
    End Sub

    ''' <summary>
    ''' The item's own text is looked up first, then its sub-items are visited. A top-level item
    ''' that is not a ToolStripMenuItem fails the CType; the empty Catch swallows that, so only its
    ''' Text gets translated.
    ''' </summary>
    Public Shared Sub GetMenuItems(ByRef myForm As Form, item As ToolStripItem)
        If Not item Is Nothing Then
            If Not String.IsNullOrEmpty(item.Text) Then
                item.Text = cI18N.GT(item.Text, myForm.Name)
            End If
            Try
                Dim subItems As ToolStripItem
                For Each subItems In CType(item, ToolStripMenuItem).DropDownItems
                    ' Separators and other non-menu entries inside a drop-down are not visited.
                    If TypeOf (subItems) Is ToolStripMenuItem Then
                        GetMenuItems(myForm, CType(subItems, ToolStripMenuItem))
                    End If
                Next
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Sets each item's tooltip from its Tag, and its Text from Text or Tag. It recurses into split
    ''' and drop-down buttons with useTag True, so their children are looked up by Tag;
    ''' SetToolstripTagsForTranslation is what fills those Tags from the untranslated texts.
    ''' </summary>
    Private Shared Sub StandardFormTextTranslationMenus(ByRef myForm As Form, ByRef menus As ToolStripItemCollection, Optional ByVal useTag As Boolean = False)
        For Each ls As ToolStripItem In menus
            'Text translation of each menu item is done using the Tags
            ls.ToolTipText = cI18N.GT(ls.Tag, myForm.Name)
            ' This is an exact type match, so subclasses such as cZenleLixToolStripDropDownButton
            ' fall to the plain-item branch below.
            If ls.GetType() Is GetType(ToolStripSplitButton) Then
                ' Split buttons translate their own caption from Text, then their children by Tag.
                If ls.Text <> "" Then ls.Text = cI18N.GT(ls.Text, myForm.Name)
                StandardFormTextTranslationMenus(myForm, DirectCast(ls, ToolStripSplitButton).DropDownItems, True)
            ElseIf ls.GetType() Is GetType(ToolStripDropDownButton) Then
                ' A drop-down button with an empty caption keeps it empty; otherwise the caption
                ' comes from the Tag lookup.
                If ls.Text <> "" Then ls.Text = cI18N.GT(ls.Tag, myForm.Name)
                StandardFormTextTranslationMenus(myForm, DirectCast(ls, ToolStripDropDownButton).DropDownItems, True)
            Else
                If useTag Then
                    ls.Text = cI18N.GT(ls.Tag, myForm.Name)
                Else
                    ls.Text = cI18N.GT(ls.Text, myForm.Name)
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Steps the toolbar image size with the X factor: below 1.1 gives 20x20, below 1.4 gives
    ''' 24x24, and anything higher gives 32x32. A factor of 1.25, for example, gives 24x24.
    ''' </summary>
    Public Shared Function ImageScalingSize() As Size
        If dpi_ScaleX < 1.1 Then
            Return New Size(20, 20)
        ElseIf dpi_ScaleX < 1.4 Then
            Return New Size(24, 24)
        Else
            Return New Size(32, 32)
        End If
    End Function

    ''' <summary>
    ''' Side length of the current toolbar image size, e.g. 24 at an X factor of 1.25.
    ''' </summary>
    Public Shared Function ImageScalingInteger() As Integer
        Return ImageScalingSize.Width
    End Function

    'If no apply button is on the form, then convert the OK to apply and the cancel to close
    Friend Shared Sub FixOKandCancelForNoModalForm(cs As Control.ControlCollection)
        ' This scan covers only the collection passed in, not nested ones. Each recursive call
        ' repeats it for its own level, so a cmdApply inside a container stops relabelling only
        ' within that container.
        For Each c As Control In cs
            If c.Name = "cmdApply" Then Exit Sub
        Next
        For Each c As Control In cs
            ' Captions are looked up in the base form's context, so one translation entry serves
            ' all forms.
            If c.Name = "cmdOK" Then c.Text = cI18N.GT("Apply", GetType(fFormBaseZero).Name)
            If c.Name = "cmdCancel" Then c.Text = cI18N.GT("Close", GetType(fFormBaseZero).Name)
            If c.Controls.Count > 0 Then
                FixOKandCancelForNoModalForm(c.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Centers on the primary working area through the redeclared Left, Top, Width and Height, so a
    ''' floating form moves its float window.
    ''' </summary>
    Protected Sub RecenterForm()
        Left = ((Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2)
        Top = ((Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2)
    End Sub

    Private Shared m_CenterFormHide As Boolean
    ''' <summary>
    ''' Shows a form minimized while m_CenterFormHide is set, so a CenterForm call during Show
    ''' places it at Left -100000. The shared flag is cleared as soon as Show returns.
    ''' </summary>
    Public Shared Sub ShowHidden(ByVal myForm As Form)
        m_CenterFormHide = True
        myForm.SuspendLayout()
        myForm.WindowState = FormWindowState.Minimized
        myForm.Show()
        myForm.ResumeLayout()
        m_CenterFormHide = False
    End Sub


#End Region

#Region "Tooltip for comboboxes and textboxes"
    ''' <summary>
    ''' Shows the full text as a tooltip when the measured text is wider than the box minus 20 px,
    ''' and clears the tooltip otherwise. For example, a 150 px box gets the tooltip once the text
    ''' measures more than 130 px. Any exception gives False.
    ''' </summary>
    Protected Function ToolTipComboBox(ByVal MyToolTip As ToolTip, ByVal cboBox As ComboBox) As Boolean

        Try
            If TextRenderer.MeasureText(cboBox.Text, cboBox.Font).Width > cboBox.Width - 20 Then
                MyToolTip.SetToolTip(cboBox, cboBox.Text)
            Else
                MyToolTip.SetToolTip(cboBox, "")
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same rule with a 5 px margin: a 100 px box needs text wider than 95 px.
    ''' </summary>
    Protected Function ToolTipTextBox(ByVal MyToolTip As ToolTip, ByVal txtBox As TextBox) As Boolean

        Try
            If TextRenderer.MeasureText(txtBox.Text, txtBox.Font).Width > txtBox.Width - 5 Then
                MyToolTip.SetToolTip(txtBox, txtBox.Text)
            Else
                MyToolTip.SetToolTip(txtBox, "")
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Filter rule, case-insensitive in the current culture. An empty filter matches everything. A
    ''' leading "&lt;" means starts-with the rest, a trailing "&gt;" means ends-with the rest, and
    ''' anything else means contains. So "&lt;be" matches "Beam1" and "1&gt;" matches "Beam1".
    ''' "&lt;a&gt;" is read as starts-with "a&gt;" because the "&lt;" test comes first.
    ''' </summary>
    Protected Overridable Function ZenleLixFilterText(item As String, filterText As String) As Boolean
        If filterText = "" Then
            Return True
        End If
        If filterText.StartsWith("<") Then
            Return item.StartsWith(filterText.Substring(1), StringComparison.CurrentCultureIgnoreCase)
        End If
        If filterText.EndsWith(">") Then
            Return item.EndsWith(filterText.Substring(0, filterText.Length - 1), StringComparison.CurrentCultureIgnoreCase)
        End If
        Return InStr(item, filterText, CompareMethod.Text) > 0
    End Function
#End Region

#Region "Restore form to default or previous settings"
    ''' <summary>
    ''' Records the current layout once per form type as its default, with property grids stored at
    ''' the default percentage and line count rather than their live values; later calls for the
    ''' same type return at once.
    ''' </summary>
    Protected Overridable Sub SetFormInitialSettings()
        Dim FormName = Me.GetType().FullName
        If InitialFormSettings.ContainsKey(FormName) Then
            Exit Sub
        Else
            Dim formSettings As New cFormSettings
            SaveFormSettings(formSettings, True)
            InitialFormSettings.Add(FormName, formSettings)
        End If
    End Sub

    ''' <summary>
    ''' Copies position, size, splitter distances, property-grid proportions and docking state into
    ''' formSettings. It covers SplitContainers placed directly on the form, the ones one level
    ''' inside their panels, and property grids sitting directly in those panels.
    ''' </summary>
    Private Sub SaveFormSettings(formSettings As cFormSettings, isInitialSettings As Boolean)
        formSettings.Top = Top
        formSettings.Left = Left
        ' ShowNonModalForm records the size it gave a floating form; while both values are
        ' positive, that size is stored instead of the current one.
        If m_NonModalFormHeight > 0 And m_NonModalFormWidth > 0 Then
            formSettings.Height = m_NonModalFormHeight
            formSettings.Width = m_NonModalFormWidth
        Else
            formSettings.Height = Height
            formSettings.Width = Width
        End If

        ' Cleared first so controls removed since the last save leave no entries; Dictionary.Add
        ' below throws if two stored containers or grids share a Name.
        formSettings.SplitterDistance.Clear()
        formSettings.PropertyGridFirstColumnWidthAsPercentageOfFullWidth.Clear()
        formSettings.PropertyGridDescriptionWindowHeight.Clear()
        For Each c As Control In Controls
            If TypeOf c Is SplitContainer Then
                Dim sc As SplitContainer = CType(c, SplitContainer)
                formSettings.SplitterDistance.Add(sc.Name, sc.SplitterDistance)
                For Each sp As Control In c.Controls
                    If TypeOf sp Is SplitterPanel Then
                        For Each spc As Control In sp.Controls
                            If TypeOf spc Is SplitContainer Then
                                Dim spsc As SplitContainer = CType(spc, SplitContainer)
                                formSettings.SplitterDistance.Add(spsc.Name, spsc.SplitterDistance)
                            ElseIf TypeOf spc Is cZenleLixPropertyGridBase Then
                                Dim ppg As cZenleLixPropertyGridBase = CType(spc, cZenleLixPropertyGridBase)
                                If isInitialSettings Then
                                    ' Initial settings take the overridable defaults, 50 percent
                                    ' and 3 lines in this class, instead of reading the grid.
                                    formSettings.PropertyGridFirstColumnWidthAsPercentageOfFullWidth.Add(ppg.Name, DefaultPropertyGridFirstColumnWidthAsPercentageOfFullWidth())
                                    formSettings.PropertyGridDescriptionWindowHeight.Add(ppg.Name, DefaultPropertyGridDescriptionAreaHeight())
                                Else
                                    formSettings.PropertyGridFirstColumnWidthAsPercentageOfFullWidth.Add(ppg.Name, GetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(ppg))
                                    formSettings.PropertyGridDescriptionWindowHeight.Add(ppg.Name, GetPropertyGridDescriptionAreaHeight(ppg))
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' Pane is the docking pane that holds the content; when it is Nothing, the form is not
        ' docked and placeholder values are stored.
        If Not Pane Is Nothing Then
            formSettings.PaneName = Pane.Name
            ' Pane name, previous pane, alignment and proportion are what RestoreFormSettings and
            ' ShowNonModalForm later use to dock the form again.
            formSettings.DockPane = Pane.NestedDockingStatus.PreviousPane
            formSettings.Alignment = Pane.NestedDockingStatus.Alignment
            formSettings.Proportion = Pane.NestedDockingStatus.Proportion
        Else
            formSettings.PaneName = ""
            formSettings.DockPane = Nothing
            'We just store what seems like a reasonable default, in case this setting is used.
            formSettings.Alignment = DockAlignment.Bottom
            formSettings.Proportion = 0.5
        End If
        ' Without a DockPanel the form is recorded as floating, so a later restore places it by
        ' Top, Left, Height and Width.
        If Not DockPanel Is Nothing Then
            formSettings.DockState = DockState
        Else
            formSettings.DockState = DockState.Float
        End If

    End Sub

    ''' <summary>
    ''' Applies the last-closed layout for this type; a type that has not been closed yet is left
    ''' untouched.
    ''' </summary>
    Protected Overridable Sub SetFormFromSavedSettings()
        Dim FormName = Me.GetType().FullName
        Dim formSettings As cFormSettings
        If LastFormSettings.ContainsKey(FormName) Then
            formSettings = LastFormSettings(FormName)
            RestoreFormSettings(formSettings)
        End If
    End Sub

    ''' <summary>
    ''' Restores the layout stored at the type's first setup, if SetFormInitialSettings has recorded
    ''' one.
    ''' </summary>
    Protected Sub ResetFormLayoutToDefault()
        Dim FormName = Me.GetType().FullName
        If InitialFormSettings.ContainsKey(FormName) Then
            Dim formSettings As cFormSettings = InitialFormSettings(FormName)
            RestoreFormSettings(formSettings)
        End If
    End Sub

    ''' <summary>
    ''' Either places a floating form at its saved bounds or docks it into the named pane. It then
    ''' restores splitter distances, makes the form visible, and finally sets each property grid's
    ''' column width and description height.
    ''' </summary>
    Private Sub RestoreFormSettings(formSettings As cFormSettings)
        Dim floating As Boolean = formSettings.DockState = DockState.Float
        Dim containingPane As DockPane = Nothing
        If Not floating Then
            ' The pane is looked up by name, so when that pane no longer exists the form falls
            ' back to floating at the saved bounds.
            containingPane = xApplication.ProgramControl.GetPane(formSettings.PaneName)
            If containingPane Is Nothing Then
                floating = True
            End If
        End If

        If floating Then
            Top = formSettings.Top
            Left = formSettings.Left
            Height = formSettings.Height
            Width = formSettings.Width
        Else
            Show(containingPane, formSettings.Alignment, formSettings.Proportion)
        End If

        For Each c As Control In Controls
            If TypeOf c Is SplitContainer Then

                Dim sc As SplitContainer = CType(c, SplitContainer)
                ' An outer splitter is set only when a value was saved under its name.
                If formSettings.SplitterDistance.ContainsKey(sc.Name) Then
                    sc.SplitterDistance = formSettings.SplitterDistance(sc.Name)
                End If
                For Each sp As Control In c.Controls
                    If TypeOf sp Is SplitterPanel Then
                        For Each spc As Control In sp.Controls
                            If TypeOf spc Is SplitContainer Then
                                Dim spsc As SplitContainer = CType(spc, SplitContainer)
                                ' Nested containers are read by name with the dictionary indexer,
                                ' which raises KeyNotFoundException for a name that was not saved.
                                spsc.SplitterDistance = formSettings.SplitterDistance(spsc.Name)
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' The property-grid pass runs after the form is visible, so the percentage is converted
        ' using each grid's Width at that point.
        Visible = True
        For Each c As Control In Controls
            If TypeOf c Is SplitContainer Then
                For Each sp As Control In c.Controls
                    If TypeOf sp Is SplitterPanel Then
                        For Each spc As Control In sp.Controls
                            If TypeOf spc Is cZenleLixPropertyGridBase Then
                                Dim ppg As cZenleLixPropertyGridBase = CType(spc, cZenleLixPropertyGridBase)
                                ' For example, 40 percent of a 300 px grid places the splitter at
                                ' 120 px.
                                SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(ppg, formSettings.PropertyGridFirstColumnWidthAsPercentageOfFullWidth(ppg.Name))
                                SetPropertyGridDescriptionWindowHeight(ppg, formSettings.PropertyGridDescriptionWindowHeight(ppg.Name))
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' 50 means the name column gets half the grid width.
    ''' </summary>
    Protected Overridable Function DefaultPropertyGridFirstColumnWidthAsPercentageOfFullWidth() As Integer
        Return 50
    End Function

    ''' <summary>
    ''' 3 is the number of text lines given to the description area.
    ''' </summary>
    Protected Overridable Function DefaultPropertyGridDescriptionAreaHeight() As Integer
        Return 3
    End Function
#End Region
#Region "Disable form when double clicking or rubberbanding"
    ''' <summary>
    ''' Recursively disables input controls under parent: check boxes, radio buttons, text boxes,
    ''' buttons, and combo boxes other than one named cboUnits; grids are made read-only. A button
    ''' or grid with the same Name as skip stays usable. The result is always True.
    ''' </summary>
    Protected Function DisableForm(ByRef parent As Control, skip As Control) As Boolean

        Dim cActiveControl As Control
        For Each cActiveControl In parent.Controls
            Dim pcheck As CheckBox = TryCast(cActiveControl, CheckBox)
            If Not pcheck Is Nothing Then pcheck.Enabled = False
            Dim prbtn As RadioButton = TryCast(cActiveControl, RadioButton)
            If Not prbtn Is Nothing Then prbtn.Enabled = False
            Dim pcbox As ComboBox = TryCast(cActiveControl, ComboBox)
            If Not pcbox Is Nothing Then
                ' StrComp with CompareMethod.Text ignores case, so a box named "CBOUNITS" also
                ' stays enabled.
                If StrComp("cboUnits", pcbox.Name, CompareMethod.Text) <> 0 Then pcbox.Enabled = False
            End If
            Dim ptxt As TextBox = TryCast(cActiveControl, TextBox)
            If Not ptxt Is Nothing Then
                ptxt.Enabled = False
                ' Each disabled text box takes the BackColor of the container being walked.
                ptxt.BackColor = parent.BackColor
            End If
            Dim pbtn As Button = TryCast(cActiveControl, Button)
            If Not pbtn Is Nothing Then
                ' Matching is by Name, so an equally named button in another container is also
                ' left enabled.
                If pbtn.Name <> skip.Name Then
                    pbtn.Enabled = False
                End If
            End If
            Dim dbgr As DataGridView = TryCast(cActiveControl, DataGridView)
            If Not dbgr Is Nothing Then
                If dbgr.Name <> skip.Name Then
                    dbgr.ReadOnly = True
                End If
            End If
            If cActiveControl.Controls.Count > 0 Then
                DisableForm(cActiveControl, skip)
            End If

        Next
        Return True
    End Function


    Private m_SavedEnabled As Boolean
    ''' <summary>
    ''' Saves Enabled before clearing it, so ReenableWindow restores the earlier state instead of
    ''' forcing True. Each DisableWindow should be paired with one ReenableWindow: a second
    ''' DisableWindow in between would save False.
    ''' </summary>
    Public Sub DisableWindow()
        If Not IsDisabledWhenPickingPointsOnScreen Then Exit Sub
        m_SavedEnabled = Enabled
        Enabled = False
    End Sub

    Public Sub ReenableWindow()
        If Not IsDisabledWhenPickingPointsOnScreen Then Exit Sub
        Enabled = m_SavedEnabled
    End Sub

    ''' <summary>
    ''' Non-modal forms report True and modal ones False.
    ''' </summary>
    Public Overridable Function CloseFormWhenModelIsLocked() As Boolean
        Return Not Modal
    End Function
#End Region

#Region "Tool"
    ''' <summary>
    ''' With a text box pending, the preview starts only if both the unit check and the form's
    ''' Validate succeed; with no text box pending it starts at once.
    ''' </summary>
    Protected Sub InitializeLivePreview()

        ' initialized when
        '   1) all active input fields pass a validation test and
        '   2) when a child form is opened for the first time and
        If Not Me.CurrentTextBox Is Nothing Then
            ' CheckFormNumber returns False for an illegal value, while the calculator is running,
            ' and after a runtime error; any of these stops the preview.
            If Not Me.CheckFormNumber(Me.CurrentTextBox, Me.CurrentTextBoxValue, Me.ValidationWasSuccessful) Then Exit Sub
            Me.Validate()
            If Not Me.ValidationWasSuccessful Then Exit Sub
        End If
        xApplication.ProgramControl.InitializeLivePreview()

    End Sub
#End Region

#Region "Validation for Textboxes"

    ''' <summary>
    ''' Shows the fInputError popup next to a text box. Its two anchor points sit on the box's top
    ''' edge, one 75 percent of the width across and one 20 percent of the width to the left of the
    ''' box, converted to screen coordinates.
    ''' </summary>
    Protected Sub ValidationErrorMessage(ByVal EventSender As Object, ByVal msg As String)

        ' Senders other than a TextBox get no popup.
        Dim dgv As TextBox = TryCast(EventSender, TextBox)
        Dim parentControl As Control
        If dgv Is Nothing Then
            Exit Sub
        End If
        Dim sMsg As String = Trim(msg) & Space(1)
        If sMsg <> "" Then
            'Display the message
            parentControl = dgv.Parent
            Dim rightCorner As New Point
            Dim leftCorner As New Point

            rightCorner.Y = dgv.Top
            rightCorner.X = dgv.Left
            ' For example, a 100 px box at Left 20 gives X 95 for this point and X 0 for the left
            ' one.
            rightCorner.X = rightCorner.X + 0.75 * dgv.Width
            ' Left and Top are in the parent's client coordinates, so the parent converts them to
            ' the screen.
            rightCorner = parentControl.PointToScreen(rightCorner)
            leftCorner.Y = dgv.Top
            leftCorner.X = dgv.Left
            leftCorner.X = leftCorner.X - 0.2 * dgv.Width
            leftCorner = parentControl.PointToScreen(leftCorner)

            ' Held while the modal popup is up, so Me_Deactivate ignores the deactivation that
            ' showing it causes.
            m_SkipDeactivateCode = True
            Dim errorForm As New fInputError
            errorForm.SetFormLocation(rightCorner, leftCorner)
            errorForm.SetErrorMessage(sMsg)
            errorForm.ShowDialog()
            errorForm.Dispose()
            m_SkipDeactivateCode = False
        End If
    End Sub

    ''' <summary>
    ''' Works out the current cell's position from the row template height, the header sizes and the
    ''' column widths, then shows the trimmed message there. Nothing is shown for a sender that is
    ''' not a DataGridView or for a blank message. The result is always True.
    ''' </summary>
    Protected Function ValidationErrorMessageForDataGridView(ByRef sender As Object, ByVal msg As String) As Boolean

        Dim dgv As DataGridView = TryCast(sender, DataGridView)
        Dim parentControl As Control
        Dim sMsg As String
        If Not dgv Is Nothing Then
            sMsg = Trim(msg)
            If sMsg <> "" Then
                'Display the message
                parentControl = dgv.Parent
                Dim rightCorner As New Point
                Dim leftCorner As New Point

                rightCorner.Y = dgv.Top
                ' Row offset is RowIndex times the template row height; for example, row 3 with 22
                ' px rows adds 66 px.
                rightCorner.Y = rightCorner.Y + dgv.CurrentCell.RowIndex * dgv.RowTemplate.Height
                If dgv.ColumnHeadersVisible Then
                    rightCorner.Y = rightCorner.Y + dgv.ColumnHeadersHeight
                End If
                rightCorner.X = dgv.Left
                If dgv.RowHeadersVisible Then rightCorner.X = rightCorner.X + dgv.RowHeadersWidth
                ' Summing columns 0 through the current one reaches the cell's right edge, and a
                ' quarter of the cell width is then taken back. Columns of 80, 100 and a current
                ' 120 give 300 - 30 = 270 px past the row header.
                For i As Integer = 0 To dgv.CurrentCell.ColumnIndex
                    rightCorner.X = rightCorner.X + dgv.Columns(i).Width
                Next
                rightCorner.X = rightCorner.X - xMath.CLngX(CStr(0.25 * dgv.Columns(dgv.CurrentCell.ColumnIndex).Width))
                rightCorner = parentControl.PointToScreen(rightCorner)

                leftCorner.Y = dgv.Top
                leftCorner.Y = leftCorner.Y + dgv.CurrentCell.RowIndex * dgv.RowTemplate.Height
                If dgv.ColumnHeadersVisible Then
                    leftCorner.Y = leftCorner.Y + dgv.ColumnHeadersHeight
                End If
                leftCorner.X = dgv.Left
                If dgv.RowHeadersVisible Then leftCorner.X = leftCorner.X + dgv.RowHeadersWidth
                ' Stopping one column earlier gives the cell's left edge, from which 10 percent of
                ' the cell width is subtracted: 180 - 12 = 168 in the same example.
                For i As Integer = 0 To dgv.CurrentCell.ColumnIndex - 1
                    leftCorner.X = leftCorner.X + dgv.Columns(i).Width
                Next
                leftCorner.X = leftCorner.X - 0.1 * dgv.Columns(dgv.CurrentCell.ColumnIndex).Width
                leftCorner = parentControl.PointToScreen(leftCorner)

                Dim errorForm As New fInputError
                errorForm.SetFormLocation(rightCorner, leftCorner)
                errorForm.SetErrorMessage(sMsg)
                errorForm.ShowDialog()
                errorForm.Dispose()
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Fixed informational messages shown through cPgmMsgBox.
    ''' </summary>
    Protected Sub NoAssignmentWhenModelIsLockedMessage()
        cPgmMsgBox.Display("Assignment can not be made when the model is locked.", MsgBoxStyle.Information, "", False)
    End Sub

    Protected Sub NoAssignmentWasMadeMessage()
        cPgmMsgBox.Display("No selected objects were found to receive this assignment.", MsgBoxStyle.Information, "", False)
    End Sub

    Protected Sub NoEditWasMadeMessage()
        cPgmMsgBox.Display("No selected objects were found to which this edit applies.", MsgBoxStyle.Information, "", False)
    End Sub


    ''' <summary>
    ''' Overridable hook; Form_KeyPress calls it when Shift+Enter is pressed in a tracked text box.
    ''' </summary>
    Public Overridable Sub TextBox_DoubleClick(ByVal EventSender As Object, ByVal e As System.EventArgs)

    End Sub

#Region "CheckFormNumber"
    ''' <summary>
    ''' Checks a text box's text as a number for its unit type. An unchanged text returns True at
    ''' once. Otherwise it loads the box's units into the calculator settings through
    ''' TextBoxDoubleClick without opening the calculator, then tests the text with
    ''' cDisplayUnit.CheckNum. On failure it shows the error popup, clears ValidationWasSuccessful,
    ''' raises TextBox_Validated and puts focus back in the box.
    ''' </summary>
    Protected Function CheckFormNumber(ByVal EventSender As TextBox, ByVal CurrentTextBoxValue As String, ByRef ValidationWasSuccessful As Boolean) As Boolean

        ' False is the result on every path that leaves through Exit Function, including a running
        ' calculator, a failed number check and any runtime error caught by Err_Handler.
        CheckFormNumber = False

        ' No check is made while the calculator is running, and the result is False.
        If xApplication.Calculator.Settings.CalculatorIsRunning Then Exit Function

        If EventSender.Text = CurrentTextBoxValue Then
            ' An unchanged value counts as typed rather than calculated; Form_KeyPress reads that
            ' flag before moving focus to a button.
            xApplication.Calculator.Settings.IsCalculatedValue = False
            Return True
        End If

        ' From here on, a runtime error jumps to Err_Handler and the function returns False.
        On Error GoTo Err_Handler

        ' GettingUnitsOnly keeps TextBoxDoubleClickShared from showing the calculator, and
        ' FormCancelled True keeps it from writing a result back. The call therefore only loads
        ' the box's unit type and unit set into the calculator settings.
        xApplication.Calculator.GettingUnitsOnly = True
        FormCancelled = True
        ' SkipShiftKeyDownCheck True lets this run without Shift held. A Tag that is not a numeric
        ' unit type makes the call return early, leaving the unit type from the previous call in
        ' place.
        TextBoxDoubleClick(EventSender, True)
        xApplication.Calculator.GettingUnitsOnly = False

        ' UnitlessInteger types require an integer; other types accept whatever number CheckNum
        ' allows.
        If cDisplayUnit.CheckNum(EventSender.Text, xApplication.Calculator.Settings.CalculatorUnitType = cDisplayUnit.eType.UnitlessInteger, True) Then
            Return True
        Else
            ' For example, the text "12x" produces "12x is an illegal value!".
            Dim ErrMsg = Trim(EventSender.Text) & Space(1) & "is an illegal value!"
            ValidationErrorMessage(EventSender, ErrMsg)
            ValidationWasSuccessful = False
            ' When the caller passed the ValidationWasSuccessful field ByRef, the field is already
            ' False by the time derived Validated handlers run.
            TextBox_Validated(EventSender, New System.EventArgs)
            ' Focus returns to the box so the value can be corrected.
            EventSender.Focus()
        End If

Err_Handler:
        Exit Function
    End Function


#End Region

#End Region

#Region "Units"

#Region "TextBoxDoubleClick"

    ''' <summary>
    ''' Opens the shared calculator for a text box whose Tag names a cDisplayUnit.eType. It loads
    ''' the box's number and the current display units for that type into the calculator settings,
    ''' and shows the calculator unless GettingUnitsOnly is set. Unless FormCancelled is set, it
    ''' writes the result back. It returns False without side effects when Shift is required but not
    ''' held, or when the Tag is not a numeric unit type; otherwise it returns True.
    ''' </summary>
    Public Shared Function TextBoxDoubleClickShared(ByRef EventSender As TextBox, Optional ByVal SkipShiftKeyDownCheck As Boolean = False) As Boolean

        Dim Answer As String
        Dim CurrentDisplayUnits As cDisplayUnit.eType
        Dim x As Integer
        Dim MyDouble As Double

        ' Unless told to skip the check, the calculator opens only with Shift held, so a plain
        ' double-click does nothing.
        If Not SkipShiftKeyDownCheck AndAlso Not My.Computer.Keyboard.ShiftKeyDown Then
            Return False
        End If
        Try

            ' Enum.Parse accepts a member name or a number in the Tag; a missing or unknown name
            ' throws into the Catch. A number that is not a member parses without error, which is
            ' why IsDefined follows.
            CurrentDisplayUnits = [Enum].Parse(GetType(cDisplayUnit.eType), EventSender.Tag)

            If Not [Enum].IsDefined(GetType(cDisplayUnit.eType), CurrentDisplayUnits) Then
                Return False
            End If
            ' Text-typed fields have no numeric value to calculate.
            If cDisplayUnit.UnitsTypeIsText(CurrentDisplayUnits) Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Try
            ' Text that cannot be converted starts the calculator at 0.
            xApplication.Calculator.Settings.CalculatorInput = xMath.CDblX(EventSender.Text)
        Catch ex As Exception
            xApplication.Calculator.Settings.CalculatorInput = 0.0
        End Try
        xApplication.Calculator.Settings.CalculatorUnitType = CurrentDisplayUnits

        ' Length, force and temperature units of the active display set for this type, so the
        ' calculator works in the units the box shows.
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Length = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).Length
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Force = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).Force
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Temperature = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).Temperature
        xApplication.Calculator.Settings.LengthUnitSpecial = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).LengthUnitSpecial

        ' When only the units are wanted, the calculator is not shown.
        If Not xApplication.Calculator.GettingUnitsOnly Then xApplication.Calculator.ShowCalculator()
        ' The shared FormCancelled flag decides; when it is True, the box is left unchanged.
        If Not FormCancelled Then
            ' For integer types the result is passed through xMath.SetDoubleToInt32 and stored
            ' back as text before being written.
            If CurrentDisplayUnits = cDisplayUnit.eType.UnitlessInteger Then
                MyDouble = xMath.CDblX(xApplication.Calculator.Settings.CalculatorResult)
                x = xMath.SetDoubleToInt32(MyDouble)
                xApplication.Calculator.Settings.CalculatorResult = CStr(x)
            End If
            Answer = xApplication.Calculator.Settings.CalculatorResult
            EventSender.Text = Answer
            xGlobal.SapDoEvents()
            ' Clearing the selection leaves the caret at the start instead of the new text
            ' selected.
            EventSender.SelectionStart = 0
            EventSender.SelectionLength = 0
        End If
        Return True
    End Function
#Region "TextBoxDoubleClick V11"
    ''' <summary>
    ''' Instance entry point that forwards to the shared routine.
    ''' </summary>
    Public Function TextBoxDoubleClick(ByRef EventSender As TextBox, Optional ByVal SkipShiftKeyDownCheck As Boolean = False) As Boolean

        Return TextBoxDoubleClickShared(EventSender, SkipShiftKeyDownCheck)

    End Function
#End Region


#End Region

    ''' <summary>
    ''' Overridable validation hooks, empty here; Form_KeyPress and CheckFormNumber call them
    ''' directly.
    ''' </summary>
    Public Overridable Sub TextBox_Validating(ByVal EventSender As Object, ByVal e As CancelEventArgs)

    End Sub

    Public Overridable Sub TextBox_Validated(ByVal EventSender As Object, ByVal e As EventArgs)

    End Sub

#Region "datGridDoubleClick"

    ''' <summary>
    ''' Grid-cell counterpart of TextBoxDoubleClickShared: the unit type comes from the current
    ''' column's Tag and the starting value from the current cell, and the result is written into
    ''' that cell.
    ''' </summary>
    Protected Function DatGridDoubleClick(ByRef datGrid As DataGridView, Optional ByVal SkipShiftKeyDownCheck As Boolean = False) As Boolean

        Dim Answer As String
        Dim CurrentDisplayUnits As cDisplayUnit.eType
        Dim x As Integer
        Dim MyDouble As Double

        If Not SkipShiftKeyDownCheck AndAlso Not My.Computer.Keyboard.ShiftKeyDown Then
            Return False
        End If
        Try
            CurrentDisplayUnits = [Enum].Parse(GetType(cDisplayUnit.eType), datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Tag)

            If Not [Enum].IsDefined(GetType(cDisplayUnit.eType), CurrentDisplayUnits) Then
                Return False
            End If
            If cDisplayUnit.UnitsTypeIsText(CurrentDisplayUnits) Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Try
            xApplication.Calculator.Settings.CalculatorInput = xMath.CDblX(CStr(datGrid(datGrid.CurrentCell.ColumnIndex, datGrid.CurrentCell.RowIndex).Value))
        Catch ex As Exception
            xApplication.Calculator.Settings.CalculatorInput = 0.0
        End Try
        xApplication.Calculator.Settings.CalculatorUnitType = CurrentDisplayUnits
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Length = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).Length
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Force = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).Force
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Temperature = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).Temperature
        xApplication.Calculator.Settings.LengthUnitSpecial = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).LengthUnitSpecial
        If Not xApplication.Calculator.GettingUnitsOnly Then xApplication.Calculator.ShowCalculator()
        If Not FormCancelled Then
            If CurrentDisplayUnits = cDisplayUnit.eType.UnitlessInteger Then
                MyDouble = xMath.CDblX(xApplication.Calculator.Settings.CalculatorResult)
                x = xMath.SetDoubleToInt32(MyDouble)
                xApplication.Calculator.Settings.CalculatorResult = CStr(x)
            End If
            Answer = xApplication.Calculator.Settings.CalculatorResult
            datGrid(datGrid.CurrentCell.ColumnIndex, datGrid.CurrentCell.RowIndex).Value = Answer
            ' RefreshEdit updates an open cell editor with the value just stored, so the new text
            ' is visible while editing.
            datGrid.RefreshEdit()
            xGlobal.SapDoEvents()
        End If
        Return True
    End Function

#End Region

#Region "CheckDatGridNumber"
    ''' <summary>
    ''' Checks a grid cell's pending formatted value: first the number format for the column's unit
    ''' type, then optional lower and upper bounds, strict or inclusive. Integer columns compare the
    ''' value after xGlobal.SetDoubleToInteger; others compare the Double. On failure a popup
    ''' appears beside the cell; on success ReturnedValue receives the text. The result mirrors
    ''' ValidationWasSuccessful.
    ''' </summary>
    Protected Function CheckDatGridNumber(ByRef datGrid As DataGridView, e As DataGridViewCellValidatingEventArgs, ByRef ValidationWasSuccessful As Boolean, ByRef ReturnedValue As String, Optional ByVal CheckMinVal As cUnitAttribute.eCheckMin = cUnitAttribute.eCheckMin.None, Optional MinVal As Double = 0.0, Optional ByVal CheckMaxVal As cUnitAttribute.eCheckMax = cUnitAttribute.eCheckMax.None, Optional MaxVal As Double = 1.0) As Boolean
        Dim ErrMsg As String = ""
        ' FormattedValue is the text being committed; the cell's Value has not changed yet during
        ' CellValidating.
        Dim NewText As String = e.FormattedValue.ToString()
        ' The column Tag must hold the unit type as a number; CInt throws on a text such as a
        ' member name.
        Dim CurrentDisplayUnits As cDisplayUnit.eType = CInt(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Tag)
        Dim CheckNumberWasCalled As Boolean = False
        ' Starts as success, and each failing rule below clears it; when both bounds fail, the
        ' upper-bound message is the one shown.
        ValidationWasSuccessful = True
        ' While the calculator runs, the function exits with ValidationWasSuccessful True but a
        ' return value of False, and ReturnedValue is left as it was.
        If xApplication.Calculator.Settings.CalculatorIsRunning Then Exit Function
        '
        ' Update the units being used
        '
        xApplication.Calculator.Settings.CalculatorUnitType = CurrentDisplayUnits
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Length = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).Length
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Force = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).Force
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Temperature = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).Temperature
        xApplication.Calculator.Settings.LengthUnitSpecial = xApplication.ObjectModel.CurrentDisplayUnitSet(CurrentDisplayUnits).LengthUnitSpecial
        Dim IsInteger As Boolean = CurrentDisplayUnits = cDisplayUnit.eType.UnitlessInteger
        If cDisplayUnit.CheckNum(NewText, IsInteger, True) Then
            Dim MyDouble As Double = xMath.CDblX(NewText)
            Dim MyInteger As Integer = xGlobal.SetDoubleToInteger(MyDouble)
            ' For example, CanNotBeLessThan with MinVal 0 rejects -1 and accepts 0, while
            ' CanNotBeLessThanOrEqualTo with MinVal 0 rejects 0 as well.
            If CheckMinVal <> cUnitAttribute.eCheckMin.None Then
                If CheckMinVal = cUnitAttribute.eCheckMin.CanNotBeLessThan Then
                    If IsInteger Then
                        ' Integer columns compare the converted integer against MinVal, not the
                        ' typed Double.
                        If MyInteger < MinVal Then
                            ErrMsg = "Value can not be less than" & Space(1) & MinVal & "!"
                            ValidationWasSuccessful = False
                        End If
                    Else
                        If MyDouble < MinVal Then
                            ErrMsg = "Value can not be less than" & Space(1) & MinVal & "!"
                            ValidationWasSuccessful = False
                        End If
                    End If
                ElseIf (CheckMinVal = cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo) Then
                    If IsInteger Then
                        If MyInteger <= MinVal Then
                            ErrMsg = "Value can not be less than or equal to" & Space(1) & MinVal & "!"
                            ValidationWasSuccessful = False
                        End If
                    Else
                        If MyDouble <= MinVal Then
                            ErrMsg = "Value can not be less than or equal to" & Space(1) & MinVal & "!"
                            ValidationWasSuccessful = False
                        End If
                    End If
                End If
            End If
            ' MaxVal defaults to 1.0, but no upper check runs unless CheckMaxVal is set.
            If CheckMaxVal <> cUnitAttribute.eCheckMax.None Then
                If CheckMaxVal = cUnitAttribute.eCheckMax.CanNotBeGreaterThan Then
                    If IsInteger Then
                        If MyInteger > MaxVal Then
                            ErrMsg = "Value can not be greater than" & Space(1) & MaxVal & "!"
                            ValidationWasSuccessful = False
                        End If
                    Else
                        If MyDouble > MaxVal Then
                            ErrMsg = "Value can not be greater than" & Space(1) & MaxVal & "!"
                            ValidationWasSuccessful = False
                        End If
                    End If
                ElseIf (CheckMaxVal = cUnitAttribute.eCheckMax.CanNotBeGreaterThanOrEqualTo) Then
                    If IsInteger Then
                        If MyInteger >= MaxVal Then
                            ErrMsg = "Value can not be greater than or equal to" & Space(1) & MaxVal & "!"
                            ValidationWasSuccessful = False
                        End If
                    Else
                        If MyDouble >= MaxVal Then
                            ErrMsg = "Value can not be greater than or equal to" & Space(1) & MaxVal & "!"
                            ValidationWasSuccessful = False
                        End If
                    End If
                End If
            End If
        Else
            ErrMsg = Trim(NewText) & Space(1) & "is an illegal value!"
            ValidationWasSuccessful = False
        End If
        ' The popup is placed beside the current cell with the same row and column arithmetic as
        ' ValidationErrorMessageForDataGridView.
        If Not ValidationWasSuccessful Then
            '
            ' Display the message
            '

            Dim MyPanel = datGrid.Parent
            Dim rightCorner As New Point
            Dim leftCorner As New Point
            rightCorner.Y = datGrid.Top
            rightCorner.Y = rightCorner.Y + datGrid.CurrentCell.RowIndex * datGrid.RowTemplate.Height
            If datGrid.ColumnHeadersVisible Then
                rightCorner.Y += datGrid.ColumnHeadersHeight
            End If
            rightCorner.X = datGrid.Left
            If datGrid.RowHeadersVisible Then
                rightCorner.X = rightCorner.X + datGrid.RowHeadersWidth
            End If
            For i As Integer = 0 To datGrid.CurrentCell.ColumnIndex
                rightCorner.X = rightCorner.X + datGrid.Columns(i).Width
            Next
            rightCorner.X -= 0.25 * datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Width
            rightCorner = MyPanel.PointToScreen(rightCorner)
            leftCorner.Y = datGrid.Top
            leftCorner.Y = leftCorner.Y + datGrid.CurrentCell.RowIndex * datGrid.RowTemplate.Height
            If datGrid.ColumnHeadersVisible Then
                leftCorner.Y = leftCorner.Y + datGrid.ColumnHeadersHeight
            End If
            leftCorner.X = datGrid.Left
            If datGrid.RowHeadersVisible Then
                leftCorner.X = leftCorner.X + datGrid.RowHeadersWidth
            End If
            For i As Integer = 0 To datGrid.CurrentCell.ColumnIndex - 1
                leftCorner.X = leftCorner.X + datGrid.Columns(i).Width
            Next
            leftCorner.X = leftCorner.X - 0.1 * datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Width
            leftCorner = MyPanel.PointToScreen(leftCorner)
            Dim errorForm As New fInputError
            errorForm.SetErrorMessage(ErrMsg)
            errorForm.SetFormLocation(rightCorner, leftCorner)
            errorForm.ShowDialog()
            errorForm.Dispose()
        End If
        ' ReturnedValue is written only on success, so a failed check leaves the caller's value
        ' unchanged.
        If ValidationWasSuccessful Then ReturnedValue = NewText
        Return ValidationWasSuccessful

    End Function

#End Region

#Region "CheckDatGridTextBlank"
    ''' <summary>
    ''' Rejects a blank or whitespace-only cell value with ErrMsg in a popup beside the cell. This
    ''' method only ever clears ValidationWasSuccessful, so the caller sets it True beforehand; a
    ''' False passed in also shows the popup.
    ''' </summary>
    Public Function CheckDatGridTextBlank(ByRef datGrid As DataGridView, e As DataGridViewCellValidatingEventArgs, ByRef ValidationWasSuccessful As Boolean, Optional ByVal ErrMsg As String = "A value must be entered!") As Boolean
        Dim NewText As String = e.FormattedValue.ToString()
        Dim CurrentDisplayUnits As cDisplayUnit.eType = CInt(datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Tag)
        Dim CheckNumberWasCalled As Boolean = False
        ' The formatted value is trimmed, so "   " counts as blank.
        If Trim(e.FormattedValue) = "" Then
            ValidationWasSuccessful = False
        End If
        If Not ValidationWasSuccessful Then
            '
            ' Display the message
            '
            Dim MyPanel = datGrid.Parent
            Dim rightCorner As New Point
            Dim leftCorner As New Point
            rightCorner.Y = datGrid.Top
            rightCorner.Y = rightCorner.Y + datGrid.CurrentCell.RowIndex * datGrid.RowTemplate.Height
            If datGrid.ColumnHeadersVisible Then
                rightCorner.Y = rightCorner.Y + datGrid.ColumnHeadersHeight
            End If
            rightCorner.X = datGrid.Left
            If datGrid.RowHeadersVisible Then
                rightCorner.X = rightCorner.X + datGrid.RowHeadersWidth
            End If
            For i As Integer = 0 To datGrid.CurrentCell.ColumnIndex
                rightCorner.X = rightCorner.X + datGrid.Columns(i).Width
            Next
            rightCorner.X = rightCorner.X - 0.25 * datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Width
            rightCorner = MyPanel.PointToScreen(rightCorner)
            leftCorner.Y = datGrid.Top
            leftCorner.Y = leftCorner.Y + datGrid.CurrentCell.RowIndex * datGrid.RowTemplate.Height
            If datGrid.ColumnHeadersVisible Then
                leftCorner.Y = leftCorner.Y + datGrid.ColumnHeadersHeight
            End If
            leftCorner.X = datGrid.Left
            If datGrid.RowHeadersVisible Then
                leftCorner.X = leftCorner.X + datGrid.RowHeadersWidth
            End If
            For i As Integer = 0 To datGrid.CurrentCell.ColumnIndex - 1
                leftCorner.X = leftCorner.X + datGrid.Columns(i).Width
            Next
            leftCorner.X = leftCorner.X - 0.1 * datGrid.Columns(datGrid.CurrentCell.ColumnIndex).Width
            leftCorner = MyPanel.PointToScreen(leftCorner)
            Dim errorForm As New fInputError
            errorForm.SetErrorMessage(ErrMsg)
            errorForm.SetFormLocation(rightCorner, leftCorner)
            errorForm.ShowDialog()
            errorForm.Dispose()
        End If
        Return ValidationWasSuccessful

    End Function

#End Region

#End Region

#Region "ListBoxes and ComboBoxes"
#Region "Form_KeyPress"
    ''' <summary>
    ''' Handles Enter. It finds cmdOK and cmdCancel among the form's direct children and inside its
    ''' group boxes, and does nothing unless both exist. With a tracked text box it takes the key
    ''' and either opens the calculator (Shift held) or checks the value; if the value is valid and
    ''' not calculated, it runs the validation hooks and moves focus to OK, or to Cancel when OK is
    ''' disabled. Without a tracked text box it just moves focus.
    ''' </summary>
    Protected Sub Form_KeyPress(ByRef CurrentTextBox As TextBox, CurrentTextBoxValue As String, ByRef ValidationWasSuccessful As Boolean, e As KeyPressEventArgs)
        Dim btn As Button = Nothing
        Dim gc As GroupBox
        Dim FoundOKCmd As Button = Nothing
        Dim FoundCancelCmd As Button = Nothing

        ' Chr(Keys.Return) is character 13, which KeyPress delivers for Enter.
        If e.KeyChar = Chr(Keys.Return) Then
            '
            ' Get the OK button.
            '
            For Each c As Control In Me.Controls
                ' Name matching ignores case; if several buttons share a name, the last one found
                ' wins.
                btn = TryCast(c, Button)
                If Not btn Is Nothing Then
                    If StrComp(btn.Name, "cmdOK", CompareMethod.Text) = 0 Then
                        FoundOKCmd = btn
                    ElseIf StrComp(btn.Name, "cmdCancel", CompareMethod.Text) = 0 Then
                        FoundCancelCmd = btn
                    End If
                End If
                ' Only one level of group boxes is searched; buttons in panels or nested
                ' containers are not found.
                gc = TryCast(c, GroupBox)
                If Not gc Is Nothing Then
                    For Each p As Control In gc.Controls
                        btn = TryCast(p, Button)
                        If Not btn Is Nothing Then
                            If StrComp(btn.Name, "cmdOK", CompareMethod.Text) = 0 Then
                                FoundOKCmd = btn
                            ElseIf StrComp(btn.Name, "cmdCancel", CompareMethod.Text) = 0 Then
                                FoundCancelCmd = btn
                            End If
                        End If
                    Next
                End If
            Next
            ' Both buttons are required; otherwise e.Handled stays False and Enter gets its
            ' default handling.
            If FoundOKCmd Is Nothing OrElse FoundCancelCmd Is Nothing Then Exit Sub


            If Not CurrentTextBox Is Nothing Then
                '
                ' If the validation was successful and there is no equation, move to the OK or Cancel button.
                '
                e.Handled = True
                ' Shift+Enter opens the calculator through the overridable double-click hook
                ' instead of checking the value.
                If My.Computer.Keyboard.ShiftKeyDown Then
                    TextBox_DoubleClick(CurrentTextBox, New System.EventArgs)
                ElseIf CheckFormNumber(CurrentTextBox, CurrentTextBoxValue, ValidationWasSuccessful) Then
                    ' A value that came from the calculator is left alone here, so focus stays in
                    ' the box.
                    If Not xApplication.Calculator.Settings.IsCalculatedValue Then
                        TextBox_Validating(CurrentTextBox, New System.ComponentModel.CancelEventArgs)
                        ' A CancelEventArgs is also an EventArgs, so it fits the Validated hook's
                        ' signature.
                        TextBox_Validated(CurrentTextBox, New System.ComponentModel.CancelEventArgs)
                        If ValidationWasSuccessful Then
                            If FoundOKCmd.Enabled Then
                                ' CausesValidation is off only for the Focus call, so leaving the
                                ' box does not raise its Validating again; it is restored right
                                ' after.
                                FoundOKCmd.CausesValidation = False
                                FoundOKCmd.Focus()
                                FoundOKCmd.CausesValidation = True
                            ElseIf FoundCancelCmd.Enabled Then
                                FoundCancelCmd.CausesValidation = False
                                FoundCancelCmd.Focus()
                                FoundCancelCmd.CausesValidation = True
                            End If
                        End If
                    End If
                End If
            Else
                ' With no tracked text box there is nothing to check, so focus moves straight to a
                ' button.
                If FoundOKCmd.Enabled Then
                    FoundOKCmd.Focus()
                ElseIf FoundCancelCmd.Enabled Then
                    FoundCancelCmd.Focus()
                End If
                e.Handled = True
            End If

        End If

    End Sub
#End Region

#Region "SortListBoxAndComboBoxLabelsShared"

    ''' <summary>
    ''' Sorts the string items in natural order through SortLabels and restores the previous
    ''' selection by case-insensitive text match. Lists of fewer than two items are left as they
    ''' are.
    ''' </summary>
    Public Shared Sub SortListBoxLabels(ByRef lstBox As ListBox)
        If lstBox.Items.Count < 2 Then
            Exit Sub
        End If
        Dim s As String = ""
        If lstBox.SelectedIndex >= 0 Then
            ' The selected text is kept rather than the index, since indexes change after sorting.
            s = lstBox.Items(lstBox.SelectedIndex)
        End If
        Dim labels As New List(Of String)
        For i As Integer = 0 To lstBox.Items.Count - 1
            labels.Add(lstBox.Items(i))
        Next
        SortLabels(labels)
        lstBox.Items.Clear()
        For i As Integer = 0 To labels.Count - 1
            lstBox.Items.Add(labels(i))
        Next
        ' An empty selected text is treated as no selection.
        If s <> "" Then
            For i As Integer = 0 To lstBox.Items.Count - 1
                If StrComp(s, lstBox.Items.Item(i), CompareMethod.Text) = 0 Then
                    lstBox.SelectedIndex = i
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Overload for a plain list; it sorts in place.
    ''' </summary>
    Public Shared Sub SortListBoxLabels(ByVal labels As List(Of String))
        If labels.Count < 2 Then
            Exit Sub
        End If
        SortLabels(labels)
    End Sub

    Public Shared Sub SortComboBoxLabels(ByRef cboBox As ComboBox)
        If cboBox.Items.Count < 2 Then
            Exit Sub
        End If
        Dim s As String = ""
        If cboBox.SelectedIndex >= 0 Then
            s = cboBox.Items(cboBox.SelectedIndex)
        End If
        Dim labels As New List(Of String)
        For i As Integer = 0 To cboBox.Items.Count - 1
            ' CStr allows non-string items, but after sorting they are replaced by their string
            ' forms.
            labels.Add(CStr(cboBox.Items(i)))
        Next
        SortLabels(labels)
        cboBox.Items.Clear()
        For i As Integer = 0 To labels.Count - 1
            cboBox.Items.Add(labels(i))
        Next
        If s <> "" Then
            For i As Integer = 0 To cboBox.Items.Count - 1
                If StrComp(s, cboBox.Items.Item(i), CompareMethod.Text) = 0 Then
                    cboBox.SelectedIndex = i
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sorts a name-to-value dictionary by natural order of its trimmed keys. The entries pass
    ''' through a SortedDictionary keyed on AlignLabel output and are re-added to the original
    ''' dictionary in that order.
    ''' </summary>
    Public Shared Sub SortDisplayListLabels(ByRef DisplayList As Dictionary(Of String, Integer))
        If DisplayList.Count < 2 Then Exit Sub
        Dim s As String
        Dim tmpList As New SortedDictionary(Of String, Integer)
        For Each kvp As KeyValuePair(Of String, Integer) In DisplayList
            '
            ' Add a character so that any character in the name will be sorted correctly
            '
            s = "x" & Trim(kvp.Key)
            ' Two keys that differ only by surrounding spaces produce the same aligned key, and
            ' Add then throws ArgumentException.
            tmpList.Add(AlignLabel(s), kvp.Value)
        Next
        '
        ' Replace the list
        '
        DisplayList.Clear()
        For Each kvp As KeyValuePair(Of String, Integer) In tmpList
            '
            ' Remove the added character.
            '
            s = kvp.Key.Substring(1)
            ' Squeeze drops the padding added by AlignLabel and turns protected blanks back into
            ' spaces, giving the trimmed original key.
            DisplayList.Add(Squeeze(s), kvp.Value)
        Next


    End Sub

    ''' <summary>
    ''' Sorts the one-based slice p(1) to p(np) in place; p(0) and anything past np are untouched.
    ''' </summary>
    Public Shared Sub SortLabels(ByRef p() As String, ByRef np As Integer)

        If np < 2 Then
            Exit Sub
        End If

        Dim labels As New List(Of String)
        For i As Integer = 1 To np
            labels.Add(p(i))
        Next
        SortLabels(labels)
        For i As Integer = 0 To labels.Count - 1
            p(i + 1) = labels(i)
        Next

    End Sub

    ''' <summary>
    ''' Sorts the whole zero-based array in place; arrays of fewer than two items are left as they
    ''' are.
    ''' </summary>
    Public Shared Sub SortLabelsZeroBased(ByRef p() As String)
        If p.Count < 2 Then
            Exit Sub
        End If
        Dim labels As New List(Of String)
        For i As Integer = 0 To p.Count - 1
            labels.Add(p(i))
        Next
        SortLabels(labels)
        For i As Integer = 0 To labels.Count - 1
            p(i) = labels(i)
        Next
    End Sub

    ''' <summary>
    ''' Natural sort. Each label gets an "x" prefix so it starts with a non-digit, and AlignLabel
    ''' turns it into a key in which each digit run is right-aligned with spaces in a 32-character
    ''' field. The keys are sorted with the default string comparer and then decoded. "Beam9"
    ''' becomes "xBeam", 31 spaces and "9", and "Beam10" becomes "xBeam", 30 spaces and "10", so at
    ''' the 31st padded position a space meets "1" and Beam9 comes first.
    ''' </summary>
    Private Shared Sub SortLabels(ByVal labels As List(Of String))

        If labels.Count < 2 Then
            Exit Sub
        End If

        Dim tmpLabels As New List(Of String)
        For Each s As String In labels
            '
            ' Add a character so that any character in the name will be sorted correctly
            '
            tmpLabels.Add(AlignLabel("x" & s))
        Next
        '
        ' Alphabetical sort of updated values
        '
        tmpLabels.Sort()
        '
        ' Replace the list
        '
        labels.Clear()
        For Each s As String In tmpLabels
            '
            ' Remove the added character.
            '
            labels.Add(Squeeze(s.Substring(1)))
        Next

    End Sub

#End Region

#End Region

#Region "String Comparison"
#Region "AlignLabel"
    ''' <summary>
    ''' Splits s into alternating digit and non-digit runs. Slot ts(k) holds a digit run
    ''' right-aligned in a 32-character field; ts(1), read before any letters, is left as found.
    ''' Slot wk(k) holds the letter run that follows it. The slots are joined in order, and an empty
    ''' result falls back to s.
    ''' </summary>
    Public Shared Function AlignLabel(ByRef s As String) As String

        Dim ns As Integer = Len(s)
        ' Index 0 is unused; there is one slot per character of s, and slots left unfilled keep
        ' their preloaded 32 spaces.
        Dim ts(ns) As String
        Dim wk(ns) As String
        '
        ' Preload the strings
        '
        For i As Integer = 1 To ns
            ts(i) = New String(" "c, 32)
        Next
        Dim CharacterPosition As Integer = 1
        ts(1) = GetSubString(s, CharacterPosition, ns, "I")
        For CharacterNumber As Integer = 2 To ns
            ' Advances past the previous digit run; Trim removes its padding, so only the digits
            ' are counted.
            CharacterPosition = CharacterPosition + Len(Trim(ts(CharacterNumber - 1)))
            wk(CharacterNumber - 1) = GetSubString(s, CharacterPosition, ns, "A")
            ' Blanks inside the letter run become Chr(2), so Squeeze, which deletes spaces, can
            ' keep them.
            DoBlankReplacement(wk(CharacterNumber - 1), True)
            CharacterPosition = CharacterPosition + Len(wk(CharacterNumber - 1))
            ' For example, the digits "10" become 30 spaces followed by "10".
            ts(CharacterNumber) = RSet(GetSubString(s, CharacterPosition, ns, "I"), Len(ts(CharacterNumber)))
        Next CharacterNumber

        '
        ' Update the label
        '
        AlignLabel = ""
        For CharacterNumber As Integer = 1 To ns
            AlignLabel = AlignLabel & ts(CharacterNumber) & wk(CharacterNumber)
        Next
        If AlignLabel = "" Then AlignLabel = s

    End Function
    ''' <summary>
    ''' True hides spaces as Chr(2); False turns Chr(2) back into spaces.
    ''' </summary>
    Private Shared Sub DoBlankReplacement(ByRef myString As String, ByVal ReplaceBlanksWithSpecialCharacter As Boolean)
        Dim cBlank As Char = " "c
        Dim cSpecial As Char = Chr(2)
        If ReplaceBlanksWithSpecialCharacter Then
            myString = myString.Replace(cBlank, cSpecial)
        Else
            myString = myString.Replace(cSpecial, cBlank)
        End If
    End Sub
#End Region
#Region "GetsubString"
    ''' <summary>
    ''' Returns the run of s that starts at the one-based position n1 and ends no later than n2. For
    ''' kind "A" it is the characters before the first digit or Chr(2); for any other kind it is the
    ''' leading digits. ("Beam10", 1, 6, "A") gives "Beam", and ("Beam10", 5, 6, "I") gives "10".
    ''' </summary>
    Private Shared Function GetSubString(ByRef s As String, ByRef n1 As Integer, ByRef n2 As Integer, ByRef kind As String) As String

        '
        ' Initialize
        '
        Dim c As Integer
        ' Upper-casing affects only the character tests; the result is cut from the original s, so
        ' its case is kept.
        Dim ns As String = s.ToUpper
        Dim totalCharacters As Integer = 0
        '
        ' Count characters starting with n1 and continuing until reaching N2 or until the
        ' digit or non-digit cases are met
        '
        For i As Integer = n1 To n2
            c = AscW(ns.Substring(i - 1, 1))
            ' Non-digits are counted and Continue For skips the digit test below, which applies
            ' only to kinds other than "A".
            If kind = "A" Then
                If (c >= AscW("0") And c <= AscW("9")) Or (c = 2) Then
                    Exit For
                Else
                    totalCharacters += 1
                    Continue For
                End If
            End If
            If (c >= AscW("0") And c <= AscW("9")) Then
                totalCharacters += 1
            Else
                Exit For
            End If
        Next
        '
        ' Return the substring
        '
        If totalCharacters = 0 Then Return ""
        Return s.Substring(n1 - 1, totalCharacters)
    End Function
#End Region

#Region "Squeeze"
    ''' <summary>
    ''' Removes every space, then turns Chr(2) back into spaces, undoing the padding from AlignLabel
    ''' while keeping the label's own blanks.
    ''' </summary>
    Private Shared Function Squeeze(ByRef s As String) As String
        Squeeze = ""
        For p As Integer = 1 To Len(s)
            If Mid(s, p, 1) <> " " Then
                Squeeze = Squeeze & Mid(s, p, 1)
            End If
        Next p
        DoBlankReplacement(Squeeze, False)

    End Function

#End Region
#End Region

#Region "PropertyGrid"
#Region "Set Width and Height of PropertyGrid components"
    ''' <summary>
    ''' Finds the grid's child whose type is named "DocComment" by reflection and sets its Lines
    ''' property to NumberOfLines. It also sets the non-public userSized field on that type's base
    ''' to True. A grid without such a child is left unchanged.
    ''' </summary>
    Protected Sub SetPropertyGridDescriptionWindowHeight(ByVal MyPropertyGrid As PropertyGrid, ByVal NumberOfLines As Integer)
        Dim WorkPropertyInfo As PropertyInfo = MyPropertyGrid.GetType().GetProperty("Controls")
        Dim gridControls As Control.ControlCollection = DirectCast(WorkPropertyInfo.GetValue(MyPropertyGrid, Nothing), Control.ControlCollection)
        For Each p As Control In gridControls
            Dim t As Type = p.GetType()
            If t.Name = "DocComment" Then
                Dim minW As PropertyInfo = t.GetProperty("Lines")
                minW.SetValue(p, NumberOfLines, Nothing)
                Dim userSizedField As FieldInfo = t.BaseType.GetField("userSized", BindingFlags.Instance Or BindingFlags.NonPublic)
                userSizedField.SetValue(p, True)
                Exit Sub
            End If
        Next
    End Sub

    Protected Sub SetPropertyGridFirstColumnWidthInPixels(ByVal MyPropertyGrid As PropertyGrid, ByVal WidthInPixels As Integer)
        ' The grid view has MoveSplitterTo and labelWidth in the .NET Framework, and SplitterPercent
        ' (of its width) in Mono.
        Dim ct As Control = GetPropertyGridView(MyPropertyGrid)
        Dim t As Type = ct.GetType()
        Dim splitterPercent As PropertyInfo = t.GetProperty("SplitterPercent", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        ' When the view has no MoveSplitterTo but does have SplitterPercent, pixels become a
        ' fraction of the view width clamped to 0..1; 150 px in a 300 px view gives 0.5. A view of
        ' zero width is left unchanged.
        If t.GetMethod("MoveSplitterTo", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic) Is Nothing AndAlso splitterPercent IsNot Nothing Then
            If ct.Width > 0 Then splitterPercent.SetValue(ct, Math.Min(1.0, Math.Max(0.0, WidthInPixels / ct.Width)), Nothing)
            Return
        End If
        ' Otherwise MoveSplitterTo is invoked by reflection; RunMethod throws ArgumentException
        ' when the method is missing.
        RunInstanceMethod(t, "MoveSplitterTo", ct, New Object() {WidthInPixels})
    End Sub
    Protected Sub SetPropertyGridSecondColumnWidthInPixels(ByVal MyPropertyGrid As PropertyGrid, ByVal WidthInPixels As Integer)
        ' A second column of width w leaves the rest to the first: a 300 px grid with w = 100 puts
        ' the splitter at 200.
        SetPropertyGridFirstColumnWidthInPixels(MyPropertyGrid, MyPropertyGrid.Width - WidthInPixels)
    End Sub

    Protected Sub SetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(ByVal MyPropertyGrid As PropertyGrid, ByVal Percentage As Integer)
        ' For example, 40 percent of 300 px gives 120; the Double result is rounded to Integer for
        ' the call.
        SetPropertyGridFirstColumnWidthInPixels(MyPropertyGrid, Percentage * MyPropertyGrid.Width / 100)
    End Sub

    Protected Sub SetPropertyGridSecondColumnWidthAsPercentageOfFullWidth(ByVal MyPropertyGrid As PropertyGrid, ByVal Percentage As Integer)
        SetPropertyGridFirstColumnWidthInPixels(MyPropertyGrid, MyPropertyGrid.Width - (Percentage * MyPropertyGrid.Width / 100))
    End Sub

    ''' <summary>
    ''' Inverse of the percentage setter: a 120 px first column in a 300 px grid gives 40.
    ''' </summary>
    Protected Function GetPropertyGridFirstColumnWidthAsPercentageOfFullWidth(myPropertyGrid As PropertyGrid) As Integer
        Dim columnWidth As Integer = GetPropertyGridFirstColumnWidth(myPropertyGrid)
        Return CInt(100 * columnWidth / myPropertyGrid.Width)
    End Function
    ''' <summary>
    ''' Reads the non-public labelWidth field where the view has one, and otherwise its
    ''' SplitterLocation property.
    ''' </summary>
    Private Function GetPropertyGridFirstColumnWidth(myPropertyGrid As PropertyGrid) As Integer
        Dim ct As Control = GetPropertyGridView(myPropertyGrid)
        Dim t As Type = ct.GetType()
        Dim ReturnedInformation = t.GetField("labelWidth", BindingFlags.Instance Or BindingFlags.NonPublic)
        If ReturnedInformation Is Nothing Then
            Return CInt(t.GetProperty("SplitterLocation", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(ct, Nothing))
        End If
        Dim columnWidth As Integer = ReturnedInformation.GetValue(ct)
        Return columnWidth
    End Function

    ''' <summary>
    ''' The grid's view of the properties: its third child control in the .NET Framework, a private
    ''' field in Mono.
    ''' </summary>
    Private Shared Function GetPropertyGridView(myPropertyGrid As PropertyGrid) As Control
        ' The child at index 2 is tried first, and its type name confirms the match.
        Dim view As Control = myPropertyGrid.Controls(2)
        If view.GetType().Name = "PropertyGridView" Then Return view
        Dim viewField As FieldInfo = GetType(PropertyGrid).GetField("property_grid_view", BindingFlags.Instance Or BindingFlags.NonPublic)
        If viewField IsNot Nothing Then Return DirectCast(viewField.GetValue(myPropertyGrid), Control)
        ' If neither lookup matches, the child at index 2 is returned anyway.
        Return view
    End Function

    ''' <summary>
    ''' Reads Lines from the DocComment child, or returns 0 when the grid has none.
    ''' </summary>
    Protected Function GetPropertyGridDescriptionAreaHeight(myPropertyGrid As PropertyGrid) As Integer
        Dim WorkPropertyInfo As PropertyInfo = myPropertyGrid.GetType().GetProperty("Controls")
        Dim gridControls As Control.ControlCollection = DirectCast(WorkPropertyInfo.GetValue(myPropertyGrid, Nothing), Control.ControlCollection)
        For Each p As Control In gridControls
            Dim t As Type = p.GetType()
            If t.Name = "DocComment" Then
                Dim minW As PropertyInfo = t.GetProperty("Lines")
                Dim currentValue = minW.GetValue(p, Nothing)
                Return currentValue
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Searches public and non-public instance methods.
    ''' </summary>
    Private Function RunInstanceMethod(t As Type, strMethod As String, objInstance As Object, aobjParams As Object()) As Object

        ' This bundles together the necessary calls to BindingFlags and GetMethod in one call to this function
        Dim eFlags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Return RunMethod(t, strMethod, objInstance, aobjParams, eFlags)

    End Function
    ''' <summary>
    ''' Looks up strMethod with the given flags and invokes it on objInstance. A missing method
    ''' raises ArgumentException naming the method and type; the Catch rethrows every exception as
    ''' it is.
    ''' </summary>
    Private Function RunMethod(t As Type, strMethod As String, objInstance As Object, aobjParams As Object(), eFlags As BindingFlags) As Object

        Dim objResult As Object
        Try
            Dim m As MethodInfo = t.GetMethod(strMethod, eFlags)
            If m Is Nothing Then
                Throw New System.ArgumentException("There is no method '" & strMethod & "' for type '" & t.ToString() & "'.")
            Else
                objResult = m.Invoke(objInstance, aobjParams)
            End If

            Return objResult
        Catch ex As Exception
            Throw
        End Try


    End Function

    ''' <summary>
    ''' The member selected by the expression is turned into its display name by
    ''' cReflectionHelper.GetDisplayName and then selected through the string overload.
    ''' </summary>
    Public Sub SelectPropertyGridNode(Of TObject, T)(propGrid As PropertyGrid, p As Expression(Of Func(Of TObject, T)))
        Dim displayName = cReflectionHelper.GetDisplayName(Of TObject, T)(p)
        SelectPropertyGridNode(propGrid, displayName)
    End Sub

    Public Sub SelectPropertyGridNode(propGrid As PropertyGrid, displayName As String)
        ' A grid with no selected item offers no way into its item tree, so the call is rejected
        ' with a cException.
        If propGrid Is Nothing OrElse propGrid.SelectedGridItem Is Nothing Then
            Throw New cException(cException.eType.OutOfRangeInputerror, "PropGrid is Nothing")
        End If
        ' The search starts from the root, so any item in the tree can be found, not just
        ' relatives of the current selection.
        propGrid.SelectedGridItem = FindItemInPropertyGrid(propGrid, displayName)
    End Sub

    Private Function FindItemInPropertyGrid(propGrid As PropertyGrid, displayName As String) As GridItem
        Dim currentItem As GridItem = propGrid.SelectedGridItem
        While currentItem.Parent IsNot Nothing
            currentItem = currentItem.Parent
        End While
        Return FindNodeInPropertyGrid(displayName, currentItem)
    End Function

    Private Function FindNodeInPropertyGrid(displayName As String, root As GridItem) As GridItem
        ' Depth-first, pre-order, case-insensitive comparison against the trimmed label; with
        ' duplicate labels, the first one met in that order is returned, and Nothing when there is
        ' no match.
        If StrComp(Trim(root.Label), displayName, CompareMethod.Text) = 0 Then
            Return root
        End If

        For Each child As GridItem In root.GridItems
            Dim result As GridItem = FindNodeInPropertyGrid(displayName, child)
            If result IsNot Nothing Then Return result
        Next

        Return Nothing
    End Function

#End Region
#Region "Save Property Grid Expansion Outline"
    ''' <summary>
    ''' View child found by InitializeSaveRestorePropertyGridExpansion; ResetCurrentExpansion
    ''' restores the scroll offset only when this is set.
    ''' </summary>
    Private m_PropertyGridView As Control = Nothing
    ''' <summary>
    ''' SetScrollOffset method of the view, invoked with the last captured scroll position.
    ''' </summary>
    Private m_MethodInfo As MethodInfo
    ''' <summary>
    ''' Expanded flags in the traversal order of SaveCurrentExpansion, consumed by position in the
    ''' same order by ResetCurrentExpansion.
    ''' </summary>
    Private m_PropertyGridExpansionList As New List(Of Boolean)
    ''' <summary>
    ''' Last NewValue reported by the view's scroll bar, wrapped as the argument array for
    ''' SetScrollOffset; Nothing until a scroll happens.
    ''' </summary>
    Private m_PropertyGridScrollParameters As Object()

    ''' <summary>
    ''' Prepares scroll restoring. It finds the view child by its Text "PropertyGridView", fetches
    ''' the view's non-public scrollBar field and its public SetScrollOffset method, and subscribes
    ''' to the scroll bar so each new offset is remembered.
    ''' </summary>
    Protected Sub InitializeSaveRestorePropertyGridExpansion(myPropertyGrid As PropertyGrid)
        Dim Field As FieldInfo = Nothing
        Dim t As Type

        m_PropertyGridView = Nothing

        For Each c As Control In myPropertyGrid.Controls
            ' If several children carry that Text, the last one wins.
            If c.Text = "PropertyGridView" Then
                m_PropertyGridView = c
            End If
        Next

        t = m_PropertyGridView.GetType()

        Field = FindField(t, "scrollBar")
        m_MethodInfo = FindMethod(t, "SetScrollOffset")

        ' Each call adds another handler to the scroll bar.
        AddHandler CType(Field.GetValue(m_PropertyGridView), ScrollBar).Scroll, AddressOf PropertyGridView_Scroll

    End Sub

    Private Sub PropertyGridView_Scroll(sender As Object, e As ScrollEventArgs)
        m_PropertyGridScrollParameters = New Object() {e.NewValue}
    End Sub

    ''' <summary>
    ''' Records Expanded for each expandable item in the first four levels below the root into one
    ''' flat list, depth first. An item's children are visited only when the item itself is
    ''' expandable, and deeper levels are not recorded.
    ''' </summary>
    Protected Sub SaveCurrentExpansion(myPropertyGrid As PropertyGrid)
        Dim rootGridItem As GridItem = myPropertyGrid.SelectedGridItem
        While rootGridItem.Parent IsNot Nothing
            rootGridItem = rootGridItem.Parent
        End While
        m_PropertyGridExpansionList.Clear()
        For i As Integer = 0 To rootGridItem.GridItems.Count - 1
            If rootGridItem.GridItems(i).Expandable Then
                m_PropertyGridExpansionList.Add(rootGridItem.GridItems(i).Expanded)
                For j As Integer = 0 To rootGridItem.GridItems(i).GridItems.Count - 1
                    If rootGridItem.GridItems(i).GridItems(j).Expandable Then
                        m_PropertyGridExpansionList.Add(rootGridItem.GridItems(i).GridItems(j).Expanded)
                        For k As Integer = 0 To rootGridItem.GridItems(i).GridItems(j).GridItems.Count - 1
                            If rootGridItem.GridItems(i).GridItems(j).GridItems(k).Expandable Then
                                m_PropertyGridExpansionList.Add(rootGridItem.GridItems(i).GridItems(j).GridItems(k).Expanded)
                                For l As Integer = 0 To rootGridItem.GridItems(i).GridItems(j).GridItems(k).GridItems.Count - 1
                                    If rootGridItem.GridItems(i).GridItems(j).GridItems(k).GridItems(l).Expandable Then
                                        m_PropertyGridExpansionList.Add(rootGridItem.GridItems(i).GridItems(j).GridItems(k).GridItems(l).Expanded)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks the same four levels in the same order and applies the saved flags by position, so the
    ''' result matches only if the tree has the same expandable items as when it was saved. It then
    ''' restores the last captured scroll offset, if there is one.
    ''' </summary>
    Protected Sub ResetCurrentExpansion(myPropertyGrid As PropertyGrid)

        ' Starts at -1 so the first increment yields index 0.
        Dim NumberOfExpandableNodes As Integer = -1
        Dim rootGridItem As GridItem = myPropertyGrid.SelectedGridItem
        While rootGridItem.Parent IsNot Nothing
            rootGridItem = rootGridItem.Parent
        End While

        For i As Integer = 0 To rootGridItem.GridItems.Count - 1
            If rootGridItem.GridItems(i).Expandable Then
                NumberOfExpandableNodes += 1
                ' Once the saved list is used up, each further expandable item hits this test, so
                ' the remaining items keep their current state.
                If NumberOfExpandableNodes > m_PropertyGridExpansionList.Count - 1 Then Exit For
                rootGridItem.GridItems(i).Expanded = m_PropertyGridExpansionList(NumberOfExpandableNodes)
                For j As Integer = 0 To rootGridItem.GridItems(i).GridItems.Count - 1
                    If rootGridItem.GridItems(i).GridItems(j).Expandable Then
                        NumberOfExpandableNodes += 1
                        If NumberOfExpandableNodes > m_PropertyGridExpansionList.Count - 1 Then Exit For
                        rootGridItem.GridItems(i).GridItems(j).Expanded = m_PropertyGridExpansionList(NumberOfExpandableNodes)
                        For k As Integer = 0 To rootGridItem.GridItems(i).GridItems(j).GridItems.Count - 1
                            If rootGridItem.GridItems(i).GridItems(j).GridItems(k).Expandable Then
                                NumberOfExpandableNodes += 1
                                If NumberOfExpandableNodes > m_PropertyGridExpansionList.Count - 1 Then Exit For
                                rootGridItem.GridItems(i).GridItems(j).GridItems(k).Expanded = m_PropertyGridExpansionList(NumberOfExpandableNodes)
                                For l As Integer = 0 To rootGridItem.GridItems(i).GridItems(j).GridItems(k).GridItems.Count - 1
                                    If rootGridItem.GridItems(i).GridItems(j).GridItems(k).GridItems(l).Expandable Then
                                        NumberOfExpandableNodes += 1
                                        If NumberOfExpandableNodes > m_PropertyGridExpansionList.Count - 1 Then Exit For
                                        rootGridItem.GridItems(i).GridItems(j).GridItems(k).GridItems(l).Expanded = m_PropertyGridExpansionList(NumberOfExpandableNodes)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' The scroll offset is restored after expansion, since expanding and collapsing change the
        ' rows being scrolled.
        If Not m_PropertyGridView Is Nothing AndAlso Not m_PropertyGridScrollParameters Is Nothing Then
            m_MethodInfo.Invoke(m_PropertyGridView, m_PropertyGridScrollParameters)
        End If

    End Sub

    ''' <summary>
    ''' Looks only at public methods and returns the first with a matching name, or Nothing.
    ''' </summary>
    Private Shared Function FindMethod(objectType As Type, method As String) As MethodInfo
        For Each m As MethodInfo In objectType.GetMethods()
            If method = m.Name Then
                Return m
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Non-public instance fields only, or Nothing when absent.
    ''' </summary>
    Private Shared Function FindField(objectType As Type, fieldName As String) As FieldInfo
        Return objectType.GetField(fieldName, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function
#End Region

#End Region

#Region "String Parsing"

    ''' <summary>
    ''' Splits myString on a one-character separator into item(1) to item(numberItems), trimming
    ''' each piece and dropping empty or blank pieces; item(0) stays unused. " a ; ;b;" split on ";"
    ''' gives numberItems 2, with item(1) = "a" and item(2) = "b".
    ''' </summary>
    Protected Function ParseStringWithSpecifiedSeparator(ByRef myString As String, ByRef separator As String, ByRef numberItems As Integer, ByRef item() As String) As Boolean
        If separator.Length <> 1 Then
            ' This check runs before the Try, so its cException reaches the caller unchanged; a
            ' failure inside the Try becomes a cException of UnknownError.
            Throw New cException(cException.eType.OutOfRangeInputerror, "separator must be a single character")
        End If

        Try
            ParseStringWithSpecifiedSeparator = False
            Dim e As String
            Dim MaxItems As Integer = 10
            Dim LastPosition As Integer = MaxItems
            Dim s As String
            ' ReDim replaces the array passed in, giving indexes 0 to 10, so ten items fit before
            ' any growth.
            ReDim item(MaxItems)
            numberItems = 0
            e = ""
            For i As Integer = 1 To myString.Length
                s = myString.Substring(i - 1, 1)
                If s <> separator Then
                    e = e & s
                Else
                    'Skip extra blanks and end of string characters and separators
                    If Trim(e) <> "" Then
                        numberItems = numberItems + 1
                        ' The 11th item grows the array to indexes 0 to 20, keeping existing
                        ' items.
                        If numberItems > LastPosition Then
                            LastPosition = LastPosition + 10
                            ReDim Preserve item(LastPosition)
                        End If
                        item(numberItems) = Trim(e)
                        e = ""
                    End If
                End If
            Next

            'Skip extra blanks and end of string character
            If Trim(e) <> "" Then
                numberItems = numberItems + 1
                If numberItems > LastPosition Then
                    LastPosition = LastPosition + 10
                    ReDim Preserve item(LastPosition)
                End If
                item(numberItems) = Trim(e)
                e = ""
            End If

            ParseStringWithSpecifiedSeparator = True
        Catch ex As Exception
            Throw New cException(cException.eType.UnknownError)
        End Try

    End Function

#End Region

#Region "Standard buttons OK and Cancel"
    ''' <summary>
    ''' One flag shared by all forms, so it reflects the most recent DoFormOK, DoFormCancelled or
    ''' direct assignment.
    ''' </summary>
    Public Shared Property FormCancelled() As Boolean
        Get
            Return m_FormCancelled
        End Get
        Set(ByVal value As Boolean)
            m_FormCancelled = value
        End Set
    End Property

    ''' <summary>
    ''' Set before Close, so code that reads the flag during or after closing sees the outcome.
    ''' </summary>
    Protected Sub DoFormOK()
        FormCancelled = False
        Me.Close()
    End Sub

    Protected Sub DoFormCancelled()
        FormCancelled = True
        Me.Close()
    End Sub

#End Region

#Region "Label to show units for a specified table"
    ''' <summary>
    ''' Shows the unit name for MyUnitsType in the label, with superscripts applied, and puts the
    ''' name plus the type's description in square brackets into the tooltip. Type 0 or a blank name
    ''' clears both. With no object model or no display unit set, nothing changes.
    ''' </summary>
    Protected Sub SetFormUnitsLabel(ByRef MyToolTip As ToolTip, ByRef MyLabel As Label, ByVal MyUnitsType As cDisplayUnit.eType)

        If xApplication.ObjectModel Is Nothing Then
            Exit Sub
        End If

        If xApplication.ObjectModel.CurrentDisplayUnitSet Is Nothing Then
            Exit Sub
        End If

        Dim s As String, MyString As String, UnitsText As String

        ' 0 is handled as "no units" and clears the label and tooltip.
        If MyUnitsType = 0 Then
            MyString = ""
        Else
            With xApplication.ObjectModel
                Dim l = .CurrentDisplayUnitSet(MyUnitsType).Length
                Dim f = .CurrentDisplayUnitSet(MyUnitsType).Force
                Dim t = .CurrentDisplayUnitSet(MyUnitsType).Temperature
                Dim lSpecial = .CurrentDisplayUnitSet(MyUnitsType).LengthUnitSpecial
                Dim deciamlOrFactional = .CurrentDisplayUnitSet(MyUnitsType).SpecialUnitName
                MyString = cDisplayUnit.Name(MyUnitsType, l, f, t,
                                              lSpecial, deciamlOrFactional, True)
            End With
        End If

        If MyString = "" Then
            MyToolTip.SetToolTip(MyLabel, "")
            MyLabel.Text = ""
        Else
            ' Superscripts go into both label and tooltip; the tooltip adds two spaces and the
            ' description, e.g. a name "m" with description "Length" gives "m  [Length]".
            MyString = cDisplayUnit.SetUnitNameSuperscripts(MyString)
            UnitsText = cEnumTypeConverter.GetEnumDescription(MyUnitsType, False)
            s = MyString & Space(2) & "[" & UnitsText & "]"
            MyToolTip.SetToolTip(MyLabel, s)
            MyLabel.Text = MyString
        End If
    End Sub
#End Region

#Region "Compact File Path"
    ''' <summary>
    ''' Fits a path into width pixels. TextRenderer first shortens it in place with a path ellipsis.
    ''' If the measured size is still too wide, the method instead keeps the longest tail of the
    ''' path that fits behind "...".
    ''' </summary>
    Protected Function CompactPathString(ByVal myString As String, ByVal width As Integer, ByVal font As Font) As String

        Dim path As String = myString 'Input string should look like: c:\folder\fname.ext"
        ' ModifyString writes the shortened text into the string handed to MeasureText, so a
        ' separate copy is passed to keep the caller's string intact.
        Dim truncatedPathString As String = String.Copy(path)

        'Measure the string in the given font, truncating the path with an ellipsis to the maximum width in pixels.
        Dim textSize As Drawing.Size = TextRenderer.MeasureText(truncatedPathString, font, New Size(width, 0), TextFormatFlags.ModifyString Or TextFormatFlags.PathEllipsis) 'use TextFormatFlags.EndEllipsis in case you want the name of the file cut

        ' TextRenderer cannot handle correctly embedded strings due to a BUG in Windows XP described here "https://support.microsoft.com/kb/841507". Therefore we need to truncate anything after the first embedded return 
        Dim pos As Integer = truncatedPathString.IndexOf(Chr(0))
        If pos <> -1 Then
            truncatedPathString = truncatedPathString.Substring(0, pos)
        End If

        'Since above function is designed to truncate the start of path with forward slashes preceding the filename and not with a backslash, we detect if it has not truncated and see if it has a backslash instead
        If textSize.Width > width Then

            ' Despite its name, this holds the text. The loop grows the tail from the last
            ' character leftward, e.g. "...t", then "...xt", until one is too wide.
            Dim length As String = String.Copy(truncatedPathString)
            For i As Integer = length.Length To 1 Step -1
                truncatedPathString = "..." & (length.Substring((i - 1), ((length.Length - i) + 1)))

                'Every time you calculate the size of the string truncated to different size, comparing with the required *maximumWidth*.
                textSize = TextRenderer.MeasureText(truncatedPathString, font)
                'Stop truncating when the size of (ellipsis + string truncated) exceeds the required width.
                If textSize.Width > width Then
                    ' Substring(i) is one character shorter than the tail just measured, which
                    ' makes it the last tail that fit.
                    truncatedPathString = "..." & length.Substring(i)
                    Exit For 'Has been truncated
                End If
            Next
        End If
        'Return a truncated path or a valid path 
        Return truncatedPathString

    End Function
#End Region

#Region "DBYesNo"
    ''' <summary>
    ''' Converts n with CBool, so nonzero numbers give Yes, and returns the description text of the
    ''' Yes or No member.
    ''' </summary>
    Public Shared Function DBYesNo(n As Object) As String
        If CBool(n) Then
            Return cEnumTypeConverter.GetEnumDescription(cYesNoTypeConverter.eYesNo.Yes, False)
        Else
            Return cEnumTypeConverter.GetEnumDescription(cYesNoTypeConverter.eYesNo.No, False)
        End If
    End Function
#End Region

#Region "CheckForNoneName"

    Public Shared Function CheckForNoneName(ByVal desiredName As String) As Boolean
        Return CheckForNoneName(desiredName, False)
    End Function

    ''' <summary>
    ''' True when the name equals "None" or the program's none text, ignoring case under the
    ''' invariant culture; unless noMessages is set, a message is shown. Other reserved names are
    ''' left to the caller.
    ''' </summary>
    Public Shared Function CheckForNoneName(ByVal desiredName As String, ByVal noMessages As Boolean) As Boolean

        Dim s As String = "None"
        If String.Compare(desiredName, s, StringComparison.InvariantCultureIgnoreCase) = 0 Then
            If Not noMessages Then cPgmMsgBox.Display(String.Format("{0} is an illegal name!", s), MsgBoxStyle.Exclamation, "", False)
            Return True
        End If
        ' The program's none text can differ from "None"; both are refused.
        s = xApplication.ZenleLixTextNone
        If String.Compare(desiredName, s, StringComparison.InvariantCultureIgnoreCase) = 0 Then
            If Not noMessages Then cPgmMsgBox.Display(String.Format("{0} is an illegal name!", s), MsgBoxStyle.Exclamation, "", False)
            Return True
        End If

        '
        ' Let the calling routine handle other special names
        '
        Return False

    End Function

#End Region

#Region "ToolStrip"


#Region "AddZenleLixToolStripTextButton"
    ''' <summary>
    ''' Overload that adds the button left-aligned.
    ''' </summary>
    Public Function AddZenleLixToolStripTextButton(buttonName As String, buttonText As String, buttonToolTip As String, buttonHandler As EventHandler, myToolStrip As ToolStrip, ByRef myButton As cZenleLixToolStripButton) As Integer
        Return AddZenleLixToolStripTextButton(buttonName, buttonText, buttonToolTip, False, buttonHandler, myToolStrip, myButton)
    End Function

    ''' <summary>
    ''' Creates a text button with fixed padding and margin, optional right alignment and an
    ''' optional click handler, appends it and returns its index. Without a tool strip it returns -1
    ''' and leaves myButton unchanged. Adding an item also makes the strip visible.
    ''' </summary>
    Public Function AddZenleLixToolStripTextButton(buttonName As String, buttonText As String, buttonToolTip As String, RightJustified As Boolean, buttonHandler As EventHandler, myToolStrip As ToolStrip, ByRef myButton As cZenleLixToolStripButton) As Integer
        Dim pos As Integer
        If Not myToolStrip Is Nothing Then
            myToolStrip.Visible = True
            myButton = New cZenleLixToolStripButton
            myButton.Name = buttonName
            myButton.Text = buttonText
            myButton.ToolTipText = buttonToolTip
            myButton.Padding = New Padding(10, 0, 10, 0)
            myButton.Margin = New Padding(1, 0, 1, 0)
            If RightJustified Then myButton.Alignment = ToolStripItemAlignment.Right
            If Not buttonHandler Is Nothing Then
                '
                ' Add any special click event handling.
                '
                AddHandler myButton.Click, buttonHandler
            End If

            '
            ' Add this button to the toolstrip
            '
            pos = myToolStrip.Items.Add(myButton)
            Return pos
        End If
        Return -1
    End Function
#End Region

#Region "AddZenleLixToolStripImageButton"
    ''' <summary>
    ''' Image counterpart of the text button: same handling, with a narrower 8 px side padding and
    ''' no caption.
    ''' </summary>
    Public Function AddZenleLixToolStripImageButton(buttonName As String, buttonImage As Image, buttonToolTip As String, buttonHandler As EventHandler, myToolStrip As ToolStrip, ByRef myButton As cZenleLixToolStripButton) As Integer
        Return AddZenleLixToolStripImageButton(buttonName, buttonImage, buttonToolTip, False, buttonHandler, myToolStrip, myButton)
    End Function

    Public Function AddZenleLixToolStripImageButton(buttonName As String, buttonImage As Image, buttonToolTip As String, RightJustified As Boolean, buttonHandler As EventHandler, myToolStrip As ToolStrip, ByRef myButton As cZenleLixToolStripButton) As Integer
        Dim pos As Integer
        If Not myToolStrip Is Nothing Then
            myToolStrip.Visible = True
            myButton = New cZenleLixToolStripButton
            myButton.Name = buttonName
            myButton.Image = buttonImage
            myButton.ToolTipText = buttonToolTip
            myButton.Padding = New Padding(8, 0, 8, 0)
            myButton.Margin = New Padding(1, 0, 1, 0)
            If RightJustified Then myButton.Alignment = ToolStripItemAlignment.Right
            If Not buttonHandler Is Nothing Then
                '
                ' Add any special click event handling.
                '
                AddHandler myButton.Click, buttonHandler
            End If

            '
            ' Add this button to the toolstrip
            '
            pos = myToolStrip.Items.Add(myButton)

            Return pos
        End If
        Return -1
    End Function
#End Region

#Region "AddZenleLixToolStripDropDownButton"
    ''' <summary>
    ''' Adds a drop-down button whose items are the keys of buttonlist in the dictionary's
    ''' enumeration order; the Integer values are not used here.
    ''' </summary>
    Public Function AddZenleLixToolStripDropDownButton(buttonName As String, buttonText As String, buttonlist As Dictionary(Of String, Integer), buttonToolTip As String, buttonHandler As System.Windows.Forms.ToolStripItemClickedEventHandler, myToolStrip As ToolStrip, ByRef myButton As cZenleLixToolStripDropDownButton) As Integer
        Return AddZenleLixToolStripDropDownButton(buttonName, buttonText, buttonlist, buttonToolTip, False, buttonHandler, myToolStrip, myButton)
    End Function

    Public Function AddZenleLixToolStripDropDownButton(buttonName As String, buttonText As String, buttonlist As Dictionary(Of String, Integer), buttonToolTip As String, RightJustified As Boolean, buttonHandler As System.Windows.Forms.ToolStripItemClickedEventHandler, myToolStrip As ToolStrip, ByRef myButton As cZenleLixToolStripDropDownButton) As Integer
        Dim pos As Integer
        If Not myToolStrip Is Nothing Then
            myToolStrip.Visible = True
            myButton = New cZenleLixToolStripDropDownButton
            myButton.Name = buttonName
            myButton.Text = buttonText
            ' Clicks on these items reach buttonHandler through DropDownItemClicked, not Click.
            For Each z As KeyValuePair(Of String, Integer) In buttonlist
                myButton.DropDownItems.Add(z.Key)
            Next

            myButton.ToolTipText = buttonToolTip
            myButton.Padding = New Padding(10, 0, 10, 0)
            myButton.Margin = New Padding(1, 0, 1, 0)
            If RightJustified Then myButton.Alignment = ToolStripItemAlignment.Right
            If Not buttonHandler Is Nothing Then
                '
                ' Add any special click event handling.
                '
                AddHandler myButton.DropDownItemClicked, buttonHandler
            End If

            '
            ' Add this button to the toolstrip
            '
            pos = myToolStrip.Items.Add(myButton)

            Return pos
        End If
        Return -1
    End Function
#End Region

#Region "AddZenleLixToolStripSeparator"
    ''' <summary>
    ''' Adds an unnamed, left-aligned separator; returns its index or -1 without a tool strip.
    ''' </summary>
    Public Function AddZenleLixToolStripSeparator(myToolStrip As ToolStrip) As Integer
        Return AddZenleLixToolStripSeparator(myToolStrip, "", False)
    End Function

    Public Function AddZenleLixToolStripSeparator(myToolStrip As ToolStrip, separatorName As String) As Integer
        Return AddZenleLixToolStripSeparator(myToolStrip, separatorName, False)
    End Function

    Public Function AddZenleLixToolStripSeparator(myToolStrip As ToolStrip, separatorName As String, RightJustified As Boolean) As Integer
        Dim pos As Integer

        If Not myToolStrip Is Nothing Then
            Dim button As ToolStripSeparator
            '
            ' Create the border
            '
            myToolStrip.Visible = True
            button = New ToolStripSeparator
            button.Name = separatorName
            If RightJustified Then button.Alignment = ToolStripItemAlignment.Right
            '
            ' Add this button to the toolstrip
            '
            pos = myToolStrip.Items.Add(button)
            Return pos
        End If
        Return -1
    End Function
#End Region

#Region "Add OK and Cancel Buttons"
    ''' <summary>
    ''' Adds right-aligned Cancel and OK buttons with captions translated in the base form's
    ''' context, then turns AutoSize off so the two buttons share one size.
    ''' </summary>
    Public Sub AddZenleLixToolStripOKandCancelButtons(myToolStrip As ToolStrip, okHandler As EventHandler, cancelHandler As EventHandler, ByRef cmdOK As cZenleLixToolStripButton, ByRef cmdCancel As cZenleLixToolStripButton)
        If Not myToolStrip Is Nothing Then
            ' Cancel is added first. Right-aligned items are laid out from the right edge in the
            ' order added, so Cancel ends up at the far right with OK to its left.
            AddZenleLixToolStripTextButton("cmdCancel", cI18N.GT("Cancel", GetType(fFormBaseZero).Name), "", True, cancelHandler, myToolStrip, cmdCancel)
            AddZenleLixToolStripTextButton("cmdOK", cI18N.GT("OK", GetType(fFormBaseZero).Name), "", True, okHandler, myToolStrip, cmdOK)
            ' OK takes the width and height that Cancel auto-sized to for its caption.
            cmdOK.AutoSize = False
            cmdOK.Width = cmdCancel.Width
            cmdOK.Height = cmdCancel.Height
            cmdCancel.AutoSize = False
            ' Mono lays an item out at its default size once AutoSize is off.
            cmdCancel.Size = cmdOK.Size

        End If
    End Sub
#End Region

#Region "AddZenleLixToolStripcheckBox"
    ''' <summary>
    ''' Check box counterpart of the button helpers: same visibility, alignment and return-value
    ''' rules, with the handler attached to CheckedChanged.
    ''' </summary>
    Public Function AddZenleLixToolStripCheckBox(checkBoxName As String, checkBoxText As String, checkBoxToolTip As String, checkBoxHandler As cZenleLixToolStripCheckBox.CheckedChangedEventHandler, myToolStrip As ToolStrip, ByRef myCheckBox As cZenleLixToolStripCheckBox) As Integer
        Return AddZenleLixToolStripCheckBox(checkBoxName, checkBoxText, checkBoxToolTip, False, checkBoxHandler, myToolStrip, myCheckBox)
    End Function

    Public Function AddZenleLixToolStripCheckBox(checkBoxName As String, checkBoxText As String, checkBoxToolTip As String, RightJustified As Boolean, checkBoxHandler As cZenleLixToolStripCheckBox.CheckedChangedEventHandler, myToolStrip As ToolStrip, ByRef myCheckBox As cZenleLixToolStripCheckBox) As Integer
        Dim pos As Integer
        If Not myToolStrip Is Nothing Then
            myToolStrip.Visible = True
            myCheckBox = New cZenleLixToolStripCheckBox
            myCheckBox.Name = checkBoxName
            myCheckBox.Text = checkBoxText
            myCheckBox.ToolTipText = checkBoxToolTip
            If RightJustified Then myCheckBox.Alignment = ToolStripItemAlignment.Right
            If Not checkBoxHandler Is Nothing Then
                '
                ' Add any special click event handling.
                '
                AddHandler myCheckBox.CheckedChanged, checkBoxHandler
            End If

            '
            ' Add this button to the toolstrip
            '
            pos = myToolStrip.Items.Add(myCheckBox)
            Return pos
        End If
        Return -1
    End Function

#End Region

#Region "AddZenleLixToolStripComboBox"

    ''' <summary>
    ''' Combo box counterpart of the button helpers, with the handler attached to
    ''' SelectedIndexChanged; items are left for the caller to add.
    ''' </summary>
    Public Function AddZenleLixToolStripComboBox(comboBoxName As String, comboBoxToolTip As String, comboBoxHandler As cZenleLixToolStripComboBox.SelectedIndexChangedEventHandler, myToolStrip As ToolStrip, ByRef myComboBox As cZenleLixToolStripComboBox) As Integer
        Return AddZenleLixToolStripComboBox(comboBoxName, comboBoxToolTip, False, comboBoxHandler, myToolStrip, myComboBox)
    End Function

    Public Function AddZenleLixToolStripComboBox(comboBoxName As String, comboBoxToolTip As String, RightJustified As Boolean, comboBoxHandler As cZenleLixToolStripComboBox.SelectedIndexChangedEventHandler, myToolStrip As ToolStrip, ByRef myComboBox As cZenleLixToolStripComboBox) As Integer

        Dim pos As Integer
        If Not myToolStrip Is Nothing Then
            myToolStrip.Visible = True
            myComboBox = New cZenleLixToolStripComboBox
            myComboBox.Name = comboBoxName
            myComboBox.ToolTipText = comboBoxToolTip
            If RightJustified Then myComboBox.Alignment = ToolStripItemAlignment.Right
            If Not comboBoxHandler Is Nothing Then
                '
                ' Add any special click event handling.
                '
                AddHandler myComboBox.SelectedIndexChanged, comboBoxHandler
            End If

            '
            ' Add this button to the toolstrip
            '
            pos = myToolStrip.Items.Add(myComboBox)
            Return pos
        End If
        Return -1
    End Function

#End Region

#Region "AddZenleLixToolStripLabel"

    ''' <summary>
    ''' Label counterpart of the button helpers; labels take no handler.
    ''' </summary>
    Public Function AddZenleLixToolStripLabel(labelName As String, labelText As String, myToolStrip As ToolStrip, ByRef myLabel As ToolStripLabel) As Integer
        Return AddZenleLixToolStripLabel(labelName, labelText, False, myToolStrip, myLabel)
    End Function

    Public Function AddZenleLixToolStripLabel(labelName As String, labelText As String, RightJustified As Boolean, myToolStrip As ToolStrip, ByRef myLabel As ToolStripLabel) As Integer
        Dim pos As Integer
        If Not myToolStrip Is Nothing Then
            myToolStrip.Visible = True
            myLabel = New ToolStripLabel
            myLabel.Name = labelName
            myLabel.Text = labelText
            If RightJustified Then myLabel.Alignment = ToolStripItemAlignment.Right
            '
            ' Add this button to the toolstrip
            '
            pos = myToolStrip.Items.Add(myLabel)
            Return pos
        End If
        Return -1
    End Function

#End Region

#Region "FillDictionaryList"
    ''' <summary>
    ''' Adds one entry per enum member name, keyed by its description text with the enum value as
    ''' the Integer. Two members with the same description make Dictionary.Add throw.
    ''' </summary>
    Protected Overridable Sub FillDictionaryList(ByVal myDictionaryList As Dictionary(Of String, Integer), ByVal myEnumType As Type)
        Dim s As String, sEmum As String
        Dim c() As String = [Enum].GetNames(myEnumType)
        For Each s In c
            sEmum = cEnumTypeConverter.GetEnumDescription([Enum].Parse(myEnumType, s), False)
            myDictionaryList.Add(sEmum, [Enum].Parse(myEnumType, s))
        Next
    End Sub
#End Region

#End Region

#Region "ShowNonModalForm"
    ''' <summary>
    ''' Checks if an instance of the called dialog already exists.
    ''' If found, it unhides it (since users hide instead of closing
    ''' non-modal dialogs.
    ''' </summary>
    ''' <returns>True if a previous instance of the called dialog exists, false if not</returns>
    ''' <remarks></remarks>
    Friend Function CheckIfPreviousInstanceExists(ByRef dPanel As DockPanel) As Boolean

        ' Matching is by full type name, so another instance of the same form class counts as the
        ' previous one. The first one found is floated, brought forward and reported as True.
        For Each p As DockContent In dPanel.Contents
            If Not p Is Nothing Then
                If p.GetType().FullName = Me.GetType().FullName Then
                    If p.DockState <> DockState.Float Then
                        p.DockState = DockState.Float
                    End If
                    '
                    ' This needs to be called twice to start and complete
                    ' the display process properly
                    '
                    p.Hide()
                    p.Activate()
                    p.Hide()
                    p.Activate()
                    Return True
                End If
            End If
        Next p
        Return False
    End Function

    ''' <summary>
    ''' Shows the form in dPanel. If another instance of this type exists and multiple instances are
    ''' not allowed, that instance is brought forward and this one is closed. Otherwise the type's
    ''' last-closed layout is applied: floating forms get their saved bounds, enlarged to at least
    ''' the scaled designer size, and docked forms return next to their saved pane. Without usable
    ''' saved settings the form floats centered on the primary screen, or docks at dpane when Style
    ''' is not Float.
    ''' </summary>
    Public Sub ShowNonModalForm(ByRef dPanel As DockPanel, Optional Style As DockState = DockState.Float, Optional MultipleInstancesOK As Boolean = False, Optional ByVal dpane As DockPane = Nothing, Optional ByVal dAlignment As DockAlignment = DockAlignment.Bottom, Optional ByVal ratio As Double = 0.0)

        ShowIcon = True
        Icon = xApplication.MDIIcon
        DockHandler.Form.Icon = xApplication.MDIIcon
        Dim formSettings As cFormSettings
        Dim FormName = Me.GetType().FullName


        ' This new instance is closed and the existing one is used instead.
        If Not MultipleInstancesOK AndAlso CheckIfPreviousInstanceExists(dPanel) Then
            Me.Close()
            Exit Sub
        End If
        Dim FormSettingsApplied As Boolean = False

        ' Extra room added to the scaled sizes, itself scaled: 6 and 10 px at a factor of 1.0, 9
        ' and 15 px at 1.5.
        Dim heightFudge As Integer = 6 * dpi_ScaleY
        Dim widthFudge As Integer = 10 * dpi_ScaleX

        If LastFormSettings.ContainsKey(FormName) Then
            formSettings = LastFormSettings(FormName)
            If formSettings.DockState = DockState.Float Then
                ' The saved size is kept unless the scaled designer size plus the extra room is
                ' larger. A saved height of 300 against a designer height of 250 at 1.5 gives 250
                ' * 1.5 + 9 = 384; a saved 400 would be kept.
                Dim floatHeight As Integer = Math.Max(formSettings.Height, Me.Height * dpi_ScaleY + heightFudge)
                Dim floatWidth As Integer = Math.Max(formSettings.Width, Me.Width * dpi_ScaleX + widthFudge)
                Dim Left As Integer = formSettings.Left
                Dim Top As Integer = formSettings.Top

                Dim floatBounds As New Rectangle(Left, Top, floatWidth, floatHeight)

                ' The float window is first created at Left -1000 with the saved Top and size.
                ' After DoEvents has processed the layout, the saved Left is put back both on the
                ' panel defaults and on the form.
                dPanel.DefaultFloatWindowLeft = -1000
                dPanel.DefaultFloatWindowTop = Top
                dPanel.DefaultFloatWindowSize = New Size(floatWidth, floatHeight)


                ' SuspendCenterForm keeps CenterForm, if it runs during Show, from recentering
                ' over these bounds.
                SuspendCenterForm = True
                Show(dPanel, floatBounds)
                SuspendCenterForm = False

                Me.Height = floatHeight
                Me.Width = floatWidth
                ' Remembered so SaveFormSettings stores this size when the form closes.
                m_NonModalFormHeight = floatHeight
                m_NonModalFormWidth = floatWidth
                Me.Refresh()

                Application.DoEvents()

                dPanel.DefaultFloatWindowLeft = Left
                dPanel.DefaultFloatWindowTop = Top
                Me.Left = Left

                FormSettingsApplied = True
            Else
                With formSettings
                    If Not .DockPane Is Nothing AndAlso Not .DockPane.DockPanel Is Nothing Then
                        'Don't use show2 unless .DockPane.DockPanel is not nothing.
                        'If .DockPane.DockPanel = Nothing, then we are reopening the form from a previous
                        'startup setup
                        Show2(.DockPane, .Alignment, .Proportion)
                        FormSettingsApplied = True
                    End If
                End With
            End If
        End If
        ' Fallback placement centers on the primary screen's full bounds, not the working area
        ' CenterForm uses; a 1920 px screen and a 500 px form give Left 710.
        If Not FormSettingsApplied Then
            Dim nonFloatHeight As Integer = CInt(Me.Height * dpi_ScaleY) + heightFudge
            Dim nonFloatWidth As Integer = CInt(Me.Width * dpi_ScaleX) + widthFudge
            Dim FormLeft As Integer = CInt(Screen.PrimaryScreen.Bounds.Size.Width / 2.0 - nonFloatWidth / 2.0)
            Dim FormTop As Integer = CInt(Screen.PrimaryScreen.Bounds.Size.Height / 2.0 - nonFloatHeight / 2.0)
            Dim nonFloatingBounds As New Rectangle(FormLeft, FormTop, nonFloatWidth, nonFloatHeight)

            Select Case Style
                Case DockState.Float
                    dPanel.DefaultFloatWindowLeft = FormLeft
                    dPanel.DefaultFloatWindowTop = FormTop
                    dPanel.DefaultFloatWindowSize = New Size(nonFloatWidth, nonFloatHeight)
                    SuspendCenterForm = True
                    Show(dPanel, nonFloatingBounds)
                    SuspendCenterForm = False
                    Me.Height = nonFloatHeight
                    Me.Width = nonFloatWidth
                    m_NonModalFormHeight = nonFloatHeight
                    m_NonModalFormWidth = nonFloatWidth
                Case Else
                    ' For a docked style with dpane set to Nothing, no Show call is made here.
                    If Not dpane Is Nothing Then
                        Show2(dpane, dAlignment, ratio)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Size that ShowNonModalForm gave a floating form; 0 until then, and SaveFormSettings uses it
    ''' only when both values are positive.
    ''' </summary>
    Private m_NonModalFormHeight As Integer
    Private m_NonModalFormWidth As Integer
    ''' <summary>
    ''' One-shot flag consumed by Me_Deactivate; ValidationErrorMessage sets it around its popup.
    ''' </summary>
    Private m_SkipDeactivateCode As Boolean = False
    ''' <summary>
    ''' Shared, so it is set for all forms while one ShowNonModalForm call is showing its form.
    ''' </summary>
    Private Shared SuspendCenterForm As Boolean

    'Activate, Hide, Height, Width, Top, Left overrides required to support DockContent class
    Public Overloads Sub Activate()
        ' Goes through the docking handler, so activation also brings the hosting pane forward.
        DockHandler.Activate()
    End Sub

    Public Overloads Sub Hide()
        DockHandler.Hide()
    End Sub

    ''' <summary>
    ''' Reads come from the docking handler. Writes go to the float window when the content floats
    ''' and to the handler otherwise, and an exception during a write is swallowed, leaving the old
    ''' size in place.
    ''' </summary>
    Public Overloads Property Height() As Integer
        Get
            Return DockHandler.Height
        End Get
        Set(ByVal Value As Integer)
            Try
                If Not DockHandler.FloatPane Is Nothing AndAlso Not DockHandler.FloatPane.FloatWindow Is Nothing Then
                    DockHandler.FloatPane.FloatWindow.Height = Value
                    Exit Property
                End If
                DockHandler.Height = Value
            Catch

            End Try

        End Set
    End Property

    Public Overloads Property Width() As Integer
        Get
            Return DockHandler.Width
        End Get
        Set(ByVal Value As Integer)
            Try
                If Not DockHandler.FloatPane Is Nothing AndAlso Not DockHandler.FloatPane.FloatWindow Is Nothing Then
                    DockHandler.FloatPane.FloatWindow.Width = Value
                    Exit Property
                End If
                DockHandler.Width = Value
            Catch
            End Try
        End Set
    End Property


    Public Overloads Property Left() As Integer
        Get
            ' Unlike Height and Width, Left and Top read from the float window when floating, so
            ' they report its screen position.
            If Not DockHandler.FloatPane Is Nothing AndAlso Not DockHandler.FloatPane.FloatWindow Is Nothing Then
                Return DockHandler.FloatPane.FloatWindow.Left
            Else
                Return DockHandler.Left
            End If
        End Get
        Set(ByVal Value As Integer)
            Try
                If Not DockHandler.FloatPane Is Nothing AndAlso Not DockHandler.FloatPane.FloatWindow Is Nothing Then
                    DockHandler.FloatPane.FloatWindow.Left = Value
                    Exit Property
                End If
                DockHandler.Left = Value
            Catch
            End Try
        End Set
    End Property

    Public Overloads Property Top() As Integer
        Get
            If Not DockHandler.FloatPane Is Nothing AndAlso Not DockHandler.FloatPane.FloatWindow Is Nothing Then
                Return DockHandler.FloatPane.FloatWindow.Top
            Else
                Return DockHandler.Top
            End If

        End Get
        Set(ByVal Value As Integer)
            Try
                If Not DockHandler.FloatPane Is Nothing AndAlso Not DockHandler.FloatPane.FloatWindow Is Nothing Then
                    DockHandler.FloatPane.FloatWindow.Top = Value
                    Exit Property
                End If
                DockHandler.Top = Value
            Catch
            End Try

        End Set
    End Property

#Region "DeleteFormSettings"
    ''' <summary>
    ''' Forgets the last-closed layout for this full type name, so the next ShowNonModalForm uses
    ''' its fallback placement; the InitialFormSettings entry is kept.
    ''' </summary>
    Public Shared Sub KillSavedFormSettings(ByVal formType As String)

        If LastFormSettings.ContainsKey(formType) Then
            LastFormSettings.Remove(formType)
        End If

    End Sub

#End Region


#Region "propertyGrid"
    ''' <summary>
    ''' Climbs Parent links from the selected item to the root; the grid needs a selected item.
    ''' </summary>
    Public Function GetPropertyGridRoot(myPropertyGrid As PropertyGrid) As GridItem
        Dim gridItem As GridItem = myPropertyGrid.SelectedGridItem
        Return GetPropertyGridRoot(gridItem)

    End Function

    Public Function GetPropertyGridRoot(gridItem As GridItem) As GridItem
        While gridItem.Parent IsNot Nothing
            gridItem = gridItem.Parent
        End While
        Return gridItem
    End Function
#End Region

#End Region

#Region "Toolstrip dropdown cmdCollapseExpand"
    ''' <summary>
    ''' Overridable hook, empty here, for clicks in the collapse/expand drop-down.
    ''' </summary>
    Protected Overridable Sub cmdCollapseExpand_Click(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmdCollapseExpand.DropDownItemClicked

    End Sub
#End Region

#Region "SharedRenderer"


    ''' <summary>
    ''' Applies the shared renderers to direct child tool strips and menu strips when they are set,
    ''' and the shared background color to other direct children except property grids; nested
    ''' controls are not visited.
    ''' </summary>
    Protected Sub SetTheme()
        For Each c As Control In Controls
            Dim tstrip As ToolStrip = TryCast(c, ToolStrip)
            If Not tstrip Is Nothing Then
                If Not SharedRenderer.ToolStripRenderer Is Nothing Then
                    tstrip.Renderer = CType(SharedRenderer.ToolStripRenderer, ToolStripRenderer)
                End If
            Else
                Dim mstrip As MenuStrip = TryCast(c, MenuStrip)
                If Not mstrip Is Nothing Then
                    If Not SharedRenderer.MenuStripRenderer Is Nothing Then mstrip.Renderer = CType(SharedRenderer.MenuStripRenderer, ToolStripRenderer)
                Else
                    Dim ppg As PropertyGrid = TryCast(c, PropertyGrid)
                    If Not ppg Is Nothing Then
                    Else
                        c.BackColor = SharedRenderer.BackGroundClr

                    End If
                End If
            End If
        Next
    End Sub
#End Region

#Region "toolstrip tag translation process"
    ''' <summary>
    ''' Copies untranslated texts into Tags so StandardFormTextTranslationMenus can look them up:
    ''' buttons and drop-down buttons store their tooltip, and drop-down children store their
    ''' caption. It has to run while the texts are still untranslated, and it covers direct child
    ''' tool strips only.
    ''' </summary>
    Public Sub SetToolstripTagsForTranslation()
        For Each c As Control In Controls
            Dim tstrip As ToolStrip = TryCast(c, ToolStrip)
            If Not tstrip Is Nothing Then
                For Each d As ToolStripItem In tstrip.Items
                    If TypeOf d Is ToolStripButton Then
                        d.Tag = d.ToolTipText
                    ElseIf TypeOf d Is ToolStripDropDownButton Then
                        d.Tag = d.ToolTipText
                        Dim e As ToolStripDropDownButton = CType(d, ToolStripDropDownButton)
                        For Each f As ToolStripItem In e.DropDownItems
                            f.Tag = f.Text

                        Next
                    End If
                Next
            End If
        Next
    End Sub
#End Region

#Region "Translation process"

    ''' <summary>
    ''' Stores each direct child label's original Text in its Tag, once, so repeated
    ''' PerformTranslattion calls start from the source text rather than an earlier translation. The
    ''' result is always True.
    ''' </summary>
    Public Function PreprocessTranslation() As Boolean
        For Each c As Control In Controls
            Dim tstrip As ToolStrip = TryCast(c, ToolStrip)
            If Not tstrip Is Nothing Then

            Else
                Dim mstrip As MenuStrip = TryCast(c, MenuStrip)
                If Not mstrip Is Nothing Then

                Else
                    Dim ppg As PropertyGrid = TryCast(c, PropertyGrid)
                    If Not ppg Is Nothing Then

                    Else
                        Dim btn As Button = TryCast(c, Button)
                        If Not btn Is Nothing Then

                        Else
                            Dim lbl As Label = TryCast(c, Label)
                            If Not lbl Is Nothing Then
                                If lbl.Tag Is Nothing Then
                                    lbl.Tag = lbl.Text
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Labels are translated from their Tag and buttons from their current Text, in the InFormName
    ''' context; tool strips, menu strips and property grids are skipped, and only direct children
    ''' are visited.
    ''' </summary>
    Public Function PerformTranslattion(InFormName As String) As Boolean
        For Each c As Control In Controls
            Dim tstrip As ToolStrip = TryCast(c, ToolStrip)
            If Not tstrip Is Nothing Then

            Else
                Dim mstrip As MenuStrip = TryCast(c, MenuStrip)
                If Not mstrip Is Nothing Then

                Else
                    Dim ppg As PropertyGrid = TryCast(c, PropertyGrid)
                    If Not ppg Is Nothing Then

                    Else
                        Dim btn As Button = TryCast(c, Button)
                        If Not btn Is Nothing Then
                            btn.Text = cI18N.GT(btn.Text, InFormName)
                        Else
                            Dim lbl As Label = TryCast(c, Label)
                            If Not lbl Is Nothing Then
                                lbl.Text = cI18N.GT(lbl.Tag, InFormName)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return True
    End Function
#End Region

#Region "DockState.Float Helpers"
    ''' <summary>
    ''' Sizes the float window to the given values plus 6 px of height and 60 px of width, so a
    ''' height of 300 and width of 400 become 306 and 460; a docked form is left as it is.
    ''' </summary>
    Friend Function SetContainerFloatingWindowSize(InHeight As Integer, InWidth As Integer) As Boolean
        If Me.DockState = DockState.Float Then
            FloatPane.FloatWindow.Height = InHeight + 6
            FloatPane.FloatWindow.Width = InWidth + 60
        End If
        Return True
    End Function

    Friend Function SetContainerFloatingWindowLocation(InLeft As Integer, inTop As Integer) As Boolean
        If Me.DockState = DockState.Float Then
            FloatPane.FloatWindow.Left = InLeft
            FloatPane.FloatWindow.Top = inTop
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shows or hides the hosting float window; a docked form is left as it is.
    ''' </summary>
    Friend Function SetContainerFloatingWindowVisible(visible As Boolean) As Boolean
        If Me.DockState = DockState.Float Then
            FloatPane.FloatWindow.Visible = visible
        End If
        Return True
    End Function

#End Region
End Class
