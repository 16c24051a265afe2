' Supplies the unit behaviour for one display-unit kind as overrides of cUnitTypeBase. Values
' scale by a force ratio times a length ratio between the chosen and base units. The label is a
' moment name, then "-s/", then a rotation name. Display precision is looked up from the display
' unit's current force and length, and the zero tolerance is delegated to a base-class helper.
' SetDefaultUnits resolves a length and force pair and hands it to FillUnitsType.
Partial Friend Class cUnitTypeDampEffRot
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.DampEffRot
    End Function

    ''' <summary>
    ''' Only units.Force, units.Length and the two base units are read; displayUnit and the
    ''' temperature arguments are ignored. Example: a force factor 4 times the base force factor and
    ''' a length factor 2 times the base length factor give 4 * 2 = 8. When a chosen unit equals its
    ''' base unit, that dimension contributes a ratio of 1.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As ZenvoTia.cUnits.eLength, ByVal baseForceUnits As ZenvoTia.cUnits.eForce, ByVal baseTemperatureUnits As ZenvoTia.cUnits.eTemperature) As Double
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) _
               * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
    End Function

    ''' <summary>
    ''' Two-level lookup: the display unit's Force picks the row and its Length picks the entry. Any
    ''' pair not listed, including NotApplicable in either dimension, falls back to the base-class
    ''' DefaultNumberDecimalPlacesElse.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            ' The lb, N and kgf rows return 2 for all six listed lengths.
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return Me.DefaultNumberDecimalPlacesElse
                End Select

            ' The kip, kN and tonf rows are identical: 3 for inch and cm, 4 for ft and m, and 2
            ' for micron and mm. For example, kN with m returns 4.
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return Me.DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return Me.DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return Me.DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return Me.DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return Me.DefaultNumberDecimalPlacesElse
                End Select
            ' Any other force unit uses the fallback whatever the length is.
            Case Else
                Return Me.DefaultNumberDecimalPlacesElse
        End Select
    End Function

    ''' <summary>
    ''' Constant for every display unit; the argument is not read.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' The tolerance is not computed here; it comes from the base-class helper, which gets the same
    ''' display unit.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return Me.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' Only lengthUnit and forceUnit shape the text; the remaining parameters exist to match the
    ''' override signature and are unused.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0) + "-s/" + cDisplayUnit.UnitsItemName.Rotation()
    End Function

    ''' <summary>
    ''' The parameters are ByVal, so the reassignments below change only local copies, and the
    ''' caller sees the outcome only through FillUnitsType. The temperature and lengthSpecial
    ''' arguments are never read.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        Select Case defaultUnitsType
            ' Consistent keeps any length or force the caller gave and fills in only those left as
            ' NotApplicable, using the display unit's own defaults.
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()

            ' Each preset overwrites both units whatever the caller passed; for example, MetricSI
            ' always gives m and kN. A type that matches no case passes the arguments on
            ' unchanged, possibly as NotApplicable.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch : force = cUnits.eForce.kip
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m : force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm : force = cUnits.eForce.tonf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron : force = cUnits.eForce.N
        End Select

        ' This runs on every path. Temperature and special length are always sent as
        ' NotApplicable.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
