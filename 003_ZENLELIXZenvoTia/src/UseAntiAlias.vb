' Switches a Graphics to anti-aliased smoothing for the lifetime of the object and restores the
' mode it had before when disposed, for use in a Using block.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class UseAntiAlias
    Implements IDisposable
    Private _g As Graphics
    Private _old As SmoothingMode
    Public Sub New(ByVal g As Graphics)
        _g = g
        _old = _g.SmoothingMode
        _g.SmoothingMode = SmoothingMode.AntiAlias
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        _g.SmoothingMode = _old
    End Sub
End Class
