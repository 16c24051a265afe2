' Switches a Graphics to ClearType grid-fit text rendering for the lifetime of the object, and
' Dispose restores the rendering hint it had before.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class UseClearTypeGridFit
    Implements IDisposable
    Private _g As Graphics
    Private _old As TextRenderingHint
    Public Sub New(ByVal g As Graphics)
        _g = g
        _old = _g.TextRenderingHint
        _g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        _g.TextRenderingHint = _old
    End Sub
End Class
