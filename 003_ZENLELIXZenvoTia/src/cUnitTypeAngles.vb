''' <summary>
''' Supports cDisplayUnit for operations that use the specific unit type.  There is one xUnitType... per
''' eType.
''' </summary>
Friend Class cUnitTypeAngles
  Inherits cUnitTypeBase

  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.Angles
  End Function
  ''' <summary>
  ''' Overrides the base False, so angles appear in tooltips.
  ''' </summary>
  Friend Overrides Function ShowsInToolTip() As Boolean
    Return True
  End Function

  ''' <summary>
  ''' Always 1, so angle values are not rescaled by any length, force or temperature base unit.
  ''' </summary>
  Friend Overrides Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits, baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
    Return 1
  End Function
  ''' <summary>
  ''' Fixed at 3 places, whatever the unit arguments.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer
    Return 3
  End Function
  Friend Overrides Function DefaultNumberSignificantFigures(displayUnit As cDisplayUnit) As Integer
    Return 1
  End Function
  ''' <summary>
  ''' At the default 3 places, the shared helper gives 5 * 10^-4 / 100 = 5E-6.
  ''' </summary>
  Friend Overrides Function DefaultZeroTolerance(displayUnit As cDisplayUnit) As Double
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function
  ''' <summary>
  ''' Every argument is ignored, so GetUnitsFromUnitsText matches the angle name on its first
  ''' combination, with all units NotApplicable.
  ''' </summary>
  Friend Overrides Function Name(lengthUnit As cUnits.eLength, forceUnit As cUnits.eForce, temperatureUnit As cUnits.eTemperature, Optional lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional specialUnitName As Integer = 0, Optional suppressUnitlessText As Boolean = False) As String
    Return cDisplayUnit.UnitsItemName.Angle()
  End Function
  ''' <summary>
  ''' The preset and all optional arguments are ignored, and every unit is filled as NotApplicable.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
    displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
  End Sub
End Class
