' PDF destination view kinds XYZ, Fit, FitH, FitV and FitR numbered 1 to 5, with 0 meaning none.
Namespace PDFEnumerators
    Friend Enum pdfDestinationType
        csNone = 0
        csXYZ = 1
        csFit = 2
        csFitH = 3
        csFitV = 4
        csFitR = 5
    End Enum
End Namespace
