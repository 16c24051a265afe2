<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fAssignNonmodal
	Inherits fPropGridBase
			
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>  _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try 
			If disposing Then
				'Required by the Windows Form Designer
				If Not components Is Nothing Then components.Dispose()
				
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
	<System.Diagnostics.DebuggerStepThrough()>  _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'fAssignNonmodal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(461, 383)
        Me.Name = "fAssignNonmodal"
        Me.Text = "fAssignNonmodal"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected WithEvents cmdApply As System.Windows.Forms.ToolStripButton
    Protected WithEvents cmdApplySpecial As System.Windows.Forms.ToolStripDropDownButton
    Protected WithEvents cmdReset As System.Windows.Forms.ToolStripButton
    Protected separator1 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents cmdPreviousSelection As System.Windows.Forms.ToolStripButton
    Protected separator2 As System.Windows.Forms.ToolStripSeparator
    'DEFINE BUTTON/MENU (OPTIONAL)*********************************************************************
    '	Can have define button on toolbar or menu.
    Protected WithEvents cmdDefine As System.Windows.Forms.ToolStripButton
    Protected separator3 As System.Windows.Forms.ToolStripSeparator
    'TABLES BUTTON/MENU (OPTIONAL)*********************************************************************
    Protected WithEvents cmdTable As System.Windows.Forms.ToolStripButton
	
	
End Class
