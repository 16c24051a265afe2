''' <summary>
''' Supplies the display rules for a force-per-length-squared quantity: the factor that converts
''' between a chosen force and length pair and the base pair, the default decimal places, the unit
''' label, and the force and length each default unit set picks. SetDefaultUnits is the only member
''' that writes anything, and it writes only through displayUnit.FillUnitsType. The decimal-place
''' table reads the display unit's current Force and Length, so its answer follows whatever pair was
''' filled in last. Only SetDefaultUnits and Name carry the special-name flag for the mm and N pair.
''' The class keeps no fields, so every answer is worked out afresh from its arguments.
''' </summary>
Friend Class cUnitTypeModulus
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Modulus
    End Function

    ''' <summary>
    ''' This is a fixed True that does not depend on the display unit's settings.
    ''' </summary>
    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Force scales directly and length scales inversely squared, which matches a force-over-area
    ''' quantity.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' Because ^ binds tighter than /, this evaluates as the force ratio divided by the squared
        ' length ratio. For example, a force ratio of 2 and a length ratio of 10 give 2 / 100 =
        ' 0.02. A length ratio of 1 leaves just the force ratio.
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2
    End Function

    '''''''''''''''''
    ' These values are special for modulus.
    '''''''''''''''''
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' The choice is made in two levels, first by force and then by length within that force.
        ' Any force or length not named here, including NotApplicable, falls through to the shared
        ' base value DefaultNumberDecimalPlacesElse.
        Select Case displayUnit.Force

            ' Every listed length under lb returns 2, so for this force the length only matters
            ' when it is unlisted and reaches the fallback.
            Case cUnits.eForce.lb

                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 2 'Preferred is 0
                    Case cUnits.eLength.ft
                        Return 2 'Preferred is 0
                    Case cUnits.eLength.micron
                        Return 2 'Preferred is 6
                    Case cUnits.eLength.mm
                        Return 2 'Preferred is 4
                    Case cUnits.eLength.cm
                        Return 2 'Preferred is 2
                    Case cUnits.eLength.m
                        Return 2 'Preferred is 2
                    ' This fallback is reached when the force is lb but the length is not one of
                    ' the six listed units.
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select

            ' The kip, kN and tonf rows hold the same values: 3 for inch, 2 for ft, 4 for micron
            ' and mm, 3 for cm and 2 for m. Changing one row does not change the others.
            Case cUnits.eForce.kip

                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 3 'Preferred is 3
                    Case cUnits.eLength.ft
                        Return 2 'Preferred is 4
                    Case cUnits.eLength.micron
                        Return 4 'Preferred is 9
                    Case cUnits.eLength.mm
                        Return 4 'Preferred is 7
                    Case cUnits.eLength.cm
                        Return 3 'Preferred is 5
                    Case cUnits.eLength.m
                        Return 2 'Preferred is 5
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select

            ' Every listed length under N returns 2, the same as the lb and kgf rows.
            Case cUnits.eForce.N

                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 2 'Preferred is 1
                    Case cUnits.eLength.ft
                        Return 2 'Preferred is 1
                    Case cUnits.eLength.micron
                        Return 2 'Preferred is 3
                    Case cUnits.eLength.mm
                        Return 2 'Preferred is 1
                    Case cUnits.eLength.cm
                        Return 2 'Preferred is 0
                    Case cUnits.eLength.m
                        Return 2 'Preferred is 0
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kN

                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 3 'Preferred is 3
                    Case cUnits.eLength.ft
                        Return 2 'Preferred is 4
                    Case cUnits.eLength.micron
                        Return 4 'Preferred is 9
                    Case cUnits.eLength.mm
                        Return 4 'Preferred is 7
                    Case cUnits.eLength.cm
                        Return 3 'Preferred is 5
                    Case cUnits.eLength.m
                        Return 2 'Preferred is 5
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.kgf

                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 2 'Preferred is 2
                    Case cUnits.eLength.ft
                        Return 2 'Preferred is 3
                    Case cUnits.eLength.micron
                        Return 2 'Preferred is 7
                    Case cUnits.eLength.mm
                        Return 2 'Preferred is 5
                    Case cUnits.eLength.cm
                        Return 2 'Preferred is 3
                    Case cUnits.eLength.m
                        Return 2 'Preferred is 3
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.tonf

                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 3 'Preferred is 3
                    Case cUnits.eLength.ft
                        Return 2 'Preferred is 4
                    Case cUnits.eLength.micron
                        Return 4 'Preferred is 10
                    Case cUnits.eLength.mm
                        Return 4 'Preferred is 8
                    Case cUnits.eLength.cm
                        Return 3 'Preferred is 6
                    Case cUnits.eLength.m
                        Return 2 'Preferred is 6
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            ' A force outside the six listed units, for example NotApplicable, gets the base
            ' fallback without the length being checked.
            Case Else
                Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    ''' <summary>
    ''' This returns a fixed 1 for every force and length pair.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' This calls the shared base helper with the same display unit, so no tolerance value of its
    ''' own is kept for this type.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function


    ''' <summary>
    ''' The label comes from the force and length plus the caller's specialUnitName. The
    ''' temperature, lengthUnitSpecial and suppressUnitlessText arguments are not used.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        Return cDisplayUnit.UnitsItemName.FOverL2(lengthUnit, forceUnit, specialUnitName)
    End Function

    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' The flag starts at 0 and becomes 1 in only two places: the MetricSI preset, and the
        ' Consistent case when it ends with mm and N.
        Dim specialUnitName As Integer = 0

        ' There is no Case Else. An unrecognized set type leaves the caller's length and force as
        ' they are, including NotApplicable, and passes them on unchanged.
        Select Case defaultUnitsType
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                ' In the Consistent case, only arguments still at NotApplicable are replaced with
                ' the display unit's defaults. An explicit length or force from the caller is
                ' kept.
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()
                ' This test runs after the defaults are filled in, so a pair that came from the
                ' defaults also sets the flag. For example, a NotApplicable length that defaults
                ' to mm, with force N, gives specialUnitName = 1. VB's And evaluates both
                ' comparisons.
                If length = cUnits.eLength.mm And force = cUnits.eForce.N Then specialUnitName = 1

            ' The preset cases overwrite the caller's length and force outright, whatever was
            ' passed in.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.inch
                force = cUnits.eForce.lb

            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.mm
                force = cUnits.eForce.N
                specialUnitName = 1

            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.mm
                force = cUnits.eForce.kgf

            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
                force = cUnits.eForce.N
        End Select

        ' Temperature and the special length are always sent as NotApplicable, whatever the caller
        ' passed. The flag worked out above is passed on as the last argument.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, specialUnitName)
    End Sub


End Class
