' Describes a display unit type for force per length per temperature, whose label also ends in
' seconds, as an override of cUnitTypeBase. ConversionFactor combines the chosen force, length and
' temperature units into one multiplier toward the base units. DefaultNumberDecimalPlaces picks a
' precision from the force and length pair, and Name builds the label from the same three units.
' SetDefaultUnits settles the three units, either from a named unit set or from the caller's
' values, and hands them to FillUnitsType on the display unit.
Option Strict On
Option Explicit On

Friend Class cUnitTypePowerOverTempL2
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.PowerOverTempL2
    End Function

    ''' <summary>
    ''' Chains three ratios of display factor to base factor: the force ratio, divided by the length
    ''' ratio, divided by the temperature ratio. For example, a force ratio of 1000, a length ratio
    ''' of 10 and a temperature ratio of 2 give 1000 / 10 / 2 = 50. The displayUnit argument is not
    ''' read, so only the units object and the three base units decide the result.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
        ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        Dim factor As Double

        'convert from display units of this unit type to base internal units of this unit type
        factor = (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) / _
            (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) / _
            (cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits))

        Return factor
    End Function

    ''' <summary>
    ''' Precision depends on both the force unit and the length unit. For lb, N and kgf every listed
    ''' length gives 2 places. For kip, kN and tonf it is 4 for micron or mm, 3 for inch or cm, and
    ''' 2 for ft or m.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 2
                    Case cUnits.eLength.ft
                        Return 2
                    Case cUnits.eLength.micron
                        Return 2
                    Case cUnits.eLength.mm
                        Return 2
                    Case cUnits.eLength.cm
                        Return 2
                    Case cUnits.eLength.m
                        Return 2
                End Select
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 3
                    Case cUnits.eLength.ft
                        Return 2
                    Case cUnits.eLength.micron
                        Return 4
                    Case cUnits.eLength.mm
                        Return 4
                    Case cUnits.eLength.cm
                        Return 3
                    Case cUnits.eLength.m
                        Return 2
                End Select
            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 2
                    Case cUnits.eLength.ft
                        Return 2
                    Case cUnits.eLength.micron
                        Return 2
                    Case cUnits.eLength.mm
                        Return 2
                    Case cUnits.eLength.cm
                        Return 2
                    Case cUnits.eLength.m
                        Return 2
                End Select
            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 3
                    Case cUnits.eLength.ft
                        Return 2
                    Case cUnits.eLength.micron
                        Return 4
                    Case cUnits.eLength.mm
                        Return 4
                    Case cUnits.eLength.cm
                        Return 3
                    Case cUnits.eLength.m
                        Return 2
                End Select
            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 2
                    Case cUnits.eLength.ft
                        Return 2
                    Case cUnits.eLength.micron
                        Return 2
                    Case cUnits.eLength.mm
                        Return 2
                    Case cUnits.eLength.cm
                        Return 2
                    Case cUnits.eLength.m
                        Return 2
                End Select
            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 3
                    Case cUnits.eLength.ft
                        Return 2
                    Case cUnits.eLength.micron
                        Return 4
                    Case cUnits.eLength.mm
                        Return 4
                    Case cUnits.eLength.cm
                        Return 3
                    Case cUnits.eLength.m
                        Return 2
                End Select
        End Select

        ' Reached when the force unit is not one of the six above. It is also reached when the
        ' force matches but the length is not one of the six listed, because an inner Select with
        ' no match falls out of the outer Select as well; the base class then supplies its general
        ' value.
        Return DefaultNumberDecimalPlacesElse
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Passes the display unit to the base helper, so this type adds no tolerance rule of its own.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' Joins three labels with hyphens: force over length, then temperature, then seconds. The
    ''' special length, special name and suppress flag arguments are not read, so the text depends
    ''' only on the three unit arguments.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
        Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, _
        Optional ByVal suppressUnitlessText As Boolean = False) As String
        Return cDisplayUnit.UnitsItemName.FOverL(lengthUnit, forceUnit, 0) & _
            "-" & cDisplayUnit.UnitsItemName.Temp(temperatureUnit) & _
            "-" & cDisplayUnit.UnitsItemName.Sec()
    End Function

    ''' <summary>
    ''' Chooses the length, force and temperature to store, then passes them to FillUnitsType with
    ''' no special length and a zero special name. The lengthSpecial argument therefore has no
    ''' effect for this type.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        Select Case defaultUnitsType
            ' Consistent keeps each unit the caller passed and fills only those left as
            ' NotApplicable from the display unit's own defaults. For example, a call passing only
            ' kN keeps kN and takes length and temperature from the defaults.
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                'leave current length, force, temperature units unless not appropriate (not set)
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit
                If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()
            ' The named sets below overwrite all three units whatever the caller passed. A
            ' defaultUnitsType that matches no case leaves the arguments as they came,
            ' NotApplicable included.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch
                force = cUnits.eForce.kip
                temperature = cUnits.eTemperature.F
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.mm
                force = cUnits.eForce.kN
                temperature = cUnits.eTemperature.C
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm
                force = cUnits.eForce.tonf
                temperature = cUnits.eTemperature.C
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
                force = cUnits.eForce.N
                temperature = cUnits.eTemperature.C
        End Select

        ' now finally fill units 
        displayUnit.FillUnitsType(length, force, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
