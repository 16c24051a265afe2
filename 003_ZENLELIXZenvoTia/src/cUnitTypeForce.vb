' Defines five unit-type classes: force, expansion, force per length, energy per temperature, and
' force over squared length over temperature. Each derives from cUnitTypeBase and overrides the
' same set of members. For a cDisplayUnit, each class reports its type tag and computes a
' conversion factor as ratios of cUnits.Factor values for the display units against the base
' units. Each also picks default decimal places from the display force and/or length, builds a
' label from cDisplayUnit.UnitsItemName pieces, and applies a preset unit system through
' FillUnitsType. Every class reads only the length, force and temperature components its own
' formula needs and passes NotApplicable for the rest when filling units. The decimal-place tables
' and the SetDefaultUnits presets are coded separately in each class, so a change made in one
' class must be repeated by hand in the others.
Option Strict On
Option Explicit On

''' <summary>
''' Pure force quantity: only the force component of a unit set is read, and length and temperature
''' are filled as NotApplicable.
''' </summary>
Friend Class cUnitTypeForce
    Inherits cUnitTypeBase
    Public Sub New()
    End Sub

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Force
    End Function

    ''' <summary>
    ''' Force, Expansion and FOverL answer True here, while the two energy classes further down do
    ''' not override this member and take whatever cUnitTypeBase returns.
    ''' </summary>
    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function


    ''' <summary>
    ''' The result is the display force factor divided by the base force factor, and the length and
    ''' temperature arguments are ignored. With hypothetical factors of 1000 for units.Force and 1
    ''' for the base force, the result is 1000.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits))
    End Function

    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Decimal places depend only on the display force unit: 2 for lb, N and kgf, 3 for kip, 4
        ' for kN and tonf. Any other force, including NotApplicable, gets the base class default
        ' with no assertion.
        Select Case displayUnit.Force
            Case cUnits.eForce.lb : Return 2
            Case cUnits.eForce.kip : Return 3
            Case cUnits.eForce.N : Return 2
            Case cUnits.eForce.kN : Return 4
            Case cUnits.eForce.kgf : Return 2
            Case cUnits.eForce.tonf : Return 4
            Case Else : Return cUnitTypeBase.DefaultNumberDecimalPlacesElse
        End Select
    End Function

    ''' <summary>
    ''' One significant figure is the default returned by every class in this file.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function


    ''' <summary>
    ''' Tolerance comes from the shared base helper given the display unit, and no class here sets
    ''' its own value.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return cUnitTypeBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' Only forceUnit is used: the label is the plain force unit name, and the length, temperature
    ''' and optional arguments are ignored.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        Return cDisplayUnit.UnitsItemName.Force(forceUnit)
    End Function

    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Consistent keeps a force passed in by the caller and fills only NotApplicable from the
        ' display unit's default. The named presets (kip, kN, tonf, N) overwrite whatever was
        ' passed. A preset value not listed here leaves the caller's force unchanged, even if it
        ' is NotApplicable.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent : If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : force = cUnits.eForce.kip
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : force = cUnits.eForce.tonf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : force = cUnits.eForce.N
        End Select
        ' Length and temperature go in as NotApplicable, and the special length and special name
        ' index are cleared.
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub


End Class

''' <summary>
''' Expansion expressed as a length per length, where the display length is set against a reference
''' length from the same system.
''' </summary>
Friend Class cUnitTypeExpansion
    Inherits cUnitTypeBase

    Public Sub New()
    End Sub
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Expansion
    End Function

    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Only units.Length decides the result; displayUnit and the three base unit arguments are not
    ''' used. Inch is measured against ft, mm and cm against m, and ft, m and micron are their own
    ''' reference, so they return exactly 1. For inch the result is Factor(inch)/Factor(ft). For mm
    ''' it is Factor(mm)/Factor(m).
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        Select Case units.Length
            Case cUnits.eLength.inch : Return cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(cUnits.eLength.ft)
            Case cUnits.eLength.ft : Return 1.0R
            Case cUnits.eLength.micron : Return 1.0R
            Case cUnits.eLength.mm : Return cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(cUnits.eLength.m)
            Case cUnits.eLength.cm : Return cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(cUnits.eLength.m)
            Case cUnits.eLength.m : Return 1.0R
            ' An unlisted length trips the assertion only in debug builds, and release builds
            ' carry on with a factor of 1.
            Case Else : Debug.Assert(False) : Return 1.0R
        End Select

    End Function

    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Places depend only on the display length unit, from 3 for mm up to 6 for ft, micron and
        ' m. An unlisted length asserts in debug builds and otherwise gets 6.
        Select Case displayUnit.Length
            Case cUnits.eLength.inch : Return 5
            Case cUnits.eLength.ft : Return 6
            Case cUnits.eLength.micron : Return 6
            Case cUnits.eLength.mm : Return 3
            Case cUnits.eLength.cm : Return 4
            Case cUnits.eLength.m : Return 6
            Case Else : Debug.Assert(False) : Return 6
        End Select

    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function


    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return cUnitTypeBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' The label pairs the chosen length with the same reference that ConversionFactor divides
        ' by, so inch yields the inch name over the ft name and cm yields the cm name over the m
        ' name.
        Dim lengthName As String = cDisplayUnit.UnitsItemName.Length(lengthUnit)
        Dim baseLengthName As String = ""
        ' A length outside these cases leaves baseLengthName empty, so nothing follows the slash
        ' in the returned label.
        Select Case lengthUnit
            Case cUnits.eLength.inch, cUnits.eLength.ft : baseLengthName = cDisplayUnit.UnitsItemName.Length(cUnits.eLength.ft)
            Case cUnits.eLength.mm, cUnits.eLength.cm, cUnits.eLength.m : baseLengthName = cDisplayUnit.UnitsItemName.Length(cUnits.eLength.m)
            Case cUnits.eLength.micron : baseLengthName = cDisplayUnit.UnitsItemName.Length(cUnits.eLength.micron)
        End Select
        Return lengthName + "/" + baseLengthName
    End Function

    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Consistent keeps a caller-supplied length and otherwise takes the display unit's default
        ' length. The presets choose inch, mm or micron and ignore the caller's value.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.inch
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.mm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.mm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.micron
        End Select
        ' Only length is filled, because ConversionFactor and Name in this class read nothing but
        ' the length unit.
        displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class

''' <summary>
''' Force per length, with both the force and the length components of the display unit in play.
''' </summary>
Friend Class cUnitTypeFOverL
    Inherits cUnitTypeBase

    Public Sub New()
    End Sub
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.FOverL
    End Function

    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' The force ratio is divided by the length ratio. With hypothetical ratios of 1000 for
        ' force and 1000 for length, the two cancel to 1. With a force ratio of 1000 and a length
        ' ratio of 12, the result is about 83.33.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
    End Function

    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' A two-level table: the force unit selects the block and the length unit selects the
        ' value. The lb, N and kgf blocks share identical values, and so do the kip, kN and tonf
        ' blocks; micron and mm get 3 places in the first group and 5 in the second.
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    ' An unknown length under a known force asserts in debug builds and then
                    ' returns the base default. An unknown force falls to the outer Case Else,
                    ' which returns the same default without asserting.
                    Case Else : Debug.Assert(False) : Return cUnitTypeBase.DefaultNumberDecimalPlacesElse
                End Select


            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 4
                    Case cUnits.eLength.ft : Return 3
                    Case cUnits.eLength.micron : Return 5
                    Case cUnits.eLength.mm : Return 5
                    Case cUnits.eLength.cm : Return 4
                    Case cUnits.eLength.m : Return 3
                    Case Else : Debug.Assert(False) : Return cUnitTypeBase.DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return cUnitTypeBase.DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 4
                    Case cUnits.eLength.ft : Return 3
                    Case cUnits.eLength.micron : Return 5
                    Case cUnits.eLength.mm : Return 5
                    Case cUnits.eLength.cm : Return 4
                    Case cUnits.eLength.m : Return 3
                    Case Else : Debug.Assert(False) : Return cUnitTypeBase.DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return cUnitTypeBase.DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 4
                    Case cUnits.eLength.ft : Return 3
                    Case cUnits.eLength.micron : Return 5
                    Case cUnits.eLength.mm : Return 5
                    Case cUnits.eLength.cm : Return 4
                    Case cUnits.eLength.m : Return 3
                    Case Else : Debug.Assert(False) : Return cUnitTypeBase.DefaultNumberDecimalPlacesElse
                End Select

            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function


    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return cUnitTypeBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' specialUnitName is forwarded to the name builder, while temperatureUnit,
        ' lengthUnitSpecial and suppressUnitlessText are not used.
        Return cDisplayUnit.UnitsItemName.FOverL(lengthUnit, forceUnit, specialUnitName)
    End Function

    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Under Consistent, length and force are defaulted independently, so a caller may supply
        ' one and let the display unit supply the other. Every preset replaces both.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
            ' The presets here use ft and m, unlike the inch and mm that Expansion and the energy
            ' classes choose.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.ft : force = cUnits.eForce.kip
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.m : force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.m : force = cUnits.eForce.tonf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.micron : force = cUnits.eForce.N
        End Select
        ' Temperature is passed as NotApplicable because the factor and the label of this class
        ' involve only force and length.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class

''' <summary>
''' Force times length per temperature. ShowsInToolTip is not overridden, so its value comes from
''' cUnitTypeBase.
''' </summary>
Friend Class cUnitTypeEnergyOverTemp
    Inherits cUnitTypeBase

    Public Sub New()
    End Sub
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.EnergyOverTemp
    End Function

    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' The force ratio times the length ratio, divided by the temperature ratio. Only scale
        ' factors of the temperature units enter, so no offset between temperature scales is
        ' applied. With hypothetical ratios of 1000 for force, 0.001 for length and 2 for
        ' temperature, the result is 1000 × 0.001 / 2 = 0.5.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) * _
                (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) / _
                (cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits))
    End Function

    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' Same block layout as FOverL, with values one lower in the kip, kN and tonf blocks: 4 for
        ' micron and mm, 3 for inch and cm, and 2 for ft and m. The lb, N and kgf blocks give 2
        ' for every length.
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select


            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 4
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 4
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 4
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select

            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return cUnitTypeBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' The label is the moment name for the force and length, then a slash, then the
        ' temperature name. A special name index of 0 is always passed, and the specialUnitName
        ' argument is ignored.
        Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0) & "/" & cDisplayUnit.UnitsItemName.Temp(temperatureUnit)
    End Function

    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        Select Case defaultUnitsType
            ' Under Consistent, each of the three components is defaulted separately from the
            ' display unit, and only when the caller left it NotApplicable.
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()

            ' Every preset sets all three components, using F for US customary and C for each
            ' metric preset, whatever the caller passed.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.inch : force = cUnits.eForce.kip : temperature = cUnits.eTemperature.F
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.mm : force = cUnits.eForce.kN : temperature = cUnits.eTemperature.C
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.mm : force = cUnits.eForce.tonf : temperature = cUnits.eTemperature.C
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.micron : force = cUnits.eForce.N : temperature = cUnits.eTemperature.C

        End Select
        ' All three components are filled because ConversionFactor reads force, length and
        ' temperature alike.
        displayUnit.FillUnitsType(length, force, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class

''' <summary>
''' Force over squared length over temperature, as the factor below computes. Like EnergyOverTemp,
''' it leaves ShowsInToolTip to the base class.
''' </summary>
Friend Class cUnitTypeEnergyOverTempL3
    Inherits cUnitTypeBase

    Public Sub New()
    End Sub
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.EnergyOverTempL3
    End Function

    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' The exponent binds tighter than division, so the length ratio is squared first, and the
        ' two divisions then run left to right. With hypothetical ratios of 1000 for force, 10 for
        ' length and 2 for temperature, the result is 1000 / 100 / 2 = 5.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) / _
                (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2.0R / _
                (cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits))
    End Function

    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' This table matches EnergyOverTemp value for value, so a change to one must be copied to
        ' the other by hand.
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select


            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 4
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 4
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 4
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Debug.Assert(False) : Return DefaultNumberDecimalPlacesElse
                End Select

            ' An unknown force returns the base default without asserting, unlike an unknown
            ' length under a listed force.
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return cUnitTypeBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' The squared force-over-length name and the temperature name are joined with a hyphen
        ' rather than the slash used by EnergyOverTemp. The special name index passed is always 0.
        Return cDisplayUnit.UnitsItemName.FOverL2(lengthUnit, forceUnit, 0) & "-" & cDisplayUnit.UnitsItemName.Temp(temperatureUnit)
    End Function

    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Same defaults as EnergyOverTemp: Consistent fills only components left NotApplicable.
        ' The presets set inch, mm or micron with kip, kN, tonf or N, and F or C.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()

            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.inch : force = cUnits.eForce.kip : temperature = cUnits.eTemperature.F
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.mm : force = cUnits.eForce.kN : temperature = cUnits.eTemperature.C
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.mm : force = cUnits.eForce.tonf : temperature = cUnits.eTemperature.C
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.micron : force = cUnits.eForce.N : temperature = cUnits.eTemperature.C

        End Select
        ' All three components are filled, because the factor above depends on force, length and
        ' temperature.
        displayUnit.FillUnitsType(length, force, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
