Namespace PDFTables
    ''' <summary>
    ''' The data of a columnTableEventHandler event. Nothing in the library raises or reads it yet.
    ''' </summary>
    Public Class columnTableEventArgs
        Inherits EventArgs
    End Class
End Namespace
