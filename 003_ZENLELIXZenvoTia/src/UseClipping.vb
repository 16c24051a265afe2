' Narrows a Graphics clip to its intersection with a path or region for the object's lifetime;
' Dispose restores and then disposes the clip saved at construction.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class UseClipping
    Implements IDisposable
    Private _g As Graphics
    Private _old As Region
    Public Sub New(ByVal g As Graphics, ByVal path As GraphicsPath)
        _g = g
        _old = g.Clip
        Dim r As Region = _old.Clone
        r.Intersect(path)
        _g.Clip = r
        ' Setting Clip gives the Graphics its own copy of the region, so the temporary can be
        ' disposed right away.
        r.Dispose()
    End Sub
    Public Sub New(ByVal g As Graphics, ByVal region As Region)
        _g = g
        _old = g.Clip
        Dim r As Region = _old.Clone
        r.Intersect(region)
        _g.Clip = r
        r.Dispose()
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        _g.Clip = _old
        _old.Dispose()
    End Sub
End Class
