Option Explicit On
Imports System.Drawing

''' <summary>
''' Info icon that, while hovered, shows an owner-drawn, word-wrapped tooltip sized from the
''' measured text and placed beside the icon.
''' </summary>
Public Class uPicInfo

    ''' <summary>
    ''' Fallback maximum width, used when the constructor gets a width outside 10 to 5000 pixels.
    ''' </summary>
    Private Const c_ToolTipInitialWidth As Integer = 300

    Public Sub New()
        Me.New("", c_ToolTipInitialWidth)
    End Sub
    Public Sub New(ByVal toolTipText As String)
        Me.New(toolTipText, c_ToolTipInitialWidth)
    End Sub
    Public Sub New(ByVal tooltipWidthInPixels As Integer)
        Me.New("", tooltipWidthInPixels)
    End Sub
    Public Sub New(ByVal toolTipText As String, ByVal tooltipWidthInPixels As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_ToolTipText = toolTipText
        ' Widths below 10 or above 5000 are replaced by 300 rather than rejected.
        If tooltipWidthInPixels < 10 Or tooltipWidthInPixels > 5000 Then
            m_ToolTipMaximumWidth = c_ToolTipInitialWidth
        Else
            m_ToolTipMaximumWidth = tooltipWidthInPixels
        End If
    End Sub 'New

    '////////////////////////////////////////////////////////////////////////////
    '
    '   Property Set for the Text
    '
    '////////////////////////////////////////////////////////////////////////////
    Private m_ToolTipText As String
    ''' <summary>
    ''' Gets or sets the text shown in the ToolTip box
    ''' </summary>
    ''' <value>A String</value>
    Public Property ToolTipText() As String
        Get
            Return (m_ToolTipText)
        End Get

        Set(ByVal Value As String)
            m_ToolTipText = Value
        End Set

    End Property 'Text

    '////////////////////////////////////////////////////////////////////////////
    '
    '   Property Set for the font
    '
    '////////////////////////////////////////////////////////////////////////////
    Private m_ToolTipFont As Font = New Font("Arial", 8)

    ''' <summary>
    ''' gets or sets  ToolTip Font
    ''' </summary>
    ''' <value>The Font for the ToolTip box</value>
    Public Property ToolTipFont() As Font
        Get
            ' Both the getter and the setter clone the font, so callers never share the instance
            ' used for measuring and drawing. The setter calls Clone on Value, so Value must not
            ' be Nothing.
            Return (CType(m_ToolTipFont.Clone(), Font))
        End Get

        Set(ByVal Value As Font)
            Dim oldFont As Font = m_ToolTipFont
            m_ToolTipFont = CType(Value.Clone(), Font)
            If oldFont IsNot Nothing Then oldFont.Dispose()
        End Set

    End Property

    Private Sub uPicInfo_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If m_ToolTipFont IsNot Nothing Then m_ToolTipFont.Dispose()
    End Sub

    '////////////////////////////////////////////////////////////////////////////
    '
    '   Property Set for the Maximum ToolTipWidth
    '
    '////////////////////////////////////////////////////////////////////////////
    Private m_ToolTipMaximumWidth As Integer = c_ToolTipInitialWidth
    ''' <summary>
    ''' Gets or sets a value indicating the Maximum Width of the ToolTip box
    ''' </summary>
    ''' <value>An Integer</value>
    Public Property ToolTipMaximumWidth() As Integer
        Get
            Return (m_ToolTipMaximumWidth)
        End Get

        Set(ByVal Value As Integer)
            m_ToolTipMaximumWidth = Value
        End Set

    End Property 'ToolTipMaximumWidth

    ' Added to allow the application to be able to draw stuff in a tooltiop
    Private m_AllowUserDraw As Boolean = False
    ''' <summary>
    ''' Gets or sets a value indicating whether the application may draw in the ToolTip box
    ''' </summary>
    ''' <value>True raises UserDrawNow when the ToolTip box is drawn, False does not</value>
    Public Property AllowUserDraw() As Boolean
        Get
            Return (m_AllowUserDraw)
        End Get

        Set(ByVal Value As Boolean)

            m_AllowUserDraw = Value

        End Set

    End Property 'AllowUserDraw

    ''' <summary>
    ''' Extra width and height are added in Popup only while this is True. This leaves room for
    ''' drawing done in UserDrawNow.
    ''' </summary>
    Private m_AddExtraSize As Boolean = False
    ''' <summary>
    ''' Gets or sets a value indicating whether to Increase the size of the ToolTip box will be expanded or left alone
    ''' </summary>
    ''' <value>True indicates Expanded, False indicates left alone</value>
    Public Property AddExtraSize() As Boolean

        Get
            Return (m_AddExtraSize)
        End Get

        Set(ByVal Value As Boolean)

            m_AddExtraSize = Value

        End Set

    End Property 'AddExtraSize

    Private m_ExtraWidth As Integer = 0
    Private m_ExtraHeight As Integer = 0

    ''' <summary>
    ''' Gets or sets a value indicating the extra Width  for the ToolTip box
    ''' </summary>
    ''' <value>An Integer</value>
    Public Property ExtraWidth() As Integer


        Get
            Return (m_ExtraWidth)
        End Get

        Set(ByVal Value As Integer)

            m_ExtraWidth = Value

        End Set

    End Property 'ExtraWidth
    ''' <summary>
    ''' Gets or sets a value indicating the extra height added to the ToolTip box
    ''' </summary>
    ''' <value>An Integer</value>
    Public Property ExtraHeight() As Integer
        Get
            Return (m_ExtraHeight)
        End Get

        Set(ByVal Value As Integer)
            m_ExtraHeight = Value
        End Set

    End Property 'ExtraHeight


    '////////////////////////////////////////////////////////////////////////////
    '
    '   Routines to deal with ovewriting the standard tooltip
    '
    '////////////////////////////////////////////////////////////////////////////

    '************************************************************
    '
    ' Purpose:  Set the info picture
    '
    '************************************************************

    Private Sub uPicInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Bitmap As Bitmap = My.Resources.tsInfo
        ' Pure white pixels become transparent so the icon takes on the control's background.
        Bitmap.MakeTransparent(Color.FromArgb(255, 255, 255))
        picInfo.Image = Bitmap

    End Sub

    '************************************************************
    '
    ' Purpose:  show new tooltip
    '
    '************************************************************

    Private Sub picInfo_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picInfo.MouseHover
        ' get start location and size of user control in screen scordinates

        Call InitializeOtherToolTipData()

        ' The text passed here is never painted. Popup sets the size from m_ToolTipSize and Draw
        ' paints m_ToolTipText, so the geometry must be computed first. 1000000 ms keeps the tip
        ' up until MouseLeave hides it.
        ToolTip1.Show("xxx", Me.picInfo, m_ToolTipOffsetX, m_ToolTipOffsetY, 1000000)  ' how long it stays

    End Sub

    '************************************************************
    '
    ' Purpose:  hide tooltip
    '
    '************************************************************

    Private Sub picInfo_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picInfo.MouseLeave
        Me.ToolTip1.Hide(Me.picInfo)
    End Sub

    Private m_ToolTipSize As Size
    Private m_ToolTipTop As Integer
    Private m_ToolTipLeft As Integer
    Private m_ToolTipOffsetX As Integer
    Private m_ToolTipOffsetY As Integer
    '************************************************************
    '
    ' Purpose:  Get geometry of tooltip to run in user control
    '
    '************************************************************
    Private Sub InitializeOtherToolTipData()

        ' Only the width constrains wrapping here. For example, text that wraps to three lines at
        ' 300 pixels gives a height of about three lines.
        m_ToolTipSize = TextRenderer.MeasureText(m_ToolTipText, m_ToolTipFont, New Size(m_ToolTipMaximumWidth, 20), TextFormatFlags.WordBreak)

        ' picInfo fills the control, so its Location is (0, 0) and this is the control's top-left
        ' corner on screen.
        Dim control_location As Point = Me.PointToScreen(picInfo.Location)

        ' get size of the work area
        Dim work_area_rectangle As Rectangle = Screen.GetWorkingArea(control_location)

        ' Make the ToolTip to the right of the UserControl,
        ' centered vertically.
        Dim tt_x As Integer = control_location.X + picInfo.Width
        ' This centres the tip on the icon vertically. For example, with Y = 500, a tip height of
        ' 40 and an icon height of 24, the result is 500 - 20 + 12 = 492.
        Dim tt_y As Integer = control_location.Y - CInt(m_ToolTipSize.Height / 2) + CInt(picInfo.Height / 2)

        ' If the ToolTip doesn't fit on the screen, make it
        ' to the left of the UserControl.
        If tt_x + m_ToolTipSize.Width > work_area_rectangle.Right Then tt_x = control_location.X - m_ToolTipSize.Width

        ' If the ToolTip doesn't fit on the screen, move it up.
        If tt_y < 0 Then tt_y = 0

        ' ToolTip.Show takes offsets relative to picInfo, so the screen position is converted
        ' back.
        m_ToolTipOffsetX = tt_x - control_location.X
        m_ToolTipOffsetY = tt_y - control_location.Y

    End Sub

    '************************************************************
    '
    ' Purpose:  set size of box
    '
    '************************************************************

    Private Sub ToolTip1_Popup(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles ToolTip1.Popup

        ' Specify the size.
        Dim tt_size As Size

        ' The 6 pixels add a 3-pixel margin on each side, matching the text rectangle inset in
        ' Draw.
        tt_size.Width = m_ToolTipSize.Width + 6
        tt_size.Height = m_ToolTipSize.Height + 6

        If m_AddExtraSize = True Then

            tt_size.Width += m_ExtraWidth
            tt_size.Height += m_ExtraHeight
        End If

        ' Popup runs before the tip appears. Setting the size here overrides the size the ToolTip
        ' would derive from its own text.
        e.ToolTipSize = tt_size

    End Sub

    ''' <summary>
    ''' Order matters: background, then border, then text, then host drawing. This lets the host
    ''' paint on top.
    ''' </summary>
    Private Sub ToolTip1_Draw(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawToolTipEventArgs) Handles ToolTip1.Draw

        ' Draw the background.
        e.DrawBackground()

        ' Draw the border.
        e.DrawBorder()

        ' Draw the text.
        Dim text_rect As Rectangle = _
            New Rectangle(3, 3, e.Bounds.Width - 6, _
                e.Bounds.Height - 6)
        TextRenderer.DrawText(e.Graphics, m_ToolTipText, m_ToolTipFont, _
            text_rect, Color.Black, TextFormatFlags.WordBreak)

        If m_AllowUserDraw = True Then
            ' Handlers get the same args, and its Graphics is valid only during this event.
            RaiseEvent UserDrawNow(e)
        End If

    End Sub

    Public Event UserDrawNow(ByRef e As DrawToolTipEventArgs)

End Class
