Namespace DX11.System
    ''' <summary>
    ''' Texture settings of the 3D view, opened with key T from System.Run: whether the models are
    ''' drawn with their texture and whether the floor is drawn. sys must be set before Show.
    ''' </summary>
    Public Class TextureForm
        Inherits Global.System.Windows.Forms.Form

        Public sys As System

        Private WithEvents chkShowTexture As New Global.System.Windows.Forms.CheckBox With {.Text = "Show texture", .Left = 12, .Top = 12, .Width = 200}
        Private WithEvents chkShowFloor As New Global.System.Windows.Forms.CheckBox With {.Text = "Show floor", .Left = 12, .Top = 40, .Width = 200}

        Public Sub New()
            Text = "Texture"
            FormBorderStyle = Global.System.Windows.Forms.FormBorderStyle.FixedToolWindow
            ClientSize = New Global.System.Drawing.Size(224, 72)
            Controls.Add(chkShowTexture)
            Controls.Add(chkShowFloor)
        End Sub

        Private Sub TextureForm_Load(sender As Object, e As Global.System.EventArgs) Handles Me.Load
            chkShowTexture.Checked = Not sys.Graphics.DoNotShowTexture
            chkShowFloor.Checked = Not sys.Graphics.DoNotShowFloor
        End Sub

        Private Sub chkShowTexture_CheckedChanged(sender As Object, e As Global.System.EventArgs) Handles chkShowTexture.CheckedChanged
            sys.Graphics.DoNotShowTexture = Not chkShowTexture.Checked
        End Sub

        Private Sub chkShowFloor_CheckedChanged(sender As Object, e As Global.System.EventArgs) Handles chkShowFloor.CheckedChanged
            sys.Graphics.DoNotShowFloor = Not chkShowFloor.Checked
        End Sub
    End Class
End Namespace
