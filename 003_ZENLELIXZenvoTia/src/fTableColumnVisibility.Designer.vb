<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fTableColumnVisibility
    Inherits ZENLELIX.ZenvoTia.fFormBase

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
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdUncheckSelected = New System.Windows.Forms.Button()
        Me.cmdCheckSelected = New System.Windows.Forms.Button()
        Me.cmdUncheckAll = New System.Windows.Forms.Button()
        Me.cmdCheckAll = New System.Windows.Forms.Button()
        Me.datGrid = New System.Windows.Forms.DataGridView()
        Me.txtColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chkVisible = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.datGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.cmdOK)
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(418, 442)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdUncheckSelected)
        Me.GroupBox2.Controls.Add(Me.cmdCheckSelected)
        Me.GroupBox2.Controls.Add(Me.cmdUncheckAll)
        Me.GroupBox2.Controls.Add(Me.cmdCheckAll)
        Me.GroupBox2.Controls.Add(Me.datGrid)
        Me.GroupBox2.Location = New System.Drawing.Point(14, 14)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(390, 366)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        '
        'cmdUncheckSelected
        '
        Me.cmdUncheckSelected.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUncheckSelected.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUncheckSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUncheckSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUncheckSelected.Location = New System.Drawing.Point(260, 130)
        Me.cmdUncheckSelected.Name = "cmdUncheckSelected"
        Me.cmdUncheckSelected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUncheckSelected.Size = New System.Drawing.Size(110, 22)
        Me.cmdUncheckSelected.TabIndex = 11
        Me.cmdUncheckSelected.Text = "Uncheck Selected"
        Me.cmdUncheckSelected.UseVisualStyleBackColor = False
        '
        'cmdCheckSelected
        '
        Me.cmdCheckSelected.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCheckSelected.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCheckSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCheckSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCheckSelected.Location = New System.Drawing.Point(260, 100)
        Me.cmdCheckSelected.Name = "cmdCheckSelected"
        Me.cmdCheckSelected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCheckSelected.Size = New System.Drawing.Size(110, 22)
        Me.cmdCheckSelected.TabIndex = 10
        Me.cmdCheckSelected.Text = "Check Selected"
        Me.cmdCheckSelected.UseVisualStyleBackColor = False
        '
        'cmdUncheckAll
        '
        Me.cmdUncheckAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUncheckAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUncheckAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUncheckAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUncheckAll.Location = New System.Drawing.Point(260, 55)
        Me.cmdUncheckAll.Name = "cmdUncheckAll"
        Me.cmdUncheckAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUncheckAll.Size = New System.Drawing.Size(110, 22)
        Me.cmdUncheckAll.TabIndex = 9
        Me.cmdUncheckAll.Text = "Uncheck All"
        Me.cmdUncheckAll.UseVisualStyleBackColor = False
        '
        'cmdCheckAll
        '
        Me.cmdCheckAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCheckAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCheckAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCheckAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCheckAll.Location = New System.Drawing.Point(260, 25)
        Me.cmdCheckAll.Name = "cmdCheckAll"
        Me.cmdCheckAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCheckAll.Size = New System.Drawing.Size(110, 22)
        Me.cmdCheckAll.TabIndex = 8
        Me.cmdCheckAll.Text = "Check All"
        Me.cmdCheckAll.UseVisualStyleBackColor = False
        '
        'datGrid
        '
        Me.datGrid.AllowUserToAddRows = False
        Me.datGrid.AllowUserToDeleteRows = False
        Me.datGrid.AllowUserToOrderColumns = True
        Me.datGrid.AllowUserToResizeColumns = False
        Me.datGrid.AllowUserToResizeRows = False
        Me.datGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.datGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.txtColumnName, Me.chkVisible})
        Me.datGrid.Location = New System.Drawing.Point(20, 25)
        Me.datGrid.Name = "datGrid"
        Me.datGrid.RowHeadersVisible = False
        Me.datGrid.Size = New System.Drawing.Size(220, 320)
        Me.datGrid.TabIndex = 0
        '
        'txtColumnName
        '
        Me.txtColumnName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtColumnName.DefaultCellStyle = DataGridViewCellStyle9
        Me.txtColumnName.HeaderText = "Column Name"
        Me.txtColumnName.Name = "txtColumnName"
        Me.txtColumnName.ReadOnly = True
        Me.txtColumnName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.txtColumnName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'chkVisible
        '
        Me.chkVisible.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.NullValue = False
        Me.chkVisible.DefaultCellStyle = DataGridViewCellStyle10
        Me.chkVisible.HeaderText = "Visible"
        Me.chkVisible.Name = "chkVisible"
        Me.chkVisible.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(122, 400)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 22)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(229, 400)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(66, 22)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'fTableColumnVisibility
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(438, 459)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fTableColumnVisibility"
        Me.ShowInTaskbar = False
        Me.Text = "Column Visibility"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.datGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents datGrid As System.Windows.Forms.DataGridView
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents chkVisible As System.Windows.Forms.DataGridViewCheckBoxColumn
    Public WithEvents cmdUncheckAll As System.Windows.Forms.Button
    Public WithEvents cmdCheckAll As System.Windows.Forms.Button
    Public WithEvents cmdUncheckSelected As System.Windows.Forms.Button
    Public WithEvents cmdCheckSelected As System.Windows.Forms.Button
End Class
