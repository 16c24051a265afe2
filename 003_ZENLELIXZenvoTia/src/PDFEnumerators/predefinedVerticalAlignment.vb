' Vertical alignment codes top, middle and bottom, numbered 0 to 2.
Namespace PDFEnumerators
    Public Enum predefinedVerticalAlignment
        csTop = 0
        csMiddle = 1
        csBottom = 2
    End Enum
End Namespace
