' Defines cUnitTypeBase subclasses that each describe one kind of displayed quantity: a unitless
' percentage, rotations per second, length per second, weight, and weight per length, per length
' squared and per length cubed. For a cDisplayUnit, each class supplies several things. It gives a
' conversion factor built from cUnits.Factor ratios between display and base units, default
' decimal places and significant figures, and a zero tolerance handed to a base helper. It also
' gives a label assembled from cDisplayUnit.UnitsItemName pieces, and a SetDefaultUnits routine
' that resolves length and force units for a unit system and stores them through FillUnitsType.
' DefaultNumberDecimalPlaces reads displayUnit.Length and displayUnit.Force, so its answer depends
' on what was stored there earlier; every unit a fixed system picks in SetDefaultUnits has its own
' decimal-place case. Types with no length or force dimension return a factor of 1 and store
' NotApplicable in every unit slot.
#Region "Internal class cUnitTypeUnitlessPercent derived from cUnitTypeBase"
''' <summary>
''' Handles a percentage with no physical dimension: the only class here flagged as internal, it
''' never rescales the number and always labels it with a percent sign.
''' </summary>
Friend Class cUnitTypeUnitlessPercent

    Inherits cUnitTypeBase

    ''' <summary>
    ''' Reports the cDisplayUnit.eType member this handler stands for; each class in this file
    ''' returns a distinct member.
    ''' </summary>
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.UnitlessPercent
    End Function

    ''' <summary>
    ''' Overridden to True only in this class among those here; the other classes keep whatever
    ''' cUnitTypeBase returns.
    ''' </summary>
    Friend Overrides Function IsInternalUnitType() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' A percentage has no length, force or temperature component, so no unit system can rescale it
    ''' and the factor is fixed at 1 whatever units or base units are passed.
    ''' </summary>
    Friend Overrides Function ConversionFactor( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal units As cUnits, _
            ByVal baseLengthUnits As cUnits.eLength, _
            ByVal baseForceUnits As cUnits.eForce, _
            ByVal baseTemperatureUnits As cUnits.eTemperature) _
                        As Double
        Return 1
    End Function

    ''' <summary>
    ''' Two places for any displayUnit, since there are no units for the answer to vary by.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Return 2
    End Function

    ''' <summary>
    ''' One significant figure, the same value each class in this file returns.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Hands the same displayUnit to the base helper GetDefaultZeroToleranceFromDecimalPlaces
    ''' instead of returning a fixed number; every class here delegates the same way, so any
    ''' per-type tolerance rule lives in that helper.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return Me.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' The percent sign comes back whatever units are passed; specialUnitName and
    ''' suppressUnitlessText do not change it.
    ''' </summary>
    Friend Overrides Function Name( _
            ByVal lengthUnit As cUnits.eLength, _
            ByVal forceUnit As cUnits.eForce, _
            ByVal temperatureUnit As cUnits.eTemperature, _
            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
            Optional ByVal specialUnitName As Integer = 0, _
            Optional ByVal suppressUnitlessText As Boolean = False) _
                        As String
        Return "%"
    End Function

    ''' <summary>
    ''' Ignores both defaultUnitsType and any units the caller supplies; the display unit always
    ''' ends up with NotApplicable in each unit slot and 0 as the final argument.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
            Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        ' NotApplicable is passed explicitly for length, force, temperature and special length so
        ' the stored units match a quantity with none of those dimensions.
        Call displayUnit.FillUnitsType( _
                        cUnits.eLength.NotApplicable, _
                        cUnits.eForce.NotApplicable, _
                        cUnits.eTemperature.NotApplicable, _
                        cDisplayUnit.eLengthSpecial.NotApplicable, _
                        0)

    End Sub

End Class
#End Region

#Region "Internal class cUnitTypeVelocityRot derived from cUnitTypeBase"
''' <summary>
''' Handles rotations per second. Like the percentage type it has no length or force dimension, so
''' it shares the factor of 1 and the all-NotApplicable defaults, but it is not flagged internal and
''' uses three decimal places.
''' </summary>
Friend Class cUnitTypeVelocityRot

    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.VelocityRot
    End Function

    ''' <summary>
    ''' Rotations and seconds do not vary with the length, force or temperature units that
    ''' cUnits.Factor covers, so the factor stays 1 for any units or base units.
    ''' </summary>
    Friend Overrides Function ConversionFactor( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal units As cUnits, _
            ByVal baseLengthUnits As cUnits.eLength, _
            ByVal baseForceUnits As cUnits.eForce, _
            ByVal baseTemperatureUnits As cUnits.eTemperature) _
                        As Double
        Return 1
    End Function

    ''' <summary>
    ''' Three places for any displayUnit; Length and Force are not consulted because this type never
    ''' stores them.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Return 3
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return Me.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' Joins the UnitsItemName rotation text and seconds text with a slash; none of the unit
    ''' arguments are used, so the label is the same under every unit system.
    ''' </summary>
    Friend Overrides Function Name( _
            ByVal lengthUnit As cUnits.eLength, _
            ByVal forceUnit As cUnits.eForce, _
            ByVal temperatureUnit As cUnits.eTemperature, _
            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
            Optional ByVal specialUnitName As Integer = 0, _
            Optional ByVal suppressUnitlessText As Boolean = False) _
                        As String
        Return cDisplayUnit.UnitsItemName.Rotation() & "/" & cDisplayUnit.UnitsItemName.Sec()
    End Function

    ''' <summary>
    ''' Same as the percentage type: every unit slot becomes NotApplicable regardless of
    ''' defaultUnitsType or the optional arguments.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
            Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        Call displayUnit.FillUnitsType( _
                        cUnits.eLength.NotApplicable, _
                        cUnits.eForce.NotApplicable, _
                        cUnits.eTemperature.NotApplicable, _
                        cDisplayUnit.eLengthSpecial.NotApplicable, _
                        0)

    End Sub

End Class
#End Region

#Region "Internal class cUnitTypeVelocityTrans derived from cUnitTypeBase"
''' <summary>
''' Handles a length per second. Only the length unit varies while time stays in seconds, so the
''' factor, decimal places, label and defaults all hinge on one length unit.
''' </summary>
Friend Class cUnitTypeVelocityTrans

    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.VelocityTrans
    End Function

    ''' <summary>
    ''' True here and in the weight classes below; the percentage and rotational classes leave this
    ''' to cUnitTypeBase.
    ''' </summary>
    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Velocity scales with length alone because the time unit is fixed at seconds. The factor is
    ''' the cUnits.Factor length value for units.Length divided by the value for baseLengthUnits: a
    ''' display length factor of 10 against a base length factor of 1 gives 10, and identical units
    ''' give exactly 1. displayUnit and the force and temperature arguments play no part.
    ''' </summary>
    Friend Overrides Function ConversionFactor( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal units As cUnits, _
            ByVal baseLengthUnits As cUnits.eLength, _
            ByVal baseForceUnits As cUnits.eForce, _
            ByVal baseTemperatureUnits As cUnits.eTemperature) _
                        As Double
        Return cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)
    End Function

    ''' <summary>
    ''' Chooses places from the length stored on displayUnit, not from the units handed to
    ''' ConversionFactor. The lengths the fixed unit systems assign (inch, mm, micron) each give 2,
    ''' while ft and m give 3. Any other length, NotApplicable included, falls through to
    ''' DefaultNumberDecimalPlacesElse.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Length
            Case cUnits.eLength.inch  'DefaultNumberDecimalPlaces defaulted to 3 earlier in CIS2
                Return 2
            Case cUnits.eLength.ft  'DefaultNumberDecimalPlaces defaulted to 2 earlier in CIS2
                Return 3
            Case cUnits.eLength.micron  'DefaultNumberDecimalPlaces defaulted to 1 earlier in CIS2
                Return 2
            Case cUnits.eLength.mm  'DefaultNumberDecimalPlaces defaulted to 1 earlier in CIS2
                Return 2
            Case cUnits.eLength.cm  'DefaultNumberDecimalPlaces defaulted to 2 earlier in CIS2
                Return 2
            Case cUnits.eLength.m  'DefaultNumberDecimalPlaces defaulted to 2 earlier in CIS2
                Return 3
            Case Else
                ' The shared fallback, also used by every decimal-place table in this file for
                ' unlisted units.
                Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    ''' <summary>
    ''' One significant figure regardless of the stored length.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return Me.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' Reads the lengthUnit argument rather than the display unit's stored length, so a caller can
    ''' request the label for any length. The result is the UnitsItemName length text, a slash, then
    ''' the seconds text.
    ''' </summary>
    Friend Overrides Function Name( _
            ByVal lengthUnit As cUnits.eLength, _
            ByVal forceUnit As cUnits.eForce, _
            ByVal temperatureUnit As cUnits.eTemperature, _
            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
            Optional ByVal specialUnitName As Integer = 0, _
            Optional ByVal suppressUnitlessText As Boolean = False) _
                        As String
        Return cDisplayUnit.UnitsItemName.Length(lengthUnit) & "/" & cDisplayUnit.UnitsItemName.Sec()
    End Function

    ''' <summary>
    ''' Resolves a single length unit and stores it with every other slot set to NotApplicable. A
    ''' defaultUnitsType outside the five cases leaves length exactly as passed, which may still be
    ''' NotApplicable and would then select the decimal-place fallback.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
            Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                ' Only Consistent honours the caller's length: passing inch keeps inch, while
                ' passing nothing picks up displayUnit.DefaultLengthUnit.
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                ' The fixed systems overwrite any length the caller supplied. US customary uses
                ' inch, both metric SI and MKS use mm, and the micro system uses micron. Each of
                ' these maps to 2 places in DefaultNumberDecimalPlaces.
                length = cUnits.eLength.inch
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.mm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
        End Select

        ' Force, temperature and special length go in as NotApplicable even if the caller supplied
        ' them, since a translational velocity carries none of those dimensions.
        Call displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

    End Sub

End Class
#End Region

#Region "Internal class cUnitTypeWeight derived from cUnitTypeBase"
''' <summary>
''' Handles a weight measured in a force unit; it is the one type here whose factor, places, label
''' and defaults depend on force alone.
''' </summary>
Friend Class cUnitTypeWeight

    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Weight
    End Function

    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Mirrors the velocity factor but with force: cUnits.Factor.Force for units.Force over the
    ''' value for baseForceUnits. A display force factor of 1000 against a base force factor of 1
    ''' gives 1000, and identical units give 1.
    ''' </summary>
    Friend Overrides Function ConversionFactor( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal units As cUnits, _
            ByVal baseLengthUnits As cUnits.eLength, _
            ByVal baseForceUnits As cUnits.eForce, _
            ByVal baseTemperatureUnits As cUnits.eTemperature) _
                        As Double
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)
    End Function

    ''' <summary>
    ''' Reads displayUnit.Force, so the answer follows whatever force was stored earlier. lb, N and
    ''' kgf give 2, kip and kN give 4, and tonf gives 5. Tracing the fixed defaults: US customary
    ''' (kip) gives 4, metric SI (kN) gives 4, MKS (tonf) gives 5 and micro (N) gives 2. Unlisted
    ''' forces, NotApplicable included, use the fallback.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Return 2
            Case cUnits.eForce.kip
                Return 4
            Case cUnits.eForce.N  'DefaultNumberDecimalPlaces defaulted to 1 earlier in CIS2
                Return 2
            Case cUnits.eForce.kN
                Return 4
            Case cUnits.eForce.kgf  'DefaultNumberDecimalPlaces defaulted to 1 earlier in CIS2
                Return 2
            Case cUnits.eForce.tonf  'DefaultNumberDecimalPlaces defaulted to 3 earlier in CIS2
                Return 5
            Case Else
                Return DefaultNumberDecimalPlacesElse
        End Select

    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return Me.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' Only the forceUnit argument reaches UnitsItemName; length and temperature do not change the
    ''' label.
    ''' </summary>
    Friend Overrides Function Name( _
            ByVal lengthUnit As cUnits.eLength, _
            ByVal forceUnit As cUnits.eForce, _
            ByVal temperatureUnit As cUnits.eTemperature, _
            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
            Optional ByVal specialUnitName As Integer = 0, _
            Optional ByVal suppressUnitlessText As Boolean = False) _
                        As String
        Return cDisplayUnit.UnitsItemName.Force(forceUnit)
    End Function

    ''' <summary>
    ''' Same shape as the velocity defaults but for force. Consistent keeps a supplied force or
    ''' falls back to displayUnit.DefaultForceUnit. Each fixed system overwrites it: kip for US
    ''' customary, kN for metric SI, tonf for MKS and N for micro.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
            Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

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

        ' Length is stored as NotApplicable, which is harmless because DefaultNumberDecimalPlaces
        ' here looks only at the force slot.
        Call displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

    End Sub

End Class
#End Region

#Region "Internal class cUnitTypeWeightOverL derived from cUnitTypeBase"
''' <summary>
''' Handles weight per unit length, the first of three types whose factor and decimal places depend
''' on both a force and a length unit.
''' </summary>
Friend Class cUnitTypeWeightOverL

    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.WeightOverL
    End Function

    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Divides the force ratio by the length ratio, since length sits in the quantity's
    ''' denominator. With a display force factor 3 times the base force factor and a display length
    ''' factor 2 times the base length factor, the result is 3 / 2 = 1.5. The parentheses are
    ''' required: without them the base length factor would divide instead of multiply, giving a
    ''' different number.
    ''' </summary>
    Friend Overrides Function ConversionFactor( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal units As cUnits, _
            ByVal baseLengthUnits As cUnits.eLength, _
            ByVal baseForceUnits As cUnits.eForce, _
            ByVal baseTemperatureUnits As cUnits.eTemperature) _
                        As Double
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) _
                / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
    End Function

    ''' <summary>
    ''' Two-level lookup, first on displayUnit.Force and then on displayUnit.Length; a listed force
    ''' with an unlisted length still ends at the fallback. Across inch, ft, micron, mm, cm and m
    ''' the returned places form two patterns. lb, N and kgf share 2,2,3,3,2,2, while kip, kN and
    ''' tonf share 4,3,5,5,4,3. The fixed defaults trace to 2 for ft/lb, m/N and m/kgf, and 3 for
    ''' micron/N.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    2
                        Return 2
                    Case cUnits.eLength.ft      'Originally in CIS2:    2
                        Return 2
                    Case cUnits.eLength.micron  'Originally in CIS2:    3
                        Return 3
                    Case cUnits.eLength.mm      'Originally in CIS2:    3
                        Return 3
                    Case cUnits.eLength.cm      'Originally in CIS2:    2
                        Return 2
                    Case cUnits.eLength.m       'Originally in CIS2:    2
                        Return 2
                    Case Else
                        ' Reached when the force is listed but the length is not, for example
                        ' NotApplicable left by an unrecognised defaultUnitsType.
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    4
                        Return 4
                    Case cUnits.eLength.ft      'Originally in CIS2:    3
                        Return 3
                    Case cUnits.eLength.micron  'Originally in CIS2:    5
                        Return 5
                    Case cUnits.eLength.mm      'Originally in CIS2:    5
                        Return 5
                    Case cUnits.eLength.cm      'Originally in CIS2:    4
                        Return 4
                    Case cUnits.eLength.m       'Originally in CIS2:    3
                        Return 3
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    1
                        Return 2
                    Case cUnits.eLength.ft      'Originally in CIS2:    1
                        Return 2
                    Case cUnits.eLength.micron  'Originally in CIS2:    2
                        Return 3
                    Case cUnits.eLength.mm      'Originally in CIS2:    2
                        Return 3
                    Case cUnits.eLength.cm      'Originally in CIS2:    2
                        Return 2
                    Case cUnits.eLength.m       'Originally in CIS2:    2
                        Return 2
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    4
                        Return 4
                    Case cUnits.eLength.ft      'Originally in CIS2:    3
                        Return 3
                    Case cUnits.eLength.micron  'Originally in CIS2:    5
                        Return 5
                    Case cUnits.eLength.mm      'Originally in CIS2:    5
                        Return 5
                    Case cUnits.eLength.cm      'Originally in CIS2:    4
                        Return 4
                    Case cUnits.eLength.m       'Originally in CIS2:    3
                        Return 3
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    1
                        Return 2
                    Case cUnits.eLength.ft      'Originally in CIS2:    1
                        Return 2
                    Case cUnits.eLength.micron  'Originally in CIS2:    2
                        Return 3
                    Case cUnits.eLength.mm      'Originally in CIS2:    2
                        Return 3
                    Case cUnits.eLength.cm      'Originally in CIS2:    2
                        Return 2
                    Case cUnits.eLength.m       'Originally in CIS2:    2
                        Return 2
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    5
                        Return 4
                    Case cUnits.eLength.ft      'Originally in CIS2:    4
                        Return 3
                    Case cUnits.eLength.micron  'Originally in CIS2:    6
                        Return 5
                    Case cUnits.eLength.mm      'Originally in CIS2:    6
                        Return 5
                    Case cUnits.eLength.cm      'Originally in CIS2:    5
                        Return 4
                    Case cUnits.eLength.m       'Originally in CIS2:    4
                        Return 3
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            ' Outer fallback for any force outside the six cases, so a NotApplicable force never
            ' reaches the length tables.
            Case Else
                Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Delegates with the same displayUnit, so the tolerance can follow both stored units through
    ''' whatever the helper reads.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return Me.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' Passes lengthUnit, forceUnit and specialUnitName on to UnitsItemName.FOverL, so this label
    ''' can vary with specialUnitName.
    ''' </summary>
    Friend Overrides Function Name( _
            ByVal lengthUnit As cUnits.eLength, _
            ByVal forceUnit As cUnits.eForce, _
            ByVal temperatureUnit As cUnits.eTemperature, _
            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
            Optional ByVal specialUnitName As Integer = 0, _
            Optional ByVal suppressUnitlessText As Boolean = False) _
                        As String
        Return cDisplayUnit.UnitsItemName.FOverL(lengthUnit, forceUnit, specialUnitName)
    End Function

    ''' <summary>
    ''' Under Consistent, length and force are each filled from the display unit's defaults only
    ''' when missing, so a caller can fix one and let the other default. The fixed systems set both
    ''' slots. US customary uses ft and lb, metric SI uses m and N, MKS uses m and kgf, and micro
    ''' uses micron and N.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
            Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft
                force = cUnits.eForce.lb
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m
                force = cUnits.eForce.N
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m
                force = cUnits.eForce.kgf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
                force = cUnits.eForce.N
        End Select

        ' Temperature and special length stay NotApplicable whatever the optional arguments held.
        Call displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

    End Sub

End Class
#End Region

#Region "Internal class cUnitTypeWeightOverL2 derived from cUnitTypeBase"
''' <summary>
''' Handles weight per length squared, repeating the per-length type with the length ratio squared
''' and its own decimal-place table.
''' </summary>
Friend Class cUnitTypeWeightOverL2

    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.WeightOverL2
    End Function

    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Forms the length ratio first and then squares it. With a force ratio of 3 and a length ratio
    ''' of 2 the result is 3 / 2^2 = 0.75. The inner parentheses matter because ^ binds tighter than
    ''' /, so removing them would square only the base length factor.
    ''' </summary>
    Friend Overrides Function ConversionFactor( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal units As cUnits, _
            ByVal baseLengthUnits As cUnits.eLength, _
            ByVal baseForceUnits As cUnits.eForce, _
            ByVal baseTemperatureUnits As cUnits.eTemperature) _
                        As Double
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) _
                    / ((cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2)
    End Function

    ''' <summary>
    ''' Same two-level lookup as the per-length type, with its own values across inch, ft, micron,
    ''' mm, cm and m. lb and kgf give 4,2,5,5,4,2, and N gives 4,2,5,5,4,3. kip, kN and tonf all
    ''' give 5,4,5,5,5,4. The fixed defaults trace to 2 for ft/lb, 4 for m/kN, 2 for m/kgf and 5 for
    ''' micron/N.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'DefaultNumberDecimalPlaces defaulted to 4 earlier in CIS2
                        Return 4
                    Case cUnits.eLength.ft      'DefaultNumberDecimalPlaces defaulted to 2 earlier in CIS2
                        Return 2
                    Case cUnits.eLength.micron  'DefaultNumberDecimalPlaces defaulted to 5 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.mm      'DefaultNumberDecimalPlaces defaulted to 5 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.cm      'DefaultNumberDecimalPlaces defaulted to 4 earlier in CIS2
                        Return 4
                    Case cUnits.eLength.m       'DefaultNumberDecimalPlaces defaulted to 2 earlier in CIS2
                        Return 2
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'DefaultNumberDecimalPlaces defaulted to 5 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.ft      'DefaultNumberDecimalPlaces defaulted to 4 earlier in CIS2
                        Return 4
                    Case cUnits.eLength.micron  'DefaultNumberDecimalPlaces defaulted to 5 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.mm      'DefaultNumberDecimalPlaces defaulted to 5 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.cm      'DefaultNumberDecimalPlaces defaulted to 5 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.m       'DefaultNumberDecimalPlaces defaulted to 4 earlier in CIS2
                        Return 4
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'DefaultNumberDecimalPlaces defaulted to 2 earlier in CIS2
                        Return 4
                    Case cUnits.eLength.ft      'DefaultNumberDecimalPlaces defaulted to 0 earlier in CIS2
                        Return 2
                    Case cUnits.eLength.micron  'DefaultNumberDecimalPlaces defaulted to 3 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.mm      'DefaultNumberDecimalPlaces defaulted to 3 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.cm      'DefaultNumberDecimalPlaces defaulted to 2 earlier in CIS2
                        Return 4
                    Case cUnits.eLength.m       'DefaultNumberDecimalPlaces defaulted to 0 earlier in CIS2
                        Return 3
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'DefaultNumberDecimalPlaces defaulted to 5 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.ft      'DefaultNumberDecimalPlaces defaulted to 4 earlier in CIS2
                        Return 4
                    Case cUnits.eLength.micron  'DefaultNumberDecimalPlaces defaulted to 5 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.mm      'DefaultNumberDecimalPlaces defaulted to 5 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.cm      'DefaultNumberDecimalPlaces defaulted to 5 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.m       'DefaultNumberDecimalPlaces defaulted to 4 earlier in CIS2
                        Return 4
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    2
                        Return 4
                    Case cUnits.eLength.ft      'Originally in CIS2:    1
                        Return 2
                    Case cUnits.eLength.micron  'Originally in CIS2:    3
                        Return 5
                    Case cUnits.eLength.mm      'Originally in CIS2:    3
                        Return 5
                    Case cUnits.eLength.cm      'Originally in CIS2:    2
                        Return 4
                    Case cUnits.eLength.m       'Originally in CIS2:    1
                        Return 2
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    5
                        Return 5
                    Case cUnits.eLength.ft      'Originally in CIS2:    4
                        Return 4
                    Case cUnits.eLength.micron  'Originally in CIS2:    6
                        Return 5
                    Case cUnits.eLength.mm      'Originally in CIS2:    6
                        Return 5
                    Case cUnits.eLength.cm      'Originally in CIS2:    5
                        Return 5
                    Case cUnits.eLength.m       'Originally in CIS2:    4
                        Return 4
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case Else
                ' Fallback for any force outside the six cases.
                Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return Me.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' Passes 0 to FOverL2 in place of specialUnitName, so this label does not vary with that
    ''' argument the way the per-length label does.
    ''' </summary>
    Friend Overrides Function Name( _
            ByVal lengthUnit As cUnits.eLength, _
            ByVal forceUnit As cUnits.eForce, _
            ByVal temperatureUnit As cUnits.eTemperature, _
            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
            Optional ByVal specialUnitName As Integer = 0, _
            Optional ByVal suppressUnitlessText As Boolean = False) _
                        As String
        Return cDisplayUnit.UnitsItemName.FOverL2(lengthUnit, forceUnit, 0)
    End Function

    ''' <summary>
    ''' Matches the per-length defaults except metric SI, which picks kN here instead of N.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
            Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                ' Each slot is checked on its own, so supplying only a force still lets the length
                ' come from displayUnit.DefaultLengthUnit.
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft
                force = cUnits.eForce.lb
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m
                force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m
                force = cUnits.eForce.kgf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
                force = cUnits.eForce.N
        End Select

        Call displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

    End Sub

End Class
#End Region

#Region "Internal class cUnitTypeWeightOverL3 derived from cUnitTypeBase"
''' <summary>
''' Handles weight per length cubed, the last of the force-over-length family.
''' </summary>
Friend Class cUnitTypeWeightOverL3

    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.WeightOverL3
    End Function

    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Cubes the whole length ratio. A force ratio of 3 and a length ratio of 2 give 3 / 2^3 =
    ''' 0.375. As in the squared form, the parentheses keep the exponent on the ratio rather than on
    ''' the base length factor alone.
    ''' </summary>
    Friend Overrides Function ConversionFactor( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal units As cUnits, _
            ByVal baseLengthUnits As cUnits.eLength, _
            ByVal baseForceUnits As cUnits.eForce, _
            ByVal baseTemperatureUnits As cUnits.eTemperature) _
                        As Double
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) _
                    / ((cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 3)
    End Function

    ''' <summary>
    ''' Same two-level lookup, with the largest values of the three families, topping out at 6.
    ''' Across inch, ft, micron, mm, cm and m, lb and kgf give 5,2,6,6,5,2 and N gives 5,2,6,6,5,3.
    ''' kip, kN and tonf all give 6,4,6,6,6,4. The fixed defaults trace to 2 for ft/lb, 4 for m/kN,
    ''' 2 for m/kgf and 6 for micron/N.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    6
                        Return 5
                    Case cUnits.eLength.ft      'Originally in CIS2:    3
                        Return 2
                    Case cUnits.eLength.micron  'Originally in CIS2:    9
                        Return 6
                    Case cUnits.eLength.mm      'Originally in CIS2:    9
                        Return 6
                    Case cUnits.eLength.cm      'Originally in CIS2:    5
                        Return 5
                    Case cUnits.eLength.m       'Originally in CIS2:    3
                        Return 2
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    6
                        Return 6
                    Case cUnits.eLength.ft      'Originally in CIS2:    6
                        Return 4
                    Case cUnits.eLength.micron  'Originally in CIS2:    6
                        Return 6
                    Case cUnits.eLength.mm      'Originally in CIS2:    6
                        Return 6
                    Case cUnits.eLength.cm      'Originally in CIS2:    6
                        Return 6
                    Case cUnits.eLength.m       'Originally in CIS2:    6
                        Return 4
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'DefaultNumberDecimalPlaces defaulted to 3 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.ft      'DefaultNumberDecimalPlaces defaulted to 0 earlier in CIS2
                        Return 2
                    Case cUnits.eLength.micron  'DefaultNumberDecimalPlaces defaulted to 4 earlier in CIS2
                        Return 6
                    Case cUnits.eLength.mm      'DefaultNumberDecimalPlaces defaulted to 4 earlier in CIS2
                        Return 6
                    Case cUnits.eLength.cm      'DefaultNumberDecimalPlaces defaulted to 3 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.m       'DefaultNumberDecimalPlaces defaulted to 0 earlier in CIS2
                        Return 3
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'DefaultNumberDecimalPlaces defaulted to 6 earlier in CIS2
                        Return 6
                    Case cUnits.eLength.ft      'DefaultNumberDecimalPlaces defaulted to 6 earlier in CIS2
                        Return 4
                    Case cUnits.eLength.micron  'DefaultNumberDecimalPlaces defaulted to 6 earlier in CIS2
                        Return 6
                    Case cUnits.eLength.mm      'DefaultNumberDecimalPlaces defaulted to 6 earlier in CIS2
                        Return 6
                    Case cUnits.eLength.cm      'DefaultNumberDecimalPlaces defaulted to 6 earlier in CIS2
                        Return 6
                    Case cUnits.eLength.m       'DefaultNumberDecimalPlaces defaulted to 6 earlier in CIS2
                        Return 4
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'DefaultNumberDecimalPlaces defaulted to 3 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.ft      'DefaultNumberDecimalPlaces defaulted to 0 earlier in CIS2
                        Return 2
                    Case cUnits.eLength.micron  'DefaultNumberDecimalPlaces defaulted to 4 earlier in CIS2
                        Return 6
                    Case cUnits.eLength.mm      'DefaultNumberDecimalPlaces defaulted to 4 earlier in CIS2
                        Return 6
                    Case cUnits.eLength.cm      'DefaultNumberDecimalPlaces defaulted to 3 earlier in CIS2
                        Return 5
                    Case cUnits.eLength.m       'DefaultNumberDecimalPlaces defaulted to 0 earlier in CIS2
                        Return 2
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch    'Originally in CIS2:    6
                        Return 6
                    Case cUnits.eLength.ft      'Originally in CIS2:    6
                        Return 4
                    Case cUnits.eLength.micron  'Originally in CIS2:    6
                        Return 6
                    Case cUnits.eLength.mm      'Originally in CIS2:    6
                        Return 6
                    Case cUnits.eLength.cm      'Originally in CIS2:    6
                        Return 6
                    Case cUnits.eLength.m       'Originally in CIS2:    6
                        Return 4
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            Case Else
                ' Fallback for any force outside the six cases, NotApplicable included.
                Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return Me.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' Only the length and force units reach FOverL3; specialUnitName and the remaining arguments
    ''' do not affect the label.
    ''' </summary>
    Friend Overrides Function Name( _
            ByVal lengthUnit As cUnits.eLength, _
            ByVal forceUnit As cUnits.eForce, _
            ByVal temperatureUnit As cUnits.eTemperature, _
            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
            Optional ByVal specialUnitName As Integer = 0, _
            Optional ByVal suppressUnitlessText As Boolean = False) _
                        As String
        Return cDisplayUnit.UnitsItemName.FOverL3(lengthUnit, forceUnit)
    End Function

    ''' <summary>
    ''' Same choices as the squared type: ft and lb, m and kN, m and kgf, or micron and N.
    ''' Consistent fills only the slots the caller left NotApplicable.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits( _
            ByVal displayUnit As cDisplayUnit, _
            ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
            Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft
                force = cUnits.eForce.lb
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m
                force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m
                force = cUnits.eForce.kgf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
                force = cUnits.eForce.N
        End Select

        ' Stores the resolved length and force together so the decimal-place table above can read
        ' both; temperature and special length stay NotApplicable.
        Call displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

    End Sub

End Class
#End Region
