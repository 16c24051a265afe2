''' <summary>
''' Supplies the display rules for a reciprocal-area quantity. The conversion factor, the decimal
''' places and the label depend only on the length unit, and the length enters squared.
''' SetDefaultUnits chooses a length for each default set and fills it in through
''' displayUnit.FillUnitsType, leaving force and temperature NotApplicable. The class has no fields.
''' </summary>
Friend Class cUnitTypeOneOverLength2
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.OneOverLength2
    End Function

    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' The ^ operator is applied before the division, so the result is 1 over the squared
        ' length ratio. For example, a ratio of 10 gives 1 / 100 = 0.01, and a ratio of 0.5 gives
        ' 4.
        Return 1 / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2
    End Function

    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Only the display unit's Length is read: micron and mm give 6, inch and cm give 5, ft
        ' gives 4 and m gives 3. An unlisted length reaches the base fallback.
        Select Case displayUnit.Length
            Case cUnits.eLength.inch
                Return 5
            Case cUnits.eLength.ft
                Return 4
            Case cUnits.eLength.micron
                Return 6
            Case cUnits.eLength.mm
                Return 6
            Case cUnits.eLength.cm
                Return 5
            Case cUnits.eLength.m
                Return 3
            Case Else
                Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        ' This returns a fixed 1 for every length.
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' This calls the shared base helper with the same display unit.
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' The text "2" is joined after the length name, so the label reads "1/", then the length
        ' name, then "2". All other arguments are ignored.
        Return "1/" & cDisplayUnit.UnitsItemName.Length(lengthUnit) & "2"
    End Function
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' There is no Case Else, so an unrecognized set type passes the caller's length through
        ' unchanged. In the Consistent case, only a NotApplicable length is replaced with the
        ' display unit's default.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
        End Select

        ' Force, temperature and the special length are always sent as NotApplicable, with a
        ' special-name flag of 0.
        displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
