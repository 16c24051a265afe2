''' <summary>
''' Number formatting settings: decimal places for each length unit, digit group size and symbol,
''' and flags for grouping, InclLeading and UseParesForNeg.
''' </summary>
Public Structure sDODecimalDisplay
    Dim DecimalDigitM As Integer
    Dim DecimalDigitCM As Integer
    Dim DecimalDigitMM As Integer
    Dim DecimalDigitFt As Integer
    Dim DecimalDigitIn As Integer
    Dim GroupDigit As Integer
    Dim GroupSymb As String
    Dim UseGroup As Boolean
    Dim InclLeading As Boolean
    Dim UseParesForNeg As Boolean
End Structure
