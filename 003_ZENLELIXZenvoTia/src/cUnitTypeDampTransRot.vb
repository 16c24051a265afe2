' Handles a display unit labelled force-s over rotation, whose conversion depends only on force.
' The factor is the table entry for the chosen force divided by the entry for the base force, so
' choosing the base force itself gives exactly 1. Length is never read and never stored. Decimal
' places are chosen from the force alone. SetDefaultUnits picks a force for each unit system and
' calls FillUnitsType with length, temperature and special length all not applicable.
Option Explicit On
Option Strict On

Friend Class cUnitTypeDampTransRot
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.DampTransRot
    End Function


    '================================================
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        'conversion factor from internal units to display units
        ConversionFactor = (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits))

    End Function


    ''' <summary>
    ''' Keyed on force only. tonf gets 5 places, kip and kN get 4, and lb, N and kgf get 2. Any
    ''' other force falls to DefaultNumberDecimalPlacesElse. Changing the length never changes the
    ''' result.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        'default decimal places for this unit
        With displayUnit
            Select Case .Force
                Case cUnits.eForce.lb : DefaultNumberDecimalPlaces = 2
                Case cUnits.eForce.kip : DefaultNumberDecimalPlaces = 4
                Case cUnits.eForce.N : DefaultNumberDecimalPlaces = 2
                Case cUnits.eForce.kN : DefaultNumberDecimalPlaces = 4
                Case cUnits.eForce.kgf : DefaultNumberDecimalPlaces = 2
                Case cUnits.eForce.tonf : DefaultNumberDecimalPlaces = 5
                Case Else : DefaultNumberDecimalPlaces = DefaultNumberDecimalPlacesElse
            End Select
        End With
    End Function


    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        'default number of significant figures for this unit
        DefaultNumberSignificantFigures = 1
    End Function


    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Delegates to the base helper, so this type has no fixed tolerance of its own.
        DefaultZeroTolerance = GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function


    ''' <summary>
    ''' Only forceUnit is read. With kN, for example, the label is the kN name followed by -s/ and
    ''' the rotation name.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, _
                            ByVal forceUnit As cUnits.eForce, _
                            ByVal temperatureUnit As cUnits.eTemperature, _
                            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                            Optional ByVal specialUnitName As Integer = 0, _
                            Optional ByVal suppressUnitlessText As Boolean = False) As String

        'name for display unit
        Name = cDisplayUnit.UnitsItemName.Force(forceUnit) & "-s/" & cDisplayUnit.UnitsItemName.Rotation
    End Function


    ''' <summary>
    ''' Only the force is resolved. The length, temperature and lengthSpecial arguments are
    ''' discarded and stored as not applicable, with 0 as the special-unit index.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
                                 ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                 Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                 Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                 Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                 Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        'set default consistent units
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                ' Consistent keeps a force the caller passed. It falls back to the display unit's
                ' default force only when none was given.
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()

            ' Named systems override any force the caller passed: USCustomary kip, MetricSI kN,
            ' MetricMKS tonf, MetricMicro N.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                force = cUnits.eForce.kip

            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                force = cUnits.eForce.kN

            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                force = cUnits.eForce.tonf

            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                force = cUnits.eForce.N
        End Select
        ' For a set type that matches no case, the passed force, possibly not applicable, is
        ' stored unchanged.
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
