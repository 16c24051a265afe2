''' <summary>
''' ToolStripControlHost allows us to hide a normal WinForms Control inside the ToolStrip. 
''' In turn, we get it for free.
''' </summary>
Public Class cZenleLixToolStripCheckBox
	Inherits System.Windows.Forms.ToolStripControlHost

#Region "Constructors"
    ''' <summary>
    ''' Constructs a new ToolStripCheckbox
    ''' </summary>
    Public Sub New()
        ' The hosted control is a panel. m_chk already exists here, because field initializers run
        ' right after MyBase.New.
        MyBase.New(New System.Windows.Forms.FlowLayoutPanel)

        'a FlowPanel to contain the Checkbox
        m_panel = CType(Me.Control, FlowLayoutPanel)
        m_panel.BackColor = Color.Transparent

        '** Configure the CheckBox **
        m_chk.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        ' Margin is 2 px left and right, 0 top and bottom.
        m_chk.AutoSize = True 'let the control set the default width and height
        '** Add the CheckBox to the FlowPanel **
        m_panel.Controls.Add(m_chk)

        ' Forwards hover and leave from the inner check box so that this item raises them as its
        ' own.
        AddHandler Me.m_chk.MouseHover, AddressOf chk_MouseHover
        AddHandler Me.m_chk.MouseLeave, AddressOf chk_MouseLeave
        AddHandler Me.m_chk.CheckedChanged, AddressOf chk_CheckedChanged

    End Sub
#End Region

#Region "Class variables"
    ' Control(s) created to hold up the ToolStripControlHost
    Private m_panel As System.Windows.Forms.FlowLayoutPanel
    Private m_chk As New System.Windows.Forms.CheckBox
#End Region

#Region "Thunking methods for the ToolStripCheckBox"
    ''' <summary>
    ''' Return whether or not the CheckBox is Checked
    ''' </summary>
    Public Property [Checked]() As Boolean
        Get
            Return m_chk.Checked
        End Get
        Set(ByVal value As Boolean)
            ' Setting a new value raises CheckedChanged through chk_CheckedChanged.
            m_chk.Checked = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the Text on the checkbox
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            ' Keeps the item's text and the check box caption the same.
            m_chk.Text = value
        End Set
    End Property
#End Region

#Region "MouseHover and MouseLeave"
	Private Sub chk_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs)
		OnMouseHover(e)
	End Sub

	Private Sub chk_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
		OnMouseLeave(e)
	End Sub
#End Region

#Region "The CheckedChange data"
	''' <summary>
	''' CheckedChange is not automatically available in any custom ToolStripControlHost. 
	''' So we create one and an associated CheckedChangedEventHandler.
	''' </summary>
	''' <param name="sender">The control that originated the event.</param>
	''' <param name="e">EventArgs</param>
	Public Event CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
	''' <summary>
	''' event handler for CheckedChanged
	''' </summary>
	Private Sub chk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		' The sender is the inner CheckBox, not this item.
		RaiseEvent CheckedChanged(sender, e)
	End Sub
#End Region
End Class
