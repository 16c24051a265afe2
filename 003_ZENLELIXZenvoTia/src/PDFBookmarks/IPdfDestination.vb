' Contract for bookmark targets: each implementer returns its destination as a string value.
Namespace PDFBookmarks
    Public Interface IPdfDestination
        Function getDestinationValue() As String
    End Interface
End Namespace
