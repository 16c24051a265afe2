''' <summary>
''' The theme every form applies to its top-level controls (fFormBaseZero.SetTheme). A host sets
''' the renderers; with none set the strips keep their own.
''' </summary>
Public Class SharedRenderer
    Public Shared Property ToolStripRenderer As ToolStripRenderer
    Public Shared Property MenuStripRenderer As ToolStripRenderer
    Public Shared Property BackGroundClr As Color = SystemColors.Control
End Class
