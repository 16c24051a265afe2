' Describes a rotation-per-length display unit type whose only unit is length. ConversionFactor
' and DefaultNumberDecimalPlaces depend on the display length unit, and Name joins the rotation
' label to the length label with a slash. SetDefaultUnits picks a length, clears force and
' temperature, and passes the result to FillUnitsType.
Option Strict On
Option Explicit On

Friend Class cUnitTypeRadOverLength
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.RadOverLength
    End Function

    ''' <summary>
    ''' Returns the reciprocal of the display-to-base length ratio, because length is the
    ''' denominator. If the display length factor were 12 times the base factor, one unit per
    ''' display length would be 1 / 12 of a unit per base length, so the factor is about 0.0833.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
        ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        Dim factor As Double

        'convert from display units of this unit type to base internal units of this unit type
        factor = 1 / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))

        Return factor
    End Function

    ''' <summary>
    ''' Precision follows the length unit only: 4 places for inch and cm, 3 for ft, micron, mm and
    ''' m, and the base class value for any other length.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Length
            Case cUnits.eLength.inch
                Return 4
            Case cUnits.eLength.ft
                Return 3
            Case cUnits.eLength.micron
                Return 3
            Case cUnits.eLength.mm
                Return 3
            Case cUnits.eLength.cm
                Return 4
            Case cUnits.eLength.m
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

    ''' <summary>
    ''' Force, temperature and every optional argument are ignored; the label is the rotation label,
    ''' a slash, then the length label.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
        Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, _
        Optional ByVal suppressUnitlessText As Boolean = False) As String
        Return cDisplayUnit.UnitsItemName.Rotation() & "/" & cDisplayUnit.UnitsItemName.Length(lengthUnit)
    End Function

    'set units to defaults for this unit type
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Consistent keeps a passed length, or falls back to the display unit's default length
        ' when none is passed. US customary picks inch, SI and MKS pick mm, and micro picks
        ' micron. A set type matching no case keeps the passed length as it is.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                'leave current length units unless not appropriate (not set)
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.mm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
        End Select

        ' now finally fill units 
        displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
