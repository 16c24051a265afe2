' Describes a price-per-weight display unit type in which only the force unit matters.
' ConversionFactor and DefaultNumberDecimalPlaces read the force unit, and Name puts its label
' after "Price/". SetDefaultUnits chooses a force unit and passes it to FillUnitsType with length
' and temperature cleared.
Option Strict On
Option Explicit On

Friend Class cUnitTypePriceOverWeight
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.PriceOverWeight
    End Function

    ''' <summary>
    ''' Returns the reciprocal of the display-to-base force ratio, because force is the denominator
    ''' of the quantity. If the display force factor were 1000 times the base factor, the result
    ''' would be 1 / 1000 = 0.001. A display force factor of zero makes the ratio zero, and the
    ''' Double division then yields infinity rather than an error.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
        ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        Dim factor As Double

        'convert from display units of this unit type to base internal units of this unit type
        factor = 1 / (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits))

        Return factor
    End Function

    ''' <summary>
    ''' lb, N and kgf give 6 places, while kip, kN and tonf give 3. Any other force unit falls back
    ''' to the base class value, and the length unit plays no part.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Return 6
            Case cUnits.eForce.kip
                Return 3
            Case cUnits.eForce.N
                Return 6
            Case cUnits.eForce.kN
                Return 3
            Case cUnits.eForce.kgf
                Return 6
            Case cUnits.eForce.tonf
                Return 3
        End Select

        Return DefaultNumberDecimalPlacesElse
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
        Return "Price/" & cDisplayUnit.UnitsItemName.Force(forceUnit)
    End Function

    ''' <summary>
    ''' Only force is decided here. Consistent keeps the caller's force, or takes the display unit's
    ''' default when none is given. Each named set picks a fixed force: lb for US customary, N for
    ''' SI and micro, and kgf for MKS. The length, temperature and lengthSpecial arguments are
    ''' ignored, and the FillUnitsType call clears them.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                'leave current force units unless not appropriate (not set)
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                force = cUnits.eForce.lb
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                force = cUnits.eForce.N
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                force = cUnits.eForce.kgf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                force = cUnits.eForce.N
        End Select

        ' now finally fill units 
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
