<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GraphExampleForm3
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
        Me.picBox = New System.Windows.Forms.PictureBox()
        Me.lblCoordinates = New System.Windows.Forms.Label()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.cmdRetrieve = New System.Windows.Forms.Button()
        Me.lblFile = New System.Windows.Forms.Label()
        CType(Me.picBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picBox
        '
        Me.picBox.BackColor = System.Drawing.Color.White
        Me.picBox.Location = New System.Drawing.Point(0, 0)
        Me.picBox.Name = "picBox"
        Me.picBox.Size = New System.Drawing.Size(700, 450)
        Me.picBox.TabIndex = 0
        Me.picBox.TabStop = False
        '
        'lblCoordinates
        '
        Me.lblCoordinates.AutoSize = True
        Me.lblCoordinates.Location = New System.Drawing.Point(12, 458)
        Me.lblCoordinates.Name = "lblCoordinates"
        Me.lblCoordinates.Size = New System.Drawing.Size(73, 13)
        Me.lblCoordinates.TabIndex = 1
        Me.lblCoordinates.Text = "lblCoordinates"
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(12, 480)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(120, 27)
        Me.cmdSave.TabIndex = 2
        Me.cmdSave.Text = "Save Settings"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdRetrieve
        '
        Me.cmdRetrieve.Location = New System.Drawing.Point(140, 480)
        Me.cmdRetrieve.Name = "cmdRetrieve"
        Me.cmdRetrieve.Size = New System.Drawing.Size(120, 27)
        Me.cmdRetrieve.TabIndex = 3
        Me.cmdRetrieve.Text = "Retrieve Settings"
        Me.cmdRetrieve.UseVisualStyleBackColor = True
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Location = New System.Drawing.Point(270, 487)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(30, 13)
        Me.lblFile.TabIndex = 4
        Me.lblFile.Text = "lblFile"
        '
        'GraphExampleForm3
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(700, 515)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.cmdRetrieve)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.lblCoordinates)
        Me.Controls.Add(Me.picBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GraphExampleForm3"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Graph Example 3 - Save and Retrieve"
        CType(Me.picBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picBox As System.Windows.Forms.PictureBox
    Friend WithEvents lblCoordinates As System.Windows.Forms.Label
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdRetrieve As System.Windows.Forms.Button
    Friend WithEvents lblFile As System.Windows.Forms.Label
End Class
