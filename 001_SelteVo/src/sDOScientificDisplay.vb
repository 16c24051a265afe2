''' <summary>
''' Digit counts for scientific notation: decimal places and power digits.
''' </summary>
Public Structure sDOScientificDisplay
    Dim DecimalDigit As Integer
    Dim PowerDigit As Integer
End Structure
