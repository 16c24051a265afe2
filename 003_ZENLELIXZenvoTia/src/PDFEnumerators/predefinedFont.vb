' The twelve predefined PDF faces as Int16 values 1 to 12: Helvetica, Courier and Times, each in
' regular, bold, oblique and bold-oblique order; no member is 0.
#Region "Imports directives"
Imports System
#End Region

Namespace PDFEnumerators
    Public Enum predefinedFont As Int16
        csHelvetica = 1
        csHelveticaBold = 2
        csHelveticaOblique = 3
        csHelvetivaBoldOblique = 4
        csCourier = 5
        csCourierBold = 6
        csCourierOblique = 7
        csCourierBoldOblique = 8
        csTimes = 9
        csTimesBold = 10
        csTimesOblique = 11
        csTimesBoldOblique = 12
    End Enum
End Namespace
