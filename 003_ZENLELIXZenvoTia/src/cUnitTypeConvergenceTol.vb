''' <summary>
''' A unitless internal display type for convergence tolerance values: IsInternalUnitType returns
''' True, and ShowsInToolTip keeps the base answer of False. ConversionFactor is 1, so values never
''' rescale, and SetDefaultUnits fills every unit as NotApplicable whatever preset is asked for. It
''' shows 6 decimal places by default. Unlike its siblings, its zero tolerance is a fixed 1.0E-20
''' rather than one derived from decimal places, which at 6 places would give 5E-9. Name returns the
''' unitless text, or an empty string when suppressUnitlessText is set. GetUnitsFromUnitsText
''' therefore accepts the unitless text as well as blank text.
''' </summary>
Friend Class cUnitTypeConvergenceTol
  Inherits cUnitTypeBase

  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.ConvergenceTol
  End Function
  Friend Overrides Function IsInternalUnitType() As Boolean
    Return True
  End Function

  Friend Overrides Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits, baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
    Return 1
  End Function
  Friend Overrides Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer
    Return 6
  End Function
  Friend Overrides Function DefaultNumberSignificantFigures(displayUnit As cDisplayUnit) As Integer
    Return 1
  End Function
  Friend Overrides Function DefaultZeroTolerance(displayUnit As cDisplayUnit) As Double
    Return 1.0E-20
  End Function

  Friend Overrides Function Name(lengthUnit As cUnits.eLength, forceUnit As cUnits.eForce, temperatureUnit As cUnits.eTemperature, Optional lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional specialUnitName As Integer = 0, Optional suppressUnitlessText As Boolean = False) As String
    If suppressUnitlessText Then
      Return ""
    Else
      Return cDisplayUnit.UnitsItemName.Unitless()
    End If
  End Function

  Friend Overrides Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
    displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
  End Sub
End Class
