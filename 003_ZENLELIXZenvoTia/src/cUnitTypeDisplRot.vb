' Handles rotational displacement, labelled with the rotation name. Its factor is fixed at 1, so
' rotation values never rescale with the chosen length or force. It reports 6 decimal places and 1
' significant figure. It answers True to ShowsInToolTip and uses a fixed zero tolerance rather
' than the base helper. SetDefaultUnits stores no length, force or temperature, whatever unit
' system is requested.
Option Explicit On
Option Strict On

Friend Class cUnitTypeDisplRot
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.DisplRot
    End Function


    ''' <summary>
    ''' Answers True to the base tooltip query. Types in these files that do not override it keep
    ''' whatever the base returns.
    ''' </summary>
    Friend Overloads Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function


    '================================================
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        'conversion factor from internal units to display units
        ConversionFactor = 1 '  radians is subject of dimensionless unit
    End Function


    ''' <summary>
    ''' Six places for every unit choice, because there are no units to key on.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        'default decimal places for this unit
        DefaultNumberDecimalPlaces = 6
    End Function


    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        'default number of significant figures for this unit
        DefaultNumberSignificantFigures = 1
    End Function


    ''' <summary>
    ''' Because this value does not come from GetDefaultZeroToleranceFromDecimalPlaces, changing the
    ''' decimal places leaves it unchanged.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        'fixed hard set tolerance for the unit
        DefaultZeroTolerance = 0.000000000001
    End Function


    ''' <summary>
    ''' Every argument is ignored; the label is always the rotation name.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, _
                            ByVal forceUnit As cUnits.eForce, _
                            ByVal temperatureUnit As cUnits.eTemperature, _
                            Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                            Optional ByVal specialUnitName As Integer = 0, _
                            Optional ByVal suppressUnitlessText As Boolean = False) As String

        'name for display unit
        Name = cDisplayUnit.UnitsItemName.Rotation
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

        'set default consistent units

        displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
