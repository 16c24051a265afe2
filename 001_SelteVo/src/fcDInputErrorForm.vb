''' <summary>
''' Shows InputErrorMessage in Label1 on a form placed at TextPoint, and closes when the form or
''' label is clicked or Esc is pressed. Load reads the three public fields once, so callers set them
''' before showing the form.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class fcDInputErrorForm
    Public InputErrorMessage As String
    Public TextPoint As System.Drawing.Point
    Public TextPtLeft As System.Drawing.Point

    Private Sub InputErrorForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.Click
        Me.Close()
    End Sub

    Private Sub Me_HelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyClass.HelpButtonClicked

    End Sub

    Private Sub InputErrorForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyClass.KeyPress
        ' Esc key was pressed
        If CShort(Asc(e.KeyChar)) = System.Windows.Forms.Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub InputErrorForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.HelpButton = False
        Label1.Text = Me.InputErrorMessage
        If Label1.Width > Me.Width Then
            Me.Width = Label1.Width + 3 * CalvoNex.cAppGR.CurrDpiScaleX
        End If
        ' Adds the border height (Height minus ClientSize.Height) so the client area is 1.25 label
        ' heights, e.g. 25 pixels for a 20-pixel label.
        Me.Height = Me.Height - Me.ClientSize.Height + Label1.Height * 1.25
        Me.Left = Me.TextPoint.X
        Me.Top = TextPoint.Y
        If Me.Left + Me.Width > Screen.PrimaryScreen.WorkingArea.Width Then
            ' Past the screen's right edge, the form's right side is put at TextPtLeft.X instead.
            Me.Left = Me.TextPtLeft.X - Me.Width
        End If
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        Me.Close()
    End Sub
End Class
