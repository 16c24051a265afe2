' Describes the relative distance display type, which carries no units. Conversion is by 1 and
' precision is four decimal places. The label is the unitless text unless suppressed, and default
' units are cleared for every set type.
Option Strict On
Option Explicit On

Friend Class cUnitTypeRelDist
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.RelDist
    End Function

    ''' <summary>
    ''' Returns 1 without reading any argument, so stored and displayed relative distances are
    ''' equal.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
        ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        Dim factor As Double

        'convert from display units of this unit type to base internal units of this unit type
        factor = 1.0#

        Return factor
    End Function

    ''' <summary>
    ''' Fixed at 4 places; the display unit is not read.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Return 4
    End Function

    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
        Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, _
        Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' With suppressUnitlessText true the label is empty; otherwise it is the unitless label,
        ' whatever units are passed.
        If suppressUnitlessText Then
            Return ""
        End If

        Return cDisplayUnit.UnitsItemName.Unitless()
    End Function

    'set units to defaults for this unit type
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
        ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
        Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
        Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
        Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
        Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' this is *ALWAYS* unitless
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
