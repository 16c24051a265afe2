' Handles a force-times-length quantity. Its factor multiplies the force ratio by the length ratio
' between the chosen units and the base units. If only the force differs from the base, the length
' ratio is 1 and the factor reduces to the force ratio; likewise, if only the length differs.
' Decimal places follow the same force-then-length table as the nonlinear damping type. The name
' comes from the moment label builder, and SetDefaultUnits picks a length and force for each unit
' system before calling FillUnitsType.
Option Explicit On
Option Strict On

Friend Class cUnitTypeEnergy
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Energy
    End Function


    '================================================
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        'conversion factor from internal units to display units
        ConversionFactor = (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) * _
                           (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
    End Function


    ''' <summary>
    ''' Matches force first, then length. Example: kN with m gives 4, kN with mm gives 2, and N with
    ''' any listed length gives 2. An unlisted force or length falls to
    ''' DefaultNumberDecimalPlacesElse.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        'default decimal places for this unit
        With displayUnit
            Select Case .Force
                ' For lb, N and kgf, every listed length gives 2 places, so length matters only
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
                ' for micron and mm. Each force has its own branch, so each one must be edited on
                ' its own.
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
    ''' Significant figures do not depend on the units here.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        'default number of significant figures for this unit
        DefaultNumberSignificantFigures = 1
    End Function


    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Delegates to the base helper and passes the display unit.
        DefaultZeroTolerance = GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function


    ''' <summary>
    ''' Uses the moment label builder and passes specialUnitName through. It is the only Name in
    ''' these files that reads that argument, so the energy label can change with it where the
    ''' others cannot.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, _
                            ByVal forceUnit As cUnits.eForce, _
                            ByVal temperatureUnit As cUnits.eTemperature, _
                            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                            Optional ByVal specialUnitName As Integer = 0, _
                            Optional ByVal suppressUnitlessText As Boolean = False) As String

        'name for display unit
        Name = cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, specialUnitName)

    End Function


    ''' <summary>
    ''' length and force are ByVal, so the reassignments below are local. The temperature and
    ''' lengthSpecial arguments are ignored and stored as not applicable, with 0 as the special-unit
    ''' index.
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
            ' from the display unit's defaults.
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit

            ' USCustomary pairs ft with kip, not the inch that the displacement and nonlinear
            ' damping types choose.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft
                force = cUnits.eForce.kip

            ' MetricSI gives m with kN.
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m
                force = cUnits.eForce.kN

            ' MetricMKS gives m with tonf, whereas the nonlinear damping type uses mm for the same
            ' system.
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m
                force = cUnits.eForce.tonf

            ' MetricMicro gives micron with N.
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
                force = cUnits.eForce.N
        End Select
        ' For a set type that matches no case, the passed length and force, possibly not
        ' applicable, are stored unchanged.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
