Imports System.Drawing.Drawing2D

''' <summary>
''' A borderless window shown over its owner, such as a tool tip. It closes when it loses focus.
''' </summary>
Public Class Popup
    Inherits Form

    ''' <summary>Corners of a rectangle to round (RoundRectangle).</summary>
    <Flags()> Public Enum Corners
        ''' <summary>
        ''' Each corner is its own bit, so corners combine with Or and are tested with And.
        ''' </summary>
        None = 0
        NorthWest = 2
        NorthEast = 4
        SouthEast = 8
        SouthWest = 16
        All = NorthWest Or NorthEast Or SouthEast Or SouthWest
        North = NorthWest Or NorthEast
        South = SouthEast Or SouthWest
        East = NorthEast Or SouthEast
        West = NorthWest Or SouthWest
    End Enum

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        TopMost = True
    End Sub

    ''' <summary>
    ''' Any switch of focus away from the popup, including a click elsewhere, closes it. The base
    ''' call runs first so Deactivate handlers still fire.
    ''' </summary>
    Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
        MyBase.OnDeactivate(e)
        Close()
    End Sub

    ''' <summary>A path around rect whose given corners are rounded with the radius.</summary>
    Public Shared Function RoundRectangle(ByVal rect As Rectangle, ByVal radius As Integer, Optional ByVal roundedCorners As Corners = Corners.All) As GraphicsPath
        Dim path As New GraphicsPath
        ' Each rounded corner is drawn as a quarter of a circle in a d-by-d box. A radius of 5
        ' gives a 10 by 10 pixel box.
        Dim d As Integer = radius * 2
        ' Corners are added clockwise from the top-left. GraphicsPath joins each arc or point to
        ' the one before with a straight edge, which forms the sides.
        If (roundedCorners And Corners.NorthWest) <> 0 Then
            path.AddArc(rect.Left, rect.Top, d, d, 180, 90)
        Else
            ' A zero-length line leaves the corner sharp as a single path point.
            path.AddLine(rect.Left, rect.Top, rect.Left, rect.Top)
        End If
        If (roundedCorners And Corners.NorthEast) <> 0 Then
            path.AddArc(rect.Right - d, rect.Top, d, d, 270, 90)
        Else
            path.AddLine(rect.Right, rect.Top, rect.Right, rect.Top)
        End If
        If (roundedCorners And Corners.SouthEast) <> 0 Then
            path.AddArc(rect.Right - d, rect.Bottom - d, d, d, 0, 90)
        Else
            path.AddLine(rect.Right, rect.Bottom, rect.Right, rect.Bottom)
        End If
        If (roundedCorners And Corners.SouthWest) <> 0 Then
            path.AddArc(rect.Left, rect.Bottom - d, d, d, 90, 90)
        Else
            path.AddLine(rect.Left, rect.Bottom, rect.Left, rect.Bottom)
        End If
        ' CloseFigure draws the left edge back to the start.
        path.CloseFigure()
        Return path
    End Function
End Class
