' Anti-aliasing levels with explicit codes: None 0, Quick 1, then doubling from 4 up to 32.
#Region "Imports"
Imports System
#End Region

Namespace RayTracer
    Public Enum AntiAliasing
        None = 0
        Quick = 1
        Low = 4
        Medium = 8
        High = 16
        VeryHigh = 32
    End Enum
End Namespace
