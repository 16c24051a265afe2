''' <summary>
''' Represent user interface units that represent moment or angle spring stiffness (rotational springs not per length).
''' </summary>
Friend Class cUnitTypeStiffnessRot
  Inherits cUnitTypeBase

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.StiffnessRot
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function ShowsInToolTip() As Boolean
    ' Opts in to tool tips, as cUnitTypeStiffnessTrans also does.
    Return True
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits, baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
    ' Moment per rotation: rotation carries no unit, so only force times length is scaled.
    ' Example: equal force units and a display length factor 12 times the base length factor give
    ' 12.
    Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer

    ' Depends on both force and length. The kip, kN and tonf rows share one set of values; lb, N
    ' and kgf give 2 for every length.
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
          Case cUnits.eLength.m : Return 2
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

    ' Reached when either unit is not in the table, for example NotApplicable.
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
    ' The tolerance comes from the base helper, so this class keeps no tolerance value of its own.
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function
  
  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function Name(lengthUnit As cUnits.eLength, forceUnit As cUnits.eForce, temperatureUnit As cUnits.eTemperature, Optional lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional specialUnitName As Integer = 0, Optional suppressUnitlessText As Boolean = False) As String
    ' Built as moment over rotation, so the name follows both the length and the force unit.
    Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0) & "/" & cDisplayUnit.UnitsItemName.Rotation()
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

    ' These defaults differ from cUnitTypeRotInert for USCustomary (inch, not ft) and MetricMKS
    ' (mm, not m), even though the conversion factor is the same.
    Select Case defaultUnitsType

      ' Arguments passed in are kept; only NotApplicable ones take the display unit defaults.
      Case cDisplayUnit.eDefaultUnitsSetType.Consistent
        If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
        If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()

      Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
        length = cUnits.eLength.inch
        force = cUnits.eForce.kip

      Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
        length = cUnits.eLength.m
        force = cUnits.eForce.kN

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
        length = cUnits.eLength.mm
        force = cUnits.eForce.tonf

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
        length = cUnits.eLength.micron
        force = cUnits.eForce.N

    End Select

    ' Temperature and special length are always NotApplicable here. A defaults type that matches
    ' no case leaves length and force as passed.
    displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

  End Sub
  
End Class
