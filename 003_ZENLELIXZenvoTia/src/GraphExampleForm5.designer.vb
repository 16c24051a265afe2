<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GraphExampleForm5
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
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cmdAlignGirder = New System.Windows.Forms.Button
        Me.cmdAlignGraph = New System.Windows.Forms.Button
        Me.picBox3 = New System.Windows.Forms.PictureBox
        Me.lblCoordinates1 = New System.Windows.Forms.Label
        Me.picBox2 = New System.Windows.Forms.PictureBox
        Me.picBox1 = New System.Windows.Forms.PictureBox
        Me.cmdTooSmall = New System.Windows.Forms.Button
        Me.cmdTooBig = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.picBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1028, 678)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdTooBig)
        Me.GroupBox2.Controls.Add(Me.cmdTooSmall)
        Me.GroupBox2.Controls.Add(Me.cmdAlignGirder)
        Me.GroupBox2.Controls.Add(Me.cmdAlignGraph)
        Me.GroupBox2.Controls.Add(Me.picBox3)
        Me.GroupBox2.Controls.Add(Me.lblCoordinates1)
        Me.GroupBox2.Controls.Add(Me.picBox2)
        Me.GroupBox2.Controls.Add(Me.picBox1)
        Me.GroupBox2.Location = New System.Drawing.Point(14, 14)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1000, 650)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "User Picture Box Plus Two Graphs"
        '
        'cmdAlignGirder
        '
        Me.cmdAlignGirder.Location = New System.Drawing.Point(843, 627)
        Me.cmdAlignGirder.Name = "cmdAlignGirder"
        Me.cmdAlignGirder.Size = New System.Drawing.Size(71, 22)
        Me.cmdAlignGirder.TabIndex = 14
        Me.cmdAlignGirder.Text = "Align Girder"
        Me.cmdAlignGirder.UseVisualStyleBackColor = True
        '
        'cmdAlignGraph
        '
        Me.cmdAlignGraph.Location = New System.Drawing.Point(749, 627)
        Me.cmdAlignGraph.Name = "cmdAlignGraph"
        Me.cmdAlignGraph.Size = New System.Drawing.Size(71, 22)
        Me.cmdAlignGraph.TabIndex = 13
        Me.cmdAlignGraph.Text = "Align Graph"
        Me.cmdAlignGraph.UseVisualStyleBackColor = True
        '
        'picBox3
        '
        Me.picBox3.Location = New System.Drawing.Point(20, 415)
        Me.picBox3.Name = "picBox3"
        Me.picBox3.Size = New System.Drawing.Size(960, 200)
        Me.picBox3.TabIndex = 12
        Me.picBox3.TabStop = False
        '
        'lblCoordinates1
        '
        Me.lblCoordinates1.AutoSize = True
        Me.lblCoordinates1.Location = New System.Drawing.Point(20, 620)
        Me.lblCoordinates1.Name = "lblCoordinates1"
        Me.lblCoordinates1.Size = New System.Drawing.Size(79, 13)
        Me.lblCoordinates1.TabIndex = 11
        Me.lblCoordinates1.Text = "lblCoordinates1"
        '
        'picBox2
        '
        Me.picBox2.Location = New System.Drawing.Point(20, 195)
        Me.picBox2.Name = "picBox2"
        Me.picBox2.Size = New System.Drawing.Size(960, 200)
        Me.picBox2.TabIndex = 10
        Me.picBox2.TabStop = False
        '
        'picBox1
        '
        Me.picBox1.Location = New System.Drawing.Point(20, 25)
        Me.picBox1.Name = "picBox1"
        Me.picBox1.Size = New System.Drawing.Size(960, 150)
        Me.picBox1.TabIndex = 10
        Me.picBox1.TabStop = False
        '
        'cmdTooSmall
        '
        Me.cmdTooSmall.Location = New System.Drawing.Point(379, 627)
        Me.cmdTooSmall.Name = "cmdTooSmall"
        Me.cmdTooSmall.Size = New System.Drawing.Size(72, 22)
        Me.cmdTooSmall.TabIndex = 15
        Me.cmdTooSmall.Text = "Too Small"
        Me.cmdTooSmall.UseVisualStyleBackColor = True
        '
        'cmdTooBig
        '
        Me.cmdTooBig.Location = New System.Drawing.Point(482, 627)
        Me.cmdTooBig.Name = "cmdTooBig"
        Me.cmdTooBig.Size = New System.Drawing.Size(69, 22)
        Me.cmdTooBig.TabIndex = 16
        Me.cmdTooBig.Text = "Too Big"
        Me.cmdTooBig.UseVisualStyleBackColor = True
        '
        'GraphExampleForm5
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(1049, 692)
        Me.Controls.Add(Me.GroupBox1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GraphExampleForm5"
        Me.ShowInTaskbar = False
        Me.Text = "Graph Example 5"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.picBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblCoordinates1 As System.Windows.Forms.Label
    Friend WithEvents picBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents picBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents picBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdAlignGirder As System.Windows.Forms.Button
    Friend WithEvents cmdAlignGraph As System.Windows.Forms.Button
    Friend WithEvents cmdTooSmall As System.Windows.Forms.Button
    Friend WithEvents cmdTooBig As System.Windows.Forms.Button
End Class
