Option Compare Text

''' <summary>
''' IS 456:2000, 26.2.1: Ld = diameter 0.87 fy / (4 tau_bd), tau_bd by grade (M20 1.2 ... M40 1.9
''' N/mm2), raised 60 % for deformed bars and a further 25 % in compression.
''' </summary>
Public Class cDsnCodeConcRC_IS_456_2000
    Inherits cDsnCodeConcRC

    Public Sub New(ByVal inFc As Double, ByVal inFy As Double, ByVal inFys As Double)
        MyBase.New(inFc, inFy, inFys)
    End Sub

    Private Function TauBd() As Double
        Dim fck As Double = FcMPa()
        Dim t As Double
        If fck < 25 Then
            t = 1.2
        ElseIf fck < 30 Then
            t = 1.4
        ElseIf fck < 35 Then
            t = 1.5
        ElseIf fck < 40 Then
            t = 1.7
        Else
            t = 1.9
        End If
        Return t * 1.6
    End Function

    Public Overrides Function DevelopmentLengthInTensionBasic(ByVal inDb As Double, ByVal inCC As Double) As Double
        Return 0.87 * FyMPa() / (4 * TauBd()) * inDb
    End Function

    Public Overrides Function DevelopmentLengthInCompBasic(ByVal inDb As Double, ByVal inMin As Double) As Double
        Return Math.Max(0.87 * FyMPa() / (4 * TauBd() * 1.25) * inDb, inMin)
    End Function

    ''' <summary>
    ''' The code sets no location, coating or lightweight factor on Ld.
    ''' </summary>
    Public Overrides Function DevLengthInTensionMidfier(ByVal inDb As Double, ByVal inCov As Double, ByVal inCC As Double,
                                                       ByVal inLoc As RebarLocations, ByVal inCoat As RebarCoatingForLd, ByVal inLight As Boolean) As Double
        Return 1.0
    End Function

End Class
