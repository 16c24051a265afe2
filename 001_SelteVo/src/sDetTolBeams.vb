Option Compare Text

' The tolerance rows of sDetTolerences (beams, columns, walls) and of sDetTolSlabs (rebars). Like
' sDetTolGeneral and sDetTolSlabs, the defaults (model units, inches) apply only through New(x).

Public Structure sDetTolBeams
    Dim DrawGapFromCol As Double

    Sub New(ByVal inDef As Double)
        DrawGapFromCol = 6
    End Sub
End Structure

Public Structure sDetTolColumns
    Dim MinXSSize As Double
    Dim MaxXSSize As Double

    ''' <summary>
    ''' Sections outside 6 to 120 show only their outline.
    ''' </summary>
    Sub New(ByVal inDef As Double)
        MinXSSize = 6
        MaxXSSize = 120
    End Sub
End Structure

Public Structure sDetTolWalls
    Dim MinThickness As Double

    Sub New(ByVal inDef As Double)
        MinThickness = 4
    End Sub
End Structure

Public Structure sDetTolRebars
    Dim MinBarLength As Double

    Sub New(ByVal inDef As Double)
        MinBarLength = 24
    End Sub
End Structure
