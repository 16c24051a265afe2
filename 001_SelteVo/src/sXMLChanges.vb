''' <summary>
''' Wraps an array of sXMLChange items; the array is Nothing until allocated.
''' </summary>
Public Structure sXMLChanges
    Dim Items() As sXMLChange
End Structure
