' Program identifiers given distinct powers of two, so several can be combined with Or.
#Region "Imports directives"
Imports System
#End Region

Public Enum eProg
    SAP2000 = 1
    ETABS = 2
    SAFE = 4
    ZenleLixBridge = 8
End Enum
