' Line drawing styles: normal at 0, then three outlined widths from small to big.
Namespace PDFEnumerators
    Public Enum predefinedLineStyle
        csNormal = 0
        csOutlinedSmall = 1
        csOutlined = 2
        csOutlinedBig = 3
    End Enum
End Namespace
