Option Compare Text

''' <summary>
''' ACI 318-05, 12.2.3 and 12.3: ld = 3/40 fy/(lambda sqrt(fc')) psi_t psi_e psi_s / ((cb+Ktr)/db) db,
''' ldc = max(0.02 fy/sqrt(fc'), 0.0003 fy) db.
''' </summary>
Public Class cDsnCodeConcRC_ACI_05
    Inherits cDsnCodeConcRC

    Public Sub New(ByVal inFc As Double, ByVal inFy As Double, ByVal inFys As Double)
        MyBase.New(inFc, inFy, inFys)
    End Sub

    Public Overrides Function DevelopmentLengthInTensionBasic(ByVal inDb As Double, ByVal inCC As Double) As Double
        Return 3.0 / 40.0 * FyPsi() / Math.Sqrt(FcPsi()) * inDb
    End Function

    Public Overrides Function DevelopmentLengthInCompBasic(ByVal inDb As Double, ByVal inMin As Double) As Double
        Dim l As Double = Math.Max(0.02 * FyPsi() / Math.Sqrt(FcPsi()), 0.0003 * FyPsi()) * inDb
        Return Math.Max(l, inMin)
    End Function

    ''' <summary>
    ''' psi_t 1.3 for top bars; psi_e 1.5 (epoxy, cover under 3db or spacing under 6db) or 1.2,
    ''' psi_t psi_e at most 1.7; psi_s 0.8 for bars up to 3/4 in (#6); lambda 1.3 lightweight;
    ''' divided by (cb/db) capped at 2.5, cb the lesser of cover to bar centre and half spacing.
    ''' </summary>
    Public Overrides Function DevLengthInTensionMidfier(ByVal inDb As Double, ByVal inCov As Double, ByVal inCC As Double,
                                                       ByVal inLoc As RebarLocations, ByVal inCoat As RebarCoatingForLd, ByVal inLight As Boolean) As Double
        If inDb <= 0 Then Return 1.0
        Dim psiT As Double = If(inLoc = RebarLocations.Top OrElse inLoc = RebarLocations.CornerTop, 1.3, 1.0)
        Dim psiE As Double = 1.0
        If inCoat = RebarCoatingForLd.Eppoxy Then psiE = If(inCov < 3 * inDb OrElse inCC < 6 * inDb, 1.5, 1.2)
        Dim psiS As Double = If(inDb / If(cApp.WorkUnits Is Nothing, 1.0, cApp.WorkUnits.InchToModel()) <= 0.75 + 0.000001, 0.8, 1.0)
        Dim lam As Double = If(inLight, 1.3, 1.0)
        Dim cb As Double = inCov + inDb / 2
        If inCC > 0 Then cb = Math.Min(cb, inCC / 2)
        Dim conf As Double = Math.Min(2.5, Math.Max(cb / inDb, 1.0))
        Return Math.Min(psiT * psiE, 1.7) * psiS * lam / conf
    End Function

End Class
