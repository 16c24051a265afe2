''' <summary>
''' ToolStripControlHost allow us to hide a normal WinForms Control inside the ToolStrip. 
''' In turn we get it for free.
''' </summary>
Public Class cZenleLixToolStripComboBox
	Inherits System.Windows.Forms.ToolStripControlHost

#Region "Contructor"
	Public Sub New()
		' The hosted control is a panel. m_ComboBox already exists here, because field
		' initializers run right after MyBase.New.
		MyBase.New(New System.Windows.Forms.FlowLayoutPanel)

		'a FlowPanel to contain the ComboBox
		m_Panel = CType(Me.Control, FlowLayoutPanel)
		m_Panel.BackColor = Color.Transparent

		'** Configure the ComboBox **
		m_ComboBox.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		'** Add the ComboBox to the FlowPanel **
		m_Panel.Controls.Add(m_ComboBox)

		AddHandler Me.m_ComboBox.DrawItem, AddressOf ComboBox_DrawItem
		' Owner draw makes every list item go through ComboBox_DrawItem.
		Me.m_ComboBox.DrawMode = DrawMode.OwnerDrawFixed
	End Sub
#End Region

#Region "Class Variables"
	' Control(s) created to hold up the ToolStripControlHost
	Private m_Panel As System.Windows.Forms.FlowLayoutPanel
	Private WithEvents m_ComboBox As System.Windows.Forms.ComboBox = New System.Windows.Forms.ComboBox
#End Region

#Region "Thunking methods for ToolStripComboBox"
	''' <summary>
	''' Get reference to the Combobox
	''' </summary>
	Public ReadOnly Property Combobox() As System.Windows.Forms.ComboBox
		Get
			' Callers can change the combo directly, including its DrawMode.
			Return m_ComboBox
		End Get
	End Property
	''' <summary>
	''' Returns the elements of the Combo's ListBox 
	''' </summary>
	Public ReadOnly Property Items() As System.Windows.Forms.ComboBox.ObjectCollection
		Get
			Return m_ComboBox.Items
		End Get
	End Property
	''' <summary>
	''' Gets or sets the selected index of the Combobox
	''' </summary>
	Public Property SelectedIndex() As Integer
		Get
			Return m_ComboBox.SelectedIndex
		End Get
		Set(ByVal value As Integer)
			' ComboBox rejects values outside -1 to Count-1 with ArgumentOutOfRangeException.
			m_ComboBox.SelectedIndex = value
		End Set
	End Property
	''' <summary>
	''' Gets or sets the width of the combobox
	''' </summary>
	Public Shadows Property Width() As Integer
		Get
			Return m_ComboBox.Width
		End Get
		Set(ByVal value As Integer)
			' Shadows, so only the inner combo is resized. The base Width of this item is not
			' changed.
			m_ComboBox.Width = value
		End Set
	End Property
#End Region

#Region "ComboBoxDrawItemEventArgs"
	''' <summary>
	''' Custom draws a ComboboxItem that has been changed and requires redrawing. 
	''' </summary>
	''' <param name="sender">reference to the control that originated the event</param>
	''' <param name="e">
	''' ComboBoxDrawItemEventArgs contains information about the Combobox: 
	''' Index of the item, Graphics object (for drawing), 
	''' Rectangle, FontColor, ItemState (selected), DrawMode and EventsArgs
	''' </param>
	Private Sub ComboBox_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
		Dim g As Graphics = e.Graphics
		Dim boundsRect As Rectangle = e.Bounds

		' Index -1, meaning no item, draws nothing.
		If e.Index >= 0 Then
			Dim itemName As String = m_ComboBox.Items(e.Index).ToString()
			Dim itemBackColor As Color = Color.White
			' Every item draw also sets the host item's back color to white.
			Me.BackColor = itemBackColor
			Dim bkBrush As New System.Drawing.SolidBrush(itemBackColor)
			e.Graphics.FillRectangle(bkBrush, boundsRect)
			bkBrush.Dispose()
			g.DrawString(itemName, e.Font, System.Drawing.Brushes.Black, CType(e.Bounds, RectangleF))
			e.DrawFocusRectangle()
		End If
	End Sub

	Private Sub m_ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ComboBox.SelectedIndexChanged
		' The sender is the inner ComboBox, not this item.
		RaiseEvent SelectedIndexChanged(sender, e)
	End Sub
#End Region

#Region "The SelectedIndexChanged data"
	''' <summary>
	''' SelectedIndexChanged is not automatically available in any custom ToolStripControlHost. 
	''' So we create one and an associated SelectedIndexChangedEventHandler.
	''' </summary>
	''' <param name="sender">The control that originated the event.</param>
	''' <param name="e">EventArgs</param>
	Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region
End Class
