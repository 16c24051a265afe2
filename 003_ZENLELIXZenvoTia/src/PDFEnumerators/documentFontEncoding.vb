' PDF font encodings: WinAnsiEncoding at 0, then the Identity-H and Identity-V encodings at 1 and
' 2.
#Region "Imports directives"
#End Region

Namespace PDFEnumerators
    Public Enum documentFontEncoding
        csWinAnsiEncoding = 0
        csIdentityH = 1
        csIdentityV = 2
    End Enum
End Namespace
