Option Strict Off
Option Explicit On

''' <summary>
''' The OpenGL 3D viewer the models render on. No OpenGL view is opened in this build: the viewer
''' only gathers what is handed to it (bars, polylines, surfaces) for a 3D view to show.
''' </summary>
Public Class cGraphicViewrOGL
    Public Rebars As New sRebarPlines3D(0)
    Public Plines As New sGMPlines(0)
    Public Areas As New sGMAreas(0)

    Public Sub AddRebars(ByVal inRebars As sRebarPlines3D)
        Rebars.Add(inRebars)
    End Sub

    Public Sub AddPlines(ByVal inPlines As sGMPlines)
        Plines.AddPlines(inPlines.Plines)
    End Sub

    Public Sub AddAreas(ByVal inAreas As sGMAreas)
        Areas.AddAreas(inAreas)
    End Sub
End Class
