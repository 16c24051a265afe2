' Provides a splitter base control whose thickness and cursor follow its docking side, and a
' tooltip popup bound to a DockContent owner. The tooltip's constructor measures the title, the
' body text and an optional F1 help line in the owner's font against a 200-pixel wrap width. It
' stores the title and body heights and sizes itself to fit them plus any image. OnPaint hands
' those stored heights to a background pass and then a text pass, which use the same 5-pixel
' offsets so the title, body, image and F1 line stack top to bottom.
Option Explicit On
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
''' <summary>
''' Internal class that handles control splitting.
''' </summary>
Friend Class SplitterBase
    Inherits Control

    Public Sub New()
        ' Turning off the Selectable style means clicking the splitter does not move keyboard
        ' focus onto it.
        SetStyle(ControlStyles.Selectable, False)
    End Sub

    Public Overrides Property Dock() As DockStyle
        Get
            Return MyBase.Dock
        End Get
        Set(ByVal value As DockStyle)
            ' Layout is suspended so the dock change and the size and cursor changes that follow
            ' are applied in a single layout pass.
            Me.SuspendLayout()
            MyBase.Dock = value

            ' Left or right docking fixes the width to SplitterSize, and top or bottom docking
            ' fixes the height. Any other dock value, such as None or Fill, collapses the bounds
            ' to an empty rectangle.
            If Dock = DockStyle.Left OrElse Dock = DockStyle.Right Then
                Width = SplitterSize
            ElseIf Dock = DockStyle.Top OrElse Dock = DockStyle.Bottom Then
                Height = SplitterSize
            Else
                Bounds = Rectangle.Empty
            End If

            If Dock = DockStyle.Left OrElse Dock = DockStyle.Right Then
                Cursor = Cursors.VSplit
            ElseIf Dock = DockStyle.Top OrElse Dock = DockStyle.Bottom Then
                Cursor = Cursors.HSplit
            Else
                Cursor = Cursors.Default
            End If
            Me.ResumeLayout()
        End Set
    End Property

    ''' <summary>
    ''' Thickness hook for subclasses. The base returns 0, so a plain SplitterBase docked to a side
    ''' has zero thickness.
    ''' </summary>
    Protected Overridable ReadOnly Property SplitterSize() As Integer
        Get
            Return 0
        End Get
    End Property

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Only the left button starts a drag. StartDrag is an empty hook here that subclasses
        ' override.
        If e.Button = MouseButtons.Left Then
            StartDrag()
        End If
    End Sub

    Protected Overridable Sub StartDrag()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Message &H21 is dropped without reaching the base handler; every other message is passed
        ' through.
        If m.Msg = &H21 Then
            Return
        Else
            MyBase.WndProc(m)
        End If
    End Sub
End Class

Public Class TitlebarToolTip
    ''' <summary>
    ''' The owner supplies the font for measuring and drawing and gets focus back on a click. The
    ''' constructor also registers this tooltip as the owner's TitlebarPop.
    ''' </summary>
    Private _owner As DockContent

    Private _ignoreNext As Boolean
    Private _name As String
    Private _TooltipTitle As String
    Private _Tooltip As String
    Private _TooltipImage As Image
    Private _ShowF1Message As Boolean
    ''' <summary>
    ''' Heights are measured once in the constructor and reused by both paint passes, so the drawn
    ''' layout matches the computed size.
    ''' </summary>
    Private _ToolTipTextHeight As Integer
    Private _ToolTipTitleTextHeight As Integer

    Public Sub New(ByVal Owner As DockContent, ByVal Name As String, ByVal ToolTipTitle As String, ByVal ToolTip As String, ByVal TooltipImage As Image, ByVal ShowF1Message As Boolean)
        DoubleBuffered = True

        _owner = Owner
        _owner.TitlebarPop = Me
        _ShowF1Message = ShowF1Message

        Dim SizeTitle As Size
        Dim TooltipSize As Size
        Dim F1MessageSize As Size
        Dim ContentSize As Size
        Dim maxWidth As Integer
        Dim hh As Integer
        Dim w As Integer
        Dim h As Integer
        Dim ShowTitle As Boolean
        Using g As Graphics = CreateGraphics()
            ' Sets a provisional 200x100 size. Its 200-pixel width is the wrap width passed to
            ' every MeasureString call below.
            Dim tips As New Size(New Point(400, 100))
            tips.Width = 200
            tips.Height = 100
            Size = tips
        End Using

        _name = Name
        _TooltipTitle = ToolTipTitle
        ' A Nothing title becomes empty and sets ShowTitle, which zeroes the title height. An
        ' empty title falls back to the name and keeps its measured height. Any other title leaves
        ' ShowTitle False.
        If _TooltipTitle Is Nothing Then
            _TooltipTitle = ""
            ShowTitle = True
        Else
            If _TooltipTitle = "" Then
                _TooltipTitle = _name
                ShowTitle = False
            End If
        End If
        _Tooltip = ToolTip

        ' In Visual Basic a Nothing string compares equal to "", so both a Nothing and an empty
        ' body become "Not defined".
        If ToolTip = "" Then
            _Tooltip = "Not defined"
        End If
        _TooltipImage = TooltipImage

        Dim tsizef As New SizeF(0, 0)
        Dim tsizef2 As New SizeF(0, 0)
        Dim tsizef3 As New SizeF(0, 0)

        Using g As Graphics = CreateGraphics()
            Dim f As Font = Owner.Font
            Dim bf As New Font(f, FontStyle.Bold)
            ' Each text is measured both wrapped at the current width and unwrapped, and the
            ' narrower result wins, height included. For example, a title 350 pixels wide
            ' unwrapped measures at most 200 wide wrapped and taller, so the wrapped size is used.
            ' A short title wins unwrapped only when strictly narrower.
            tsizef = g.MeasureString(_TooltipTitle, bf, Size.Width)

            tsizef2 = g.MeasureString(_TooltipTitle, bf)

            Dim wid As Single
            Dim hgt As Single

            ' take the smaller size
            If tsizef2.Width < tsizef.Width Then
                wid = tsizef2.Width
                hgt = tsizef2.Height
            Else
                wid = tsizef.Width
                hgt = tsizef.Height
            End If

            If ShowTitle = True Then
                hgt = 0
            End If
            SizeTitle = New Size(New Point(CInt(wid), CInt(hgt)))

            tsizef = g.MeasureString(_Tooltip, f, Size.Width)
            tsizef2 = g.MeasureString(_Tooltip, f)

            'take the smaller size
            If tsizef2.Width < tsizef.Width Then
                TooltipSize = New Size(New Point(CInt(tsizef2.Width), CInt(tsizef2.Height)))
            Else
                TooltipSize = New Size(New Point(CInt(tsizef.Width), CInt(tsizef.Height)))
            End If
            'find a width that accomodates both title and tooltip
            maxWidth = Math.Max(SizeTitle.Width, TooltipSize.Width)
            hh = SizeTitle.Height + TooltipSize.Height
            'If Help content included
            If ShowF1Message = True Then
                ' The F1 line is measured in bold. Sixteen pixels are added to its width because
                ' the text pass draws it 16 pixels right of the margin to leave room for the help
                ' icon.
                tsizef = g.MeasureString(" Press F1 for more help.", bf, Size.Width)
                tsizef2 = g.MeasureString(" Press F1 for more help.", bf)
                'take the smaller size
                If tsizef2.Width < tsizef.Width Then
                    F1MessageSize = New Size(New Point(CInt(tsizef2.Width), CInt(tsizef2.Height)))
                Else
                    F1MessageSize = New Size(New Point(CInt(tsizef.Width), CInt(tsizef.Height)))
                End If
                'find a width the accomodates Title,tooltip and F1 content
                maxWidth = Math.Max(maxWidth, F1MessageSize.Width + 16)
                hh = hh + F1MessageSize.Height
            End If

            ' The title height here is already zero when ShowTitle was set, so both paint passes
            ' skip the title band in that case.
            _ToolTipTextHeight = TooltipSize.Height
            _ToolTipTitleTextHeight = SizeTitle.Height
            ContentSize = New Size(New Point(maxWidth, hh))

            Size = ContentSize
            bf.Dispose()
        End Using
        ' Adds 15 pixels of width and 10 of height around the content for the 5-pixel margins. For
        ' example, maxWidth 180 and hh 40 give 195x50. A 64x32 image then gives max(195, 64) = 195
        ' wide and 82 tall.
        w = maxWidth + 15
        h = hh + 10


        If _TooltipImage IsNot Nothing Then
            w = Math.Max(w, _TooltipImage.Size.Width)
            h += _TooltipImage.Height
        End If

        Me.Size = (New Size(New Point(w, h)))
    End Sub

    ''' <summary>
    ''' Returns the name passed to the constructor, which is also used as the title when the given
    ''' title is empty.
    ''' </summary>
    Public ReadOnly Property Name1() As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' These setters only replace the stored values. They neither re-measure the tooltip size nor
    ''' repaint it.
    ''' </summary>
    Public Property Tooltip() As String
        Get
            Return _Tooltip
        End Get
        Set(ByVal value As String)
            _Tooltip = value
        End Set
    End Property

    Public Property TooltipTitle() As String
        Get
            Return _TooltipTitle
        End Get
        Set(ByVal value As String)
            _TooltipTitle = value
        End Set
    End Property

    Public Property TooltipImage() As Image
        Get
            Return _TooltipImage
        End Get
        Set(ByVal value As Image)
            _TooltipImage = value
        End Set
    End Property

    Public Sub IgnoreNextClickDeactivation()
        ' Sets _ignoreNext for the next click-driven deactivation.
        _ignoreNext = True
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' The image height is passed to the text pass so that the F1 line is placed below the
        ' image.
        Dim imageHeight As Integer = 0
        If _TooltipImage IsNot Nothing Then
            imageHeight = _TooltipImage.Height
        End If

        ' The background pass clears the whole surface, so it must run before the text pass or the
        ' text would be erased.
        OnRenderTooltipBackground(New CanvasEventArgs(_owner, e.Graphics, New Rectangle(Point.Empty, ClientSize), Me, Me), _TooltipImage, _ToolTipTextHeight, _ToolTipTitleTextHeight, _ShowF1Message)
        OnRenderTooltipText(New CanvasEventArgs(_owner, e.Graphics, New Rectangle(Point.Empty, ClientSize), Me, Me), _TooltipTitle, _Tooltip, imageHeight, _ToolTipTextHeight, _ToolTipTitleTextHeight, _ShowF1Message)
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        MyBase.OnClosed(e)

    End Sub

    ''' <summary>
    ''' A mouse press on the tooltip returns focus to the owner window.
    ''' </summary>
    Private Sub RibbonToolTip_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown

        If _owner IsNot Nothing Then
            _owner.Focus()
        End If
    End Sub


    Private Sub OnRenderTooltipBackground(ByVal e As CanvasEventArgs, ByVal img As Image, ByVal ToolTipTextHeight As Integer, ByVal ToolTipTitleTextHeight As Integer, ByVal ShowF1Message As Boolean)

        Dim imgHeight As Integer = 0
        Dim imgTop As Integer = CInt(e.Bounds.Height / 2)
        If img IsNot Nothing Then
            imgHeight = img.Height
            imgTop = CInt((e.Bounds.Height - imgHeight) / 2)
        End If

        ' The outer border uses the full client area, the content border is inset by 1 pixel, and
        ' the title band is inset by 5 pixels on the left, top and right.
        Dim outerBounds As Rectangle = Rectangle.FromLTRB(e.Bounds.Left, e.Bounds.Top, e.Bounds.Right, e.Bounds.Bottom)
        Dim imageBounds As New Rectangle
        Dim contentBorder As Rectangle = Rectangle.FromLTRB(e.Bounds.Left + 1, e.Bounds.Top + 1, e.Bounds.Right - 1, e.Bounds.Bottom - 1)

        Dim titleBounds As Rectangle = Rectangle.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 5, e.Bounds.Right - 5, e.Bounds.Top + 5 + ToolTipTitleTextHeight)
        If img IsNot Nothing Then
            ' The image sits below the title and body bands. Its width is capped at the image's
            ' own width so it is not stretched horizontally, while its height equals the image
            ' height.
            imageBounds = Rectangle.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 5 + ToolTipTextHeight + ToolTipTitleTextHeight, e.Bounds.Right - 5, e.Bounds.Top + 5 + ToolTipTextHeight + ToolTipTitleTextHeight + imgHeight)
            If imageBounds.Width > img.Width Then
                imageBounds.Width = img.Width
            End If
        End If

        Dim path As GraphicsPath = RoundRectangle(outerBounds, 3)

        Dim innerPath As GraphicsPath = RoundRectangle(contentBorder, 3)

        Dim Titlepath As GraphicsPath = RoundRectangle(titleBounds, 3, Popup.Corners.South)

        ' This is to clear the border
        e.Graphics.Clear(SystemColors.Info)

        ' Painting order is: clear to the Info color, outline the inner and outer paths, fill the
        ' inner path, draw the image, then fill the title band.
        Using pen__1 As New Pen(SystemColors.InfoText)
            e.Graphics.DrawPath(pen__1, innerPath)
        End Using

        Using pen__2 As New Pen(SystemColors.InfoText)
            e.Graphics.DrawPath(pen__2, path)
        End Using

        Using brush As New SolidBrush(SystemColors.Info)
            e.Graphics.FillPath(brush, innerPath)
        End Using

        ' The image is drawn after the inner fill so the fill does not cover it. The title band
        ' filled next lies above the image's top edge.
        If img IsNot Nothing Then
            e.Graphics.DrawImage(img, imageBounds)
        End If

        Using brush As New SolidBrush(SystemColors.Info)
            e.Graphics.FillPath(brush, Titlepath)
        End Using


        ' The three paths are created per paint and disposed here.
        Titlepath.Dispose()

        path.Dispose()
        innerPath.Dispose()
    End Sub


    Private Sub OnRenderTooltipText(ByVal e As CanvasEventArgs, ByVal Tooltiptitle As String, ByVal Tooltip As String, ByVal ImageHeight As Integer, ByVal ToolTipTextHeight As Integer, ByVal ToolTipTitleTextHeight As Integer, ByVal ShowF1Message As Boolean)

        Dim imgTop As Integer = CInt(e.Bounds.Height / 2)
        If ImageHeight <> 0 Then
            imgTop = CInt((e.Bounds.Height - ImageHeight) / 2)
        End If

        ' These rectangles reproduce the background pass's offsets, with the body text band
        ' starting directly under the title band.
        Dim titleBounds As Rectangle = Rectangle.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 5, e.Bounds.Right - 5, e.Bounds.Top + 5 + ToolTipTitleTextHeight)
        Dim textBounds As Rectangle = Rectangle.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 5 + ToolTipTitleTextHeight, e.Bounds.Right - 5, e.Bounds.Top + 5 + ToolTipTitleTextHeight + ToolTipTextHeight)

        Dim textFormat As StringFormat = New StringFormat()
        textFormat.Alignment = StringAlignment.Near
        ' Text is left-aligned and vertically centered within each band.
        textFormat.LineAlignment = StringAlignment.Center
        Dim f As Font = e.Owner.Font
        Dim bf As New Font(f, FontStyle.Bold)
        Using textBrush As Brush = New SolidBrush(SystemColors.InfoText)


            e.Graphics.DrawString(Tooltiptitle, bf, textBrush, titleBounds, textFormat)

            'draw F1 Help
            If ShowF1Message = True Then
                ' The F1 row starts below the title, body and image. The help icon spans its
                ' resource width from the left margin, and the message starts 16 pixels further
                ' right, matching the 16 pixels reserved in the constructor.
                Dim messageRect As Rectangle = Rectangle.FromLTRB(e.Bounds.Left + 5 + 16, e.Bounds.Top + 5 + ToolTipTitleTextHeight + ToolTipTextHeight + ImageHeight, e.Bounds.Right - 5, e.Bounds.Bottom - 5)
                Dim f1Rect As Rectangle = Rectangle.FromLTRB(e.Bounds.Left + 5, e.Bounds.Top + 5 + ToolTipTitleTextHeight + ToolTipTextHeight + ImageHeight, e.Bounds.Left + 5 + My.Resources.help.Width, e.Bounds.Bottom - 5)
                e.Graphics.DrawImage(My.Resources.help, f1Rect)
                e.Graphics.DrawString(" Press F1 for more help.", bf, textBrush, messageRect, textFormat)
            End If
        End Using
        Using textBrush As Brush = New SolidBrush(SystemColors.InfoText)


            ' The body text is drawn in the regular font, while the title and F1 line are drawn in
            ' bold.
            e.Graphics.DrawString(Tooltip, f, textBrush, textBounds, textFormat)
        End Using
        bf.Dispose()
        textFormat.Dispose()
    End Sub


End Class
