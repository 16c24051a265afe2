Public Class fSelectByBase

    'CONSTRUCTOR
    '-----------
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

    End Sub
    Public Sub New(ByVal model As cModel)
        ' This call is required by the Windows Form Designer.
        MyBase.New(model)
        Me.InitializeComponent()

        'Label Changes
        cmdOK.Text = cI18N.GT("Select", "fSelectByBase")
        cmdApply.Text = cI18N.GT("Deselect", "fSelectByBase")
        Dim i As Integer = cmdApply.Left
        ' Swaps the Deselect and Cancel positions.
        cmdApply.Left = cmdCancel.Left
        cmdCancel.Left = i

        cmdDefine.Visible = False

        'make the form smaller
        'method specific controls are moved up to compact the form
        'and just the height of the form is adjusted
        '----------------------
        i = Me.cmdOK.Top - Me.cmdDefine.Top
        Me.cmdOK.Top = Me.cmdOK.Top - i
        Me.cmdCancel.Top = Me.cmdOK.Top
        Me.cmdApply.Top = Me.cmdOK.Top

        Me.GroupBox1.Height = Me.GroupBox1.Height - i
        Me.Height = Me.Height - i
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended

    End Sub

    Public Enum eSelectType
        Selection = 1
        Deselection = 2
    End Enum
    Protected m_SelectType As eSelectType = eSelectType.Selection

    ''' <summary>
    ''' The mode is set before DoSomethingForOK so the override can read it; the return value is
    ''' ignored.
    ''' </summary>
    Protected Overrides Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        m_SelectType = eSelectType.Deselection
        DoSomethingForOK(eventSender, eventArgs)
    End Sub
    Protected Overrides Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        m_SelectType = eSelectType.Selection
        DoSomethingForOK(eventSender, eventArgs)
    End Sub
End Class
