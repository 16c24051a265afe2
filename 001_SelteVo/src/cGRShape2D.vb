Option Strict Off
Option Explicit On

''' <summary>
''' Base of the cross-section shapes: the outline polygons a shape generates.
''' </summary>
Public Class cGRShape2D
    Public Polygons As sPolygons2D

    Public Sub New()
        Polygons = New sPolygons2D(0)
    End Sub
End Class
