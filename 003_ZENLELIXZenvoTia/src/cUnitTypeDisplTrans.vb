' Handles translational displacement, a pure length. The factor is the length table entry for the
' chosen unit divided by the entry for the base length, so choosing the base length gives exactly
' 1. Force is never read or stored. Decimal places depend only on the chosen length, the name is
' just the length label, and the zero tolerance is a fixed constant rather than derived. It
' answers True to ShowsInToolTip, and SetDefaultUnits picks a length for each unit system before
' calling FillUnitsType.
Option Explicit On
Option Strict On

Friend Class cUnitTypeDisplTrans
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.DisplTrans
    End Function


    ''' <summary>
    ''' Answers True to the base tooltip query, as the rotational displacement type does.
    ''' </summary>
    Friend Overloads Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function


    '================================================
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        'conversion factor from internal units to display units
        'The assumption here is that "base units" are internal units.
        ConversionFactor = cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)

    End Function


    ''' <summary>
    ''' Keyed on length only: mm gives 3, cm gives 4, micron gives 5, and inch, ft and m give 6. Any
    ''' other length falls to DefaultNumberDecimalPlacesElse.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        'default decimal places for this unit
        With displayUnit
            Select Case .Length
                Case cUnits.eLength.inch : DefaultNumberDecimalPlaces = 6
                Case cUnits.eLength.ft : DefaultNumberDecimalPlaces = 6
                Case cUnits.eLength.micron : DefaultNumberDecimalPlaces = 5
                Case cUnits.eLength.mm : DefaultNumberDecimalPlaces = 3
                Case cUnits.eLength.cm : DefaultNumberDecimalPlaces = 4
                Case cUnits.eLength.m : DefaultNumberDecimalPlaces = 6
                Case Else : DefaultNumberDecimalPlaces = DefaultNumberDecimalPlacesElse
            End Select
        End With
    End Function


    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        'default number of significant figures for this unit
        DefaultNumberSignificantFigures = 1
    End Function


    ''' <summary>
    ''' A fixed value, so it stays the same whichever length and decimal places are in effect.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        'fixed hard set tolerance for the unit
        DefaultZeroTolerance = 0.000000000001
    End Function


    ''' <summary>
    ''' Only lengthUnit is read; the force and other arguments have no effect on the label.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, _
                            ByVal forceUnit As cUnits.eForce, _
                            ByVal temperatureUnit As cUnits.eTemperature, _
                            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                            Optional ByVal specialUnitName As Integer = 0, _
                            Optional ByVal suppressUnitlessText As Boolean = False) As String

        'name for display unit
        Name = cDisplayUnit.UnitsItemName.Length(lengthUnit)
    End Function


    ''' <summary>
    ''' Resolves a length only. The force, temperature and lengthSpecial arguments are discarded and
    ''' stored as not applicable.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
                                 ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                 Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                 Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                 Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                 Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        'set default consistent units
        Select Case defaultUnitsType
            ' Consistent keeps a length the caller passed. It asks the display unit for its
            ' default only when none was given.
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit

            ' USCustomary uses inch here, not ft as the energy type does.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch

            ' MetricSI and MetricMKS both choose mm, so switching between them does not change
            ' displacement units.
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.mm

            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm

            ' MetricMicro is the only system that selects micron here.
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
        End Select
        ' For a set type that matches no case, the passed length, possibly not applicable, is
        ' stored unchanged.
        displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
