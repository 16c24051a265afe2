<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fPropGridXBase
    Inherits fFormBaseZero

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
        Me.RichComboBox1 = New ZENLELIX.ZenvoTia.ZenleLixRichComboBox.RichComboBox()
        Me.PropertyGridX1 = New ZENLELIX.ZenvoTia.ZenleLixPropertyGridX.ZenleLixPropertyGridX()
        Me.SuspendLayout()
        '
        'RichComboBox1
        '
        Me.RichComboBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.RichComboBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.RichComboBox1.Indent = 0
        Me.RichComboBox1.ItemHeight = 15
        Me.RichComboBox1.Location = New System.Drawing.Point(0, 0)
        Me.RichComboBox1.Name = "RichComboBox1"
        Me.RichComboBox1.Size = New System.Drawing.Size(379, 21)
        Me.RichComboBox1.TabIndex = 0
        Me.RichComboBox1.Text = "RichComboBox1"
        '
        'PropertyGridX1
        '
        Me.PropertyGridX1.DocCommentDescription.AutoEllipsis = True
        Me.PropertyGridX1.DocCommentDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.PropertyGridX1.DocCommentDescription.Location = New System.Drawing.Point(3, 18)
        Me.PropertyGridX1.DocCommentDescription.Name = ""
        Me.PropertyGridX1.DocCommentDescription.Size = New System.Drawing.Size(373, 37)
        Me.PropertyGridX1.DocCommentDescription.TabIndex = 1
        Me.PropertyGridX1.DocCommentImage = Nothing
        Me.PropertyGridX1.DocCommentTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.PropertyGridX1.DocCommentTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.PropertyGridX1.DocCommentTitle.Location = New System.Drawing.Point(3, 3)
        Me.PropertyGridX1.DocCommentTitle.Name = ""
        Me.PropertyGridX1.DocCommentTitle.Size = New System.Drawing.Size(373, 15)
        Me.PropertyGridX1.DocCommentTitle.TabIndex = 0
        Me.PropertyGridX1.DocCommentTitle.UseMnemonic = False
        Me.PropertyGridX1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGridX1.Location = New System.Drawing.Point(0, 21)
        Me.PropertyGridX1.Name = "PropertyGridX1"
        Me.PropertyGridX1.Size = New System.Drawing.Size(379, 301)
        Me.PropertyGridX1.TabIndex = 1
        Me.PropertyGridX1.ToolStrip.AccessibleName = "ToolBar"
        Me.PropertyGridX1.ToolStrip.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar
        Me.PropertyGridX1.ToolStrip.AllowMerge = False
        Me.PropertyGridX1.ToolStrip.AutoSize = False
        Me.PropertyGridX1.ToolStrip.CanOverflow = False
        Me.PropertyGridX1.ToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.PropertyGridX1.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.PropertyGridX1.ToolStrip.Location = New System.Drawing.Point(0, 1)
        Me.PropertyGridX1.ToolStrip.Name = ""
        Me.PropertyGridX1.ToolStrip.Padding = New System.Windows.Forms.Padding(2, 0, 1, 0)
        Me.PropertyGridX1.ToolStrip.Size = New System.Drawing.Size(379, 25)
        Me.PropertyGridX1.ToolStrip.TabIndex = 1
        Me.PropertyGridX1.ToolStrip.TabStop = True
        Me.PropertyGridX1.ToolStrip.Text = "PropertyGridToolBar"
        '
        'fPropGridXBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(379, 322)
        Me.Controls.Add(Me.PropertyGridX1)
        Me.Controls.Add(Me.RichComboBox1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "fPropGridXBase"
        Me.Text = "fPropGridXBase"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents RichComboBox1 As ZenleLixRichComboBox.RichComboBox
    Public WithEvents PropertyGridX1 As ZenleLixPropertyGridX.ZenleLixPropertyGridX
End Class
