' Tells a predefined PDF font apart from a TrueType font; members are numbered implicitly from 0.
#Region "Imports directives"
Imports System
#End Region

Namespace PDFEnumerators
    Public Enum documentFontType
        csPredefinedfont
        csTrueTypeFont
    End Enum
End Namespace
