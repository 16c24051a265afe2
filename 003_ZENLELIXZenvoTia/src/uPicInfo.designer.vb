<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.ComponentModel.Designer(GetType(System.Windows.Forms.Design.ControlDesigner))> _
Partial Class uPicInfo
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.picInfo = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picInfo
        '
        Me.picInfo.BackColor = System.Drawing.SystemColors.Control
        Me.picInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picInfo.Location = New System.Drawing.Point(0, 0)
        Me.picInfo.Name = "picInfo"
        Me.picInfo.Size = New System.Drawing.Size(24, 24)
        Me.picInfo.TabIndex = 0
        Me.picInfo.TabStop = False
        '
        'ToolTip1
        '
        Me.ToolTip1.OwnerDraw = True
        '
        'uPicInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.picInfo)
        Me.Name = "uPicInfo"
        Me.Size = New System.Drawing.Size(24, 24)
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
