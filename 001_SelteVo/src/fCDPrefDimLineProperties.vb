Option Compare Text

''' <summary>
''' Edits dimension line properties: line colour and width, text size and colour, and the two
''' arrow heads. DimLineProps is read when the form opens and holds the result after OK.
''' </summary>
Public Class fCDPrefDimLineProperties
    Inherits Form

    ''' <summary>
    ''' myProps keeps the structure assigned through DimLineProps; btnOK_Click overwrites only the
    ''' fields this form shows, so the other values pass through unchanged.
    ''' </summary>
    Private myProps As sDimLineProps
    ''' <summary>
    ''' Starts as Cancel so that closing the window by its box or Esc reports Cancel; only
    ''' btnOK_Click sets OK.
    ''' </summary>
    Private myResponse As UserResponseTypes = UserResponseTypes.Cancel
    Private WithEvents btnLineColor As New Button
    Private numLineWidth As New NumericUpDown
    Private WithEvents btnTextColor As New Button
    Private numTextSize As New NumericUpDown
    Private cboArrow1 As New ComboBox
    Private cboArrow2 As New ComboBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    Public Sub New()
        Me.Text = " Dimension Line Properties"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(300, 230)
        Dim Y As Integer = 10
        ' Each row pairs a label text with its control, 30 pixels apart from Y = 10; the sixth row
        ' ends at 10 + 5 * 30 + 24 = 184, above the buttons at 196.
        For Each Row As Object() In New Object() {New Object() {"Line colour", btnLineColor}, New Object() {"Line width", numLineWidth},
                                                   New Object() {"Text colour", btnTextColor}, New Object() {"Text size", numTextSize},
                                                   New Object() {"Start arrow", cboArrow1}, New Object() {"End arrow", cboArrow2}}
            Dim L As New Label With {.Text = CStr(Row(0)), .AutoSize = True, .Location = New Point(10, Y + 4)}
            Dim C As Control = CType(Row(1), Control)
            C.SetBounds(100, Y, 180, 24)
            Me.Controls.Add(L)
            Me.Controls.Add(C)
            Y += 30
        Next
        ' The limits are set here, before any DimLineProps assignment, because the setter clamps
        ' incoming values to them.
        numLineWidth.DecimalPlaces = 1
        numLineWidth.Minimum = 0.1D
        numLineWidth.Maximum = 20
        numTextSize.DecimalPlaces = 1
        numTextSize.Minimum = 1
        numTextSize.Maximum = 200
        For Each C As ComboBox In New ComboBox() {cboArrow1, cboArrow2}
            C.DropDownStyle = ComboBoxStyle.DropDownList
            ' Both lists hold the enum names, so the setter can select by HeadType.ToString and
            ' ReadArrow can parse the chosen name back.
            C.Items.AddRange([Enum].GetNames(GetType(ArrowHeadTypes)))
        Next
        btnOK.Text = "OK"
        btnOK.SetBounds(124, 196, 75, 26)
        btnCancel.Text = "Cancel"
        btnCancel.SetBounds(205, 196, 75, 26)
        Me.Controls.AddRange(New Control() {btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    Public Property DimLineProps As sDimLineProps
        Get
            Return myProps
        End Get
        Set(value As sDimLineProps)
            myProps = value
            btnLineColor.BackColor = value.DrawProps.LineColor
            ' NumericUpDown.Value throws outside Minimum..Maximum, so the width is clamped first:
            ' a width of 0 shows as 0.1 and 25 shows as 20, and OK then writes back the clamped
            ' value.
            numLineWidth.Value = CDec(Math.Max(numLineWidth.Minimum, Math.Min(numLineWidth.Maximum, CDec(value.DrawProps.LineWidth))))
            btnTextColor.BackColor = value.TextProps.Color
            numTextSize.Value = CDec(Math.Max(numTextSize.Minimum, Math.Min(numTextSize.Maximum, CDec(value.TextProps.Size))))
            ' The item is found by the enum name's text, which matches the names added in the
            ' constructor.
            cboArrow1.SelectedItem = value.Arrow1.HeadType.ToString
            cboArrow2.SelectedItem = value.Arrow2.HeadType.ToString
        End Set
    End Property
    Public Function UserResponse() As UserResponseTypes
        Return myResponse
    End Function

    ''' <summary>
    ''' One handler serves both colour buttons; until OK copies it, the button's BackColor is the
    ''' only place the picked colour is kept.
    ''' </summary>
    Private Sub PickColor(ByVal sender As Object, ByVal e As EventArgs) Handles btnLineColor.Click, btnTextColor.Click
        Dim B As Button = CType(sender, Button)
        Using D As New ColorDialog With {.Color = B.BackColor}
            If D.ShowDialog(Me) = DialogResult.OK Then B.BackColor = D.Color
        End Using
    End Sub
    ''' <summary>
    ''' A head type changed from None gets the standard arrow sizes.
    ''' </summary>
    Private Shared Function ReadArrow(ByVal inOld As sArrowHead, ByVal inBox As ComboBox) As sArrowHead
        ' With nothing selected, the old head comes back unchanged.
        If inBox.SelectedItem Is Nothing Then Return inOld
        Dim T As ArrowHeadTypes = CType([Enum].Parse(GetType(ArrowHeadTypes), CStr(inBox.SelectedItem)), ArrowHeadTypes)
        ' An unchanged type keeps the old head with all its sizes.
        If T = inOld.HeadType Then Return inOld
        ' Or evaluates both tests; a head that was not alive or had ScaleX 0 is replaced by a new
        ' one built from the type alone.
        If Not inOld.Alive Or inOld.ScaleX = 0 Then Return New sArrowHead(T)
        ' Otherwise the copy keeps the old sizes and only the type changes.
        Dim A As sArrowHead = inOld
        A.HeadType = T
        Return A
    End Function
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        myProps.DrawProps.LineColor = btnLineColor.BackColor
        myProps.DrawProps.LineWidth = CDbl(numLineWidth.Value)
        myProps.TextProps.Color = btnTextColor.BackColor
        myProps.TextProps.Size = CDbl(numTextSize.Value)
        ' The comparison inside ReadArrow is against the heads last assigned through DimLineProps.
        myProps.Arrow1 = ReadArrow(myProps.Arrow1, cboArrow1)
        myProps.Arrow2 = ReadArrow(myProps.Arrow2, cboArrow2)
        ' Close on a modal form makes ShowDialog return Cancel even here, so callers must read
        ' UserResponse for the result.
        myResponse = UserResponseTypes.OK
        Me.Close()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        myResponse = UserResponseTypes.Cancel
        Me.Close()
    End Sub
End Class
