<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StartForm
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdExample5 = New System.Windows.Forms.Button()
        Me.cmdExample4 = New System.Windows.Forms.Button()
        Me.cmdExample3 = New System.Windows.Forms.Button()
        Me.cmdExample2 = New System.Windows.Forms.Button()
        Me.cmdExample1 = New System.Windows.Forms.Button()
        Me.cmdExample6 = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdExample6)
        Me.GroupBox1.Controls.Add(Me.cmdExample5)
        Me.GroupBox1.Controls.Add(Me.cmdExample4)
        Me.GroupBox1.Controls.Add(Me.cmdExample3)
        Me.GroupBox1.Controls.Add(Me.cmdExample2)
        Me.GroupBox1.Controls.Add(Me.cmdExample1)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(257, 310)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'cmdExample5
        '
        Me.cmdExample5.Location = New System.Drawing.Point(28, 213)
        Me.cmdExample5.Name = "cmdExample5"
        Me.cmdExample5.Size = New System.Drawing.Size(194, 29)
        Me.cmdExample5.TabIndex = 4
        Me.cmdExample5.Text = "Example 5 - Connected PicBox"
        Me.cmdExample5.UseVisualStyleBackColor = True
        '
        'cmdExample4
        '
        Me.cmdExample4.Location = New System.Drawing.Point(28, 166)
        Me.cmdExample4.Name = "cmdExample4"
        Me.cmdExample4.Size = New System.Drawing.Size(194, 29)
        Me.cmdExample4.TabIndex = 3
        Me.cmdExample4.Text = "Example 4 - Connected Graphs"
        Me.cmdExample4.UseVisualStyleBackColor = True
        '
        'cmdExample3
        '
        Me.cmdExample3.Location = New System.Drawing.Point(28, 119)
        Me.cmdExample3.Name = "cmdExample3"
        Me.cmdExample3.Size = New System.Drawing.Size(194, 29)
        Me.cmdExample3.TabIndex = 2
        Me.cmdExample3.Text = "Example 3 - Save and Retrieve"
        Me.cmdExample3.UseVisualStyleBackColor = True
        '
        'cmdExample2
        '
        Me.cmdExample2.Location = New System.Drawing.Point(28, 72)
        Me.cmdExample2.Name = "cmdExample2"
        Me.cmdExample2.Size = New System.Drawing.Size(194, 29)
        Me.cmdExample2.TabIndex = 1
        Me.cmdExample2.Text = "Example 2 - Multiple Graphs"
        Me.cmdExample2.UseVisualStyleBackColor = True
        '
        'cmdExample1
        '
        Me.cmdExample1.Location = New System.Drawing.Point(28, 25)
        Me.cmdExample1.Name = "cmdExample1"
        Me.cmdExample1.Size = New System.Drawing.Size(194, 29)
        Me.cmdExample1.TabIndex = 0
        Me.cmdExample1.Text = "Example 1 - Single Graph"
        Me.cmdExample1.UseVisualStyleBackColor = True
        '
        'cmdExample6
        '
        Me.cmdExample6.Location = New System.Drawing.Point(28, 260)
        Me.cmdExample6.Name = "cmdExample6"
        Me.cmdExample6.Size = New System.Drawing.Size(194, 29)
        Me.cmdExample6.TabIndex = 5
        Me.cmdExample6.Text = "Example 6 - Snap Example"
        Me.cmdExample6.UseVisualStyleBackColor = True
        '
        'StartForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(281, 327)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "StartForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Graph Examples"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdExample2 As System.Windows.Forms.Button
    Friend WithEvents cmdExample1 As System.Windows.Forms.Button
    Friend WithEvents cmdExample3 As System.Windows.Forms.Button
    Friend WithEvents cmdExample5 As System.Windows.Forms.Button
    Friend WithEvents cmdExample4 As System.Windows.Forms.Button
    Friend WithEvents cmdExample6 As System.Windows.Forms.Button
End Class
