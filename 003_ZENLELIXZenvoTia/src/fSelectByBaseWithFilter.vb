''' <summary>
''' A select/deselect dialog with a text filter. Both constructors call ConstructForm, which
''' relabels the buttons, swaps the Deselect and Cancel positions, hides the define button and lifts
''' the button row into its space. It then inserts a filter box where GroupBox2 was and pushes
''' GroupBox2 and the buttons down. Select and Deselect each record the choice in m_SelectType and
''' then call DoSomethingForOK. Editing the filter reloads and redraws the list.
''' </summary>
Public Class fSelectByBaseWithFilter

    ''' <summary>
    ''' Holds the compacted form height, so the filter box height is added to that rather than to
    ''' the original height.
    ''' </summary>
    Private m_tmpHeight As Integer

    'CONSTRUCTOR
    '-----------
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ConstructForm()
    End Sub
    Public Sub New(ByVal model As cModel)
        ' This call is required by the Windows Form Designer.
        MyBase.New(model)
        Me.InitializeComponent()

        ConstructForm()

    End Sub

    Public Enum eSelectType
        Selection = 1
        Deselection = 2
    End Enum
    Protected m_SelectType As eSelectType = eSelectType.Selection

    ''' <summary>
    ''' Set before DoSomethingForOK so that the shared handler can tell Deselect from Select.
    ''' </summary>
    Protected Overrides Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        m_SelectType = eSelectType.Deselection
        DoSomethingForOK(eventSender, eventArgs)
    End Sub
    Protected Overrides Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        m_SelectType = eSelectType.Selection
        DoSomethingForOK(eventSender, eventArgs)
    End Sub

    Private Sub ConstructForm()
        Dim i As Integer

        cmdOK.Text = cI18N.GT("Select", "fSelectByBaseWithFilter")
        cmdApply.Text = cI18N.GT("Deselect", "fSelectByBaseWithFilter")

        'switch the positions of the 'Deselect' and 'Cancel' buttons
        i = Me.cmdApply.Left
        Me.cmdApply.Left = Me.cmdCancel.Left
        Me.cmdCancel.Left = i

        'Not used just the label changed
        Me.cmdDefine.Visible = False

        ' The gap between the hidden define button and the OK button. For example, OK at 300 and
        ' define at 270 lifts the button row by 30.
        i = Me.cmdOK.Top - Me.cmdDefine.Top
        Me.cmdOK.Top = Me.cmdOK.Top - i
        Me.cmdCancel.Top = Me.cmdOK.Top
        Me.cmdApply.Top = Me.cmdOK.Top

        Me.GroupBox1.Height = Me.GroupBox1.Height - i
        Me.m_tmpHeight = Me.Height - i

        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.GroupBox3.Text = cI18N.GT("Filter", "fSelectByBaseWithFilter")
        Me.GroupBox3.Width = Me.GroupBox2.Width
        Me.GroupBox3.Height = 54
        Me.txtFilter = New System.Windows.Forms.TextBox
        Me.txtFilter.ForeColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.WindowText)
        Me.txtFilter.Top = 20
        Me.txtFilter.Left = 20
        Me.txtFilter.Width = 140
        Me.GroupBox3.Controls.Add(txtFilter)
        Me.cmdClear = New System.Windows.Forms.Button
        cmdClear.Text = cI18N.GT("Clear Filter", "fSelectByBaseWithFilter")
        Me.cmdClear.Top = 20
        Me.cmdClear.Left = 165
        Me.cmdClear.Width = 80
        Me.cmdClear.Height = 22
        Me.GroupBox3.Controls.Add(cmdClear)

        Me.GroupBox1.Controls.Add(GroupBox3)
        Me.GroupBox3.Left = Me.GroupBox2.Left
        Me.GroupBox3.Top = Me.GroupBox2.Top

        ' The filter box height of 54 plus 6 of spacing shifts everything below it down by 60 and
        ' makes the compacted form 60 taller.
        i = Me.GroupBox3.Height + 6
        Me.Height = Me.m_tmpHeight + i
        Me.GroupBox1.Height = Me.GroupBox1.Height + i
        Me.GroupBox2.Top = Me.GroupBox2.Top + i
        Me.cmdDefine.Top = Me.cmdDefine.Top + i
        Me.cmdOK.Top = Me.cmdOK.Top + i
        Me.cmdCancel.Top = Me.cmdOK.Top
        Me.cmdApply.Top = Me.cmdOK.Top

        ' Lets one Select or Deselect act on several items picked with Shift or Ctrl.
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended

    End Sub

    Private Sub txtFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilter.TextChanged
        ' Rebuilds the list on each keystroke, and RefillNames keeps earlier selections by name.
        GetList()
        RefillNames()
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click

        ' Emptying the text raises TextChanged, which reloads the list.
        Me.txtFilter.Text = ""

    End Sub

End Class
