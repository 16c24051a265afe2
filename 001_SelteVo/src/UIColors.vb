''' <summary>
''' Colours of the viewer's own marks: background, grid, selection, hover and rubber band.
''' </summary>
Public Class UIColors
    Public Shared Background As Color = Color.White
    Public Shared GridMinor As Color = Color.FromArgb(230, 230, 230)
    Public Shared GridMajor As Color = Color.FromArgb(190, 190, 190)
    Public Shared Selection As Color = Color.Blue
    Public Shared Hover As Color = Color.Orange
    Public Shared Rubber As Color = Color.DarkGreen
End Class
