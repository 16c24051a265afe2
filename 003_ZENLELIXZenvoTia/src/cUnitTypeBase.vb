''' <summary>
''' Supports cDisplayUnit for operations that use the specific unit type.  There is one xUnitType... per
''' eType.
''' </summary>
''' <remarks>
''' It is important to avoid circular reference between cUnits and xUnitType....
''' </remarks>
Friend MustInherit Class cUnitTypeBase
  ''' <summary>
  ''' Fallback place count for lengths a subclass's Select Case does not list. It is Shared and
  ''' writable, so a change reaches every derived type.
  ''' </summary>
  Protected Shared DefaultNumberDecimalPlacesElse As Integer = 2

  Friend MustOverride Function DisplayUnitType() As cDisplayUnit.eType
  Friend MustOverride Function ConversionFactor(displayUnit As cDisplayUnit, units As cUnits, baseLengthUnits As cUnits.eLength, baseForceUnits As cUnits.eForce, baseTemperatureUnits As cUnits.eTemperature) As Double
  Friend MustOverride Sub SetDefaultUnits(displayUnit As cDisplayUnit, defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
  Friend MustOverride Function DefaultNumberDecimalPlaces(displayUnit As cDisplayUnit) As Integer
  Friend MustOverride Function Name(lengthUnit As cUnits.eLength, forceUnit As cUnits.eForce, temperatureUnit As cUnits.eTemperature, Optional lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional specialUnitName As Integer = 0, Optional suppressUnitlessText As Boolean = False) As String
  Friend MustOverride Function DefaultNumberSignificantFigures(displayUnit As cDisplayUnit) As Integer
  Friend MustOverride Function DefaultZeroTolerance(displayUnit As cDisplayUnit) As Double

  ''' <summary>
  ''' The base answer is False; of the types shown, only the convergence tolerance type returns
  ''' True.
  ''' </summary>
  Friend Overridable Function IsInternalUnitType() As Boolean
    Return False
  End Function

  ''' <summary>
  ''' The base answer is False; the distance, translational acceleration and angle types override it
  ''' to True.
  ''' </summary>
  Friend Overridable Function ShowsInToolTip() As Boolean
    Return False
  End Function

  ''' <summary>
  ''' Reads the display unit's current NumberDecimalPlaces, not its default count, and takes half a
  ''' unit in the first hidden place, divided by 100. At 3 places this is 5 * 10^-4 / 100 = 5E-6,
  ''' and at 0 places it is 0.005.
  ''' </summary>
  Protected Shared Function GetDefaultZeroToleranceFromDecimalPlaces(displayUnit As cDisplayUnit) As Double
    Dim i As Integer = displayUnit.NumberDecimalPlaces
    Return 5 * 10 ^ (-(i + 1)) / 100
  End Function

  ''' <summary>
  ''' Works as the reverse of Name: it looks for unit settings whose generated name equals
  ''' unitsText. Nothing or blank text returns True with every output NotApplicable and
  ''' specialUnitName 0. Otherwise it returns True at the first match, or False with the outputs
  ''' reset when nothing matches.
  ''' </summary>
  Friend Function GetUnitsFromUnitsText(unitsText As String, ByRef lengthUnit As cUnits.eLength, ByRef forceUnit As cUnits.eForce, ByRef temperatureUnit As cUnits.eTemperature, ByRef lengthUnitSpecial As cDisplayUnit.eLengthSpecial, ByRef specialUnitName As Integer) As Boolean
    lengthUnit = cUnits.eLength.NotApplicable
    forceUnit = cUnits.eForce.NotApplicable
    temperatureUnit = cUnits.eTemperature.NotApplicable
    lengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
    specialUnitName = 0

    If unitsText Is Nothing OrElse unitsText.Trim = "" Then
      Return True
    End If

    ' Superscripts are stripped first, so the text is compared in plain form.
    unitsText = cDisplayUnit.RemoveUnitNameSuperscripts(unitsText)

    Dim MyEnumTypesLength As Array = System.Enum.GetValues(GetType(cUnits.eLength))
    Dim MyEnumTypesForce As Array = System.Enum.GetValues(GetType(cUnits.eForce))
    Dim MyEnumTypesTemperature As Array = System.Enum.GetValues(GetType(cUnits.eTemperature))

    ' The search order decides ties: specialUnitName 0 before 1, then temperature, force and
    ' length in ascending enum order. Because overrides of Name ignore the arguments they do not
    ' use, the first hit holds NotApplicable for those units. For example, "mm" on the distance
    ' type returns length mm with force and temperature NotApplicable.
    For unitsSpecialIndex As Integer = 0 To 1
      For Each nextTemperatureEnum As Integer In MyEnumTypesTemperature
        Dim nextTemperatureUnit As cUnits.eTemperature = CType(nextTemperatureEnum, cUnits.eTemperature)
        For Each nextForceEnum As Integer In MyEnumTypesForce
          Dim nextForceUnit As cUnits.eForce = CType(nextForceEnum, cUnits.eForce)
          For Each nextLengthEnum As Integer In MyEnumTypesLength
            Dim nextLengthUnit As cUnits.eLength = CType(nextLengthEnum, cUnits.eLength)

            Dim s As String = Name(nextLengthUnit, nextForceUnit, nextTemperatureUnit, cDisplayUnit.eLengthSpecial.NotApplicable, unitsSpecialIndex, False)
            If xUtilities.StrCompX(s, unitsText) Then
              lengthUnit = nextLengthUnit
              forceUnit = nextForceUnit
              temperatureUnit = nextTemperatureUnit
              lengthUnitSpecial = cDisplayUnit.eLengthSpecial.NotApplicable
              specialUnitName = unitsSpecialIndex
              Return True
            End If
          Next nextLengthEnum
        Next nextForceEnum
      Next nextTemperatureEnum
    Next unitsSpecialIndex

    ' In the second pass the base units are NotApplicable and specialUnitName is 0. Each
    ' eLengthSpecial value is tried in turn, and the first whose name matches comes back in
    ' lengthUnitSpecial.
    forceUnit = cUnits.eForce.NotApplicable
    lengthUnit = cUnits.eLength.NotApplicable
    temperatureUnit = cUnits.eTemperature.NotApplicable
    specialUnitName = 0
    Dim MyEnumTypesSpecial As Array = System.Enum.GetValues(GetType(cDisplayUnit.eLengthSpecial))
    For Each nextSpecialEnum As Integer In MyEnumTypesSpecial
      Dim nextSpecialUnit As cDisplayUnit.eLengthSpecial = CType(nextSpecialEnum, cDisplayUnit.eLengthSpecial)
      If xUtilities.StrCompX(Name(lengthUnit, forceUnit, temperatureUnit, nextSpecialUnit, specialUnitName, False), unitsText) Then
        lengthUnit = lengthUnit
        forceUnit = forceUnit
        temperatureUnit = temperatureUnit
        lengthUnitSpecial = nextSpecialUnit
        Return True
      End If
    Next nextSpecialEnum

    Return False
  End Function

End Class
