' Five display unit types for quantities built from force, length, temperature and seconds, each a
' subclass of cUnitTypeBase that overrides the same set of hooks. A caller finds the class by the
' cDisplayUnit.eType it reports, scales values with ConversionFactor, formats them with decimal
' places looked up first by force unit and then by length unit, and labels them with Name.
' SetDefaultUnits resolves a length, force and temperature trio for a new file and passes it to
' displayUnit.FillUnitsType. Between classes, length multiplies, divides or drops out of the
' factor and label, and temperature enters to the first or the fourth power.
Option Strict On
Option Explicit On

Partial Friend Class cUnitTypePowerOverTemp : Inherits cUnitTypeBase
#Region " Register "
    ''' <summary>
    ''' Ties this class's overrides to cDisplayUnit.eType.PowerOverTemp, whose factor and label
    ''' combine force times length over temperature.
    ''' </summary>
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.PowerOverTemp
    End Function

#End Region
#Region " Unit Conversions "
    ''' <summary>
    ''' Computes the multiplier between the units in 'units' and the base length, force and
    ''' temperature units as the force factor ratio times the length factor ratio, divided by the
    ''' temperature factor ratio. Example: a force ratio of 1000 with equal lengths and temperatures
    ''' gives 1000, and a temperature ratio of 2 then halves it to 500. Only ratios of cUnits.Factor
    ''' values enter, so no temperature offset is applied.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) / (cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits))
    End Function

#End Region
#Region " Number Format Defaults "
    ''' <summary>
    ''' Picks decimal places from a fixed table keyed first by displayUnit.Force and then by
    ''' displayUnit.Length. Any force or length not listed, NotApplicable included, falls back to
    ''' the base class's DefaultNumberDecimalPlacesElse. Example: kip with ft gives 4, while kip
    ''' with mm gives 2.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            ' lb, N and kgf give 2 places for every listed length, so for these forces the length
            ' only matters when it is unlisted and the fallback applies.
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            ' kip, kN and tonf share one pattern: 3 places for inch and cm, 4 for ft and m, and 2
            ' for micron and mm.
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            ' A force outside the six listed units skips the length lookup entirely and takes the
            ' base fallback.
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    ''' <summary>
    ''' A constant 1 for every unit combination; the result does not depend on displayUnit.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Delegates to the base helper GetDefaultZeroToleranceFromDecimalPlaces with the same
    ''' displayUnit, so this class holds no tolerance value of its own.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
#End Region
#Region " Name "
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Joins the moment name for the length and force units, a slash, the temperature name, a
        ' hyphen and the seconds name; if Temp returned "T" and Sec returned "s", the label would
        ' end in "/T-s". The 0 passed to Moment is a fixed third argument.
        Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0) & "/" & cDisplayUnit.UnitsItemName.Temp(temperatureUnit) & "-" & cDisplayUnit.UnitsItemName.Sec()
    End Function

#End Region
#Region " Default Units for File Creation "
    ''' <summary>
    ''' Resolves the length, force and temperature trio and applies it through FillUnitsType. With
    ''' Consistent, any unit the caller set is kept and only NotApplicable ones are filled from
    ''' displayUnit's defaults; the named presets overwrite whatever was passed.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' A defaultUnitsType that matches no Case leaves the arguments as given, so NotApplicable
        ' values can reach FillUnitsType unchanged.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                ' Each of the three checks runs on its own, so a caller can fix one unit, such as
                ' force, and let the other two come from displayUnit.
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()
            ' Example: USCustomary yields inch, kip and F even if the caller passed mm, N or C.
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
        ' Runs after every branch, passing NotApplicable as the special length and 0 as the last
        ' argument.
        displayUnit.FillUnitsType(length, force, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
#End Region

End Class


Partial Friend Class cUnitTypePowerOverTemp4 : Inherits cUnitTypeBase
#Region " Register "
    ''' <summary>
    ''' Ties this class's overrides to cDisplayUnit.eType.PowerOverTemp4, the fourth-power
    ''' temperature form of PowerOverTemp.
    ''' </summary>
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.PowerOverTemp4
    End Function

#End Region
#Region " Unit Conversions "
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Same as PowerOverTemp except the temperature factor ratio is raised to the fourth power
        ' before dividing; the parentheses keep the whole ratio under the exponent, since ^ binds
        ' tighter than /. Example: a temperature ratio of 2 with equal force and length gives 1/16
        ' = 0.0625, and a force ratio of 1000 with it gives 62.5.
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) / ((cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits)) ^ 4)
    End Function

#End Region
#Region " Number Format Defaults "
    ''' <summary>
    ''' Same lookup shape as PowerOverTemp, but kip, kN and tonf give 3 places for every listed
    ''' length instead of varying with length; lb, N and kgf stay at 2, and unlisted units take the
    ''' base fallback.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 3
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 3
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 3
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 3
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 3
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 3
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    ''' <summary>
    ''' A constant 1 for every unit combination, as in the other classes here.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Delegates to the base helper with the same displayUnit, keeping no tolerance value in this
    ''' class.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
#End Region
#Region " Name "
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Differs from PowerOverTemp's label only by the literal "4" placed right after the
        ' temperature name, so with Temp returning "T" the middle reads "/T4-" before the seconds
        ' name.
        Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0) & "/" & cDisplayUnit.UnitsItemName.Temp(temperatureUnit) & "4-" & cDisplayUnit.UnitsItemName.Sec()
    End Function

#End Region
#Region " Default Units for File Creation "
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Same resolution as PowerOverTemp: Consistent fills only NotApplicable arguments from
        ' displayUnit's defaults, and the presets fix all three units.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()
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
        ' Length is passed through here because both the moment label and the length ratio in the
        ' factor use it.
        displayUnit.FillUnitsType(length, force, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
#End Region

End Class


Partial Friend Class cUnitTypePowerOverTemp4L : Inherits cUnitTypeBase
#Region " Register "
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        ' Ties this class's overrides to cDisplayUnit.eType.PowerOverTemp4L, the form with no
        ' length dimension.
        Return cDisplayUnit.eType.PowerOverTemp4L
    End Function

#End Region
#Region " Unit Conversions "
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' No length ratio appears: the force ratio is divided by the fourth power of the
        ' temperature ratio, so any length in 'units' leaves the factor unchanged. Example: a
        ' force ratio of 32 with a temperature ratio of 2 gives 32 / 16 = 2.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) / ((cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits)) ^ 4)
    End Function

#End Region
#Region " Number Format Defaults "
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Keyed on force alone, matching a factor with no length term: lb, N and kgf give 2, kip,
        ' kN and tonf give 4, and anything else takes DefaultNumberDecimalPlacesElse.
        Select Case displayUnit.Force
            Case cUnits.eForce.lb : Return 2
            Case cUnits.eForce.kip : Return 4
            Case cUnits.eForce.N : Return 2
            Case cUnits.eForce.kN : Return 4
            Case cUnits.eForce.kgf : Return 2
            Case cUnits.eForce.tonf : Return 4
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Delegates to the base helper with the same displayUnit; since decimal places here depend
        ' only on force, so does any input this helper takes from them.
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
#End Region
#Region " Name "
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Uses the force name instead of a moment name, so the label has no length part; the
        ' temperature again carries the literal "4" before the hyphen and seconds name.
        Return cDisplayUnit.UnitsItemName.Force(forceUnit) & "/" & cDisplayUnit.UnitsItemName.Temp(temperatureUnit) & "4-" & cDisplayUnit.UnitsItemName.Sec()
    End Function

#End Region
#Region " Default Units for File Creation "
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Only force and temperature are resolved; Consistent never consults DefaultLengthUnit,
        ' and the presets set no length.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                force = cUnits.eForce.kip
                temperature = cUnits.eTemperature.F
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                force = cUnits.eForce.kN
                temperature = cUnits.eTemperature.C
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                force = cUnits.eForce.tonf
                temperature = cUnits.eTemperature.C
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                force = cUnits.eForce.N
                temperature = cUnits.eTemperature.C
        End Select
        ' Length is fixed to NotApplicable, matching the force-only label and the length-free
        ' conversion factor.
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, force, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
#End Region

End Class


Partial Friend Class cUnitTypePowerOverTemp4L2 : Inherits cUnitTypeBase
#Region " Register "
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        ' Ties this class's overrides to cDisplayUnit.eType.PowerOverTemp4L2, the form with force
        ' divided by length.
        Return cDisplayUnit.eType.PowerOverTemp4L2
    End Function

#End Region
#Region " Unit Conversions "
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Force ratio divided by length ratio, then by the fourth power of the temperature ratio.
        ' Example: force ratio 1000 and length ratio 10 with equal temperatures give 100; a
        ' temperature ratio of 2 brings that to 100 / 16 = 6.25.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))) / ((cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits)) ^ 4)
    End Function

#End Region
#Region " Number Format Defaults "
    ''' <summary>
    ''' Same force-then-length lookup as PowerOverTemp, with lb, N and kgf at 2 for every listed
    ''' length.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kip
                ' For kip, kN and tonf the length pattern runs opposite to PowerOverTemp: 4 places
                ' for micron and mm, 3 for inch and cm, and 2 for ft and m.
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 4
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 4
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 4
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select

            ' A force outside the six listed units takes the base fallback without looking at
            ' length.
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Delegates to the base helper with the same displayUnit, keeping no tolerance value in
        ' this class.
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
#End Region
#Region " Name "
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Starts from the force-per-length name that FOverL builds from the length and force
        ' units, then joins the temperature with a hyphen rather than a slash, followed by the
        ' literal "4-" and the seconds name.
        Return cDisplayUnit.UnitsItemName.FOverL(lengthUnit, forceUnit, 0) & "-" & cDisplayUnit.UnitsItemName.Temp(temperatureUnit) & "4-" & cDisplayUnit.UnitsItemName.Sec()
    End Function

#End Region
#Region " Default Units for File Creation "
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Length is resolved here, unlike PowerOverTemp4L and PowerOverTempL, because FOverL in
        ' the label and the length ratio in the factor both need it.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()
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
        ' Passes the resolved length on, so a Consistent call with no length argument uses
        ' displayUnit's default length.
        displayUnit.FillUnitsType(length, force, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
#End Region

End Class


Partial Friend Class cUnitTypePowerOverTempL : Inherits cUnitTypeBase
#Region " Register "
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        ' Ties this class's overrides to cDisplayUnit.eType.PowerOverTempL, the first-power form
        ' with no length dimension.
        Return cDisplayUnit.eType.PowerOverTempL
    End Function

#End Region
#Region " Unit Conversions "
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Force ratio over temperature ratio to the first power, with no length term, so changing
        ' only the length unit never changes the factor. Example: force ratio 1000 with
        ' temperature ratio 2 gives 500.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) / (cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits))
    End Function

#End Region
#Region " Number Format Defaults "
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Same force-only table as PowerOverTemp4L: 2 places for lb, N and kgf, 4 for kip, kN and
        ' tonf, and the base fallback otherwise.
        Select Case displayUnit.Force
            Case cUnits.eForce.lb : Return 2
            Case cUnits.eForce.kip : Return 4
            Case cUnits.eForce.N : Return 2
            Case cUnits.eForce.kN : Return 4
            Case cUnits.eForce.kgf : Return 2
            Case cUnits.eForce.tonf : Return 4
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Delegates to the base helper with the same displayUnit, keeping no tolerance value in
        ' this class.
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
#End Region
#Region " Name "
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Force name, slash, temperature name, hyphen and seconds name, with no "4" after the
        ' temperature and no length part.
        Return cDisplayUnit.UnitsItemName.Force(forceUnit) & "/" & cDisplayUnit.UnitsItemName.Temp(temperatureUnit) & "-" & cDisplayUnit.UnitsItemName.Sec()
    End Function

#End Region
#Region " Default Units for File Creation "
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Like PowerOverTemp4L, only force and temperature are chosen; USCustomary gives kip and
        ' F, MetricSI kN and C, MetricMKS tonf and C, and MetricMicro N and C.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                force = cUnits.eForce.kip
                temperature = cUnits.eTemperature.F
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                force = cUnits.eForce.kN
                temperature = cUnits.eTemperature.C
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                force = cUnits.eForce.tonf
                temperature = cUnits.eTemperature.C
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                force = cUnits.eForce.N
                temperature = cUnits.eTemperature.C
        End Select
        ' Length is fixed to NotApplicable, consistent with the force-only label and a factor that
        ' ignores length.
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, force, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
#End Region

End Class
