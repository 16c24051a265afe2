Option Compare Text

''' <summary>
''' Edits text properties: font, size, bold, italic and colour. TextProps is read when the form
''' opens and holds the result after OK.
''' </summary>
Public Class fCDPrefTextProperties
    Inherits Form

    Private myProps As sTextProperties
    ''' <summary>
    ''' Cancel until btnOK_Click runs, so any other way of closing reports Cancel.
    ''' </summary>
    Private myResponse As UserResponseTypes = UserResponseTypes.Cancel
    Private cboFont As New ComboBox
    Private numSize As New NumericUpDown
    Private chkBold As New CheckBox
    Private chkItalic As New CheckBox
    Private WithEvents btnColor As New Button
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    Public Sub New()
        Me.Text = " Text Properties"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(300, 170)
        Dim Y As Integer = 10
        ' Three rows 30 pixels apart from Y = 10 leave Y at 100 after the loop, the row the Bold
        ' and Italic boxes take below.
        For Each Row As Object() In New Object() {New Object() {"Font", cboFont}, New Object() {"Size", numSize}, New Object() {"Colour", btnColor}}
            Dim L As New Label With {.Text = CStr(Row(0)), .AutoSize = True, .Location = New Point(10, Y + 4)}
            Dim C As Control = CType(Row(1), Control)
            C.SetBounds(80, Y, 200, 24)
            Me.Controls.Add(L)
            Me.Controls.Add(C)
            Y += 30
        Next
        cboFont.DropDownStyle = ComboBoxStyle.DropDownList
        ' Only installed families are listed; the setter adds a missing saved name.
        For Each F As FontFamily In FontFamily.Families
            cboFont.Items.Add(F.Name)
        Next
        numSize.DecimalPlaces = 1
        numSize.Minimum = 1
        numSize.Maximum = 200
        chkBold.Text = "Bold"
        chkBold.SetBounds(80, Y, 80, 24)
        chkItalic.Text = "Italic"
        chkItalic.SetBounds(170, Y, 80, 24)
        btnOK.Text = "OK"
        btnOK.SetBounds(124, 136, 75, 26)
        btnCancel.Text = "Cancel"
        btnCancel.SetBounds(205, 136, 75, 26)
        Me.Controls.AddRange(New Control() {chkBold, chkItalic, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    Public Property TextProps As sTextProperties
        Get
            Return myProps
        End Get
        Set(value As sTextProperties)
            myProps = value
            ' A font name not installed here is appended so it can still be selected and kept on
            ' OK; an empty name adds nothing and leaves no item selected.
            If value.FontName <> "" AndAlso Not cboFont.Items.Contains(value.FontName) Then cboFont.Items.Add(value.FontName)
            cboFont.SelectedItem = value.FontName
            ' Clamped because Value throws outside 1..200: a size of 0.5 shows as 1, and 250 shows
            ' as 200.
            numSize.Value = CDec(Math.Max(numSize.Minimum, Math.Min(numSize.Maximum, CDec(value.Size))))
            chkBold.Checked = value.Bold
            chkItalic.Checked = value.Italic
            btnColor.BackColor = value.Color
        End Set
    End Property
    Public Function UserResponse() As UserResponseTypes
        Return myResponse
    End Function

    Private Sub btnColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnColor.Click
        Using D As New ColorDialog With {.Color = btnColor.BackColor}
            If D.ShowDialog(Me) = DialogResult.OK Then btnColor.BackColor = D.Color
        End Using
    End Sub
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' With no font selected, the FontName that was passed in stays.
        If cboFont.SelectedItem IsNot Nothing Then myProps.FontName = CStr(cboFont.SelectedItem)
        myProps.Size = CDbl(numSize.Value)
        myProps.Bold = chkBold.Checked
        myProps.Italic = chkItalic.Checked
        myProps.Color = btnColor.BackColor
        ' Closing a modal form makes ShowDialog return Cancel, so the caller reads UserResponse
        ' instead.
        myResponse = UserResponseTypes.OK
        Me.Close()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        myResponse = UserResponseTypes.Cancel
        Me.Close()
    End Sub
End Class
