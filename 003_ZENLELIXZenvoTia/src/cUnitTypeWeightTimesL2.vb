''' <summary>
''' Describes display units for a quantity measured as force times length squared, covering its
''' conversion factor, default precision, name and default unit choice. Each override reads only the
''' force and length parts of a display unit, and every unit system it picks sets temperature to
''' NotApplicable. DefaultZeroTolerance builds on the decimal places chosen by
''' DefaultNumberDecimalPlaces, so changing that table also changes the tolerance.
''' </summary>
Friend Class cUnitTypeWeightTimesL2
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.WeightTimesL2
    End Function

    Friend Overrides Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits,
                                               baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Multiplies the force ratio by the square of the length ratio, each ratio taken as the
        ' chosen unit's factor over the base unit's factor. For example, if the factors gave a
        ' force ratio of 1000 and a length ratio of 0.01, the result would be 1000 × 0.0001 = 0.1.
        ' The temperature arguments do not enter the result.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2
    End Function
    ''' <summary>
    ''' Looks up decimal places first by force unit, then by length unit, so both must match a
    ''' listed pair: for kip with ft the result is 4, and for N with m it is 3. Any force or length
    ''' not listed falls back to DefaultNumberDecimalPlacesElse.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 3
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function
    Friend Overrides Function DefaultNumberSignificantFigures(displayUnit As cDisplayUnit) As Integer
        ' Returns 1 for every display unit, whatever its force and length.
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function


    Friend Overrides Function Name(lengthUnit As cUnits.eLength, forceUnit As cUnits.eForce, temperatureUnit As cUnits.eTemperature,
                                   Optional lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional specialUnitName As Integer = 0, Optional suppressUnitlessText As Boolean = False) As String
        ' The name is built from length and force only; temperature, the special length option,
        ' the special name and suppressUnitlessText do not affect it.
        Return cDisplayUnit.UnitsItemName.FTimesL2(lengthUnit, forceUnit)
    End Function

    Friend Overrides Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable,
                                         Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Consistent keeps any length or force the caller passed and fills from the display unit's
        ' defaults only those left NotApplicable. The other named systems overwrite both values,
        ' and an unlisted set type leaves the passed values as they are.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()

            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft
                force = cUnits.eForce.lb
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m
                force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m
                force = cUnits.eForce.kgf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
                force = cUnits.eForce.N
        End Select
        ' Temperature and special length are always passed as NotApplicable, whatever the caller
        ' supplied.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
End Class
