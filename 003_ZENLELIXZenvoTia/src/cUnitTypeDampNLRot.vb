' Supplies the unit behaviour for one display-unit kind as overrides of cUnitTypeBase. Scaling
' multiplies the force ratio by the length ratio. The label reads as a moment times (s/rotation)
' raised to the literal text "Cexp". Precision comes from a force-by-length table on the display
' unit's current units, and the tolerance comes from a base-class helper. SetDefaultUnits resolves
' length and force and hands them to FillUnitsType.
Partial Friend Class cUnitTypeDampNLRot
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.DampNLRot
    End Function

    ''' <summary>
    ''' displayUnit and temperature are ignored. Example: a force ratio of 4 and a length ratio of 2
    ''' give 4 * 2 = 8; matching base units give 1.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As ZenvoTia.cUnits.eLength, ByVal baseForceUnits As ZenvoTia.cUnits.eForce, ByVal baseTemperatureUnits As ZenvoTia.cUnits.eTemperature) As Double
        ' / and * bind equally and run left to right, so the force ratio is formed first and then
        ' multiplied by the bracketed length ratio.
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) _
               * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
    End Function

    ''' <summary>
    ''' Force picks the row and Length picks the entry, both read from the display unit. Any
    ''' unlisted pair returns DefaultNumberDecimalPlacesElse.
    ''' </summary>
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        Select Case displayUnit.Force
            ' The lb, N and kgf rows return 2 for all six lengths.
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

            ' The kip, kN and tonf rows are identical: 4 for inch and cm, 5 for ft and m, and 3
            ' for micron and mm. For example, kip with ft returns 5.
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 4
                    Case cUnits.eLength.ft : Return 5
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 4
                    Case cUnits.eLength.m : Return 5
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
                    Case cUnits.eLength.inch : Return 4
                    Case cUnits.eLength.ft : Return 5
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 4
                    Case cUnits.eLength.m : Return 5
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
                    Case cUnits.eLength.inch : Return 4
                    Case cUnits.eLength.ft : Return 5
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 4
                    Case cUnits.eLength.m : Return 5
                    Case Else : Return Me.DefaultNumberDecimalPlacesElse
                End Select
            ' Other force units take the fallback at any length.
            Case Else
                Return Me.DefaultNumberDecimalPlacesElse
        End Select
    End Function

    ''' <summary>
    ''' Fixed result; the argument is not read.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Delegated in full to the base-class helper with the same display unit.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return Me.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function

    ''' <summary>
    ''' "Cexp" is appended as fixed text, not replaced by a value. Only lengthUnit and forceUnit
    ''' vary the output.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0) + "*(s/" + cDisplayUnit.UnitsItemName.Rotation() + ")^Cexp"
    End Function

    ''' <summary>
    ''' The ByVal parameters make every reassignment local, so FillUnitsType is the only outlet. The
    ''' temperature and lengthSpecial arguments are ignored.
    ''' </summary>
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        Select Case defaultUnitsType
            ' Units the caller supplied are kept, and only NotApplicable ones come from the
            ' display unit's defaults.
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()

            ' Presets override the caller's units; for example, MetricSI always gives m and kN.
            ' Unmatched types leave the arguments as passed.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch : force = cUnits.eForce.kip
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m : force = cUnits.eForce.kN
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm : force = cUnits.eForce.tonf
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron : force = cUnits.eForce.N
        End Select

        ' Executed on every path, sending NotApplicable for temperature and special length.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
