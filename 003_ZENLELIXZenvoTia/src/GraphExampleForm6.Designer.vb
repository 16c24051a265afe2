<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GraphExampleForm6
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
        Me.lblMaxMin = New System.Windows.Forms.Label()
        Me.lblCoordinates = New System.Windows.Forms.Label()
        Me.picBox = New System.Windows.Forms.PictureBox()
        CType(Me.picBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblMaxMin
        '
        Me.lblMaxMin.AutoSize = True
        Me.lblMaxMin.Location = New System.Drawing.Point(0, 570)
        Me.lblMaxMin.Name = "lblMaxMin"
        Me.lblMaxMin.Size = New System.Drawing.Size(54, 13)
        Me.lblMaxMin.TabIndex = 10
        Me.lblMaxMin.Text = "lblMaxMin"
        '
        'lblCoordinates
        '
        Me.lblCoordinates.AutoSize = True
        Me.lblCoordinates.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblCoordinates.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblCoordinates.Location = New System.Drawing.Point(0, 585)
        Me.lblCoordinates.Name = "lblCoordinates"
        Me.lblCoordinates.Padding = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.lblCoordinates.Size = New System.Drawing.Size(73, 15)
        Me.lblCoordinates.TabIndex = 9
        Me.lblCoordinates.Tag = "Align_Me"
        Me.lblCoordinates.Text = "lblCoordinates"
        '
        'picBox
        '
        Me.picBox.BackColor = System.Drawing.Color.White
        Me.picBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.picBox.Location = New System.Drawing.Point(0, 0)
        Me.picBox.Name = "picBox"
        Me.picBox.Size = New System.Drawing.Size(846, 565)
        Me.picBox.TabIndex = 8
        Me.picBox.TabStop = False
        '
        'GraphExampleForm6
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(846, 600)
        Me.Controls.Add(Me.lblMaxMin)
        Me.Controls.Add(Me.lblCoordinates)
        Me.Controls.Add(Me.picBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GraphExampleForm6"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Graph Example 6"
        CType(Me.picBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblMaxMin As System.Windows.Forms.Label
    Friend WithEvents lblCoordinates As System.Windows.Forms.Label
    Friend WithEvents picBox As System.Windows.Forms.PictureBox
End Class
