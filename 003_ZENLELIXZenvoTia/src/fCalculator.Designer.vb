<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fCalculator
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.GroupBoxMemory = New System.Windows.Forms.GroupBox
        Me.txtMemory2 = New System.Windows.Forms.TextBox
        Me.txtMemory1 = New System.Windows.Forms.TextBox
        Me.cmdRecall2 = New System.Windows.Forms.Button
        Me.cmdRecall1 = New System.Windows.Forms.Button
        Me.cmdMemory2 = New System.Windows.Forms.Button
        Me.cmdMemory1 = New System.Windows.Forms.Button
        Me.GroupBoxFunction = New System.Windows.Forms.GroupBox
        Me.cmdInsert = New System.Windows.Forms.Button
        Me.txtFunction = New System.Windows.Forms.TextBox
        Me.cboFunction = New System.Windows.Forms.ComboBox
        Me.cboType = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.GroupBoxFormat = New System.Windows.Forms.GroupBox
        Me.cboDecimal = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.chkThousands = New System.Windows.Forms.CheckBox
        Me.cboFormat = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBoxCalculate = New System.Windows.Forms.GroupBox
        Me.cboTemperatureUnit = New System.Windows.Forms.ComboBox
        Me.cboForceUnit = New System.Windows.Forms.ComboBox
        Me.lblTemperatureUnit = New System.Windows.Forms.Label
        Me.lblForceUnit = New System.Windows.Forms.Label
        Me.lblLengthUnit = New System.Windows.Forms.Label
        Me.cboLengthUnit = New System.Windows.Forms.ComboBox
        Me.cmdCalculate = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.txtFormula = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBoxMemory.SuspendLayout()
        Me.GroupBoxFunction.SuspendLayout()
        Me.GroupBoxFormat.SuspendLayout()
        Me.GroupBoxCalculate.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Controls.Add(Me.cmdOK)
        Me.GroupBox1.Controls.Add(Me.GroupBoxMemory)
        Me.GroupBox1.Controls.Add(Me.GroupBoxFunction)
        Me.GroupBox1.Controls.Add(Me.GroupBoxFormat)
        Me.GroupBox1.Controls.Add(Me.GroupBoxCalculate)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 26)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(618, 496)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(319, 456)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(66, 22)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(212, 456)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(66, 22)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'GroupBoxMemory
        '
        Me.GroupBoxMemory.Controls.Add(Me.txtMemory2)
        Me.GroupBoxMemory.Controls.Add(Me.txtMemory1)
        Me.GroupBoxMemory.Controls.Add(Me.cmdRecall2)
        Me.GroupBoxMemory.Controls.Add(Me.cmdRecall1)
        Me.GroupBoxMemory.Controls.Add(Me.cmdMemory2)
        Me.GroupBoxMemory.Controls.Add(Me.cmdMemory1)
        Me.GroupBoxMemory.Location = New System.Drawing.Point(14, 337)
        Me.GroupBoxMemory.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBoxMemory.Name = "GroupBoxMemory"
        Me.GroupBoxMemory.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBoxMemory.Size = New System.Drawing.Size(590, 101)
        Me.GroupBoxMemory.TabIndex = 4
        Me.GroupBoxMemory.TabStop = False
        Me.GroupBoxMemory.Text = "Memory"
        '
        'txtMemory2
        '
        Me.txtMemory2.Location = New System.Drawing.Point(98, 63)
        Me.txtMemory2.Margin = New System.Windows.Forms.Padding(2)
        Me.txtMemory2.Name = "txtMemory2"
        Me.txtMemory2.Size = New System.Drawing.Size(358, 20)
        Me.txtMemory2.TabIndex = 4
        '
        'txtMemory1
        '
        Me.txtMemory1.Location = New System.Drawing.Point(98, 26)
        Me.txtMemory1.Margin = New System.Windows.Forms.Padding(2)
        Me.txtMemory1.Name = "txtMemory1"
        Me.txtMemory1.Size = New System.Drawing.Size(358, 20)
        Me.txtMemory1.TabIndex = 1
        '
        'cmdRecall2
        '
        Me.cmdRecall2.Location = New System.Drawing.Point(470, 62)
        Me.cmdRecall2.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdRecall2.Name = "cmdRecall2"
        Me.cmdRecall2.Size = New System.Drawing.Size(107, 22)
        Me.cmdRecall2.TabIndex = 5
        Me.cmdRecall2.Text = "Recall 2"
        Me.cmdRecall2.UseVisualStyleBackColor = True
        '
        'cmdRecall1
        '
        Me.cmdRecall1.Location = New System.Drawing.Point(470, 25)
        Me.cmdRecall1.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdRecall1.Name = "cmdRecall1"
        Me.cmdRecall1.Size = New System.Drawing.Size(107, 22)
        Me.cmdRecall1.TabIndex = 2
        Me.cmdRecall1.Text = "Recall 1"
        Me.cmdRecall1.UseVisualStyleBackColor = True
        '
        'cmdMemory2
        '
        Me.cmdMemory2.Location = New System.Drawing.Point(12, 62)
        Me.cmdMemory2.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdMemory2.Name = "cmdMemory2"
        Me.cmdMemory2.Size = New System.Drawing.Size(72, 22)
        Me.cmdMemory2.TabIndex = 3
        Me.cmdMemory2.Text = "Memory 2"
        Me.cmdMemory2.UseVisualStyleBackColor = True
        '
        'cmdMemory1
        '
        Me.cmdMemory1.Location = New System.Drawing.Point(12, 24)
        Me.cmdMemory1.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdMemory1.Name = "cmdMemory1"
        Me.cmdMemory1.Size = New System.Drawing.Size(72, 22)
        Me.cmdMemory1.TabIndex = 0
        Me.cmdMemory1.Text = "Memory1"
        Me.cmdMemory1.UseVisualStyleBackColor = True
        '
        'GroupBoxFunction
        '
        Me.GroupBoxFunction.Controls.Add(Me.cmdInsert)
        Me.GroupBoxFunction.Controls.Add(Me.txtFunction)
        Me.GroupBoxFunction.Controls.Add(Me.cboFunction)
        Me.GroupBoxFunction.Controls.Add(Me.cboType)
        Me.GroupBoxFunction.Controls.Add(Me.Label6)
        Me.GroupBoxFunction.Controls.Add(Me.Label5)
        Me.GroupBoxFunction.Location = New System.Drawing.Point(14, 230)
        Me.GroupBoxFunction.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBoxFunction.Name = "GroupBoxFunction"
        Me.GroupBoxFunction.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBoxFunction.Size = New System.Drawing.Size(590, 101)
        Me.GroupBoxFunction.TabIndex = 3
        Me.GroupBoxFunction.TabStop = False
        Me.GroupBoxFunction.Text = "Insert Function in Formula"
        '
        'cmdInsert
        '
        Me.cmdInsert.Location = New System.Drawing.Point(490, 44)
        Me.cmdInsert.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdInsert.Name = "cmdInsert"
        Me.cmdInsert.Size = New System.Drawing.Size(87, 22)
        Me.cmdInsert.TabIndex = 5
        Me.cmdInsert.Text = "Insert"
        Me.cmdInsert.UseVisualStyleBackColor = True
        '
        'txtFunction
        '
        Me.txtFunction.Location = New System.Drawing.Point(232, 24)
        Me.txtFunction.Margin = New System.Windows.Forms.Padding(2)
        Me.txtFunction.Multiline = True
        Me.txtFunction.Name = "txtFunction"
        Me.txtFunction.ReadOnly = True
        Me.txtFunction.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtFunction.Size = New System.Drawing.Size(243, 58)
        Me.txtFunction.TabIndex = 4
        '
        'cboFunction
        '
        Me.cboFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFunction.FormattingEnabled = True
        Me.cboFunction.Location = New System.Drawing.Point(68, 62)
        Me.cboFunction.Margin = New System.Windows.Forms.Padding(2)
        Me.cboFunction.Name = "cboFunction"
        Me.cboFunction.Size = New System.Drawing.Size(151, 21)
        Me.cboFunction.TabIndex = 3
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.FormattingEnabled = True
        Me.cboType.Location = New System.Drawing.Point(68, 24)
        Me.cboType.Margin = New System.Windows.Forms.Padding(2)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(151, 21)
        Me.cboType.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label6.Location = New System.Drawing.Point(12, 63)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Tag = "Align_Me"
        Me.Label6.Text = "Function"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label5.Location = New System.Drawing.Point(12, 26)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Tag = "Align_Me"
        Me.Label5.Text = "Type"
        '
        'GroupBoxFormat
        '
        Me.GroupBoxFormat.Controls.Add(Me.cboDecimal)
        Me.GroupBoxFormat.Controls.Add(Me.Label4)
        Me.GroupBoxFormat.Controls.Add(Me.chkThousands)
        Me.GroupBoxFormat.Controls.Add(Me.cboFormat)
        Me.GroupBoxFormat.Controls.Add(Me.Label3)
        Me.GroupBoxFormat.Location = New System.Drawing.Point(14, 143)
        Me.GroupBoxFormat.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBoxFormat.Name = "GroupBoxFormat"
        Me.GroupBoxFormat.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBoxFormat.Size = New System.Drawing.Size(590, 81)
        Me.GroupBoxFormat.TabIndex = 2
        Me.GroupBoxFormat.TabStop = False
        Me.GroupBoxFormat.Text = "Result Format"
        '
        'cboDecimal
        '
        Me.cboDecimal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDecimal.FormattingEnabled = True
        Me.cboDecimal.Location = New System.Drawing.Point(280, 41)
        Me.cboDecimal.Margin = New System.Windows.Forms.Padding(2)
        Me.cboDecimal.Name = "cboDecimal"
        Me.cboDecimal.Size = New System.Drawing.Size(90, 21)
        Me.cboDecimal.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label4.Location = New System.Drawing.Point(280, 24)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Tag = "Align_Me"
        Me.Label4.Text = "Decimal"
        '
        'chkThousands
        '
        Me.chkThousands.AutoSize = True
        Me.chkThousands.Location = New System.Drawing.Point(427, 42)
        Me.chkThousands.Margin = New System.Windows.Forms.Padding(2)
        Me.chkThousands.Name = "chkThousands"
        Me.chkThousands.Size = New System.Drawing.Size(134, 17)
        Me.chkThousands.TabIndex = 4
        Me.chkThousands.Text = "Show 1000's separator"
        Me.chkThousands.UseVisualStyleBackColor = True
        '
        'cboFormat
        '
        Me.cboFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFormat.FormattingEnabled = True
        Me.cboFormat.Location = New System.Drawing.Point(12, 41)
        Me.cboFormat.Margin = New System.Windows.Forms.Padding(2)
        Me.cboFormat.Name = "cboFormat"
        Me.cboFormat.Size = New System.Drawing.Size(199, 21)
        Me.cboFormat.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label3.Location = New System.Drawing.Point(12, 24)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Tag = "Align_Me"
        Me.Label3.Text = "Format"
        '
        'GroupBoxCalculate
        '
        Me.GroupBoxCalculate.Controls.Add(Me.cboTemperatureUnit)
        Me.GroupBoxCalculate.Controls.Add(Me.cboForceUnit)
        Me.GroupBoxCalculate.Controls.Add(Me.lblTemperatureUnit)
        Me.GroupBoxCalculate.Controls.Add(Me.lblForceUnit)
        Me.GroupBoxCalculate.Controls.Add(Me.lblLengthUnit)
        Me.GroupBoxCalculate.Controls.Add(Me.cboLengthUnit)
        Me.GroupBoxCalculate.Controls.Add(Me.cmdCalculate)
        Me.GroupBoxCalculate.Controls.Add(Me.txtResult)
        Me.GroupBoxCalculate.Controls.Add(Me.txtFormula)
        Me.GroupBoxCalculate.Controls.Add(Me.Label2)
        Me.GroupBoxCalculate.Controls.Add(Me.Label1)
        Me.GroupBoxCalculate.Location = New System.Drawing.Point(14, 14)
        Me.GroupBoxCalculate.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBoxCalculate.Name = "GroupBoxCalculate"
        Me.GroupBoxCalculate.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBoxCalculate.Size = New System.Drawing.Size(590, 123)
        Me.GroupBoxCalculate.TabIndex = 1
        Me.GroupBoxCalculate.TabStop = False
        Me.GroupBoxCalculate.Text = "Calculate Formula  (TextBox Units:  Unitless;   Angles Used in Trig Functions:  D" & _
            "egrees)"
        '
        'cboTemperatureUnit
        '
        Me.cboTemperatureUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTemperatureUnit.FormattingEnabled = True
        Me.cboTemperatureUnit.Location = New System.Drawing.Point(515, 65)
        Me.cboTemperatureUnit.Name = "cboTemperatureUnit"
        Me.cboTemperatureUnit.Size = New System.Drawing.Size(60, 21)
        Me.cboTemperatureUnit.TabIndex = 10
        '
        'cboForceUnit
        '
        Me.cboForceUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboForceUnit.FormattingEnabled = True
        Me.cboForceUnit.Location = New System.Drawing.Point(515, 40)
        Me.cboForceUnit.Name = "cboForceUnit"
        Me.cboForceUnit.Size = New System.Drawing.Size(60, 21)
        Me.cboForceUnit.TabIndex = 9
        '
        'lblTemperatureUnit
        '
        Me.lblTemperatureUnit.AutoSize = True
        Me.lblTemperatureUnit.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblTemperatureUnit.Location = New System.Drawing.Point(467, 68)
        Me.lblTemperatureUnit.Name = "lblTemperatureUnit"
        Me.lblTemperatureUnit.Size = New System.Drawing.Size(34, 13)
        Me.lblTemperatureUnit.TabIndex = 8
        Me.lblTemperatureUnit.Tag = "Align_Me"
        Me.lblTemperatureUnit.Text = "Temp"
        '
        'lblForceUnit
        '
        Me.lblForceUnit.AutoSize = True
        Me.lblForceUnit.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblForceUnit.Location = New System.Drawing.Point(467, 43)
        Me.lblForceUnit.Name = "lblForceUnit"
        Me.lblForceUnit.Size = New System.Drawing.Size(34, 13)
        Me.lblForceUnit.TabIndex = 7
        Me.lblForceUnit.Tag = "Align_Me"
        Me.lblForceUnit.Text = "Force"
        '
        'lblLengthUnit
        '
        Me.lblLengthUnit.AutoSize = True
        Me.lblLengthUnit.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblLengthUnit.Location = New System.Drawing.Point(467, 18)
        Me.lblLengthUnit.Name = "lblLengthUnit"
        Me.lblLengthUnit.Size = New System.Drawing.Size(40, 13)
        Me.lblLengthUnit.TabIndex = 6
        Me.lblLengthUnit.Tag = "Align_Me"
        Me.lblLengthUnit.Text = "Length"
        '
        'cboLengthUnit
        '
        Me.cboLengthUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLengthUnit.FormattingEnabled = True
        Me.cboLengthUnit.Location = New System.Drawing.Point(515, 15)
        Me.cboLengthUnit.Margin = New System.Windows.Forms.Padding(2)
        Me.cboLengthUnit.Name = "cboLengthUnit"
        Me.cboLengthUnit.Size = New System.Drawing.Size(60, 21)
        Me.cboLengthUnit.TabIndex = 3
        '
        'cmdCalculate
        '
        Me.cmdCalculate.Location = New System.Drawing.Point(470, 90)
        Me.cmdCalculate.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdCalculate.Name = "cmdCalculate"
        Me.cmdCalculate.Size = New System.Drawing.Size(107, 22)
        Me.cmdCalculate.TabIndex = 4
        Me.cmdCalculate.Text = "Calculate"
        Me.cmdCalculate.UseVisualStyleBackColor = True
        '
        'txtResult
        '
        Me.txtResult.Location = New System.Drawing.Point(68, 90)
        Me.txtResult.Margin = New System.Windows.Forms.Padding(2)
        Me.txtResult.Name = "txtResult"
        Me.txtResult.Size = New System.Drawing.Size(388, 20)
        Me.txtResult.TabIndex = 5
        '
        'txtFormula
        '
        Me.txtFormula.Location = New System.Drawing.Point(68, 40)
        Me.txtFormula.Margin = New System.Windows.Forms.Padding(2)
        Me.txtFormula.Name = "txtFormula"
        Me.txtFormula.Size = New System.Drawing.Size(388, 20)
        Me.txtFormula.TabIndex = 2
        Me.txtFormula.WordWrap = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label2.Location = New System.Drawing.Point(12, 93)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Tag = "Align_Me"
        Me.Label2.Text = "Result"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Location = New System.Drawing.Point(12, 43)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "Align_Me"
        Me.Label1.Text = "Formula"
        '
        'fCalculator
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(637, 529)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fCalculator"
        Me.Text = "ZENLELIX Calculator"
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBoxMemory.ResumeLayout(False)
        Me.GroupBoxMemory.PerformLayout()
        Me.GroupBoxFunction.ResumeLayout(False)
        Me.GroupBoxFunction.PerformLayout()
        Me.GroupBoxFormat.ResumeLayout(False)
        Me.GroupBoxFormat.PerformLayout()
        Me.GroupBoxCalculate.ResumeLayout(False)
        Me.GroupBoxCalculate.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents GroupBoxMemory As System.Windows.Forms.GroupBox
    Friend WithEvents txtMemory2 As System.Windows.Forms.TextBox
    Friend WithEvents txtMemory1 As System.Windows.Forms.TextBox
    Friend WithEvents cmdRecall2 As System.Windows.Forms.Button
    Friend WithEvents cmdRecall1 As System.Windows.Forms.Button
    Friend WithEvents cmdMemory2 As System.Windows.Forms.Button
    Friend WithEvents cmdMemory1 As System.Windows.Forms.Button
    Friend WithEvents GroupBoxFunction As System.Windows.Forms.GroupBox
    Friend WithEvents cmdInsert As System.Windows.Forms.Button
    Friend WithEvents txtFunction As System.Windows.Forms.TextBox
    Friend WithEvents cboFunction As System.Windows.Forms.ComboBox
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBoxFormat As System.Windows.Forms.GroupBox
    Friend WithEvents cboDecimal As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkThousands As System.Windows.Forms.CheckBox
    Friend WithEvents cboFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBoxCalculate As System.Windows.Forms.GroupBox
    Friend WithEvents cboLengthUnit As System.Windows.Forms.ComboBox
    Friend WithEvents cmdCalculate As System.Windows.Forms.Button
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
    Friend WithEvents txtFormula As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboTemperatureUnit As System.Windows.Forms.ComboBox
    Friend WithEvents cboForceUnit As System.Windows.Forms.ComboBox
    Friend WithEvents lblTemperatureUnit As System.Windows.Forms.Label
    Friend WithEvents lblForceUnit As System.Windows.Forms.Label
    Friend WithEvents lblLengthUnit As System.Windows.Forms.Label

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FormatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FunctionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MemoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HideAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AlwaysOnTopToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearFormulaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearResultToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearMemoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyResultToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnglesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DegreesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RadiansToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OKToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CancelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
