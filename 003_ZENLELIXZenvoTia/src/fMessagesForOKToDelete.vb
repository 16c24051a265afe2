Imports ZENLELIX.ZENLELIXGlobal

''' <summary>
''' Message dialog that lists only the informational messages, used to say which items could not be
''' deleted.
''' </summary>
Public Class fMessagesForOKToDelete
    Inherits fMessages

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)


    End Sub

    'make sure no menues are visible for ok to delete forms
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mnuErrors.Visible = False
        mnuWarnings.Visible = False
        mnuInfos.Visible = False

    End Sub

    ''' <summary>
    ''' Rebuilds the text as a header followed by a numbered list of the alive, non-blank
    ''' cMessageInfo messages. Errors and warnings never appear. Numbering starts at 1 and is
    ''' written back to each message's ItemNumber, so those numbers match this list.
    ''' </summary>
    Protected Overrides Sub FillMessagesRTF()

        Dim txt As String
        Dim lineNumber As Integer = 0
        Dim RTF As New System.Text.StringBuilder

        SetScreenMousePointer(Cursors.WaitCursor)

        RichTextBox1.Visible = False
        RichTextBox1.Clear()

        '***************************************************
        'Start the RTF output string
        '***************************************************
        RTF.Append("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Microsoft Sans Serif;}}" & vbLf)
        RTF.Append("\viewkind4\uc1\pard\lang1033\f0\fs17")

        '***************************************************
        'Print a message header and subheader
        '***************************************************
        txt = "Can not delete some items:"
        Dim tabTxt As System.Text.StringBuilder = ReplaceLineFeeds(txt)

        ' The two \par marks end the header and leave one blank line before the first item.
        RTF.Append(tabTxt.ToString & "\" & "par" & "\" & "par ")


        '***************************************************
        'Loop through the message collection
        '***************************************************
        If (Model IsNot Nothing) Then


            For Each message As cMessage In Model.Messages

                'If the message is alive and has text then add it to the list
                If message.Alive And _
                    Trim(message.Message) <> "" AndAlso _
                    TypeOf message Is cMessageInfo Then

                    'Increment the message number
                    lineNumber += 1

                    'Set the message item number
                    message.ItemNumber = lineNumber

                    'Get the string for the message
                    tabTxt = ReplaceLineFeeds(CStr(message.ItemNumber) & "." & Space(1) & EscapeRtf(message.Message))

                    'Add the message to the output
                    RTF.Append(tabTxt.ToString & "\" & "par ")

                End If
            Next

        End If

        '***************************************************
        'End the RTF output string
        '***************************************************
        RichTextBox1.Rtf = RTF.ToString
        RichTextBox1.Visible = True
        ' Puts the caret at the start so the list opens scrolled to the top.
        RichTextBox1.Select(0, 0)

        SetScreenMousePointer(Cursors.Default)

    End Sub

End Class
