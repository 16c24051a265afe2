''' <summary>
''' Supports cDisplayUnit for operations that use the specific unit type.  There is one xUnitType... per
''' eType.
''' </summary>
Friend Class cUnitTypeAccelRot
  Inherits cUnitTypeBase

  ''' <summary>
  ''' No ShowsInToolTip override, so the base answer of False applies.
  ''' </summary>
  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.AccelRot
  End Function

  ''' <summary>
  ''' Always 1, so rotational acceleration values are never rescaled by the chosen length, force or
  ''' temperature units.
  ''' </summary>
  Friend Overrides Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits, baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
    Return 1
  End Function
  ''' <summary>
  ''' Fixed at 3 places, whatever length displayUnit holds.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer
    Return 3
  End Function
  Friend Overrides Function DefaultNumberSignificantFigures(displayUnit As cDisplayUnit) As Integer
    Return 1
  End Function
  ''' <summary>
  ''' Uses the current NumberDecimalPlaces; at 3 places the base helper gives 5E-6.
  ''' </summary>
  Friend Overrides Function DefaultZeroTolerance(displayUnit As cDisplayUnit) As Double
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function
  ''' <summary>
  ''' Rotation name, a slash, the seconds name and a literal "2" for the square. Every argument is
  ''' ignored, so all unit combinations give the same text.
  ''' </summary>
  Friend Overrides Function Name(lengthUnit As cUnits.eLength, forceUnit As cUnits.eForce, temperatureUnit As cUnits.eTemperature, Optional lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional specialUnitName As Integer = 0, Optional suppressUnitlessText As Boolean = False) As String
    Return cDisplayUnit.UnitsItemName.Rotation() & "/" & cDisplayUnit.UnitsItemName.Sec() & "2"
  End Function
  ''' <summary>
  ''' Ignores the preset and every optional argument, and fills all units as NotApplicable.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
    displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
  End Sub
End Class
