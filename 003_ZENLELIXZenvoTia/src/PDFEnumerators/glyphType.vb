' TrueType composite-glyph flag bits held as Int16; each member is a single power of two, so it
' can be tested with And.
#Region "Imports directives"
Imports System
#End Region

Namespace PDFEnumerators
    Public Enum glyphType As Int16
        csTwoArgs = 1
        csSingleScale = 8
        csMoreComponents = 32
        csDoubleScale = 64
        csTwoByTwo = 128
    End Enum
End Namespace
