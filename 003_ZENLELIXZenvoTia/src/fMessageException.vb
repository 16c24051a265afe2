''' <summary>A post developmental exception form</summary>
Public Class fMessageException
    Inherits fMessages

    ''' <summary>
    ''' Set by the caller before the form is shown. A Nothing value leaves the text box empty.
    ''' </summary>
    Public ExceptionMessage As String

  Sub New(ByVal model As cModel)
    MyBase.New(model)

  End Sub
  ''' <summary>Form load sets up the text and hides the message menus</summary>
  Private Sub Me_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' Form.text
        Me.Text = xProject.ProgramName & Space(1) & "Developer Exception"
        ' The menus are hidden because no message collection stands behind this form.
        mnuErrors.Visible = False
        mnuWarnings.Visible = False
        mnuInfos.Visible = False

    End Sub

    ''' <summary>Not performed for an exceptions form</summary>
    Protected Overrides Sub CountMessages()
        'nothing to do here, no message collection in an exception form
    End Sub

    ''' <summary>Fill the RichTextBox with the exception message</summary>
    Protected Overrides Sub FillMessagesRTF()
        RichTextBox1.Text = ExceptionMessage

    End Sub

    ''' <summary>Save the file out</summary>
    Protected Overrides Sub SaveFile()
        Dim SaveFileDialog1 As New SaveFileDialog
        SaveFileDialog1.DefaultExt = "txt"
        SaveFileDialog1.Title = "Save File As"
        SaveFileDialog1.Filter = "Text File (*.txt)|*.txt|All files (*.*)|*.*"
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try
                ' Overwrites an existing file, and the dialog's overwrite prompt is the only guard
                ' against that.
                Using sw As New IO.StreamWriter(SaveFileDialog1.FileName)
                    sw.Write(RichTextBox1.Text)
                End Using
            Catch ex As Exception
                ' Any write failure shows only the generic save error, and the exception text is
                ' dropped.
                cPgmMsgBox.Msg(cPgmMsgBox.eMsg.ErrorSavingFile, _
                MsgBoxStyle.Exclamation, "", False)
            End Try

        End If
    End Sub

End Class
