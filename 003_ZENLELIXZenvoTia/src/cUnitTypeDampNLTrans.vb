' Defines a display unit whose label is a force times seconds over a length, raised to an exponent
' named Cexp. It tells the display-unit code how to convert, format and name that quantity. The
' conversion factor comes from cDisplayUnit.ConvertDampNLTrans, which converts a value of 1.0 from
' the base length and force to the chosen ones, so the result is what one base unit becomes in
' display units. Decimal places are looked up from the chosen force and length together.
' SetDefaultUnits picks a length and force for each unit system and passes them to the display
' unit through FillUnitsType. Temperature is never read and is always stored as not applicable.
Option Explicit On
Option Strict On

Friend Class cUnitTypeDampNLTrans
    Inherits cUnitTypeBase

    ''' <summary>
    ''' Identifies which display unit kind this handler serves. Each handler in these files returns
    ''' a different enum value.
    ''' </summary>
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.DampNLTrans
    End Function


    '================================================
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        'conversion factor from internal units to display units: force over length ^ Cexp
        ConversionFactor = cDisplayUnit.ConvertDampNLTrans(1.0, baseLengthUnits, baseForceUnits, units.Length, units.Force)
    End Function


    ''' <summary>
    ''' Uses a two-level lookup: force first, then length. Example: kip with ft gives 4, and kip
    ''' with inch gives 3. A length or force outside the six listed values falls through to the base
    ''' value DefaultNumberDecimalPlacesElse.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        'default decimal places for this unit
        With displayUnit
            Select Case .Force
                ' For lb, N and kgf, every listed length gives 2 places, so length only matters
                ' for an unlisted value.
                Case cUnits.eForce.lb
                    Select Case .Length
                        Case cUnits.eLength.inch : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.ft : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.micron : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.mm : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.cm : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.m : DefaultNumberDecimalPlaces = 2
                        Case Else : DefaultNumberDecimalPlaces = DefaultNumberDecimalPlacesElse
                    End Select

                ' kip, kN and tonf follow the same pattern: 3 for inch and cm, 4 for ft and m, 2
                ' for micron and mm. Each force has its own branch, so a change to one does not
                ' carry over to the others.
                Case cUnits.eForce.kip
                    Select Case .Length
                        Case cUnits.eLength.inch : DefaultNumberDecimalPlaces = 3
                        Case cUnits.eLength.ft : DefaultNumberDecimalPlaces = 4
                        Case cUnits.eLength.micron : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.mm : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.cm : DefaultNumberDecimalPlaces = 3
                        Case cUnits.eLength.m : DefaultNumberDecimalPlaces = 4
                        Case Else : DefaultNumberDecimalPlaces = DefaultNumberDecimalPlacesElse
                    End Select

                Case cUnits.eForce.N
                    Select Case .Length
                        Case cUnits.eLength.inch : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.ft : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.micron : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.mm : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.cm : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.m : DefaultNumberDecimalPlaces = 2
                        Case Else : DefaultNumberDecimalPlaces = DefaultNumberDecimalPlacesElse
                    End Select

                Case cUnits.eForce.kN
                    Select Case .Length
                        Case cUnits.eLength.inch : DefaultNumberDecimalPlaces = 3
                        Case cUnits.eLength.ft : DefaultNumberDecimalPlaces = 4
                        Case cUnits.eLength.micron : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.mm : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.cm : DefaultNumberDecimalPlaces = 3
                        Case cUnits.eLength.m : DefaultNumberDecimalPlaces = 4
                        Case Else : DefaultNumberDecimalPlaces = DefaultNumberDecimalPlacesElse
                    End Select

                Case cUnits.eForce.kgf
                    Select Case .Length
                        Case cUnits.eLength.inch : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.ft : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.micron : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.mm : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.cm : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.m : DefaultNumberDecimalPlaces = 2
                        Case Else : DefaultNumberDecimalPlaces = DefaultNumberDecimalPlacesElse
                    End Select

                Case cUnits.eForce.tonf
                    Select Case .Length
                        Case cUnits.eLength.inch : DefaultNumberDecimalPlaces = 3
                        Case cUnits.eLength.ft : DefaultNumberDecimalPlaces = 4
                        Case cUnits.eLength.micron : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.mm : DefaultNumberDecimalPlaces = 2
                        Case cUnits.eLength.cm : DefaultNumberDecimalPlaces = 3
                        Case cUnits.eLength.m : DefaultNumberDecimalPlaces = 4
                        Case Else : DefaultNumberDecimalPlaces = DefaultNumberDecimalPlacesElse
                    End Select

                ' Any other force, including one left not applicable, skips the length lookup and
                ' gets the base value directly.
                Case Else : DefaultNumberDecimalPlaces = DefaultNumberDecimalPlacesElse
            End Select
        End With
    End Function


    ''' <summary>
    ''' The result does not depend on the units; the display unit argument is not read.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        'default number of significant figures for this unit
        DefaultNumberSignificantFigures = 1
    End Function


    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Delegates to the base helper and passes the display unit. Unlike the displacement types,
        ' this tolerance is not a fixed constant.
        DefaultZeroTolerance = GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function


    ''' <summary>
    ''' Joins the force name, the text *(s/, the length name and )^Cexp. With lb and inch, the label
    ''' is the lb name, then *(s/, then the inch name, then )^Cexp. The temperature, special-length,
    ''' special-name and unitless-flag arguments are accepted for the shared signature but never
    ''' read.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, _
                            ByVal forceUnit As cUnits.eForce, _
                            ByVal temperatureUnit As cUnits.eTemperature, _
                            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                            Optional ByVal specialUnitName As Integer = 0, _
                            Optional ByVal suppressUnitlessText As Boolean = False) As String
        'name for display unit
        Name = cDisplayUnit.UnitsItemName.Force(forceUnit) & "*(s/" & cDisplayUnit.UnitsItemName.Length(lengthUnit) & ")^Cexp"
    End Function


    ''' <summary>
    ''' length and force are ByVal, so the reassignments below change only local copies, and the
    ''' final pair is what FillUnitsType stores. The temperature and lengthSpecial arguments are
    ''' ignored and replaced with not applicable and 0.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
                                 ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                 Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                 Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                 Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                 Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        'set default consistent units
        Select Case defaultUnitsType
            ' Consistent keeps any length or force the caller passed. It fills only a missing part
            ' from the display unit's own defaults.
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()

            ' The named unit systems overwrite whatever the caller passed. USCustomary gives inch
            ' with kip.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch
                force = cUnits.eForce.kip

            ' MetricSI gives m with kN.
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m
                force = cUnits.eForce.kN

            ' MetricMKS gives mm with tonf.
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm
                force = cUnits.eForce.tonf

            ' MetricMicro gives micron with N.
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
                force = cUnits.eForce.N
        End Select
        ' A set type that matches none of the cases leaves length and force as passed, possibly
        ' both not applicable, and that pair is stored unchanged.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
