Option Strict Off
Option Explicit On

''' <summary>
''' What the viewer hands to OnMouseHover/OnMouseMove: the pointer in drawing coordinates, where it
''' was at the last event, and the buttons held.
''' </summary>
Public Structure sMouseMovement
    Public Pt As sPoint2D
    Public PtPrev As sPoint2D
    Public Button As System.Windows.Forms.MouseButtons
End Structure
