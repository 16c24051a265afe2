' Defines four display-unit types on cUnitTypeBase: length to the fifth power, length to the sixth
' power, a length-over-rotation type, and a fixed type whose label is "m". Each class answers the
' same set of overrides. ConversionFactor scales between a unit set and a base length unit.
' DefaultNumberDecimalPlaces chooses precision from displayUnit.Length. Name builds the label.
' SetDefaultUnits picks a length for a preset and passes it to displayUnit.FillUnitsType, with
' force and temperature always NotApplicable.
Partial Friend Class cUnitTypeLength5
    Inherits cUnitTypeBase
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Length5
    End Function
    ''' <summary>
    ''' Takes the ratio of the chosen length factor to the base length factor and raises it to the
    ''' fifth power, so every length dimension is scaled. If the two factors differ by a ratio of
    ''' 10, the result is 10^5 = 100000. Force and temperature arguments are ignored.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        Return (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 5
    End Function
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Precision depends only on the length unit. Any length not listed, including
        ' NotApplicable, falls to the base class value DefaultNumberDecimalPlacesElse.
        Select Case displayUnit.Length
            Case cUnits.eLength.inch : Return 2
            Case cUnits.eLength.ft : Return 6
            Case cUnits.eLength.micron : Return 2
            Case cUnits.eLength.mm : Return 1
            Case cUnits.eLength.cm : Return 1
            Case cUnits.eLength.m : Return 6
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Delegates to the base helper with the same display unit, so this class supplies no
        ' tolerance rule of its own.
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Only lengthUnit reaches the label lookup. The force, temperature, special-length and
        ' suppress arguments are accepted to match the base signature but have no effect.
        Return cDisplayUnit.UnitsItemName.Length5(lengthUnit)
    End Function
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                         Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                         Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        ' Only the Consistent preset honours a caller-supplied length. Every other listed preset
        ' overwrites it. A preset value not listed here leaves length as passed, which may still
        ' be NotApplicable.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                ' For Consistent, NotApplicable means "use the display unit's own default length".
                ' An explicit length such as mm is kept unchanged.
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
        End Select

        ' Force, temperature and special length are forced to NotApplicable, and the last argument
        ' is 0, whatever the caller passed in. Only the resolved length varies.
        displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
End Class
Partial Friend Class cUnitTypeLength6
    Inherits cUnitTypeBase
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Length6
    End Function
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Same scheme as the fifth-power type but with exponent 6. A factor ratio of 10 gives 10^6
        ' = 1000000.
        Return (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 6
    End Function
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' This has the same shape as the fifth-power table, but ft and m drop to 3 places here,
        ' compared with 6 for the fifth-power type.
        Select Case displayUnit.Length
            Case cUnits.eLength.inch : Return 2
            Case cUnits.eLength.ft : Return 3
            Case cUnits.eLength.micron : Return 2
            Case cUnits.eLength.mm : Return 1
            Case cUnits.eLength.cm : Return 1
            Case cUnits.eLength.m : Return 3
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        Return cDisplayUnit.UnitsItemName.Length6(lengthUnit)
    End Function
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                         Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                         Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        ' The preset choices differ from the fifth-power type. USCustomary gives inch, MetricSI
        ' gives cm and MetricMKS gives mm, while MetricMicro still gives micron.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.cm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
        End Select

        displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
End Class
Partial Friend Class cUnitTypeLengthOverRad
    Inherits cUnitTypeBase
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.LengthOverRad
    End Function
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' The ratio is not raised to any power, so only the length part is scaled and the rotation
        ' part of the unit is left as is. A factor ratio of 10 gives 10.
        Return cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)
    End Function
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' The fallback for unlisted lengths matches the other tables. Listed lengths here use 3 to
        ' 5 places, higher than the power types.
        Select Case displayUnit.Length
            Case cUnits.eLength.inch : Return 4
            Case cUnits.eLength.ft : Return 5
            Case cUnits.eLength.micron : Return 3
            Case cUnits.eLength.mm : Return 3
            Case cUnits.eLength.cm : Return 4
            Case cUnits.eLength.m : Return 5
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Joins the length label and the fixed rotation label with a slash. The force and
        ' temperature arguments are not used.
        Return cDisplayUnit.UnitsItemName.Length(lengthUnit) & "/" & cDisplayUnit.UnitsItemName.Rotation
    End Function
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                         Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                         Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        ' USCustomary gives inch. Both MetricSI and MetricMKS give mm, and MetricMicro gives
        ' micron.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.mm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
        End Select

        displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
End Class

Partial Friend Class cUnitTypeM
    Inherits cUnitTypeBase
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.m
    End Function
    ''' <summary>
    ''' Of the four classes in this file, this is the only one that overrides this member to return
    ''' True.
    ''' </summary>
    Friend Overrides Function IsInternalUnitType() As Boolean
        Return True
    End Function
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Returns 1 whatever the unit set or base units are, so values of this type are never
        ' rescaled when units change.
        Return 1
    End Function
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Fixed precision that does not depend on the display unit's length, so no fallback case
        ' is needed.
        Return 3
    End Function
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' The label is a constant and ignores every argument, so it never follows the current unit
        ' set.
        Return "m"
    End Function
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                         Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                         Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        ' Ignores the preset and all optional arguments. The display unit is always filled with
        ' NotApplicable for every unit and 0 for the last argument.
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
End Class
