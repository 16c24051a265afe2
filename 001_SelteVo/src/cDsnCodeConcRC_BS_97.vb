Option Compare Text

''' <summary>
''' BS 8110-1:1997, 3.12.8: anchorage length 0.87 fy / (4 fbu) diameter, fbu = beta sqrt(fcu),
''' beta 0.5 in tension and 0.63 in compression (type 2 deformed bars).
''' </summary>
Public Class cDsnCodeConcRC_BS_97
    Inherits cDsnCodeConcRC

    Public Sub New(ByVal inFc As Double, ByVal inFy As Double, ByVal inFys As Double)
        MyBase.New(inFc, inFy, inFys)
    End Sub

    Public Overrides Function DevelopmentLengthInTensionBasic(ByVal inDb As Double, ByVal inCC As Double) As Double
        Return 0.87 * FyMPa() / (4 * 0.5 * Math.Sqrt(FcMPa())) * inDb
    End Function

    Public Overrides Function DevelopmentLengthInCompBasic(ByVal inDb As Double, ByVal inMin As Double) As Double
        Return Math.Max(0.87 * FyMPa() / (4 * 0.63 * Math.Sqrt(FcMPa())) * inDb, inMin)
    End Function

    ''' <summary>
    ''' 1.4 for top bars, 1.25 for lightweight concrete (bond stress 80 %).
    ''' </summary>
    Public Overrides Function DevLengthInTensionMidfier(ByVal inDb As Double, ByVal inCov As Double, ByVal inCC As Double,
                                                       ByVal inLoc As RebarLocations, ByVal inCoat As RebarCoatingForLd, ByVal inLight As Boolean) As Double
        Dim f As Double = If(inLoc = RebarLocations.Top OrElse inLoc = RebarLocations.CornerTop, 1.4, 1.0)
        If inLight Then f *= 1.25
        Return f
    End Function

End Class
