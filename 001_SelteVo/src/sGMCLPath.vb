Option Strict Off
Option Explicit On

''' <summary>
''' Centre-line path for extruding a section: the path points (1-based) and the directions the
''' section faces at the start and at the end.
''' </summary>
Public Structure sGMCLPath
    Public CLPoints() As sGMCLPoint
    Public StartVect As sVector3
    Public EndVect As sVector3
End Structure
