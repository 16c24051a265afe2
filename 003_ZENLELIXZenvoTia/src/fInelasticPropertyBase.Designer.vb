<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fInelasticPropertyBase
	Inherits fFormBase

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.GroupBox2 = New System.Windows.Forms.GroupBox()
		Me.UPicInfo1 = New ZENLELIX.ZenvoTia.uPicInfo()
		Me.TabControl1 = New System.Windows.Forms.TabControl()
		Me.TabPage1 = New System.Windows.Forms.TabPage()
		Me.TabPage2 = New System.Windows.Forms.TabPage()
		Me.GroupBox1 = New System.Windows.Forms.GroupBox()
		Me.GroupBox4 = New System.Windows.Forms.GroupBox()
		Me.lblName = New System.Windows.Forms.Label()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.GroupBox3 = New System.Windows.Forms.GroupBox()
		Me.cmdCheckData = New System.Windows.Forms.Button()
		Me.optShow2 = New System.Windows.Forms.RadioButton()
		Me.optShow1 = New System.Windows.Forms.RadioButton()
		Me.lblCoordinates = New System.Windows.Forms.Label()
		Me.lblTitle = New System.Windows.Forms.Label()
		Me.lblNote = New System.Windows.Forms.Label()
		Me.PictureBox1 = New System.Windows.Forms.PictureBox()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.ToolTipInfo = New System.Windows.Forms.ToolTip(Me.components)
		Me.PictureBox2 = New System.Windows.Forms.PictureBox()
		Me.GroupBox2.SuspendLayout()
		Me.TabControl1.SuspendLayout()
		Me.GroupBox1.SuspendLayout()
		Me.GroupBox4.SuspendLayout()
		Me.GroupBox3.SuspendLayout()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'GroupBox2
		'
		Me.GroupBox2.Controls.Add(Me.UPicInfo1)
		Me.GroupBox2.Controls.Add(Me.TabControl1)
		Me.GroupBox2.Location = New System.Drawing.Point(532, 14)
		Me.GroupBox2.Name = "GroupBox2"
		Me.GroupBox2.Size = New System.Drawing.Size(534, 488)
		Me.GroupBox2.TabIndex = 2
		Me.GroupBox2.TabStop = False
		Me.GroupBox2.Text = "Property Data"
		'
		'UPicInfo1
		'
		Me.UPicInfo1.AddExtraSize = False
		Me.UPicInfo1.AllowUserDraw = False
		Me.UPicInfo1.ExtraHeight = 0
		Me.UPicInfo1.ExtraWidth = 0
		Me.UPicInfo1.Location = New System.Drawing.Point(510, 8)
		Me.UPicInfo1.Name = "UPicInfo1"
		Me.UPicInfo1.Size = New System.Drawing.Size(20, 20)
		Me.UPicInfo1.TabIndex = 3
		Me.UPicInfo1.ToolTipFont = New System.Drawing.Font("Arial", 8.0!)
		Me.UPicInfo1.ToolTipMaximumWidth = 300
		Me.UPicInfo1.ToolTipText = ""
		'
		'TabControl1
		'
		Me.TabControl1.Controls.Add(Me.TabPage1)
		Me.TabControl1.Controls.Add(Me.TabPage2)
		Me.TabControl1.Location = New System.Drawing.Point(14, 25)
		Me.TabControl1.Name = "TabControl1"
		Me.TabControl1.SelectedIndex = 0
		Me.TabControl1.Size = New System.Drawing.Size(506, 449)
		Me.TabControl1.TabIndex = 2
		'
		'TabPage1
		'
		Me.TabPage1.Location = New System.Drawing.Point(4, 22)
		Me.TabPage1.Name = "TabPage1"
		Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
		Me.TabPage1.Size = New System.Drawing.Size(498, 423)
		Me.TabPage1.TabIndex = 0
		Me.TabPage1.Text = "TabPage1"
		Me.TabPage1.UseVisualStyleBackColor = True
		'
		'TabPage2
		'
		Me.TabPage2.Location = New System.Drawing.Point(4, 22)
		Me.TabPage2.Name = "TabPage2"
		Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
		Me.TabPage2.Size = New System.Drawing.Size(498, 423)
		Me.TabPage2.TabIndex = 1
		Me.TabPage2.Text = "TabPage2"
		Me.TabPage2.UseVisualStyleBackColor = True
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.GroupBox4)
		Me.GroupBox1.Controls.Add(Me.GroupBox3)
		Me.GroupBox1.Controls.Add(Me.cmdCancel)
		Me.GroupBox1.Controls.Add(Me.cmdOK)
		Me.GroupBox1.Controls.Add(Me.GroupBox2)
		Me.GroupBox1.Location = New System.Drawing.Point(10, 6)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(1080, 562)
		Me.GroupBox1.TabIndex = 3
		Me.GroupBox1.TabStop = False
		'
		'GroupBox4
		'
		Me.GroupBox4.Controls.Add(Me.lblName)
		Me.GroupBox4.Controls.Add(Me.Label1)
		Me.GroupBox4.Location = New System.Drawing.Point(14, 14)
		Me.GroupBox4.Name = "GroupBox4"
		Me.GroupBox4.Size = New System.Drawing.Size(508, 61)
		Me.GroupBox4.TabIndex = 7
		Me.GroupBox4.TabStop = False
		'
		'lblName
		'
		Me.lblName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblName.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lblName.Location = New System.Drawing.Point(250, 20)
		Me.lblName.Name = "lblName"
		Me.lblName.Size = New System.Drawing.Size(200, 20)
		Me.lblName.TabIndex = 1
		Me.lblName.Text = "Label2"
		Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Label1.Location = New System.Drawing.Point(20, 23)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(77, 13)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Property Name"
		'
		'GroupBox3
		'
		Me.GroupBox3.Controls.Add(Me.cmdCheckData)
		Me.GroupBox3.Controls.Add(Me.optShow2)
		Me.GroupBox3.Controls.Add(Me.optShow1)
		Me.GroupBox3.Controls.Add(Me.lblCoordinates)
		Me.GroupBox3.Controls.Add(Me.lblTitle)
		Me.GroupBox3.Controls.Add(Me.lblNote)
		Me.GroupBox3.Controls.Add(Me.PictureBox1)
		Me.GroupBox3.Controls.Add(Me.PictureBox2)
		Me.GroupBox3.Location = New System.Drawing.Point(14, 81)
		Me.GroupBox3.Name = "GroupBox3"
		Me.GroupBox3.Size = New System.Drawing.Size(508, 421)
		Me.GroupBox3.TabIndex = 6
		Me.GroupBox3.TabStop = False
		'
		'cmdCheckData
		'
		Me.cmdCheckData.Location = New System.Drawing.Point(414, 386)
		Me.cmdCheckData.Name = "cmdCheckData"
		Me.cmdCheckData.Size = New System.Drawing.Size(80, 22)
		Me.cmdCheckData.TabIndex = 12
		Me.cmdCheckData.Text = "Check Data"
		Me.cmdCheckData.UseVisualStyleBackColor = True
		'
		'optShow2
		'
		Me.optShow2.AutoSize = True
		Me.optShow2.Location = New System.Drawing.Point(200, 388)
		Me.optShow2.Name = "optShow2"
		Me.optShow2.Size = New System.Drawing.Size(99, 17)
		Me.optShow2.TabIndex = 11
		Me.optShow2.TabStop = True
		Me.optShow2.Text = "Show Data Plot"
		Me.optShow2.UseVisualStyleBackColor = True
		'
		'optShow1
		'
		Me.optShow1.AutoSize = True
		Me.optShow1.Location = New System.Drawing.Point(16, 388)
		Me.optShow1.Name = "optShow1"
		Me.optShow1.Size = New System.Drawing.Size(120, 17)
		Me.optShow1.TabIndex = 10
		Me.optShow1.TabStop = True
		Me.optShow1.Text = "Show Definition Plot"
		Me.optShow1.UseVisualStyleBackColor = True
		'
		'lblCoordinates
		'
		Me.lblCoordinates.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblCoordinates.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lblCoordinates.Location = New System.Drawing.Point(14, 368)
		Me.lblCoordinates.Name = "lblCoordinates"
		Me.lblCoordinates.Size = New System.Drawing.Size(480, 16)
		Me.lblCoordinates.TabIndex = 9
		Me.lblCoordinates.Text = "lblCoordinates"
		Me.lblCoordinates.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'lblTitle
		'
		Me.lblTitle.AutoSize = True
		Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTitle.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lblTitle.Location = New System.Drawing.Point(14, 15)
		Me.lblTitle.Name = "lblTitle"
		Me.lblTitle.Size = New System.Drawing.Size(32, 13)
		Me.lblTitle.TabIndex = 3
		Me.lblTitle.Text = "Title"
		'
		'lblNote
		'
		Me.lblNote.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lblNote.Location = New System.Drawing.Point(14, 30)
		Me.lblNote.Name = "lblNote"
		Me.lblNote.Size = New System.Drawing.Size(474, 47)
		Me.lblNote.TabIndex = 2
		Me.lblNote.Text = "Note"
		'
		'PictureBox1
		'
		Me.PictureBox1.BackColor = System.Drawing.Color.White
		Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.PictureBox1.Location = New System.Drawing.Point(14, 77)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(480, 290)
		Me.PictureBox1.TabIndex = 1
		Me.PictureBox1.TabStop = False
		'
		'cmdCancel
		'
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(560, 522)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(66, 22)
		Me.cmdCancel.TabIndex = 5
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = True
		'
		'cmdOK
		'
		Me.cmdOK.Location = New System.Drawing.Point(454, 522)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(66, 22)
		Me.cmdOK.TabIndex = 4
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = True
		'
		'ToolTipInfo
		'
		Me.ToolTipInfo.OwnerDraw = True
		'
		'PictureBox2
		'
		Me.PictureBox2.BackColor = System.Drawing.Color.White
		Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.PictureBox2.Location = New System.Drawing.Point(14, 77)
		Me.PictureBox2.Name = "PictureBox2"
		Me.PictureBox2.Size = New System.Drawing.Size(480, 290)
		Me.PictureBox2.TabIndex = 13
		Me.PictureBox2.TabStop = False
		'
		'fInelasticPropertyBase
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(1100, 579)
		Me.Controls.Add(Me.GroupBox1)
		Me.DockAreas = CType((((((WeifenLuo.WinFormsUI.Docking.DockAreas.Float Or WeifenLuo.WinFormsUI.Docking.DockAreas.DockLeft) _
            Or WeifenLuo.WinFormsUI.Docking.DockAreas.DockRight) _
            Or WeifenLuo.WinFormsUI.Docking.DockAreas.DockTop) _
            Or WeifenLuo.WinFormsUI.Docking.DockAreas.DockBottom) _
            Or WeifenLuo.WinFormsUI.Docking.DockAreas.Document),  _
               WeifenLuo.WinFormsUI.Docking.DockAreas)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.HelpButton = True
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "fInelasticPropertyBase"
		Me.ShowHint = WeifenLuo.WinFormsUI.Docking.DockState.Unknown
		Me.Text = "fInelasticPropertyBase"
		Me.Controls.SetChildIndex(Me.GroupBox1, 0)
		Me.GroupBox2.ResumeLayout(False)
		Me.TabControl1.ResumeLayout(False)
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox4.ResumeLayout(False)
		Me.GroupBox4.PerformLayout()
		Me.GroupBox3.ResumeLayout(False)
		Me.GroupBox3.PerformLayout()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
    Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Public WithEvents TabControl1 As System.Windows.Forms.TabControl
    Public WithEvents TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Public WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents lblNote As System.Windows.Forms.Label
    Public WithEvents lblTitle As System.Windows.Forms.Label
    Public WithEvents ToolTipInfo As System.Windows.Forms.ToolTip
    Public WithEvents UPicInfo1 As ZENLELIX.ZenvoTia.uPicInfo
    Public WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Public WithEvents lblName As System.Windows.Forms.Label
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents lblCoordinates As System.Windows.Forms.Label
    Public WithEvents optShow2 As System.Windows.Forms.RadioButton
    Public WithEvents optShow1 As System.Windows.Forms.RadioButton
    Public WithEvents cmdCheckData As System.Windows.Forms.Button
    Public WithEvents PictureBox2 As System.Windows.Forms.PictureBox

End Class
