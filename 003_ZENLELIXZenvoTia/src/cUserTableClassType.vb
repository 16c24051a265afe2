' Abstract model base whose subclasses return, for a given user table type, the class types used
' to define and to display that table.
Imports System
Imports ZENLELIX.MVVM

Public MustInherit Class cUserTableClassType
    Inherits cModelBase

    Public MustOverride Function GetUserTableClassTypeForTableDefinition(ByVal myUserTableType As cUserTableItemCollection.eTableType) As System.Type
    Public MustOverride Function GetUserTableClassTypeForTableDisplay(ByVal myUserTableType As cUserTableItemCollection.eTableType) As System.Type
End Class
