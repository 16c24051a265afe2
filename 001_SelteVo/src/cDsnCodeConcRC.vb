Option Compare Text

''' <summary>
''' The RC design code in use (cApp.DesignCodeRC): material strengths and the rebar development
''' lengths of that code. Strengths come as the code objects are made (e.g. ACI 4 ksi / 60 ksi);
''' a yield strength under 100 is read as ksi, a concrete strength under 20 as ksi. Lengths are
''' multiples of the bar diameter, so they are in the units of inDb.
''' </summary>
Public MustInherit Class cDsnCodeConcRC

    Public Property ConcFc As Double
    Public Property RebarFy As Double
    Public Property RebarFys As Double

    Protected Sub New(ByVal inFc As Double, ByVal inFy As Double, ByVal inFys As Double)
        ConcFc = inFc : RebarFy = inFy : RebarFys = inFys
    End Sub

    ''' <summary>
    ''' Basic tension development length of a bar of diameter inDb at centre spacing inCC.
    ''' </summary>
    Public MustOverride Function DevelopmentLengthInTensionBasic(ByVal inDb As Double, ByVal inCC As Double) As Double

    ''' <summary>
    ''' Compression development length, not less than inMin.
    ''' </summary>
    Public MustOverride Function DevelopmentLengthInCompBasic(ByVal inDb As Double, ByVal inMin As Double) As Double

    ''' <summary>
    ''' Factor on the basic tension length for cover inCov, spacing inCC, bar location, coating
    ''' and lightweight concrete.
    ''' </summary>
    Public MustOverride Function DevLengthInTensionMidfier(ByVal inDb As Double, ByVal inCov As Double, ByVal inCC As Double,
                                                          ByVal inLoc As RebarLocations, ByVal inCoat As RebarCoatingForLd, ByVal inLight As Boolean) As Double

    ''' <summary>
    ''' Strengths in N/mm2.
    ''' </summary>
    Protected Function FcMPa() As Double
        Return If(ConcFc < 20, ConcFc * 6.894757, ConcFc)
    End Function
    Protected Function FyMPa() As Double
        Return If(RebarFy < 100, RebarFy * 6.894757, RebarFy)
    End Function
    ''' <summary>
    ''' Strengths in psi.
    ''' </summary>
    Protected Function FcPsi() As Double
        If ConcFc < 20 Then Return ConcFc * 1000
        If ConcFc < 100 Then Return ConcFc * 145.0377
        Return ConcFc
    End Function
    Protected Function FyPsi() As Double
        If RebarFy < 100 Then Return RebarFy * 1000
        If RebarFy < 1000 Then Return RebarFy * 145.0377
        Return RebarFy
    End Function

End Class
