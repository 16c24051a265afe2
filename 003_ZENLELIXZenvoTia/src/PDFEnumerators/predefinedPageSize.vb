' Page size choices: csvbPDFFormat at 0, then A1 through A4, each numbered by its size index.
Namespace PDFEnumerators
    Public Enum predefinedPageSize
        csvbPDFFormat = 0
        csA1Page = 1
        csA2Page = 2
        csA3Page = 3
        csA4Page = 4
    End Enum
End Namespace
