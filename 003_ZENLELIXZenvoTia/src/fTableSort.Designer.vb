<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fTableSort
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
        Dim CellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.datGrid = New System.Windows.Forms.DataGridView()
        Me.txtSortNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cboColumnName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cboSortOrder = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.datGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Controls.Add(Me.cmdOK)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(428, 220)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.datGrid)
        Me.GroupBox3.Location = New System.Drawing.Point(14, 14)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(400, 144)
        Me.GroupBox3.TabIndex = 7
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Sort Settings"
        '
        'datGrid
        '
        Me.datGrid.AllowUserToAddRows = False
        Me.datGrid.AllowUserToDeleteRows = False
        Me.datGrid.AllowUserToResizeColumns = False
        Me.datGrid.AllowUserToResizeRows = False
        Me.datGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.datGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.txtSortNumber, Me.cboColumnName, Me.cboSortOrder})
        Me.datGrid.Location = New System.Drawing.Point(20, 24)
        Me.datGrid.Name = "datGrid"
        Me.datGrid.RowHeadersVisible = False
        Me.datGrid.Size = New System.Drawing.Size(360, 100)
        Me.datGrid.TabIndex = 58
        '
        'txtSortNumber
        '
        Me.txtSortNumber.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        CellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSortNumber.DefaultCellStyle = CellStyle11
        Me.txtSortNumber.HeaderText = "Sort Number"
        Me.txtSortNumber.Name = "txtSortNumber"
        Me.txtSortNumber.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.txtSortNumber.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'cboColumnName
        '
        Me.cboColumnName.DisplayStyleForCurrentCellOnly = True
        Me.cboColumnName.HeaderText = "Column Name"
        Me.cboColumnName.Name = "cboColumnName"
        '
        'cboSortOrder
        '
        Me.cboSortOrder.DisplayStyleForCurrentCellOnly = True
        Me.cboSortOrder.FillWeight = 200.0!
        Me.cboSortOrder.HeaderText = "Sort Order"
        Me.cboSortOrder.Name = "cboSortOrder"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(234, 178)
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
        Me.cmdOK.Location = New System.Drawing.Point(128, 178)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 22)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'fTableSort
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(449, 235)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fTableSort"
        Me.ShowInTaskbar = False
        Me.Text = "Table Sort Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.datGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents datGrid As System.Windows.Forms.DataGridView
    Friend WithEvents txtSortNumber As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cboColumnName As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cboSortOrder As System.Windows.Forms.DataGridViewComboBoxColumn
End Class
