''' <summary>
''' Required and provided steel at top and bottom for one point at distance Dist and X, Y.
''' </summary>
Public Structure sSDAstPointTB

    Dim TopReq As Double
    Dim TopProv As Double
    Dim BotReq As Double
    Dim BotProv As Double
    Dim Dist As Double
    Dim X As Double
    Dim Y As Double

End Structure
