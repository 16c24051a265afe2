<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fCDFilePrintView
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fCDFilePrintView))
        Me.fraMain = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkAspectRatio = New System.Windows.Forms.CheckBox()
        Me.cboScale = New System.Windows.Forms.ComboBox()
        Me.optUseScale = New System.Windows.Forms.RadioButton()
        Me.optScaleToFit = New System.Windows.Forms.RadioButton()
        Me.btnDone = New System.Windows.Forms.Button()
        Me.btnStartPrinting = New System.Windows.Forms.Button()
        Me.Frame4 = New System.Windows.Forms.GroupBox()
        Me.txtBot = New System.Windows.Forms.TextBox()
        Me.txtRight = New System.Windows.Forms.TextBox()
        Me.txtLeft = New System.Windows.Forms.TextBox()
        Me.txtTop = New System.Windows.Forms.TextBox()
        Me._lbldrgUnits_6 = New System.Windows.Forms.Label()
        Me._lbldrgUnits_7 = New System.Windows.Forms.Label()
        Me._lbldrgUnits_8 = New System.Windows.Forms.Label()
        Me._lbldrgUnits_9 = New System.Windows.Forms.Label()
        Me._Label1_0 = New System.Windows.Forms.Label()
        Me._Label1_1 = New System.Windows.Forms.Label()
        Me._Label1_2 = New System.Windows.Forms.Label()
        Me._Label1_3 = New System.Windows.Forms.Label()
        Me.fraOrientation = New System.Windows.Forms.GroupBox()
        Me.picPortrait = New System.Windows.Forms.PictureBox()
        Me.picLandscape = New System.Windows.Forms.PictureBox()
        Me.optLandscape = New System.Windows.Forms.RadioButton()
        Me.optPortrait = New System.Windows.Forms.RadioButton()
        Me.fraPaper = New System.Windows.Forms.GroupBox()
        Me.cboPaperSource = New System.Windows.Forms.ComboBox()
        Me.cboPaperSize = New System.Windows.Forms.ComboBox()
        Me._lb_5 = New System.Windows.Forms.Label()
        Me._lb_6 = New System.Windows.Forms.Label()
        Me.fraDrawings = New System.Windows.Forms.GroupBox()
        Me.picPreview = New System.Windows.Forms.PictureBox()
        Me.fraPrinter = New System.Windows.Forms.GroupBox()
        Me.cboPrinter = New System.Windows.Forms.ComboBox()
        Me._lb_0 = New System.Windows.Forms.Label()
        Me.hlpMain = New System.Windows.Forms.HelpProvider()
        Me.lblTables = New System.Windows.Forms.Label()
        Me.fraMain.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Frame4.SuspendLayout()
        Me.fraOrientation.SuspendLayout()
        CType(Me.picPortrait, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLandscape, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraPaper.SuspendLayout()
        Me.fraDrawings.SuspendLayout()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraPrinter.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraMain
        '
        Me.fraMain.Controls.Add(Me.GroupBox1)
        Me.fraMain.Controls.Add(Me.btnDone)
        Me.fraMain.Controls.Add(Me.btnStartPrinting)
        Me.fraMain.Controls.Add(Me.Frame4)
        Me.fraMain.Controls.Add(Me.fraOrientation)
        Me.fraMain.Controls.Add(Me.fraPaper)
        Me.fraMain.Controls.Add(Me.fraDrawings)
        Me.fraMain.Controls.Add(Me.fraPrinter)
        Me.fraMain.ForeColor = System.Drawing.Color.DarkBlue
        Me.fraMain.Location = New System.Drawing.Point(10, 6)
        Me.fraMain.Name = "fraMain"
        Me.fraMain.Size = New System.Drawing.Size(514, 541)
        Me.fraMain.TabIndex = 0
        Me.fraMain.TabStop = false
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblTables)
        Me.GroupBox1.Controls.Add(Me.chkAspectRatio)
        Me.GroupBox1.Controls.Add(Me.cboScale)
        Me.GroupBox1.Controls.Add(Me.optUseScale)
        Me.GroupBox1.Controls.Add(Me.optScaleToFit)
        Me.GroupBox1.ForeColor = System.Drawing.Color.DarkBlue
        Me.GroupBox1.Location = New System.Drawing.Point(12, 176)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(297, 136)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = false
        Me.GroupBox1.Text = " Scaling "
        '
        'chkAspectRatio
        '
        Me.chkAspectRatio.Checked = true
        Me.chkAspectRatio.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAspectRatio.Enabled = false
        Me.chkAspectRatio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAspectRatio.Location = New System.Drawing.Point(28, 80)
        Me.chkAspectRatio.Name = "chkAspectRatio"
        Me.chkAspectRatio.Size = New System.Drawing.Size(148, 20)
        Me.chkAspectRatio.TabIndex = 12
        Me.chkAspectRatio.Text = "Keep Aspect Ratio"
        '
        'cboScale
        '
        Me.cboScale.Enabled = false
        Me.cboScale.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cboScale.Location = New System.Drawing.Point(104, 21)
        Me.cboScale.Name = "cboScale"
        Me.cboScale.Size = New System.Drawing.Size(176, 21)
        Me.cboScale.TabIndex = 10
        '
        'optUseScale
        '
        Me.optUseScale.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optUseScale.Location = New System.Drawing.Point(16, 22)
        Me.optUseScale.Name = "optUseScale"
        Me.optUseScale.Size = New System.Drawing.Size(84, 20)
        Me.optUseScale.TabIndex = 9
        Me.optUseScale.Text = "Use Scale"
        '
        'optScaleToFit
        '
        Me.optScaleToFit.Checked = true
        Me.optScaleToFit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScaleToFit.Location = New System.Drawing.Point(16, 47)
        Me.optScaleToFit.Name = "optScaleToFit"
        Me.optScaleToFit.Size = New System.Drawing.Size(104, 16)
        Me.optScaleToFit.TabIndex = 11
        Me.optScaleToFit.TabStop = true
        Me.optScaleToFit.Text = "Scale to Fit"
        '
        'btnDone
        '
        Me.btnDone.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnDone.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnDone.Location = New System.Drawing.Point(370, 451)
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Size = New System.Drawing.Size(72, 22)
        Me.btnDone.TabIndex = 19
        Me.btnDone.Text = "Done"
        Me.btnDone.UseVisualStyleBackColor = true
        '
        'btnStartPrinting
        '
        Me.btnStartPrinting.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnStartPrinting.Location = New System.Drawing.Point(370, 414)
        Me.btnStartPrinting.Name = "btnStartPrinting"
        Me.btnStartPrinting.Size = New System.Drawing.Size(72, 22)
        Me.btnStartPrinting.TabIndex = 18
        Me.btnStartPrinting.Text = "Print"
        Me.btnStartPrinting.UseVisualStyleBackColor = true
        '
        'Frame4
        '
        Me.Frame4.Controls.Add(Me.txtBot)
        Me.Frame4.Controls.Add(Me.txtRight)
        Me.Frame4.Controls.Add(Me.txtLeft)
        Me.Frame4.Controls.Add(Me.txtTop)
        Me.Frame4.Controls.Add(Me._lbldrgUnits_6)
        Me.Frame4.Controls.Add(Me._lbldrgUnits_7)
        Me.Frame4.Controls.Add(Me._lbldrgUnits_8)
        Me.Frame4.Controls.Add(Me._lbldrgUnits_9)
        Me.Frame4.Controls.Add(Me._Label1_0)
        Me.Frame4.Controls.Add(Me._Label1_1)
        Me.Frame4.Controls.Add(Me._Label1_2)
        Me.Frame4.Controls.Add(Me._Label1_3)
        Me.Frame4.ForeColor = System.Drawing.Color.DarkBlue
        Me.Frame4.Location = New System.Drawing.Point(320, 176)
        Me.Frame4.Name = "Frame4"
        Me.Frame4.Size = New System.Drawing.Size(179, 136)
        Me.Frame4.TabIndex = 13
        Me.Frame4.TabStop = false
        Me.Frame4.Text = " Margins "
        '
        'txtBot
        '
        Me.txtBot.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtBot.Location = New System.Drawing.Point(72, 99)
        Me.txtBot.Name = "txtBot"
        Me.txtBot.Size = New System.Drawing.Size(50, 20)
        Me.txtBot.TabIndex = 17
        Me.txtBot.Text = "0.5"
        '
        'txtRight
        '
        Me.txtRight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtRight.Location = New System.Drawing.Point(72, 73)
        Me.txtRight.Name = "txtRight"
        Me.txtRight.Size = New System.Drawing.Size(50, 20)
        Me.txtRight.TabIndex = 16
        Me.txtRight.Text = "0.5"
        '
        'txtLeft
        '
        Me.txtLeft.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtLeft.Location = New System.Drawing.Point(72, 47)
        Me.txtLeft.Name = "txtLeft"
        Me.txtLeft.Size = New System.Drawing.Size(50, 20)
        Me.txtLeft.TabIndex = 15
        Me.txtLeft.Text = "1.0"
        '
        'txtTop
        '
        Me.txtTop.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtTop.Location = New System.Drawing.Point(72, 21)
        Me.txtTop.Name = "txtTop"
        Me.txtTop.Size = New System.Drawing.Size(50, 20)
        Me.txtTop.TabIndex = 14
        Me.txtTop.Text = "0.5"
        '
        '_lbldrgUnits_6
        '
        Me._lbldrgUnits_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lbldrgUnits_6.Location = New System.Drawing.Point(126, 50)
        Me._lbldrgUnits_6.Name = "_lbldrgUnits_6"
        Me._lbldrgUnits_6.Size = New System.Drawing.Size(32, 20)
        Me._lbldrgUnits_6.TabIndex = 4
        Me._lbldrgUnits_6.Text = "in"
        '
        '_lbldrgUnits_7
        '
        Me._lbldrgUnits_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lbldrgUnits_7.Location = New System.Drawing.Point(126, 24)
        Me._lbldrgUnits_7.Name = "_lbldrgUnits_7"
        Me._lbldrgUnits_7.Size = New System.Drawing.Size(47, 20)
        Me._lbldrgUnits_7.TabIndex = 5
        Me._lbldrgUnits_7.Text = "in"
        '
        '_lbldrgUnits_8
        '
        Me._lbldrgUnits_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lbldrgUnits_8.Location = New System.Drawing.Point(126, 102)
        Me._lbldrgUnits_8.Name = "_lbldrgUnits_8"
        Me._lbldrgUnits_8.Size = New System.Drawing.Size(32, 20)
        Me._lbldrgUnits_8.TabIndex = 6
        Me._lbldrgUnits_8.Text = "in"
        '
        '_lbldrgUnits_9
        '
        Me._lbldrgUnits_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lbldrgUnits_9.Location = New System.Drawing.Point(126, 76)
        Me._lbldrgUnits_9.Name = "_lbldrgUnits_9"
        Me._lbldrgUnits_9.Size = New System.Drawing.Size(32, 20)
        Me._lbldrgUnits_9.TabIndex = 7
        Me._lbldrgUnits_9.Text = "in"
        '
        '_Label1_0
        '
        Me._Label1_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Label1_0.Location = New System.Drawing.Point(16, 24)
        Me._Label1_0.Name = "_Label1_0"
        Me._Label1_0.Size = New System.Drawing.Size(48, 20)
        Me._Label1_0.TabIndex = 8
        Me._Label1_0.Text = "Top"
        '
        '_Label1_1
        '
        Me._Label1_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Label1_1.Location = New System.Drawing.Point(16, 52)
        Me._Label1_1.Name = "_Label1_1"
        Me._Label1_1.Size = New System.Drawing.Size(48, 20)
        Me._Label1_1.TabIndex = 9
        Me._Label1_1.Text = "Left"
        '
        '_Label1_2
        '
        Me._Label1_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Label1_2.Location = New System.Drawing.Point(16, 76)
        Me._Label1_2.Name = "_Label1_2"
        Me._Label1_2.Size = New System.Drawing.Size(48, 20)
        Me._Label1_2.TabIndex = 10
        Me._Label1_2.Text = "Right"
        '
        '_Label1_3
        '
        Me._Label1_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Label1_3.Location = New System.Drawing.Point(16, 100)
        Me._Label1_3.Name = "_Label1_3"
        Me._Label1_3.Size = New System.Drawing.Size(48, 20)
        Me._Label1_3.TabIndex = 11
        Me._Label1_3.Text = "Bottom"
        '
        'fraOrientation
        '
        Me.fraOrientation.Controls.Add(Me.picPortrait)
        Me.fraOrientation.Controls.Add(Me.picLandscape)
        Me.fraOrientation.Controls.Add(Me.optLandscape)
        Me.fraOrientation.Controls.Add(Me.optPortrait)
        Me.fraOrientation.ForeColor = System.Drawing.Color.DarkBlue
        Me.fraOrientation.Location = New System.Drawing.Point(320, 82)
        Me.fraOrientation.Name = "fraOrientation"
        Me.fraOrientation.Size = New System.Drawing.Size(179, 84)
        Me.fraOrientation.TabIndex = 5
        Me.fraOrientation.TabStop = false
        Me.fraOrientation.Text = " Paper Orientation "
        '
        'picPortrait
        '
        Me.picPortrait.BackColor = System.Drawing.SystemColors.Control
        Me.picPortrait.Cursor = System.Windows.Forms.Cursors.Default
        Me.picPortrait.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.picPortrait.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picPortrait.Image = CType(resources.GetObject("picPortrait.Image"),System.Drawing.Image)
        Me.picPortrait.Location = New System.Drawing.Point(16, 24)
        Me.picPortrait.Name = "picPortrait"
        Me.picPortrait.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picPortrait.Size = New System.Drawing.Size(31, 37)
        Me.picPortrait.TabIndex = 28
        Me.picPortrait.TabStop = false
        '
        'picLandscape
        '
        Me.picLandscape.BackColor = System.Drawing.SystemColors.Control
        Me.picLandscape.Cursor = System.Windows.Forms.Cursors.Default
        Me.picLandscape.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.picLandscape.ForeColor = System.Drawing.SystemColors.WindowText
        Me.picLandscape.Image = CType(resources.GetObject("picLandscape.Image"),System.Drawing.Image)
        Me.picLandscape.Location = New System.Drawing.Point(16, 24)
        Me.picLandscape.Name = "picLandscape"
        Me.picLandscape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picLandscape.Size = New System.Drawing.Size(39, 33)
        Me.picLandscape.TabIndex = 27
        Me.picLandscape.TabStop = false
        Me.picLandscape.Visible = false
        '
        'optLandscape
        '
        Me.optLandscape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optLandscape.Location = New System.Drawing.Point(72, 48)
        Me.optLandscape.Name = "optLandscape"
        Me.optLandscape.Size = New System.Drawing.Size(95, 20)
        Me.optLandscape.TabIndex = 7
        Me.optLandscape.Text = " Landscape"
        '
        'optPortrait
        '
        Me.optPortrait.Checked = true
        Me.optPortrait.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optPortrait.Location = New System.Drawing.Point(72, 24)
        Me.optPortrait.Name = "optPortrait"
        Me.optPortrait.Size = New System.Drawing.Size(95, 20)
        Me.optPortrait.TabIndex = 6
        Me.optPortrait.TabStop = true
        Me.optPortrait.Text = " Portrait"
        '
        'fraPaper
        '
        Me.fraPaper.Controls.Add(Me.cboPaperSource)
        Me.fraPaper.Controls.Add(Me.cboPaperSize)
        Me.fraPaper.Controls.Add(Me._lb_5)
        Me.fraPaper.Controls.Add(Me._lb_6)
        Me.fraPaper.ForeColor = System.Drawing.Color.DarkBlue
        Me.fraPaper.Location = New System.Drawing.Point(12, 82)
        Me.fraPaper.Name = "fraPaper"
        Me.fraPaper.Size = New System.Drawing.Size(297, 84)
        Me.fraPaper.TabIndex = 2
        Me.fraPaper.TabStop = false
        Me.fraPaper.Text = " Paper Size "
        '
        'cboPaperSource
        '
        Me.cboPaperSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPaperSource.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cboPaperSource.Location = New System.Drawing.Point(86, 48)
        Me.cboPaperSource.Name = "cboPaperSource"
        Me.cboPaperSource.Size = New System.Drawing.Size(194, 21)
        Me.cboPaperSource.TabIndex = 4
        '
        'cboPaperSize
        '
        Me.cboPaperSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPaperSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cboPaperSize.Location = New System.Drawing.Point(86, 20)
        Me.cboPaperSize.Name = "cboPaperSize"
        Me.cboPaperSize.Size = New System.Drawing.Size(194, 21)
        Me.cboPaperSize.TabIndex = 3
        '
        '_lb_5
        '
        Me._lb_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lb_5.Location = New System.Drawing.Point(16, 24)
        Me._lb_5.Name = "_lb_5"
        Me._lb_5.Size = New System.Drawing.Size(45, 13)
        Me._lb_5.TabIndex = 2
        Me._lb_5.Text = "Size:"
        '
        '_lb_6
        '
        Me._lb_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lb_6.Location = New System.Drawing.Point(16, 52)
        Me._lb_6.Name = "_lb_6"
        Me._lb_6.Size = New System.Drawing.Size(45, 13)
        Me._lb_6.TabIndex = 3
        Me._lb_6.Text = "Source:"
        '
        'fraDrawings
        '
        Me.fraDrawings.Controls.Add(Me.picPreview)
        Me.fraDrawings.ForeColor = System.Drawing.Color.DarkBlue
        Me.fraDrawings.Location = New System.Drawing.Point(12, 320)
        Me.fraDrawings.Name = "fraDrawings"
        Me.fraDrawings.Size = New System.Drawing.Size(297, 204)
        Me.fraDrawings.TabIndex = 6
        Me.fraDrawings.TabStop = false
        Me.fraDrawings.Text = " Preview "
        '
        'picPreview
        '
        Me.picPreview.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picPreview.Location = New System.Drawing.Point(16, 20)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Size = New System.Drawing.Size(268, 172)
        Me.picPreview.TabIndex = 0
        Me.picPreview.TabStop = false
        '
        'fraPrinter
        '
        Me.fraPrinter.Controls.Add(Me.cboPrinter)
        Me.fraPrinter.Controls.Add(Me._lb_0)
        Me.fraPrinter.ForeColor = System.Drawing.Color.DarkBlue
        Me.fraPrinter.Location = New System.Drawing.Point(12, 12)
        Me.fraPrinter.Name = "fraPrinter"
        Me.fraPrinter.Size = New System.Drawing.Size(487, 60)
        Me.fraPrinter.TabIndex = 0
        Me.fraPrinter.TabStop = false
        Me.fraPrinter.Text = " Printing Device "
        '
        'cboPrinter
        '
        Me.cboPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPrinter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cboPrinter.Location = New System.Drawing.Point(86, 24)
        Me.cboPrinter.Name = "cboPrinter"
        Me.cboPrinter.Size = New System.Drawing.Size(381, 21)
        Me.cboPrinter.TabIndex = 1
        '
        '_lb_0
        '
        Me._lb_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lb_0.Location = New System.Drawing.Point(16, 28)
        Me._lb_0.Name = "_lb_0"
        Me._lb_0.Size = New System.Drawing.Size(48, 13)
        Me._lb_0.TabIndex = 1
        Me._lb_0.Text = "Name:"
        '
        'lblTables
        '
        Me.lblTables.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTables.Location = New System.Drawing.Point(25, 107)
        Me.lblTables.Name = "lblTables"
        Me.lblTables.Size = New System.Drawing.Size(249, 13)
        Me.lblTables.TabIndex = 13
        Me.lblTables.Text = "Label1"
        Me.lblTables.Visible = false
        '
        'fCDFilePrintView
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.btnDone
        Me.ClientSize = New System.Drawing.Size(535, 554)
        Me.Controls.Add(Me.fraMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "fCDFilePrintView"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Print View"
        Me.fraMain.ResumeLayout(false)
        Me.GroupBox1.ResumeLayout(false)
        Me.Frame4.ResumeLayout(false)
        Me.Frame4.PerformLayout
        Me.fraOrientation.ResumeLayout(false)
        CType(Me.picPortrait, System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.picLandscape, System.ComponentModel.ISupportInitialize).EndInit
        Me.fraPaper.ResumeLayout(false)
        Me.fraDrawings.ResumeLayout(false)
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).EndInit
        Me.fraPrinter.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents fraMain As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAspectRatio As System.Windows.Forms.CheckBox
    Friend WithEvents cboScale As System.Windows.Forms.ComboBox
    Friend WithEvents optUseScale As System.Windows.Forms.RadioButton
    Friend WithEvents optScaleToFit As System.Windows.Forms.RadioButton
    Friend WithEvents btnDone As System.Windows.Forms.Button
    Friend WithEvents btnStartPrinting As System.Windows.Forms.Button
    Friend WithEvents Frame4 As System.Windows.Forms.GroupBox
    Friend WithEvents txtBot As System.Windows.Forms.TextBox
    Friend WithEvents txtRight As System.Windows.Forms.TextBox
    Friend WithEvents txtLeft As System.Windows.Forms.TextBox
    Friend WithEvents txtTop As System.Windows.Forms.TextBox
    Friend WithEvents _lbldrgUnits_6 As System.Windows.Forms.Label
    Friend WithEvents _lbldrgUnits_7 As System.Windows.Forms.Label
    Friend WithEvents _lbldrgUnits_8 As System.Windows.Forms.Label
    Friend WithEvents _lbldrgUnits_9 As System.Windows.Forms.Label
    Friend WithEvents _Label1_0 As System.Windows.Forms.Label
    Friend WithEvents _Label1_1 As System.Windows.Forms.Label
    Friend WithEvents _Label1_2 As System.Windows.Forms.Label
    Friend WithEvents _Label1_3 As System.Windows.Forms.Label
    Friend WithEvents fraOrientation As System.Windows.Forms.GroupBox
    Friend WithEvents optLandscape As System.Windows.Forms.RadioButton
    Friend WithEvents optPortrait As System.Windows.Forms.RadioButton
    Friend WithEvents fraPaper As System.Windows.Forms.GroupBox
    Friend WithEvents cboPaperSource As System.Windows.Forms.ComboBox
    Friend WithEvents cboPaperSize As System.Windows.Forms.ComboBox
    Friend WithEvents _lb_5 As System.Windows.Forms.Label
    Friend WithEvents _lb_6 As System.Windows.Forms.Label
    Friend WithEvents fraDrawings As System.Windows.Forms.GroupBox
    Friend WithEvents picPreview As System.Windows.Forms.PictureBox
    Friend WithEvents fraPrinter As System.Windows.Forms.GroupBox
    Friend WithEvents cboPrinter As System.Windows.Forms.ComboBox
    Friend WithEvents _lb_0 As System.Windows.Forms.Label
    Public WithEvents picLandscape As System.Windows.Forms.PictureBox
    Public WithEvents picPortrait As System.Windows.Forms.PictureBox
    Friend WithEvents hlpMain As System.Windows.Forms.HelpProvider
    Friend WithEvents lblTables As System.Windows.Forms.Label
End Class
