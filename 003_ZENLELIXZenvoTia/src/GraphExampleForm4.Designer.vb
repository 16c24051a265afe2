<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GraphExampleForm4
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
        Me.picBox1 = New System.Windows.Forms.PictureBox()
        Me.picBox2 = New System.Windows.Forms.PictureBox()
        Me.picBox3 = New System.Windows.Forms.PictureBox()
        Me.lblCoordinates = New System.Windows.Forms.Label()
        CType(Me.picBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picBox1
        '
        Me.picBox1.BackColor = System.Drawing.Color.White
        Me.picBox1.Location = New System.Drawing.Point(0, 0)
        Me.picBox1.Name = "picBox1"
        Me.picBox1.Size = New System.Drawing.Size(700, 200)
        Me.picBox1.TabIndex = 0
        Me.picBox1.TabStop = False
        '
        'picBox2
        '
        Me.picBox2.BackColor = System.Drawing.Color.White
        Me.picBox2.Location = New System.Drawing.Point(0, 200)
        Me.picBox2.Name = "picBox2"
        Me.picBox2.Size = New System.Drawing.Size(700, 200)
        Me.picBox2.TabIndex = 1
        Me.picBox2.TabStop = False
        '
        'picBox3
        '
        Me.picBox3.BackColor = System.Drawing.Color.White
        Me.picBox3.Location = New System.Drawing.Point(0, 400)
        Me.picBox3.Name = "picBox3"
        Me.picBox3.Size = New System.Drawing.Size(700, 200)
        Me.picBox3.TabIndex = 2
        Me.picBox3.TabStop = False
        '
        'lblCoordinates
        '
        Me.lblCoordinates.AutoSize = True
        Me.lblCoordinates.Location = New System.Drawing.Point(12, 606)
        Me.lblCoordinates.Name = "lblCoordinates"
        Me.lblCoordinates.Size = New System.Drawing.Size(73, 13)
        Me.lblCoordinates.TabIndex = 3
        Me.lblCoordinates.Text = "lblCoordinates"
        '
        'GraphExampleForm4
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(700, 625)
        Me.Controls.Add(Me.lblCoordinates)
        Me.Controls.Add(Me.picBox3)
        Me.Controls.Add(Me.picBox2)
        Me.Controls.Add(Me.picBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GraphExampleForm4"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Graph Example 4 - Connected Graphs"
        CType(Me.picBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents picBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents picBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents lblCoordinates As System.Windows.Forms.Label
End Class
