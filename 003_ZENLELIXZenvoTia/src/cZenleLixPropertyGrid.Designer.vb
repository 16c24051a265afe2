Partial Class cZenleLixPropertyGrid
	Inherits cZenleLixPropertyGridBase

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
		Me.m_ToolStrip = New System.Windows.Forms.ToolStrip()
		Me.SuspendLayout()
		'
		'm_ToolStrip
		'
		Me.m_ToolStrip.Location = New System.Drawing.Point(0, 0)
		Me.m_ToolStrip.Name = "m_ToolStrip"
		Me.m_ToolStrip.Size = New System.Drawing.Size(100, 25)
		Me.m_ToolStrip.TabIndex = 0
		Me.m_ToolStrip.Text = "ToolStrip1"
		Me.Controls.Add(Me.m_ToolStrip)
		Me.ResumeLayout(False)

	End Sub

    Friend WithEvents m_ToolStrip As System.Windows.Forms.ToolStrip

End Class
