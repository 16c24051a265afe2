Option Compare Text

''' <summary>
''' Text helpers.
''' </summary>
Public Class cString

    ''' <summary>
    ''' Trimmed, with runs of white space made single spaces: " C1   A " gives "C1 A".
    ''' </summary>
    Public Shared Function FormatText(ByVal inText As String) As String
        Return String.Join(" ", If(inText, "").Split(New Char() {" "c, vbTab, vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries))
    End Function

End Class
