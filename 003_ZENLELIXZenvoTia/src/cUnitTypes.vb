' Defines display-unit types for a dimensionless ratio, a time period, and a
' force-length-per-second quantity together with that quantity divided by one, two and three
' lengths. Each class subclasses cUnitTypeBase and answers the same questions a cDisplayUnit asks:
' which eType it is, how to scale values between chosen and base units, how many decimals and
' significant figures to show, which zero tolerance to use, how to spell the label, and which
' length and force to start from. Conversion factors are ratios of cUnits.Factor entries for the
' chosen units over the base units, so only the dimensions that appear in a type change its
' factor. SetDefaultUnits turns a preset into a length and force and passes them to the display
' unit's FillUnitsType. The decimal-place tables read the display unit's Force and Length
' properties.
Option Strict On
Option Explicit On

''' <summary>
''' Dimensionless ratio type: every unit argument is ignored, so values never scale and the label is
''' either the unitless name or empty.
''' </summary>
Friend Class cUnitTypeParMassRatio
    Inherits cUnitTypeBase

    Public Sub New()
        ' Do nothing
    End Sub

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.ParMassRatio
    End Function

    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce,
                                               ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Returns 1 whatever units, base units or display unit are passed, so a stored ratio is
        ' shown unchanged in every unit system.
        Return 1#
    End Function

    ''' <summary>Default number of decimal places.</summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Fixed at four places, with no dependence on the display unit's current units.
        Return 4
    End Function

    ''' <summary>Default number of significant figures.</summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        ' One significant figure, fixed for every unit system like the decimal places above.
        Return 1
    End Function

    ''' <summary>
    ''' Default zero tolerance.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Passes the display unit to the shared base helper instead of returning a constant, so
        ' this type's tolerance is worked out by the same rule the other types here use.
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature,
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0,
                                   Optional ByVal suppressUnitlessText As Boolean = False) As String

        ' With suppressUnitlessText set the label is empty. The length, force, temperature and
        ' special arguments are never read on either path.
        If suppressUnitlessText Then Return ""
        Return cDisplayUnit.UnitsItemName.Unitless
    End Function

    ''' <summary>Set default units.</summary>
    ''' <param name="displayUnit">Display unit object.</param>
    ''' <param name="defaultUnitsType">Defaults type.</param>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType,
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable,
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable,
                                         Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Both the preset and the optional units are ignored. The display unit is always filled
        ' with no applicable length, force or temperature, which matches the factor of 1 above.
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
End Class

''' <summary>
''' Time period type labelled only in seconds: the factor is always 1 and the label is fixed, so a
''' change of unit system does not affect it.
''' </summary>
Friend Class cUnitTypePeriod
    Inherits cUnitTypeBase

    Public Sub New()
        ' Do nothing
    End Sub

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Period
    End Function

    Friend Overrides Function ShowsInToolTip() As Boolean
        ' The only class here that overrides ShowsInToolTip, returning True so periods are flagged
        ' for tooltips. The other classes keep whatever the base class answers.
        Return True
    End Function

    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce,
                                               ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Returns 1 for every unit combination because seconds are the only time label named here,
        ' so no length or force ratio applies.
        Return 1#

    End Function

    ''' <summary>Default number of decimal places.</summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Three places regardless of the display unit's units, with one significant figure below.
        Return 3
    End Function

    ''' <summary>Default number of significant figures.</summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Default zero tolerance.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature,
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0,
                                   Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Always the seconds label. Every argument, including suppressUnitlessText, is ignored, so
        ' the text is never blank.
        Return cDisplayUnit.UnitsItemName.Sec
    End Function

    ''' <summary>Set default units.</summary>
    ''' <param name="displayUnit">Display unit object.</param>
    ''' <param name="defaultUnitsType">Defaults type.</param>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType,
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable,
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable,
                                         Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' As with the ratio type, the preset and the caller's units are discarded and every
        ' dimension is filled as NotApplicable.
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
End Class

''' <summary>
''' Power type whose label is a moment per second, so its factor scales with both the force unit and
''' the length unit.
''' </summary>
Friend Class cUnitTypePower
    Inherits cUnitTypeBase

    Public Sub New()
        ' Do nothing
    End Sub

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Power
    End Function

    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce,
                                               ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Product of the force ratio and the length ratio between chosen and base units, each to
        ' the first power because one force and one length appear in the numerator. For example, a
        ' force ratio of 4 and a length ratio of 12 give 48. The displayUnit and
        ' baseTemperatureUnits arguments are not used.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))

    End Function

    ''' <summary>Default number of decimal places.</summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Decimal places come from a force-by-length table. An unlisted force, or a listed force
        ' whose length is not one of the six cases, leaves the Select without returning and
        ' reaches DefaultNumberDecimalPlacesElse at the end. For example, kip with ft returns 4,
        ' and kip with mm returns 2.
        Select Case displayUnit.Force
            ' The lb, N and kgf rows give 2 places for every listed length.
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
            ' The kip, kN and tonf rows share one pattern: 3 for inch and cm, 4 for ft and m, and
            ' 2 for micron and mm.
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 3
                    Case cUnits.eLength.ft
                        Return 4
                    Case cUnits.eLength.micron
                        Return 2
                    Case cUnits.eLength.mm
                        Return 2
                    Case cUnits.eLength.cm
                        Return 3
                    Case cUnits.eLength.m
                        Return 4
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
                        Return 4
                    Case cUnits.eLength.micron
                        Return 2
                    Case cUnits.eLength.mm
                        Return 2
                    Case cUnits.eLength.cm
                        Return 3
                    Case cUnits.eLength.m
                        Return 4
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
                        Return 4
                    Case cUnits.eLength.micron
                        Return 2
                    Case cUnits.eLength.mm
                        Return 2
                    Case cUnits.eLength.cm
                        Return 3
                    Case cUnits.eLength.m
                        Return 4
                End Select
        End Select
        ' Reached for any force and length pair the table does not cover, such as NotApplicable
        ' units, so the caller still gets a value.
        Return DefaultNumberDecimalPlacesElse
    End Function

    ''' <summary>Default number of significant figures.</summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        ' One significant figure, independent of the decimal table above.
        Return 1
    End Function

    ''' <summary>
    ''' Default zero tolerance.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature,
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0,
                                   Optional ByVal suppressUnitlessText As Boolean = False) As String

        ' Appends a slash and the seconds label to the moment label for the given length and
        ' force. The third argument is passed as 0, and the temperature and special arguments are
        ' not read.
        Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0) & "/" & cDisplayUnit.UnitsItemName.Sec
    End Function

    ''' <summary>Set default units.</summary>
    ''' <param name="displayUnit">Display unit object.</param>
    ''' <param name="defaultUnitsType">Defaults type.</param>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType,
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable,
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable,
                                         Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Resolves length and force before filling. Consistent keeps any unit the caller passed
        ' and replaces only NotApplicable ones with the display unit's own defaults. The named
        ' presets overwrite both arguments. A preset not listed here leaves the caller's values as
        ' they were, possibly still NotApplicable.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                ' US customary pairs kip with inch. MetricSI, MKS and Micro below choose kN with
                ' mm, tonf with mm and N with micron, and each of these pairs has an entry in the
                ' decimal-place table.
                length = cUnits.eLength.inch : force = cUnits.eForce.kip
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.mm : force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm : force = cUnits.eForce.tonf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron : force = cUnits.eForce.N

        End Select
        ' Temperature and lengthSpecial arguments are ignored. Only the resolved length and force
        ' reach the display unit, with 0 as the last argument.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

    End Sub
End Class

''' <summary>
''' Force-per-second type: length is absent from the label, the factor and the defaults, so only the
''' force unit matters.
''' </summary>
Friend Class cUnitTypePowerOverL
    Inherits cUnitTypeBase

    Public Sub New()
        ' Do nothing
    End Sub

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.PowerOverL
    End Function

    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce,
                                               ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Only the force ratio between chosen and base units is used, so switching from inch to m
        ' leaves the factor unchanged. For example, a force ratio of 1000 gives 1000 whatever the
        ' lengths are.
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)
    End Function

    ''' <summary>Default number of decimal places.</summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' A single-level table keyed by force alone, because the unit has no length part. lb, N
        ' and kgf get 2, kip and kN get 3, and tonf gets 4. Any other force falls through to
        ' DefaultNumberDecimalPlacesElse.
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Return 2
            Case cUnits.eForce.kip
                Return 3
            Case cUnits.eForce.kN
                Return 3
            Case cUnits.eForce.N
                Return 2
            Case cUnits.eForce.kgf
                Return 2
            Case cUnits.eForce.tonf
                Return 4
        End Select
        Return DefaultNumberDecimalPlacesElse
    End Function

    ''' <summary>Default number of significant figures.</summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Default zero tolerance.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Same shared helper as the other types, given this display unit.
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature,
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0,
                                   Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Force label followed by a slash and seconds. The length argument is passed in but not
        ' read.
        Return cDisplayUnit.UnitsItemName.Force(forceUnit) & "/" & cDisplayUnit.UnitsItemName.Sec
    End Function

    ''' <summary>Set default units.</summary>
    ''' <param name="displayUnit">Display unit object.</param>
    ''' <param name="defaultUnitsType">Defaults type.</param>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType,
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable,
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable,
                                         Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Same preset handling as the power type, but for force only. Consistent fills a
        ' NotApplicable force from the display unit's default, the named presets pick kip, kN,
        ' tonf or N, and the caller's length is never used.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                force = cUnits.eForce.kip
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                force = cUnits.eForce.tonf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                force = cUnits.eForce.N
        End Select
        ' Length is always sent as NotApplicable, which matches a factor and a decimal table that
        ' ignore length.
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub
End Class

''' <summary>
''' Type whose label is a force-per-length label joined to seconds with a hyphen, so its factor
''' divides by one length ratio.
''' </summary>
Friend Class cUnitTypePowerOverL2
    Inherits cUnitTypeBase

    Public Sub New()
        ' Do nothing
    End Sub

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.PowerOverL2
    End Function

    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce,
                                               ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Force ratio divided by length ratio. For example, a force ratio of 1000 with a length
        ' ratio of 10 gives 100. A length ratio of 1 leaves the force ratio as it is.
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
    End Function

    ''' <summary>Default number of decimal places.</summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Force-by-length table. Pairs it does not match fall through to
        ' DefaultNumberDecimalPlacesElse at the end.
        Select Case displayUnit.Force
            ' The lb, N and kgf rows give 2 for every listed length.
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
            ' The kip, kN and tonf rows give 4 for inch and cm, 3 for ft and m, and 5 for micron
            ' and mm. Here the smaller lengths get more places, whereas the power table gave them
            ' fewer.
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 4
                    Case cUnits.eLength.ft
                        Return 3
                    Case cUnits.eLength.micron
                        Return 5
                    Case cUnits.eLength.mm
                        Return 5
                    Case cUnits.eLength.cm
                        Return 4
                    Case cUnits.eLength.m
                        Return 3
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
                        Return 4
                    Case cUnits.eLength.ft
                        Return 3
                    Case cUnits.eLength.micron
                        Return 5
                    Case cUnits.eLength.mm
                        Return 5
                    Case cUnits.eLength.cm
                        Return 4
                    Case cUnits.eLength.m
                        Return 3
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
                        Return 4
                    Case cUnits.eLength.ft
                        Return 3
                    Case cUnits.eLength.micron
                        Return 5
                    Case cUnits.eLength.mm
                        Return 5
                    Case cUnits.eLength.cm
                        Return 4
                    Case cUnits.eLength.m
                        Return 3
                End Select
        End Select
        ' Fallback for any unmatched force and length, including NotApplicable.
        Return DefaultNumberDecimalPlacesElse
    End Function

    ''' <summary>Default number of significant figures.</summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Default zero tolerance.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature,
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0,
                                   Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Joins the force-per-length label to seconds with a hyphen, not the slash the power and
        ' force-per-second labels use. The third argument is passed as 0.
        Return cDisplayUnit.UnitsItemName.FOverL(lengthUnit, forceUnit, 0) & "-" & cDisplayUnit.UnitsItemName.Sec
    End Function

    ''' <summary>Set default units.</summary>
    ''' <param name="displayUnit">Display unit object.</param>
    ''' <param name="defaultUnitsType">Defaults type.</param>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType,
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable,
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable,
                                         Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Consistent keeps the caller's units and fills NotApplicable ones from the display unit's
        ' defaults. The named presets replace both. Any other value leaves the arguments
        ' untouched.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch : force = cUnits.eForce.kip
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.mm : force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm : force = cUnits.eForce.tonf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron : force = cUnits.eForce.N

        End Select
        ' The resolved length and force are passed through. Temperature and lengthSpecial are
        ' always sent as NotApplicable.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

    End Sub
End Class

''' <summary>
''' Type whose label is a force-per-length-squared label joined to seconds, so its factor divides by
''' the square of the length ratio.
''' </summary>
Friend Class cUnitTypePowerOverL3
    Inherits cUnitTypeBase

    Public Sub New()
        ' Do nothing
    End Sub

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.PowerOverL3
    End Function

    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce,
                                               ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Force ratio divided by the squared length ratio. Because ^ binds tighter than /, the
        ' square applies only to the bracketed length ratio. For example, a force ratio of 1000
        ' and a length ratio of 10 give 1000 / 100 = 10.
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2
    End Function

    ''' <summary>Default number of decimal places.</summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Force-by-length table with the same shape as the single-length type's. Unmatched pairs
        ' reach the fallback at the end.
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
            ' The kip, kN and tonf rows give 3 for inch and cm, 2 for ft and m, and 4 for micron
            ' and mm, one fewer place than the single-length type at every length.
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
            ' The N row gives 2 for every listed length, as do the lb and kgf rows.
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
        ' Fallback for any pair the table does not match.
        Return DefaultNumberDecimalPlacesElse
    End Function

    ''' <summary>Default number of significant figures.</summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Default zero tolerance.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature,
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0,
                                   Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Force-over-length-squared label, then a hyphen, then seconds. The third argument is 0,
        ' as in the other composite labels.
        Return cDisplayUnit.UnitsItemName.FOverL2(lengthUnit, forceUnit, 0) & "-" & cDisplayUnit.UnitsItemName.Sec
    End Function

    ''' <summary>Set default units.</summary>
    ''' <param name="displayUnit">Display unit object.</param>
    ''' <param name="defaultUnitsType">Defaults type.</param>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType,
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable,
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable,
                                         Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Same preset resolution as the other length-and-force types: Consistent fills only
        ' NotApplicable arguments, and the named presets overwrite both.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch : force = cUnits.eForce.kip
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.mm : force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm : force = cUnits.eForce.tonf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron : force = cUnits.eForce.N

        End Select
        ' The resolved length and force reach the display unit. Temperature and lengthSpecial stay
        ' NotApplicable, with 0 as the last argument.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

    End Sub
End Class
