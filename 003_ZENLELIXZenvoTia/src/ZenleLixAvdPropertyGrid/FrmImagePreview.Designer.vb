Namespace ZenleLixAvdPropertyGrid
Partial Public Class FrmImagePreview
    Inherits System.Windows.Forms.Form

    Private WithEvents btnViewPic As System.Windows.Forms.Button
    Private WithEvents buttonsList As System.Windows.Forms.ImageList
    Private WithEvents toolTipHelp As System.Windows.Forms.ToolTip

    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overloads Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmImagePreview))
        Me.btnViewPic = New System.Windows.Forms.Button()
        Me.buttonsList = New System.Windows.Forms.ImageList(Me.components)
        Me.toolTipHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        ' 
        ' btnViewPic
        ' 
        Me.btnViewPic.ImageIndex = 0
        Me.btnViewPic.ImageList = Me.buttonsList
        Me.btnViewPic.Location = New System.Drawing.Point(4, 4)
        Me.btnViewPic.Name = "btnViewPic"
        Me.btnViewPic.Size = New System.Drawing.Size(25, 21)
        Me.btnViewPic.TabIndex = 1
        Me.toolTipHelp.SetToolTip(Me.btnViewPic, "Change view mode (Zoom > Center > Stretch)")
        Me.btnViewPic.UseVisualStyleBackColor = True
        ' 
        ' buttonsList
        ' 
        Me.buttonsList.ImageStream = CType(resources.GetObject("buttonsList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.buttonsList.TransparentColor = System.Drawing.Color.Red
        Me.buttonsList.Images.SetKeyName(0, "Button_ViewMode_16x15_RedMask.PNG")
        ' 
        ' FrmImagePreview
        ' 
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Black
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(152, 94)
        Me.Controls.Add(Me.btnViewPic)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(160, 120)
        Me.Name = "FrmImagePreview"
        Me.Opacity = 0.9R
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Image preview"
        Me.toolTipHelp.SetToolTip(Me, "Double click to open image...")
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
