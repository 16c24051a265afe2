' Handles a quantity labelled rotation squared over seconds squared. Its factor is fixed at 1, so
' values pass through unchanged in any unit system. It reports 4 decimal places and 1 significant
' figure and gets its zero tolerance from the base helper. It is the only type in these files that
' answers True to IsInternalUnitType. SetDefaultUnits stores no length, force or temperature.
Option Explicit On
Option Strict On

Friend Class cUnitTypeEigenValue
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.EigenValue
    End Function


    ''' <summary>
    ''' Answers True to the base query. Of the types here, only this one overrides
    ''' IsInternalUnitType.
    ''' </summary>
    Friend Overrides Function IsInternalUnitType() As Boolean
        Return True
    End Function

    '================================================
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        'conversion factor from internal units to display units
        ConversionFactor = 1 ' radians squared per second squared is dimensionless
    End Function


    ''' <summary>
    ''' Four places for every unit choice.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        'default decimal places for this unit
        DefaultNumberDecimalPlaces = 4
    End Function


    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        'default number of significant figures for this unit
        DefaultNumberSignificantFigures = 1
    End Function


    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Delegates to the base helper and passes the display unit.
        DefaultZeroTolerance = GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function


    ''' <summary>
    ''' Every argument is ignored. The label is the rotation name, then 2/, then the seconds name,
    ''' then 2.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, _
                            ByVal forceUnit As cUnits.eForce, _
                            ByVal temperatureUnit As cUnits.eTemperature, _
                            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                            Optional ByVal specialUnitName As Integer = 0, _
                            Optional ByVal suppressUnitlessText As Boolean = False) As String

        'name for display unit
        Name = cDisplayUnit.UnitsItemName.Rotation & "2/" & cDisplayUnit.UnitsItemName.Sec & "2"
    End Function


    ''' <summary>
    ''' The set type and optional arguments are ignored, and every unit part is stored as not
    ''' applicable.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
                                 ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                 Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                 Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                 Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                 Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        'set default units
        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
