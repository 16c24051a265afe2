''' <summary>
''' Represent internal slide or spin rate load pattern units.
''' </summary>
Friend Class cUnitTypeSliderRate
  Inherits cUnitTypeBase

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.SliderRate
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits, baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
    ' This is the inverse of the length ratio, so the value is per unit length. Example: a display
    ' length factor 1000 times the base length factor gives 0.001. Force takes no part.
    Return 1.0 / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer
    ' Only the length unit matters, and smaller length units get more decimal places.
    Select Case displayUnit.Length
      Case cUnits.eLength.inch : Return 4
      Case cUnits.eLength.ft : Return 3
      Case cUnits.eLength.micron : Return 5
      Case cUnits.eLength.mm : Return 5
      Case cUnits.eLength.cm : Return 4
      Case cUnits.eLength.m : Return 3
    End Select
    ' Reached for any length unit not listed, including NotApplicable.
    Return DefaultNumberDecimalPlacesElse
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DefaultNumberSignificantFigures(displayUnit As cDisplayUnit) As Integer
    Return 1
  End Function
  
  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DefaultZeroTolerance(displayUnit As cDisplayUnit) As Double
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function
  
  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function Name(lengthUnit As cUnits.eLength, forceUnit As cUnits.eForce, temperatureUnit As cUnits.eTemperature, Optional lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional specialUnitName As Integer = 0, Optional suppressUnitlessText As Boolean = False) As String
    ' Seconds per length unit; the force and temperature arguments are not used.
    Return cDisplayUnit.UnitsItemName.Sec() & "/" & cDisplayUnit.UnitsItemName.Length(lengthUnit)
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

    ' Only Consistent keeps a length passed in; the named systems always overwrite it.
    Select Case defaultUnitsType
      Case cDisplayUnit.eDefaultUnitsSetType.Consistent : If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
      Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.inch
      Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.mm
      Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.mm
      Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.micron
    End Select

    ' Force is always NotApplicable here, so a force argument has no effect.
    displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

  End Sub
  
End Class
