' Handles a dimensionless ratio. Its conversion factor is fixed at 1, so values pass through
' unchanged whatever units are chosen. It reports 3 decimal places and 1 significant figure, and
' it gets its zero tolerance from the base helper. It shows the shared unitless label unless the
' caller asks for no label. SetDefaultUnits ignores the requested unit system and stores every
' unit part as not applicable.
Option Explicit On
Option Strict On

Friend Class cUnitTypeDemandCapacityRatio
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.DemandCapacityRatio
    End Function


    '================================================
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        'conversion factor from internal units to display units
        ConversionFactor = 1 ' unitless quantity
    End Function


    ''' <summary>
    ''' Fixed at 3 for every unit choice. This is separate from the damping ratio's 4, so changing
    ''' one value does not affect the other.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        'default decimal places for this unit
        DefaultNumberDecimalPlaces = 3
    End Function


    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        'default number of significant figures for this unit
        DefaultNumberSignificantFigures = 1
    End Function


    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Delegates to the base helper and passes the display unit.
        DefaultZeroTolerance = GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function


    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, _
                            ByVal forceUnit As cUnits.eForce, _
                            ByVal temperatureUnit As cUnits.eTemperature, _
                            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                            Optional ByVal specialUnitName As Integer = 0, _
                            Optional ByVal suppressUnitlessText As Boolean = False) As String

        'name for display unit
        If suppressUnitlessText = True Then
            ' Returns empty text when suppression is requested. Otherwise it returns the shared
            ' unitless label.
            Name = ""
        Else
            Name = cDisplayUnit.UnitsItemName.Unitless
        End If
    End Function


    ''' <summary>
    ''' The set type and every optional argument are ignored, so all unit systems store the same
    ''' not-applicable units.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
                                 ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                 Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                 Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                 Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                 Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        'set default consistent units
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
