' Pairs a set of polygons with draw properties. Drawing hands the graphics surface and viewer
' straight to the polygons.
Imports System.Math
Imports System.Drawing

Public Structure sShape2D
    Public Pgs As sPolygons2D
    Public DrawProps As sDrawProperties

    Public Function Combine(ByVal inShp As sShape2D) As Boolean
    End Function
    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Pgs.Draw2D(inPaper, inViewer)
    End Function

End Structure
