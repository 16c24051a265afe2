' Describes a rebar area display unit type, an area measured in squared length, which is also
' flagged to appear in tool tips. ConversionFactor squares the length ratio, and
' DefaultNumberDecimalPlaces and Name depend only on the length unit. SetDefaultUnits chooses a
' length and passes it to FillUnitsType with force and temperature cleared.
Option Strict On
Option Explicit On

Friend Class cUnitTypeRebarAreas
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.RebarAreas
    End Function

    ''' <summary>
    ''' Overrides the base flag to true; cUnitTypeRebarAreasOverL does the same.
    ''' </summary>
    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Squares the display-to-base length ratio because the quantity is an area. A ratio of 10
    ''' gives 10 squared, which is 100, and a ratio of 0.1 gives 0.01.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
        ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        Dim factor As Double

        'convert from display units of this unit type to base internal units of this unit type
        factor = System.Math.Pow(cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits), 2)

        Return factor
    End Function

    ''' <summary>
    ''' Precision varies widely with length: 0 places for mm, 2 for cm, 3 for micron, 4 for inch,
    ''' and 6 for ft and m. Any other length uses the base class value.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Length
            Case cUnits.eLength.inch
                Return 4
            Case cUnits.eLength.ft
                Return 6
            Case cUnits.eLength.micron
                Return 3
            Case cUnits.eLength.mm
                Return 0
            Case cUnits.eLength.cm
                Return 2
            Case cUnits.eLength.m
                Return 6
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
    ''' Returns the squared-length label of the chosen unit; no other argument is read.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
        Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, _
        Optional ByVal suppressUnitlessText As Boolean = False) As String
        Return cDisplayUnit.UnitsItemName.Length2(lengthUnit)
    End Function

    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Consistent keeps a passed length or takes the display unit's default. The named sets
        ' pick inch for US customary, mm for SI and MKS, and micron for micro. Force and
        ' temperature are cleared in the FillUnitsType call whatever was passed.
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
