' Handler signature for column table events, passing the sender and a columnTableEventArgs.
#Region "Imports directives"
Imports System
#End Region

Namespace PDFTables
    Public Delegate Sub columnTableEventHandler(ByVal sender As Object, ByVal e As columnTableEventArgs)
End Namespace
