' Describes a rebar-area-per-length display unit type. Besides a plain squared length over length,
' it supports three fixed mixed units: in2/ft, mm2/m and cm2/m. ConversionFactor reads the display
' unit's special length setting, while Name reads the special length argument it is given.
' SetDefaultUnits picks a special length for the US customary, SI and MKS sets and forwards it to
' FillUnitsType, unlike the other types in this document, which always pass NotApplicable.
Option Strict On
Option Explicit On

Friend Class cUnitTypeRebarAreasOverL
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.RebarAreasOverL
    End Function

    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Picks the factor by the display unit's special length. With none, area over length reduces
    ''' to a single length, so the plain length ratio is used. In the three special cases
    ''' units.Length is not read: the ratio of a fixed unit is scaled by 12, 1000 or 100, the number
    ''' of inches in a foot, millimetres in a metre and centimetres in a metre. For instance, if the
    ''' mm factor were 0.001 of the base factor, mm2/m gives 0.001 × 1000 = 1. Any other special
    ''' value gives 1.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
        ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        Dim factor As Double

        'convert from display units of this unit type to base internal units of this unit type
        Select Case displayUnit.LengthUnitSpecial
            Case cDisplayUnit.eLengthSpecial.NotApplicable
                factor = cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)
            Case cDisplayUnit.eLengthSpecial.in2Overft
                factor = (cUnits.Factor.Length(cUnits.eLength.inch) / cUnits.Factor.Length(baseLengthUnits)) * 12.0#
            Case cDisplayUnit.eLengthSpecial.mm2Overm
                factor = (cUnits.Factor.Length(cUnits.eLength.mm) / cUnits.Factor.Length(baseLengthUnits)) * 1000.0#
            Case cDisplayUnit.eLengthSpecial.cm2Overm
                factor = (cUnits.Factor.Length(cUnits.eLength.cm) / cUnits.Factor.Length(baseLengthUnits)) * 100.0#
            Case Else
                factor = 1
        End Select

        Return factor
    End Function

    ''' <summary>
    ''' Precision follows displayUnit.Length even when a special unit is in use. So the US customary
    ''' default of inch with in2/ft shows 4 places, and mm with mm2/m shows 2.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Length
            Case cUnits.eLength.inch
                Return 4
            Case cUnits.eLength.ft
                Return 5
            Case cUnits.eLength.micron
                Return 3
            Case cUnits.eLength.mm
                Return 2
            Case cUnits.eLength.cm
                Return 4
            Case cUnits.eLength.m
                Return 5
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
    ''' Each special value returns its fixed text without reading lengthUnit. NotApplicable and any
    ''' unlisted value build the squared-length label, a slash and the length label, all from the
    ''' same unit.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
        Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, _
        Optional ByVal suppressUnitlessText As Boolean = False) As String
        Select Case lengthUnitSpecial
            Case cDisplayUnit.eLengthSpecial.NotApplicable
                Return cDisplayUnit.UnitsItemName.Length2(lengthUnit) & "/" & cDisplayUnit.UnitsItemName.Length(lengthUnit)
            Case cDisplayUnit.eLengthSpecial.in2Overft
                Return "in2/ft"
            Case cDisplayUnit.eLengthSpecial.mm2Overm
                Return "mm2/m"
            Case cDisplayUnit.eLengthSpecial.cm2Overm
                Return "cm2/m"
            Case Else
                Return cDisplayUnit.UnitsItemName.Length2(lengthUnit) & "/" & cDisplayUnit.UnitsItemName.Length(lengthUnit)
        End Select
    End Function

    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
            Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
            Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
            Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' Consistent keeps the passed length, or the default length when none is passed, and
        ' leaves lengthSpecial as passed. US customary pairs inch with in2/ft, and SI and MKS pair
        ' mm with mm2/m. Micro sets micron but leaves lengthSpecial as passed, which is
        ' NotApplicable by default.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                'leave current length units unless not appropriate (not set)
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch
                lengthSpecial = cDisplayUnit.eLengthSpecial.in2Overft
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.mm
                lengthSpecial = cDisplayUnit.eLengthSpecial.mm2Overm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm
                lengthSpecial = cDisplayUnit.eLengthSpecial.mm2Overm
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
        End Select

        ' now finally fill units 
        displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, lengthSpecial, 0)
    End Sub

End Class
