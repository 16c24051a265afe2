Public Class fAssignNonmodal
    Inherits fPropGridBase

#Region " Properties and Member Variables"
    Private m_ModelObjectAssign As cGeometricObjectAssignBase
    Public TableDisplayTypeProgramDefined As System.Type = Nothing
    Protected m_DescriptionAreaHeight As Integer = 3
    Protected m_Add As String = cI18N.GT("Add")
    Protected m_Replace As String = cI18N.GT("Replace All")
    Protected m_Delete As String = cI18N.GT("Delete All")


#End Region ' Properties and Member variables
#Region " Constructors "
    Public Sub New()
        MyBase.New()

        '  This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Set properties of model object assignment.
        m_ModelObjectAssign = Nothing

    End Sub

    Public Sub New(ByVal model As cModel, ByVal myModelObjectAssign As cGeometricObjectAssignBase)
        MyBase.New(model)

        '  This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Set properties of model object assignment.
        If myModelObjectAssign IsNot Nothing Then myModelObjectAssign.Container = model
        m_ModelObjectAssign = myModelObjectAssign
    End Sub
#End Region ' Constructors
#Region " Initialization "
    Protected Overrides Sub InitializeForm()
        ToolStrip1.Dock = DockStyle.None
        ' The base ToolStrip1 is undocked and pushed far off-screen so it is not visible; every
        ' button here goes onto m_PropertyGridToolStrip instead.
        ToolStrip1.Left = -10000
        SetToolStrip()
    End Sub

    ''' <summary>
    ''' Keeps a 6-pixel margin scaled for DPI between form, panel and grid. At 150% scaling CInt(6 *
    ''' 1.5) = 9, so the panel is 9 px narrower than the client area and the grid 9 px narrower than the
    ''' panel. Width and height are both measured from the client area.
    ''' </summary>
    Protected Overrides Sub Me_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Panel1.Width = Me.ClientSize.Width - CInt(6 * dpiScaleX)
        PropertyGrid1.Width = Panel1.Width - CInt(6 * dpiScaleX)
        Panel1.Height = Me.ClientSize.Height - CInt(6 * dpiScaleY)
        PropertyGrid1.Height = Panel1.Height - CInt(6 * dpiScaleY)
    End Sub

#End Region ' Initialization
#Region " Standard form events "

    Private Sub Me_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        CenterForm(False, False)

        SetTheme()
        SetFormSize()

    End Sub

    Protected Overridable Sub SetFormSize()
        ' The default height is set first so that saved settings, applied next, can override it.
        Me.Height = CInt(400 * dpi_ScaleY)
        SetFormFromSavedSettings()
        SetFormInitialSettings()

    End Sub

#End Region ' Standard form events
#Region " ToolStrip "
    Protected Overrides Sub SetToolStrip()

        ' Buttons from the base toolstrip come before the ones added here.
        MyBase.SetToolStrip()

        '   TOOLBAR BUTTON APPLY (COMMON TO ALL FORMS)**********************************************************

        cmdApply = New System.Windows.Forms.ToolStripButton
        cmdApply.Name = "cmdApply"
        cmdApply.Image = My.Resources.tsApply
        cmdApply.ToolTipText = cI18N.GT("Apply assignment to selected objects", "fAssignNonmodal")
        m_PropertyGridToolStrip.Items.Add(cmdApply)

        ' Apply Special
        cmdApplySpecial = New System.Windows.Forms.ToolStripDropDownButton
        cmdApplySpecial.Name = "cmdApplySpecial"
        cmdApplySpecial.Image = My.Resources.tsApply
        ' Derived forms supply the drop-down items; a click arrives through DropDownItemClicked.
        cmdApplySpecial.ToolTipText = ""
        m_PropertyGridToolStrip.Items.Add(cmdApplySpecial)

        'TOOLBAR BUTTON RESET (COMMON TO ALL FORMS)****************************************************

        cmdReset = New System.Windows.Forms.ToolStripButton
        cmdReset.Name = "cmdReset"
        cmdReset.Image = My.Resources.tsResetToDefaults
        cmdReset.ToolTipText = cI18N.GT("Reset assignment values shown in form to defaults", "fAssignNonmodal")
        m_PropertyGridToolStrip.Items.Add(cmdReset)

        separator1 = New ToolStripSeparator
        m_PropertyGridToolStrip.Items.Add(separator1)

        'TOOLBAR BUTTON PICKUP SELECTION (OPTIONAL)****************************************************

        cmdPreviousSelection = New System.Windows.Forms.ToolStripButton
        cmdPreviousSelection.Name = "cmdPreviousSelection"
        cmdPreviousSelection.Image = My.Resources.tsGetPreviousSelection
        cmdPreviousSelection.ToolTipText = cI18N.GT("Get previous selection", "fAssignNonmodal")
        m_PropertyGridToolStrip.Items.Add(cmdPreviousSelection)

        separator2 = New ToolStripSeparator
        m_PropertyGridToolStrip.Items.Add(separator2)

        'DEFINE BUTTON/MENU (OPTIONAL)*********************************************************************
        '	Can have define button on toolbar or menu.


        cmdDefine = New System.Windows.Forms.ToolStripButton
        cmdDefine.Name = "cmdDefine"
        cmdDefine.Image = My.Resources.tsShowDefinitionForm
        cmdDefine.ToolTipText = cI18N.GT("Show definition form", "fAssignNonmodal")
        m_PropertyGridToolStrip.Items.Add(cmdDefine)

        separator3 = New ToolStripSeparator
        m_PropertyGridToolStrip.Items.Add(separator3)

        'TABLES BUTTON/MENU (OPTIONAL)*********************************************************************
        cmdTable = New System.Windows.Forms.ToolStripButton
        cmdTable.Name = "cmdTable"
        cmdTable.Image = My.Resources.tsTable
        cmdTable.ToolTipText = cI18N.GT("Show table", "fAssignNonmodal")
        m_PropertyGridToolStrip.Items.Add(cmdTable)

        ' This runs after every button is added, so all images are covered.
        xUtilities.SetToolStripImageTransparentColorToWhite(m_PropertyGridToolStrip)

    End Sub


#End Region ' Toolstrip
#Region " Toolstrip button events "
    Public Overrides Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click

        ' ResetUndoGroup runs whether or not DoSomethingForOK returns True.
        DoSomethingForOK(eventSender, eventArgs)

        ResetUndoGroup()

    End Sub

    Protected Overridable Sub cmdApplySpecial_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmdApplySpecial.DropDownItemClicked

        ' Applies the entered information.


    End Sub

    ''' <summary>
    ''' Derived forms must override this without calling the base, and return False when the apply
    ''' does not succeed.
    ''' </summary>
    Protected Overridable Function DoSomethingForOK(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) As Boolean

        ' Must inherit


        'Report an error if we are a base class, otherwise return false if we don't succeed.

        Throw New cException(cException.eType.ProgrammingError, "All forms inherting from fAssignNonmodal must implement DoSomethingForOK().")
    End Function
    Protected Overridable Sub ShowTables(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTable.Click

        ' Without a model there is nothing to tabulate.
        If Model Is Nothing Then Exit Sub

        Dim NewTable As New cTableCollection
        NewTable.Container = Model
        ' Tables are shown only when a derived form sets TableDisplayTypeProgramDefined; otherwise
        ' the user gets a notice.
        If TableDisplayTypeProgramDefined IsNot Nothing Then
            NewTable.DisplayTables(TableDisplayTypeProgramDefined, cUserTableItemCollection.eTableType.ProgramDefined, UndoGroupDelegate, True)
        Else
            cPgmMsgBox.Display("Under construction!" & vbLf & vbLf & "Tables have not yet been implemented for this item.", Microsoft.VisualBasic.MsgBoxStyle.Exclamation, "", False)
        End If

    End Sub
#End Region ' Toolstrip button events
#Region " Change events --display the selected item and update associate controls"

    Protected Overridable Sub Me_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' The window is non-modal, so the assignment is prepared again each time the user comes
        ' back to it.
        CheckObject()
    End Sub

    Protected Overridable Function CheckObject() As Boolean

        ' Update geometric appearance.
        If m_ModelObjectAssign IsNot Nothing Then
            ' Condition data shown in PropertyGrid
            m_ModelObjectAssign.CommonToUpdateRemoveAndAdd()

            ' Set what shows in propertygrid
            m_ModelObjectAssign.SetAttributesForPropertyGrid("")
            PropertyGrid1.SelectedObject = m_ModelObjectAssign
            PropertyGrid1.Update()
        End If

        Return True

    End Function

    Protected Overridable Sub cmdReset_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles cmdReset.Click

        ' The DesignMode check lets the designer host derived forms. At run time a derived form
        ' must override this without calling the base.
        If Not Me.DesignMode Then Throw New cException(cException.eType.ProgrammingError, "All forms inherting from fAssignNonmodal must implement cmdReset_Click().")
    End Sub


    Protected Overridable Sub cmdPreviousSelection_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles cmdPreviousSelection.Click

        ' Must Inherit

        If Not Me.DesignMode Then Throw New cException(cException.eType.ProgrammingError, "All forms inherting from fAssignNonmodal must implement cmdPreviousSelection_Click().")
    End Sub

    Protected Overridable Sub cmdDefine_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles cmdDefine.Click
        If Not Me.DesignMode Then Throw New cException(cException.eType.ProgrammingError, "All forms inherting from fAssignNonmodal must implement cmdDefine_Click().")
    End Sub

#End Region ' Change events
End Class
