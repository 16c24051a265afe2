' Win32 scroll bar selectors held as UInt32: horizontal 0, vertical 1, control 2 and both 3.
#Region "Imports directives"
Imports System
#End Region

Public Enum ScrollBars As UInt32
    SB_HORZ = 0
    SB_VERT = 1
    SB_CTL = 2
    SB_BOTH = 3
End Enum
