''' <summary>
''' Shows an input error message in a small popup placed next to an input point and closed by a
''' click, Escape or Enter. Callers set the text with SetErrorMessage and the position with
''' SetFormLocation before the form loads, because the Load handler reads both and throws if the
''' label text is blank.
''' </summary>
Public Class fInputError

    Private m_TxtPt As Point
    Private m_TxtPtLeft As Point

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal model As cModel)
        MyBase.New(model)
        InitializeComponent()
    End Sub

    Private Sub InputErrorForm_Click(sender As Object, e As EventArgs) Handles Me.Click
        Me.Close()
    End Sub

    Protected Overrides Sub Me_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If Asc(e.KeyChar) = Keys.Escape Then
            Me.Close()
        End If
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            Me.Close()
        End If
    End Sub
    Private Sub InputErrorForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim nWorkingAreaWidth As Int32
        Me.CenterForm(True, False)
        Me.HelpButton = False
        If Trim(Label1.Text) = "" Then
            Throw New cException(cException.eType.Program, "Error message not set in label")
        End If
        ' Widens the form so the whole label fits in the client area, with a small DPI-scaled
        ' margin.
        If Label1.Width > Me.ClientRectangle.Width Then
            Me.Width = Me.Width - Me.ClientRectangle.Width + Label1.Width + CInt(3 * dpiScaleX)
        End If
        ' Subtracting the current client height keeps the border and title size, so the client
        ' height becomes 1.25 times the label height.
        Me.Height = Me.Height - Me.ClientSize.Height + 1.25 * Label1.Height
        Me.Left = m_TxtPt.X
        Me.Top = m_TxtPt.Y
        nWorkingAreaWidth = Screen.PrimaryScreen.WorkingArea.Width
        ' If the popup would run past the right edge of the primary screen's working area, it is
        ' moved so its right edge sits at the second point instead.
        If (Me.Left + Me.Width) > nWorkingAreaWidth Then
            Me.Left = m_TxtPtLeft.X - Me.Width
        End If
        Me.Visible = True
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        Me.Close()
    End Sub

    Public Sub SetFormLocation(TxtPt As Point, TxtPtLeft As Point)
        m_TxtPt = TxtPt
        m_TxtPtLeft = TxtPtLeft
    End Sub
    Public Sub SetErrorMessage(InputErrMsg As String)
        Me.Label1.Text = InputErrMsg
    End Sub
End Class
