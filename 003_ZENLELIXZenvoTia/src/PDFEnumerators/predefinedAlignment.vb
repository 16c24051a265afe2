' Horizontal text alignment codes: left 0, right 1 and center 2, so center comes last.
#Region "Imports directives"
Imports System
#End Region

Namespace PDFEnumerators
    Public Enum predefinedAlignment
        csLeft = 0
        csRight = 1
        csCenter = 2
    End Enum
End Namespace
