''' <summary>
''' Supplies the display rules for a moment-per-length quantity, which in practice scales like a
''' force. The conversion factor and the decimal places depend only on the force unit. The label and
''' the default unit sets still carry a length unit, and SetDefaultUnits fills it in through
''' displayUnit.FillUnitsType using the same presets as the moment type. The class has no fields.
''' </summary>
Friend Class cUnitTypeMomentOverL
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.MomentOverL
    End Function

    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The length ratio does not appear because it cancels out.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' The result is just the force ratio against the base force. For example, a ratio of 2
        ' gives 2 whatever the two length units are.
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)
    End Function

    '''''''''''''''''
    ' These values are special for moment over l.
    '''''''''''''''''
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Only the display unit's Force is read, so changing the length unit never changes the
        ' decimal places. An unlisted force reaches the base fallback.
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Return 2 'Preferred is 0
            Case cUnits.eForce.kip
                Return 3 'Preferred is 3
            Case cUnits.eForce.N
                Return 2 'Preferred is 1
            Case cUnits.eForce.kN
                Return 3 'Preferred is 3
            Case cUnits.eForce.kgf
                Return 2 'Preferred is 2
            Case cUnits.eForce.tonf
                Return 4 'Preferred is 3
            Case Else
                Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function


    ''' <summary>
    ''' The label depends on both length and force, even though the conversion factor does not use
    ''' the length.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        Return cDisplayUnit.UnitsItemName.MomentOverL(lengthUnit, forceUnit)
    End Function

    ''' <summary>
    ''' The presets match the moment type: ft and kip, m and kN, m and tonf, micron and N. An
    ''' unrecognized set type passes the caller's values through unchanged, and temperature and the
    ''' special length are always sent as NotApplicable.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()

            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft
                force = cUnits.eForce.kip

            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m
                force = cUnits.eForce.kN

            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m
                force = cUnits.eForce.tonf

            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
                force = cUnits.eForce.N
        End Select

        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
