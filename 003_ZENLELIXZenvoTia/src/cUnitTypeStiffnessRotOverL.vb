''' <summary>
''' Represent user interface units for angular spring stiffness per unit length or moment spring stiffness per unit length.
''' </summary>
Friend Class cUnitTypeStiffnessRotOverL
  Inherits cUnitTypeBase

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.StiffnessRotOverL
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits, baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
    ' Moment per rotation per length leaves force per rotation. So only the force ratio applies,
    ' and the length unit has no effect on the value.
    Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer
    ' Only the force unit is looked at: kip, kN and tonf get 4 places, and lb, N and kgf get 2.
    Select Case displayUnit.Force
      Case cUnits.eForce.lb : Return 2
      Case cUnits.eForce.kip : Return 4
      Case cUnits.eForce.N : Return 2
      Case cUnits.eForce.kN : Return 4
      Case cUnits.eForce.kgf : Return 2
      Case cUnits.eForce.tonf : Return 4
    End Select
    ' Reached for a force unit not listed, such as NotApplicable.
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
    ' Force over rotation; the length argument is not used, which matches the conversion factor.
    Return cDisplayUnit.UnitsItemName.Force(forceUnit) & "/" & cDisplayUnit.UnitsItemName.Rotation()
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

    ' Only Consistent keeps a force passed in; the named systems always overwrite it.
    Select Case defaultUnitsType

      Case cDisplayUnit.eDefaultUnitsSetType.Consistent : If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
      Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : force = cUnits.eForce.kip
      Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : force = cUnits.eForce.kN
      Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : force = cUnits.eForce.tonf
      Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : force = cUnits.eForce.N

    End Select

    ' Length is always NotApplicable, so the length argument is ignored.
    displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

  End Sub
  
End Class
