Option Compare Text

''' <summary>
''' The concrete cut by a section through a slab system, as polygons in the section plane.
''' </summary>
Public Structure sSDSlabThicknessProfile
    Public Polygons As sPolygons2D

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        Polygons.Move(inDx, inDy)
    End Sub

    Public Sub Add(ByVal inProf As sSDSlabThicknessProfile)
        Polygons.Add(inProf.Polygons)
    End Sub
End Structure
