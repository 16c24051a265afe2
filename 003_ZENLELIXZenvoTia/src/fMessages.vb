' Shows the model's live messages (errors, warnings and infos) as RTF built in code, lets the user
' hide each kind, saves the text to a file and prints it across pages, and opens a detail dialog
' when a linked heading is clicked. CountMessages runs once at load and can switch off and disable
' the menu of a kind with no messages. FillMessagesRTF rebuilds the whole text on every toggle and
' renumbers each shown message through ItemNumber. The link handler parses a kind and number from
' the clicked text and matches them against those numbers, so it relies on the latest fill.
' PrintMe resets the print state that the PrintPage handler then uses up page by page.
Imports System.Text
Imports System.Drawing.Printing

Public Class fMessages

#Region "Constructor"

	Public Sub New(ByVal model As cModel)
		MyBase.New(model)
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

#End Region

#Region "Me as a Form"

	Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		CenterForm(False, False)
		Me.mnuFile.Text = "File" & Space(10)
		' Moving both buttons far off to the left keeps them on the form but out of view.
		Me.cmdOK.Left = -10000
		Me.cmdCancel.Left = -10000

		' Must run before the SetOptionImage calls and the fill, because it can clear the show
		' flags for kinds that have no messages.
		CountMessages()
		SetOptionImage(Me.mnuErrors, m_ShowErrors)
		SetOptionImage(Me.mnuWarnings, m_ShowWarnings)
		SetOptionImage(Me.mnuInfos, m_ShowInfos)

		FillMessagesRTF()

	End Sub

	Private Sub Me_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
		' The group box follows the form size minus fixed margins scaled for DPI. With dpiScaleX
		' 1.5 and a form 800 wide, CInt(52.5) rounds to 52, so the box is 748 wide and the text
		' box is 748 - 60 = 688.
		Me.GroupBox1.Width = Me.Width - CInt(35 * dpiScaleX)
		Me.RichTextBox1.Width = Me.GroupBox1.Width - CInt(40 * dpiScaleX)

		Me.GroupBox1.Height = Me.Height - CInt(72 * dpiScaleY)
		Me.RichTextBox1.Height = Me.GroupBox1.Height - CInt(46 * dpiScaleY)
	End Sub

#End Region

#Region "Form Ok and Cancel"

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' OK and Cancel both clear the model's message list, so closing the form either way throws
		' the messages away.
		If Not Me.Model Is Nothing Then
			If Not Me.Model.Messages Is Nothing Then
				Me.Model.Messages.Clear()
			End If
		End If
		Me.DoFormOK()
	End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		If Not Me.Model Is Nothing Then
			If Not Me.Model.Messages Is Nothing Then
				Me.Model.Messages.Clear()
			End If
		End If
		Me.DoFormCancelled()
	End Sub

#End Region

#Region "File menu"

	Private Sub mnuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click
		Me.SaveFile()
	End Sub

	Private Sub mnuFilePrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFilePrint.Click
		PrintMe()
	End Sub

	Protected Overridable Sub SaveFile()
		Dim saveDlg As New SaveFileDialog

		saveDlg.DefaultExt = "rtf"
		saveDlg.Title = "Save File As"
		saveDlg.Filter = "Rich Text File (*.rtf)|*.rtf|Regular Text File (*.txt)|*.txt|All files (*.*)|*.*"

		If saveDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
			Try
				Using file As New IO.StreamWriter(saveDlg.FileName)
				' Compares the last three characters of the name without regard to case, so
				' "log.RTF" gets RTF markup while "log.txt" or any other ending gets plain text; a
				' failed write shows the save-error box.
				If StrComp(saveDlg.FileName.Substring(saveDlg.FileName.Length - 3, 3), "rtf", CompareMethod.Text) = 0 Then
					file.Write(Me.RichTextBox1.Rtf)
				Else
					file.Write(Me.RichTextBox1.Text)
				End If
				End Using
			Catch ex As Exception
				cPgmMsgBox.Msg(cPgmMsgBox.eMsg.ErrorSavingFile, MsgBoxStyle.Exclamation, "", False)
			End Try
		End If

	End Sub

	Private Sub mnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
		' Exit takes the cancel path, so it also clears the messages.
		Me.cmdCancel_Click(Nothing, Nothing)
	End Sub

#End Region

#Region "Errors, warnings, infos, and colors"

	''' <summary>
	''' The flags start on, but CountMessages turns off any kind that has no messages.
	''' </summary>
	Private m_ShowErrors As Boolean = True
	Private m_ShowWarnings As Boolean = True
	Private m_ShowInfos As Boolean = True
	''' <summary>
	''' These captions must match the heading words that FillMessagesRTF writes, because the link
	''' handler looks them up with spaces changed to underscores.
	''' </summary>
	Private m_ErrorText As String = "Error Message"
	Private m_WarningText As String = "Warning Message"
	Private m_InfoText As String = "Informational Message"
	''' <summary>
	''' Text still left to print and the last page number printed; PrintMe sets both and PrintPage
	''' uses them.
	''' </summary>
	Private m_StringToPrint As String
	Private m_PageNumber As Integer
	Private myTypeString As String

	Private Sub mnuErrors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuErrors.Click
		Me.m_ShowErrors = Not Me.m_ShowErrors
		SetOptionImage(Me.mnuErrors, m_ShowErrors)
		Me.FillMessagesRTF()
	End Sub

	Private Sub mnuWarnings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWarnings.Click
		Me.m_ShowWarnings = Not Me.m_ShowWarnings
		SetOptionImage(Me.mnuWarnings, m_ShowWarnings)
		Me.FillMessagesRTF()

	End Sub

	Private Sub mnuInfos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInfos.Click
		Me.m_ShowInfos = Not Me.m_ShowInfos
		SetOptionImage(Me.mnuInfos, m_ShowInfos)
		Me.FillMessagesRTF()
	End Sub

	Private Sub SetOptionImage(ByVal mnuItem As ToolStripMenuItem, ByVal ShowItem As Boolean)
		If ShowItem Then
			mnuItem.Image = My.Resources.miCheckBox16
		Else
			' A blank 16x16 bitmap keeps the image slot the same size when the check mark is
			' removed.
			mnuItem.Image = New System.Drawing.Bitmap(16, 16)
		End If
	End Sub

	''' <summary>
	''' Counts only live messages, including those whose text is blank, which FillMessagesRTF does
	''' not show.
	''' </summary>
	Protected Overridable Sub CountMessages()
		Dim errCount As Integer = 0
		Dim infCount As Integer
		Dim warCount As Integer = 0

		infCount = 0

		If Not Me.Model Is Nothing Then
			For Each msg As cMessage In Me.Model.Messages
				If msg.Alive Then
					If TypeOf msg Is cMessageError Then
						errCount += 1
					ElseIf TypeOf msg Is cMessageWarning Then
						warCount += 1
					ElseIf TypeOf msg Is cMessageInfo Then
						infCount += 1
					End If
				End If
			Next msg
		End If

		Me.mnuErrors.Text = "Show Errors" & Space(1) & "(" & errCount & ")"
		' The menu is never enabled again, since this runs only at load.
		If errCount = 0 Then
			Me.m_ShowErrors = False
			Me.mnuErrors.Enabled = False
		End If

		Me.mnuWarnings.Text = "Show warnings" & Space(1) & "(" & warCount & ")"
		If warCount = 0 Then
			Me.m_ShowWarnings = False
			Me.mnuWarnings.Enabled = False
		End If

		Me.mnuInfos.Text = "Show infos" & Space(1) & "(" & infCount & ")"
		If infCount = 0 Then
			Me.m_ShowInfos = False
			Me.mnuInfos.Enabled = False
		End If
	End Sub

	Public Sub UpdateMessages()
		Me.FillMessagesRTF()
	End Sub

	Protected Overridable Sub FillMessagesRTF()

		Dim errCount As Integer = 0
		Dim warCount As Integer = 0
		Dim infCount As Integer
		Dim msgText As String

		infCount = 0
		msgText = ""

		Dim infosString As New StringBuilder

		SetScreenMousePointer(Cursors.WaitCursor)
		' The box is hidden while its text is replaced, then shown again with the caret set to the
		' start.
		Me.RichTextBox1.Visible = False
		Me.RichTextBox1.Clear()

		' The header sets one font; fs17 is a size in half-points, which gives 8.5 pt.
		infosString.Append("{\rtf1\ansi\ansicpg1252\deff0{\fonttbl{\f0\fnil\fcharset0 Microsoft Sans Serif;}}" & ControlChars.Lf)
		infosString.Append("\viewkind4\uc1\pard\lang1033\f0\fs17")

		'Number of errors, warnings, and infos

		If Not Me.Model Is Nothing Then
			For Each msg As cMessage In Me.Model.Messages
				' Messages that are not live, or whose text is only whitespace, are skipped and
				' keep their old ItemNumber.
				If msg.Alive And (Not Trim(msg.Message) = "") Then
					If TypeOf msg Is cMessageError Then
						' Hidden kinds are skipped before their counter goes up, so shown messages
						' of each kind are numbered 1, 2, 3 in list order.
						If Not Me.m_ShowErrors Then Continue For
						errCount += 1
						msgText = "Error Message" & Space(1) & errCount
						msg.ItemNumber = errCount
					ElseIf TypeOf msg Is cMessageWarning Then
						If Not Me.m_ShowWarnings Then Continue For
						warCount += 1
						msgText = "Warning Message" & Space(1) & warCount
						msg.ItemNumber = warCount
					ElseIf TypeOf msg Is cMessageInfo Then
						If Not Me.m_ShowInfos Then Continue For
						infCount += 1
						msgText = "Informational Message" & Space(1) & infCount
						msg.ItemNumber = infCount
					End If

					' Only messages tied to a cModelBase item get a heading the user can click;
					' the others get a bold heading.
					If TypeOf msg.ItemObject Is cModelBase Then
						msgText = Me.HyperLinkItem(msgText)
					Else
						msgText = Me.BoldItem(msgText)
					End If

					infosString.Append(msgText)

					' Escaping comes first; done after the line-feed step, it would double the
					' backslash of each added \par.
					Dim sb As Text.StringBuilder = Me.ReplaceLineFeeds(Me.EscapeRtf(msg.Message))

					infosString.Append(sb.ToString & "\par\par ")

				End If

			Next msg
		End If

		Me.RichTextBox1.Rtf = infosString.ToString
		Me.RichTextBox1.Visible = True
		Me.RichTextBox1.Select(0, 0)
		SetScreenMousePointer(Cursors.Default)
	End Sub

	''' <summary>
	''' Keeps each LF and adds "\par " plus an LF after it, because RTF ignores a bare line feed.
	''' For "a" LF "b", InStr finds 2, so it appends "a" LF "\par " LF, moves start to 3, finds no
	''' more LFs and appends "b".
	''' </summary>
	Protected Function ReplaceLineFeeds(ByVal msg As String) As System.Text.StringBuilder
		Dim start As Integer = 1
		Dim end_Renamed As Integer

		Dim sb As New Text.StringBuilder

		Do
			end_Renamed = InStr(start, msg, vbLf)
			If end_Renamed = 0 Then
				sb.Append(msg.Substring(start - 1, msg.Length - start + 1))
				Exit Do
			Else
				sb.Append(msg.Substring(start - 1, end_Renamed - start + 1))
				sb.Append("\par " & vbLf)
			End If
			start = end_Renamed + 1
		Loop

		Return sb
	End Function

	Protected Function EscapeRtf(ByVal text As String) As String
		Dim sb As New StringBuilder
		For Each c As Char In text
			Dim code As Integer = AscW(c)
			If c = "\"c OrElse c = "{"c OrElse c = "}"c Then
				sb.Append("\"c).Append(c)
			ElseIf code > 127 Then
				If code > 32767 Then code -= 65536
				sb.Append("\u").Append(code.ToString).Append("?")
			Else
				sb.Append(c)
			End If
		Next
		Return sb.ToString
	End Function

	Private Function HyperLinkItem(ByVal msg As String) As String

		Return "\v file://\v0" & "\b " & msg.Replace(" ", "_") & "\b0" & "\par "

	End Function

	Private Function BoldItem(ByVal msg As String) As String

		Return "\b " & msg & "\b0" & "\par "

	End Function

	Private Sub RichTextBox1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles RichTextBox1.LinkClicked

		Dim errorTextNoSpaces As String = Me.m_ErrorText.Replace(" ", "_")
		Dim warningTextNoSpaces As String = Me.m_WarningText.Replace(" ", "_")
		Dim infoTextNoSpaces As String = Me.m_InfoText.Replace(" ", "_")
		Dim msgItemNum As Integer = 0
		Dim msgType As Type

		If InStr(e.LinkText, errorTextNoSpaces, vbTextCompare) > 0 Then
			msgType = GetType(cMessageError)
		ElseIf InStr(e.LinkText, warningTextNoSpaces, vbTextCompare) > 0 Then
			msgType = GetType(cMessageWarning)
		ElseIf InStr(e.LinkText, infoTextNoSpaces, vbTextCompare) > 0 Then
			msgType = GetType(cMessageInfo)
		Else
			Exit Sub
		End If

		For i As Integer = e.LinkText.Length To 1 Step -1
			If e.LinkText.Substring(i - 1, 1) = "_" Then
				msgItemNum = CInt(e.LinkText.Substring(i, e.LinkText.Length - i))
				Exit For
			End If
		Next

		If msgItemNum <= 0 Then Exit Sub

		If Not Me.Model Is Nothing Then
			For Each cm As cMessage In Me.Model.Messages
				' Equals on the exact type means a subclass of the kind does not match. Each
				' message that matches opens its own modal fMessageObject, which is disposed once
				' it closes.
				If cm.ItemNumber = msgItemNum AndAlso cm.GetType.Equals(msgType) Then
					If cm.ItemObject Is Nothing = False AndAlso TypeOf (cm.ItemObject) Is cModelBase Then
						Dim gob As cGeometricObjectBase = TryCast(cm.ItemObject, cGeometricObjectBase)
						If gob IsNot Nothing Then
							MsgBox("ToDo:  Blink object " & gob.Name & " now!")
						End If

						Dim lCoverInfoForm As New fMessageObject(Me.Model, cm)
						lCoverInfoForm.ShowIcon = False
						lCoverInfoForm.ShowDialog()
						lCoverInfoForm.Dispose()
					End If
				End If
			Next cm
		End If
	End Sub

#End Region

#Region "Print"

	''' <summary>
	''' Only the plain text is printed, without RTF formatting. The page counter is reset before
	''' Print starts raising PrintPage.
	''' </summary>
	Private Sub PrintMe()
		Dim myPrintDialog As New PrintDialog()
		myPrintDialog.Document = Me.PrintDocument1
		If myPrintDialog.ShowDialog() = DialogResult.OK Then
			m_PageNumber = 0
			m_StringToPrint = Me.RichTextBox1.Text
			Me.PrintDocument1.Print()
		End If
	End Sub

	Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles PrintDocument1.PrintPage
		Dim charsFitted As Integer
		Dim linesFilled As Integer
		Dim textFont As Font = Me.RichTextBox1.Font
		Dim rectF As RectangleF
		Dim rectPageNumber As RectangleF
		Dim sizeF As SizeF
		Dim stringToPrintWithCurrentFont As String
		Dim stringFormat As New StringFormat()

		stringFormat.Trimming = StringTrimming.Word

		' One text line is taken off the height used for fitting, so the fitted text leaves room
		' at the bottom of the margin area.
		sizeF = New SizeF(e.MarginBounds.Width, e.MarginBounds.Height - textFont.GetHeight(e.Graphics))
		e.Graphics.MeasureString(m_StringToPrint, textFont, sizeF, stringFormat, charsFitted, linesFilled)
		stringToPrintWithCurrentFont = m_StringToPrint.Substring(0, charsFitted)
		rectF = New RectangleF(e.MarginBounds.Left, e.MarginBounds.Top, e.MarginBounds.Width, e.MarginBounds.Height)
		e.Graphics.DrawString(stringToPrintWithCurrentFont, textFont, Brushes.Black, rectF, stringFormat)

		' The page number goes 10 units below the bottom margin. It is centered only because
		' Alignment is set after the body has been drawn.
		rectPageNumber = New RectangleF(e.MarginBounds.Left, e.MarginBounds.Bottom + 10, e.MarginBounds.Width, 20)
		m_PageNumber += 1
		stringFormat.Alignment = StringAlignment.Center
		e.Graphics.DrawString(CStr(m_PageNumber), textFont, Brushes.Black, rectPageNumber, stringFormat)

		' The text that did not fit carries over to the next page.
		If charsFitted < m_StringToPrint.Length Then
			m_StringToPrint = m_StringToPrint.Substring(charsFitted)
			e.HasMorePages = True
		Else
			e.HasMorePages = False
		End If

	End Sub

#End Region

	''' <summary>
	''' Reuses an open fMessages whose caption matches exactly and case-sensitively, setting
	''' needToShow to False. Otherwise it returns a new form for xApplication.ObjectModel and sets
	''' needToShow to True so the caller shows it.
	''' </summary>
	Public Shared Function GetForm(ByRef needToShow As Boolean, ByVal formTextNotTranslated As String) As fMessages
		For Each frm As Form In Application.OpenForms
			If TypeOf frm Is fMessages Then
				Dim cForm As fMessages = DirectCast(frm, fMessages)
				If String.Compare(cForm.Text, formTextNotTranslated) = 0 Then
					needToShow = False
					Return cForm
				End If
			End If
		Next frm
		Dim newForm As New fMessages(xApplication.ObjectModel)
		needToShow = True
		Return newForm
	End Function

End Class
