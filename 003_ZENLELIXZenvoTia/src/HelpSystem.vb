' Opens one help viewer window on a topic chosen by an integer help ID, replacing any viewer that
' is already open. The module function just forwards to the one-argument shared method. Both
' overloads close and dispose the previous viewer, then build a new one that is given the help
' file name. They show it, look up the topic text for the ID and ask the viewer to display that
' topic. The shared position fields are filled while a viewer is closing, so from the second
' opening on, the new window is moved to where the last one was closed.
Option Strict On
Option Explicit On
Imports System.Windows.Forms

Module modHelpViewer
    Friend Function OnLineURL(ByVal inID As Integer) As Boolean

        Return HelpSystem.OnLineURL(inID)

    End Function
End Module

Public Class HelpSystem
    ''' <summary>
    ''' Declared WithEvents so that the FormClosing and FormClosed handlers at the end of the class
    ''' run for whichever viewer the field currently holds.
    ''' </summary>
    Private Shared WithEvents HTMLHelpForm As ZenleLixHtmlHelpViewer.Viewer3
    Private Shared HelpID2HelpString() As String
    Private Shared PreviousLeft As Integer
    Private Shared PreViousTop As Integer
    ''' <summary>
    ''' Stays True until the first viewer starts closing; until then PreviousLeft and PreViousTop
    ''' hold nothing useful.
    ''' </summary>
    Private Shared FirstTime As Boolean = True

    Public Shared Function OnLineURL(ByVal inID As Integer) As Boolean
        If HTMLHelpForm IsNot Nothing Then
            ' Close raises FormClosing, which saves the window position, and FormClosed, which
            ' sets this field to Nothing; any exception from the Dispose that follows is ignored.
            HTMLHelpForm.Close()
            Try
                HTMLHelpForm.Dispose()
            Catch ex As Exception
            End Try
        End If

        Dim ArgList(0) As String
        ' The viewer gets a single argument: the help file name supplied by the program control.
        ArgList(0) = xApplication.ProgramControl.GetHelpFileName()

        HTMLHelpForm = New ZenleLixHtmlHelpViewer.Viewer3
        HTMLHelpForm.ShowInTaskbar = True
        HTMLHelpForm.ArgumentList = ArgList

        Dim MyResult As Boolean = False

        HTMLHelpForm.Show()
        HTMLHelpForm.Focus()

        ' Where the window first appeared after Show; this is used only on the very first opening.
        Dim myLeft As Integer = HTMLHelpForm.Left
        Dim myTop As Integer = HTMLHelpForm.Top

        Try
            ' Any exception from the topic lookup or search skips the repositioning as well and
            ' leaves the result False.
            Dim s As String = xApplication.ProgramControl.FillHelpID2HelpString(inID)
            MyResult = HTMLHelpForm.SearchTopicPageAndShow(s)

            ' Example: if the last viewer was closed at Left 200, Top 120, the new one is moved to
            ' 200, 120 whatever position Show gave it.
            If FirstTime = True Then
                HTMLHelpForm.Left = myLeft
                HTMLHelpForm.Top = myTop
            Else
                HTMLHelpForm.Left = PreviousLeft
                HTMLHelpForm.Top = PreViousTop
            End If

            HTMLHelpForm.Focus()
        Catch ex As Exception
        End Try

        Return MyResult

    End Function


    ''' <summary>
    ''' Same steps as the overload above, except that Show(InMdiForm) makes the given form the owner
    ''' of the viewer window.
    ''' </summary>
    Public Shared Function OnLineURL(ByVal inID As Integer, ByVal InMdiForm As System.Windows.Forms.Form) As Boolean
        If HTMLHelpForm IsNot Nothing Then
            HTMLHelpForm.Close()
            Try
                HTMLHelpForm.Dispose()
            Catch ex As Exception
            End Try
        End If

        Dim ArgList(0) As String
        ArgList(0) = xApplication.ProgramControl.GetHelpFileName()

        HTMLHelpForm = New ZenleLixHtmlHelpViewer.Viewer3
        HTMLHelpForm.ShowInTaskbar = True
        HTMLHelpForm.ArgumentList = ArgList

        Dim MyResult As Boolean = False

        HTMLHelpForm.Show(InMdiForm)
        HTMLHelpForm.Focus()

        Dim myLeft As Integer = HTMLHelpForm.Left
        Dim myTop As Integer = HTMLHelpForm.Top

        Try
            Dim s As String = xApplication.ProgramControl.FillHelpID2HelpString(inID)
            MyResult = HTMLHelpForm.SearchTopicPageAndShow(s)

            If FirstTime = True Then
                HTMLHelpForm.Left = myLeft
                HTMLHelpForm.Top = myTop
            Else
                HTMLHelpForm.Left = PreviousLeft
                HTMLHelpForm.Top = PreViousTop
            End If

            HTMLHelpForm.Focus()
        Catch ex As Exception
        End Try

        Return MyResult

    End Function

    Public Shared Sub HTMLHelpForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles HTMLHelpForm.FormClosed
        HTMLHelpForm = Nothing
    End Sub
    ''' <summary>
    ''' Runs before FormClosed clears the field, so the form's last position can still be read here
    ''' and reused by the next OnLineURL call.
    ''' </summary>
    Private Shared Sub HTMLHelpForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles HTMLHelpForm.FormClosing
        FirstTime = False
        PreviousLeft = HTMLHelpForm.Left
        PreViousTop = HTMLHelpForm.Top
    End Sub

End Class
