' Render progress callback: progress, duration, ETA, scanline, y and an array of Colors.
#Region "Imports"
Imports System
#End Region

Namespace RayTracer
    Public Delegate Sub RenderUpdateDelegate(ByVal progress As Integer, ByVal duration As Double, ByVal ETA As Double, ByVal scanline As Integer, ByVal y As Integer, ByVal clr As Color())
End Namespace
