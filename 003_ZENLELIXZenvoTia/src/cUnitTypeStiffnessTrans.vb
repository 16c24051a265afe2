''' <summary>
''' Represents spring stiffness per unit length units.
''' </summary>
''' <remarks>
''' A spring must be oriented in 3D. Thus, translational spring stiffness has force and length (force over length). It does not have mass.
''' </remarks>
Friend Class cUnitTypeStiffnessTrans
  Inherits cUnitTypeBase
  
  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.StiffnessTrans
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function ShowsInToolTip() As Boolean
    ' Opts in to tool tips, as cUnitTypeStiffnessRot also does.
    Return True
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits, baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
    ' Force over length: the force ratio is divided by the length ratio. Example: equal force
    ' units and a display length factor 12 times the base length factor give 1/12, about 0.0833.
    Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer
    ' Depends on both force and length. The lb, N and kgf rows give 2 everywhere. The kip, kN and
    ' tonf rows follow the same per-length values as cUnitTypeSliderRate, with more places for
    ' smaller length units.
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
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 3
          Case cUnits.eLength.micron : Return 5
          Case cUnits.eLength.mm : Return 5
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 3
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
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 3
          Case cUnits.eLength.micron : Return 5
          Case cUnits.eLength.mm : Return 5
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 3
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
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 3
          Case cUnits.eLength.micron : Return 5
          Case cUnits.eLength.mm : Return 5
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 3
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
    ' The tolerance comes from the base helper, not from a value kept in this class.
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function

  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Function Name(lengthUnit As cUnits.eLength, forceUnit As cUnits.eForce, temperatureUnit As cUnits.eTemperature, Optional lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional specialUnitName As Integer = 0, Optional suppressUnitlessText As Boolean = False) As String
    ' Named as force over length in the given units, which is consistent with the conversion
    ' factor.
    Return cDisplayUnit.UnitsItemName.FOverL(lengthUnit, forceUnit, 0)
  End Function
  
  ''' <summary>
  ''' See <see cref="cUnitTypeBase"/> for details on what this function does.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

    ' Defaults match cUnitTypeStiffnessRot in every unit system: inch and kip, m and kN, mm and
    ' tonf, micron and N.
    Select Case defaultUnitsType

      ' Arguments passed in are kept; only NotApplicable ones fall back to the display unit
      ' defaults.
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

    ' Temperature and special length are always NotApplicable. A defaults type that matches no
    ' case leaves length and force as passed.
    displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

  End Sub

End Class
