' Friend preview zoom choices: actual size, full page, page width, two pages or custom.
#Region "Imports directives"
Imports System

#End Region

Friend Enum ZoomMode
    ActualSize
    FullPage
    PageWidth
    TwoPages
    Custom
End Enum
