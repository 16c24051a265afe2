''' <summary>
''' Represents Rotational Inetia user interface units.
''' </summary>
Friend Class cUnitTypeRotInert
  Inherits cUnitTypeBase


  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.RotInert
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits, baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
    ' The factor scales like force times length: the ratio of the force factors times the ratio of
    ' the length factors. When the units equal the base units, both ratios are 1, so the result is
    ' 1. With a force factor twice the base's and a length factor half the base's, the result is 2
    ' × 0.5 = 1.
    Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer

    ' Decimal places are looked up by force unit first, then by length unit. lb and kgf give 2 for
    ' every length. N gives 2 except with m, which gives 3. kip, kN and tonf share one pattern:
    ' inch 3, ft 4, micron 2, mm 2, cm 3, m 4. For example, kN with m gives 4.
    Select Case displayUnit.Force
      Case cUnits.eForce.lb
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 2
          Case cUnits.eLength.ft : Return 2
          Case cUnits.eLength.micron : Return 2
          Case cUnits.eLength.mm : Return 2
          Case cUnits.eLength.cm : Return 2
          Case cUnits.eLength.m : Return 2
        End Select
      Case cUnits.eForce.kip
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 3
          Case cUnits.eLength.ft : Return 4
          Case cUnits.eLength.micron : Return 2
          Case cUnits.eLength.mm : Return 2
          Case cUnits.eLength.cm : Return 3
          Case cUnits.eLength.m : Return 4
        End Select
      Case cUnits.eForce.N
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 2
          Case cUnits.eLength.ft : Return 2
          Case cUnits.eLength.micron : Return 2
          Case cUnits.eLength.mm : Return 2
          Case cUnits.eLength.cm : Return 2
          Case cUnits.eLength.m : Return 3
        End Select
      Case cUnits.eForce.kN
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 3
          Case cUnits.eLength.ft : Return 4
          Case cUnits.eLength.micron : Return 2
          Case cUnits.eLength.mm : Return 2
          Case cUnits.eLength.cm : Return 3
          Case cUnits.eLength.m : Return 4
        End Select
      Case cUnits.eForce.kgf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 2
          Case cUnits.eLength.ft : Return 2
          Case cUnits.eLength.micron : Return 2
          Case cUnits.eLength.mm : Return 2
          Case cUnits.eLength.cm : Return 2
          Case cUnits.eLength.m : Return 2
        End Select
      Case cUnits.eForce.tonf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 3
          Case cUnits.eLength.ft : Return 4
          Case cUnits.eLength.micron : Return 2
          Case cUnits.eLength.mm : Return 2
          Case cUnits.eLength.cm : Return 3
          Case cUnits.eLength.m : Return 4
        End Select
    End Select

    ' Reached when the force unit, or the length within a matched force, is none of the listed
    ' cases (for example NotApplicable). The inner Select then falls through without returning.
    Return DefaultNumberDecimalPlacesElse

  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DefaultNumberSignificantFigures(displayUnit As cDisplayUnit) As Integer
    ' The significant-figure default is fixed and does not depend on the units in displayUnit.
    Return 1
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DefaultZeroTolerance(displayUnit As cDisplayUnit) As Double
    ' The tolerance comes from the base helper for the same display unit, so it is not set
    ' separately per unit here.
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function Name(lengthUnit As cUnits.eLength, forceUnit As cUnits.eForce, temperatureUnit As cUnits.eTemperature, Optional lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional specialUnitName As Integer = 0, Optional suppressUnitlessText As Boolean = False) As String
    ' The label is built from the length and force units only. The temperature, special-length,
    ' special-name and unitless-text arguments do not affect it.
    Return cDisplayUnit.UnitsItemName.RotInert(lengthUnit, forceUnit)
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)


    ' Consistent keeps any length or force the caller passed and fills only the NotApplicable ones
    ' from displayUnit's defaults. Every other listed set overwrites both. An unlisted set type
    ' passes the caller's values through unchanged, NotApplicable included.
    Select Case defaultUnitsType

      Case cDisplayUnit.eDefaultUnitsSetType.Consistent
        If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
        If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()

      ' In this set, ft with kip gives 4 decimal places in the table above. The SI and MKS pairs
      ' below, m with kN and m with tonf, also give 4.
      Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
        length = cUnits.eLength.ft
        force = cUnits.eForce.kip

      Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
        length = cUnits.eLength.m
        force = cUnits.eForce.kN

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
        length = cUnits.eLength.m
        force = cUnits.eForce.tonf

      ' micron with N gives 2 decimal places in the table above.
      Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
        length = cUnits.eLength.micron
        force = cUnits.eForce.N

    End Select

    ' Temperature, special length and special name are always passed as NotApplicable or 0, so the
    ' caller's temperature and lengthSpecial arguments never reach the display unit.
    displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

  End Sub

End Class
