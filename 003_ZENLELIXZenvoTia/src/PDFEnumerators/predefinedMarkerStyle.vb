' Marker numbering styles stored as Int16: Arabic 1 or Roman 2, with no member at 0.
#Region "Imports directives"
Imports System
#End Region

Namespace PDFEnumerators
    Public Enum predefinedMarkerStyle As Int16
        csArabic = 1
        csRoman = 2
    End Enum
End Namespace
