' Defines three mass-based display-unit types on cUnitTypeBase: mass, mass per length, and mass
' per length squared. Each derives its conversion from a force ratio divided by a power of the
' length ratio. The exponent is 1, 2 or 3 respectively. Decimal places come from a nested table
' keyed first on displayUnit.Force and then on displayUnit.Length. SetDefaultUnits resolves a
' length and force for the chosen preset. It also sets an integer flag to 1 only when the pair is
' m with N. It then passes the pair and flag to displayUnit.FillUnitsType.
Partial Friend Class cUnitTypeMass
    Inherits cUnitTypeBase
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Mass
    End Function
    ''' <summary>
    ''' All three classes in this file return True here.
    ''' </summary>
    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' The force ratio divided by the length ratio gives the scale for force over length. For
        ' example, a force ratio of 1 with a length ratio of 2 gives 1 / 2 = 0.5. Temperature
        ' arguments are ignored.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) / _
               (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
    End Function
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' The outer switch picks the force row and the inner switch picks the length column. An
        ' unlisted force or length at either level returns DefaultNumberDecimalPlacesElse.
        Select Case displayUnit.Force
            ' The lb row and the N row hold identical values: 3, 2, 6, 4, 3 and 2 for inch, ft,
            ' micron, mm, cm and m.
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            ' The kip row and the kN row are also identical to each other. They need more places
            ' than lb or N, reaching 6 for the smaller lengths.
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 6
                    Case cUnits.eLength.ft : Return 5
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 6
                    Case cUnits.eLength.cm : Return 6
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 4
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 6
                    Case cUnits.eLength.ft : Return 5
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 6
                    Case cUnits.eLength.cm : Return 6
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 4
                    Case cUnits.eLength.ft : Return 3
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 5
                    Case cUnits.eLength.cm : Return 4
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            ' The tonf row is the most precise. It uses 6 places for every length except m, which
            ' uses 5.
            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 6
                    Case cUnits.eLength.ft : Return 6
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 6
                    Case cUnits.eLength.cm : Return 6
                    Case cUnits.eLength.m : Return 5
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        ' Delegates to the shared base helper, so no mass-specific tolerance rule lives here.
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Passes specialUnitName through to the label lookup along with length and force.
        ' Temperature and the other optional arguments are unused.
        Return cDisplayUnit.UnitsItemName.Mass(lengthUnit, forceUnit, specialUnitName)
    End Function
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                         Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                         Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        ' The flag starts at 0 and becomes 1 only in the branches below that settle on m with N.
        ' Every other outcome passes 0.
        Dim mass As Integer = 0

        Select Case defaultUnitsType
            ' A caller-supplied length or force is kept, and only NotApplicable slots take the
            ' display unit's defaults. The flag then depends on the final pair. For example, ft
            ' with a default of N leaves it at 0, while m with N sets it to 1.
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                If length = cUnits.eLength.m And force = cUnits.eForce.N Then mass = 1
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                ' The US preset overrides any caller units with ft and lb and leaves the flag at
                ' 0.
                length = cUnits.eLength.ft : force = cUnits.eForce.lb
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                ' MetricSI, MetricMKS and MetricMicro all give the same m, N and flag 1.
                ' MetricMicro does not switch to micron here, unlike the length types.
                length = cUnits.eLength.m : force = cUnits.eForce.N : mass = 1
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m : force = cUnits.eForce.N : mass = 1
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.m : force = cUnits.eForce.N : mass = 1
        End Select

        ' Length and force pass through as resolved, and temperature and special length are always
        ' NotApplicable. For a preset not listed above, the caller's values, possibly
        ' NotApplicable, are passed with flag 0.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, mass)
    End Sub
End Class
Partial Friend Class cUnitTypeMassOverL
    Inherits cUnitTypeBase
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.MassOverL
    End Function
    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Same as the mass type but the length ratio is squared, so one more length dimension sits
        ' in the denominator. A force ratio of 1 with a length ratio of 2 gives 1 / 4 = 0.25.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) / _
           (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2
    End Function
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' In this table, the lb and kgf rows use 2 places for every length.
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 5
                    Case cUnits.eLength.ft : Return 3
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 6
                    Case cUnits.eLength.cm : Return 5
                    Case cUnits.eLength.m : Return 3
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            ' The N row uses 2 places except for m, which uses 3.
            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 3
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            ' The kip, kN and tonf rows share the same values: 5, 3, 6, 6, 5 and 3 for inch, ft,
            ' micron, mm, cm and m.
            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 5
                    Case cUnits.eLength.ft : Return 3
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 6
                    Case cUnits.eLength.cm : Return 5
                    Case cUnits.eLength.m : Return 3
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 2
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 2
                    Case cUnits.eLength.mm : Return 2
                    Case cUnits.eLength.cm : Return 2
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 5
                    Case cUnits.eLength.ft : Return 3
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 6
                    Case cUnits.eLength.cm : Return 5
                    Case cUnits.eLength.m : Return 3
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' The label lookup receives length, force and specialUnitName, so the flag set in
        ' SetDefaultUnits can only affect the label if it reaches that argument.
        Return cDisplayUnit.UnitsItemName.MassOverL(lengthUnit, forceUnit, specialUnitName)
    End Function
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                         Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                         Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        Dim mass As Integer = 0

        ' The preset logic matches the mass type exactly. A change to one preset would need the
        ' same change in all three classes to keep them consistent.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                ' The flag is set after defaults are applied, so a NotApplicable length that
                ' defaults to m still counts.
                If length = cUnits.eLength.m And force = cUnits.eForce.N Then mass = 1
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft : force = cUnits.eForce.lb
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m : force = cUnits.eForce.N : mass = 1
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m : force = cUnits.eForce.N : mass = 1
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.m : force = cUnits.eForce.N : mass = 1
        End Select

        ' The same fill call as the mass type, carrying the resolved length, force and flag.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, mass)
    End Sub
End Class
Partial Friend Class cUnitTypeMassOverL2
    Inherits cUnitTypeBase
    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.MassOverL2
    End Function
    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' The length ratio is cubed here. A force ratio of 1 with a length ratio of 2 gives 1 / 8
        ' = 0.125.
        Return (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) / _
         (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 3
    End Function
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' The lb, N and kgf rows use 2 or 3 places, and the N row is 3 at m where lb and kgf are
        ' 2. The kip, kN and tonf rows share 6, 4, 6, 6, 6 and 4.
        Select Case displayUnit.Force
            Case cUnits.eForce.lb
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kip
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 6
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 6
                    Case cUnits.eLength.cm : Return 6
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.N
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 3
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kN
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 6
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 6
                    Case cUnits.eLength.cm : Return 6
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.kgf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 3
                    Case cUnits.eLength.ft : Return 2
                    Case cUnits.eLength.micron : Return 3
                    Case cUnits.eLength.mm : Return 3
                    Case cUnits.eLength.cm : Return 3
                    Case cUnits.eLength.m : Return 2
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case cUnits.eForce.tonf
                Select Case displayUnit.Length
                    Case cUnits.eLength.inch : Return 6
                    Case cUnits.eLength.ft : Return 4
                    Case cUnits.eLength.micron : Return 6
                    Case cUnits.eLength.mm : Return 6
                    Case cUnits.eLength.cm : Return 6
                    Case cUnits.eLength.m : Return 4
                    Case Else : Return DefaultNumberDecimalPlacesElse
                End Select
            Case Else : Return DefaultNumberDecimalPlacesElse
        End Select
    End Function
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, _
                                   Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        ' Same argument pattern as the other two mass labels, with only the lookup member
        ' differing.
        Return cDisplayUnit.UnitsItemName.MassOverL2(lengthUnit, forceUnit, specialUnitName)
    End Function
    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                         Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                         Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                         Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                         Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

        Dim mass As Integer = 0

        ' Identical preset handling to the mass type: Consistent keeps explicit units, US gives ft
        ' and lb, and every metric preset gives m and N.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                ' As in the other classes, the flag can become 1 in the Consistent case only when
                ' the final pair is exactly m with N.
                If length = cUnits.eLength.m And force = cUnits.eForce.N Then mass = 1
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft : force = cUnits.eForce.lb
            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m : force = cUnits.eForce.N : mass = 1
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m : force = cUnits.eForce.N : mass = 1
            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.m : force = cUnits.eForce.N : mass = 1
        End Select

        ' Sends the resolved length, force and flag, with temperature and special length fixed at
        ' NotApplicable.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, mass)
    End Sub
End Class
