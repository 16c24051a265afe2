''' <summary>
''' Supports cDisplayUnit for operations that use the specific unit type.  There is one xUnitType... per
''' eType.
''' </summary>
Friend Class cUnitTypeAbsDist
  Inherits cUnitTypeBase

  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.AbsDist
  End Function
  Friend Overrides Function ShowsInToolTip() As Boolean
    Return True
  End Function

  ''' <summary>
  ''' Ratio of the per-inch factors from cUnits.Factor.Length, display unit over base unit. For
  ''' example, mm shown against an m base gives 25.4 / 0.0254 = 1000. A NotApplicable length on
  ''' either side makes Factor.Length throw.
  ''' </summary>
  Friend Overrides Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits, baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
    Return cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)
  End Function
  ''' <summary>
  ''' Coarser units get more places: ft and m show 4, inch and cm 3, micron and mm 2. Any other
  ''' length, NotApplicable included, falls back to the shared base value of 2.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer
    Select Case displayUnit.Length
      Case cUnits.eLength.inch : Return 3
      Case cUnits.eLength.ft : Return 4
      Case cUnits.eLength.micron : Return 2
      Case cUnits.eLength.mm : Return 2
      Case cUnits.eLength.cm : Return 3
      Case cUnits.eLength.m : Return 4
      Case Else : Return MyBase.DefaultNumberDecimalPlacesElse
    End Select
  End Function
  Friend Overrides Function DefaultNumberSignificantFigures(displayUnit As cDisplayUnit) As Integer
    Return 1
  End Function
  Friend Overrides Function DefaultZeroTolerance(displayUnit As cDisplayUnit) As Double
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function
  ''' <summary>
  ''' Only the length unit shapes the name; the force, temperature and special arguments are
  ''' ignored.
  ''' </summary>
  Friend Overrides Function Name(lengthUnit As cUnits.eLength, forceUnit As cUnits.eForce, temperatureUnit As cUnits.eTemperature, Optional lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional specialUnitName As Integer = 0, Optional suppressUnitlessText As Boolean = False) As String
    Return cDisplayUnit.UnitsItemName.Length(lengthUnit)
  End Function
  ''' <summary>
  ''' Consistent keeps the caller's length, or asks displayUnit for its default length when none was
  ''' given. Each preset forces a fixed unit. A preset not listed here leaves length as passed.
  ''' Force and temperature are always filled as NotApplicable, whatever the caller supplied.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
    Select Case defaultUnitsType
      Case cDisplayUnit.eDefaultUnitsSetType.Consistent
        If length = cUnits.eLength.NotApplicable Then
          length = displayUnit.DefaultLengthUnit()
        End If
      Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
        length = cUnits.eLength.ft
      Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
        length = cUnits.eLength.m
      Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
        length = cUnits.eLength.m
      Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
        length = cUnits.eLength.micron
    End Select
    displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
  End Sub

End Class
