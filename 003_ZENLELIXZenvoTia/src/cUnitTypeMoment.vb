''' <summary>
''' Supplies the display rules for a force-times-length quantity: the conversion factor, the default
''' decimal places, the label, and the force and length each default unit set picks. SetDefaultUnits
''' writes the chosen pair through displayUnit.FillUnitsType. The decimal-place table reads the
''' display unit's current Force and Length, so it reflects the pair last filled in. Unlike the
''' modulus type, this class never passes a special-name flag; both Name and SetDefaultUnits send 0.
''' The class has no fields.
''' </summary>
Friend Class cUnitTypeMoment
    Inherits cUnitTypeBase

    Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
        Return cDisplayUnit.eType.Moment
    End Function

    Friend Overrides Function ShowsInToolTip() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Both ratios are taken against the base units and then multiplied together.
    ''' </summary>
    Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
        ' The result is the force ratio times the length ratio. For example, a force ratio of 2
        ' and a length ratio of 10 give 20; a length ratio of 0.5 halves the force ratio.
        Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
    End Function

    '''''''''''''''''
    ' These values are special for moment.
    '''''''''''''''''
    Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
        ' The lookup picks the force first and then the length. An unlisted value at either level
        ' reaches DefaultNumberDecimalPlacesElse from the base class.
        Select Case displayUnit.Force

            ' Every listed length under lb returns 2, as do the N and kgf rows.
            Case cUnits.eForce.lb

                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 2 'Preferred is 0
                    Case cUnits.eLength.ft
                        Return 2 'Preferred is 1
                    Case cUnits.eLength.micron
                        Return 2 'Preferred is 6
                    Case cUnits.eLength.mm
                        Return 2 'Preferred is 4
                    Case cUnits.eLength.cm
                        Return 2 'Preferred is 2
                    Case cUnits.eLength.m
                        Return 2 'Preferred is 2
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select

            ' The kip, kN and tonf rows are the same: 3 for inch, 4 for ft, 2 for micron and mm, 3
            ' for cm and 4 for m.
            Case cUnits.eForce.kip

                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 3 'Preferred is 3
                    Case cUnits.eLength.ft
                        Return 4 'Preferred is 4
                    Case cUnits.eLength.micron
                        ' Under kip, micron and mm get 2 places while ft and m get 4, so the count
                        ' does not rise as the length unit gets smaller.
                        Return 2 'Preferred is 9
                    Case cUnits.eLength.mm
                        Return 2 'Preferred is 7
                    Case cUnits.eLength.cm
                        Return 3 'Preferred is 5
                    Case cUnits.eLength.m
                        Return 4 'Preferred is 5
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select

            Case cUnits.eForce.N

                Select Case displayUnit.Length
                    Case cUnits.eLength.inch
                        Return 2 'Preferred is 1
                    Case cUnits.eLength.ft
                        Return 2 'Preferred is 2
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
                        Return 4 'Preferred is 4
                    Case cUnits.eLength.micron
                        Return 2 'Preferred is 9
                    Case cUnits.eLength.mm
                        Return 2 'Preferred is 7
                    Case cUnits.eLength.cm
                        Return 3 'Preferred is 5
                    Case cUnits.eLength.m
                        Return 4 'Preferred is 5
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
                        Return 4 'Preferred is 4
                    Case cUnits.eLength.micron
                        Return 2 'Preferred is 10
                    Case cUnits.eLength.mm
                        Return 2 'Preferred is 8
                    Case cUnits.eLength.cm
                        Return 3 'Preferred is 6
                    Case cUnits.eLength.m
                        Return 4 'Preferred is 6
                    Case Else
                        Return DefaultNumberDecimalPlacesElse
                End Select
            ' A force outside the six listed units gets the base fallback without the length being
            ' checked.
            Case Else
                Return DefaultNumberDecimalPlacesElse
        End Select
    End Function

    ''' <summary>
    ''' This returns a fixed 1 for every unit pair.
    ''' </summary>
    Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' This calls the shared base helper with the same display unit; the type keeps no tolerance of
    ''' its own.
    ''' </summary>
    Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
        Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
    End Function


    ''' <summary>
    ''' The label is built from the length and force, with the special-name argument fixed at 0. The
    ''' caller's specialUnitName, temperature, lengthUnitSpecial and suppressUnitlessText are
    ''' ignored.
    ''' </summary>
    Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
        Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0)
    End Function

    Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
        ' There is no Case Else, so an unrecognized set type passes the caller's length and force
        ' through unchanged.
        Select Case defaultUnitsType
            ' In the Consistent case, only arguments left at NotApplicable are filled from the
            ' display unit's defaults. No mm and N special case is applied here.
            Case cDisplayUnit.eDefaultUnitsSetType.Consistent
                If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
                If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit()

            ' The presets replace any length and force the caller gave. They use larger units than
            ' the modulus presets, for example ft and kip instead of inch and lb.
            Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
                length = cUnits.eLength.ft
                force = cUnits.eForce.kip

            Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
                length = cUnits.eLength.m
                force = cUnits.eForce.kN

            Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
                length = cUnits.eLength.m
                force = cUnits.eForce.tonf

            Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
                length = cUnits.eLength.micron
                force = cUnits.eForce.N
        End Select

        ' Temperature and the special length are always NotApplicable, and the special-name flag
        ' is always 0.
        displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
    End Sub

End Class
