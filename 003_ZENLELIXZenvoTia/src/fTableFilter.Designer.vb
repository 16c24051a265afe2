<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fTableFilter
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cboBox = New System.Windows.Forms.ComboBox()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.datGrid = New System.Windows.Forms.DataGridView()
        Me.txtColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtColumnUnits = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cboOperator = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkHelper = New System.Windows.Forms.CheckBox()
        Me.TextBoxSQL = New System.Windows.Forms.TextBox()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.datGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdUpdate)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Controls.Add(Me.cmdOK)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(708, 489)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'cmdUpdate
        '
        Me.cmdUpdate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUpdate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUpdate.Location = New System.Drawing.Point(547, 234)
        Me.cmdUpdate.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUpdate.Size = New System.Drawing.Size(140, 22)
        Me.cmdUpdate.TabIndex = 8
        Me.cmdUpdate.Text = "Update  SQL Filter String"
        Me.cmdUpdate.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cboBox)
        Me.GroupBox3.Controls.Add(Me.lblNote)
        Me.GroupBox3.Controls.Add(Me.datGrid)
        Me.GroupBox3.Location = New System.Drawing.Point(14, 177)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(513, 298)
        Me.GroupBox3.TabIndex = 7
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "SQL Filter String Helper Data"
        '
        'cboBox
        '
        Me.cboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBox.FormattingEnabled = True
        Me.cboBox.Location = New System.Drawing.Point(193, 139)
        Me.cboBox.Name = "cboBox"
        Me.cboBox.Size = New System.Drawing.Size(126, 21)
        Me.cboBox.TabIndex = 60
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.BackColor = System.Drawing.SystemColors.Control
        Me.lblNote.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNote.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNote.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblNote.Location = New System.Drawing.Point(20, 268)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNote.Size = New System.Drawing.Size(437, 13)
        Me.lblNote.TabIndex = 59
        Me.lblNote.Tag = "Align_Me"
        Me.lblNote.Text = "For the Between and Not Between operations, separate the two filter values by a s" &
    "emicolon"
        '
        'datGrid
        '
        Me.datGrid.AllowUserToAddRows = False
        Me.datGrid.AllowUserToDeleteRows = False
        Me.datGrid.AllowUserToOrderColumns = True
        Me.datGrid.AllowUserToResizeColumns = False
        Me.datGrid.AllowUserToResizeRows = False
        Me.datGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.datGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.txtColumnName, Me.txtColumnUnits, Me.cboOperator, Me.txtValue})
        Me.datGrid.Location = New System.Drawing.Point(20, 25)
        Me.datGrid.Name = "datGrid"
        Me.datGrid.RowHeadersVisible = False
        Me.datGrid.Size = New System.Drawing.Size(470, 240)
        Me.datGrid.TabIndex = 58
        '
        'txtColumnName
        '
        Me.txtColumnName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtColumnName.DefaultCellStyle = DataGridViewCellStyle1
        Me.txtColumnName.HeaderText = "Column Name"
        Me.txtColumnName.Name = "txtColumnName"
        Me.txtColumnName.ReadOnly = True
        Me.txtColumnName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.txtColumnName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'txtColumnUnits
        '
        Me.txtColumnUnits.HeaderText = "Column Units"
        Me.txtColumnUnits.Name = "txtColumnUnits"
        '
        'cboOperator
        '
        Me.cboOperator.FillWeight = 200.0!
        Me.cboOperator.HeaderText = "Filter Operator"
        Me.cboOperator.Name = "cboOperator"
        Me.cboOperator.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.cboOperator.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'txtValue
        '
        Me.txtValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtValue.DefaultCellStyle = DataGridViewCellStyle2
        Me.txtValue.HeaderText = "Filter Value"
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.txtValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkHelper)
        Me.GroupBox2.Controls.Add(Me.TextBoxSQL)
        Me.GroupBox2.Controls.Add(Me.cmdClear)
        Me.GroupBox2.Location = New System.Drawing.Point(14, 14)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(680, 157)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "SQL Filter String"
        '
        'chkHelper
        '
        Me.chkHelper.AutoSize = True
        Me.chkHelper.Location = New System.Drawing.Point(22, 25)
        Me.chkHelper.Name = "chkHelper"
        Me.chkHelper.Size = New System.Drawing.Size(206, 17)
        Me.chkHelper.TabIndex = 7
        Me.chkHelper.Text = "Use Helper Data to Create Filter String"
        Me.chkHelper.UseVisualStyleBackColor = True
        '
        'TextBoxSQL
        '
        Me.TextBoxSQL.Location = New System.Drawing.Point(20, 42)
        Me.TextBoxSQL.Multiline = True
        Me.TextBoxSQL.Name = "TextBoxSQL"
        Me.TextBoxSQL.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxSQL.Size = New System.Drawing.Size(640, 100)
        Me.TextBoxSQL.TabIndex = 0
        '
        'cmdClear
        '
        Me.cmdClear.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClear.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClear.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClear.Location = New System.Drawing.Point(531, 19)
        Me.cmdClear.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClear.Size = New System.Drawing.Size(130, 22)
        Me.cmdClear.TabIndex = 6
        Me.cmdClear.Text = "Clear SQL Filter String"
        Me.cmdClear.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(583, 420)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(66, 22)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(583, 390)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 22)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'fTableFilter
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(729, 505)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fTableFilter"
        Me.ShowInTaskbar = False
        Me.Text = "Set Table Filter String"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.datGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Public WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents TextBoxSQL As System.Windows.Forms.TextBox
    Friend WithEvents datGrid As System.Windows.Forms.DataGridView
    Public WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents chkHelper As System.Windows.Forms.CheckBox
    Public WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents cboBox As System.Windows.Forms.ComboBox
    Friend WithEvents txtColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtColumnUnits As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cboOperator As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtValue As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
