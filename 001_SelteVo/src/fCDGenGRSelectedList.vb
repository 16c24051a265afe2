Option Compare Text

''' <summary>
''' Lists graphic objects (class and caption) so the user can pick one of several that lie under
''' the cursor.
''' </summary>
Public Class fCDGenGRSelectedList
    Inherits Form

    Private WithEvents lstObjects As New ListBox
    Private WithEvents btnOK As New Button
    Private btnCancel As New Button
    Private myObjs As cGraphicObjects

    Public Sub New()
        Me.Text = " Select Object"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(280, 230)
        lstObjects.SetBounds(8, 8, 264, 180)
        btnOK.Text = "OK"
        btnOK.SetBounds(116, 196, 75, 26)
        btnCancel.Text = "Cancel"
        btnCancel.SetBounds(197, 196, 75, 26)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {lstObjects, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub
    ''' <summary>
    ''' Shows the list and returns the object chosen, or Nothing when cancelled.
    ''' </summary>
    Public Function PickObject(ByVal inObjs As cGraphicObjects) As cGraphicObject
        myObjs = inObjs
        lstObjects.Items.Clear()
        For I As Integer = 0 To inObjs.Count - 1
            lstObjects.Items.Add((I + 1).ToString & ". " & inObjs(I).ClassName & " " & inObjs(I).Caption)
        Next
        If inObjs.Count > 0 Then lstObjects.SelectedIndex = 0
        If Me.ShowDialog() <> DialogResult.OK OrElse lstObjects.SelectedIndex < 0 Then Return Nothing
        Return inObjs(lstObjects.SelectedIndex)
    End Function
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click, lstObjects.DoubleClick
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
