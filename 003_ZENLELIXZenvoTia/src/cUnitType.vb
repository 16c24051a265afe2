''' <summary>
''' Five classes derived from cUnitTypeBase each describe one kind of quantity to the display-unit
''' system, and each answers the same set of overrides: which cDisplayUnit.eType it stands for, the
''' factor that scales a value from base length and force units into the chosen ones, default
''' decimal places, significant figures and zero tolerance, the unit label, and the units to adopt
''' for a named preset. Conversion is built only from cUnits.Factor ratios of force and length, and
''' the temperature arguments are accepted but never used. Decimal places come from a nested lookup
''' on the display unit's force unit and then its length unit. Anything not listed falls back to the
''' base class value DefaultNumberDecimalPlacesElse. SetDefaultUnits settles a length and force pair
''' and hands it to displayUnit.FillUnitsType, which is where the chosen units are recorded.
''' </summary>
Friend Class cUnitTypeMassOverL3

  Inherits cUnitTypeBase


#Region "  cUnitTypeMassOverL3 - Create  "

  ''' <summary>
  ''' Empty constructor; the class declares no fields, so every answer depends only on the arguments
  ''' passed in and on base class members.
  ''' </summary>
  Public Sub New()

  End Sub

#End Region

#Region "  cUnitTypeMassOverL3 - Manage Conversion  "


  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.MassOverL3
  End Function

  ''' <summary>
  ''' Returns True. This is the only class here that overrides it, so the other four keep whatever
  ''' cUnitTypeBase returns.
  ''' </summary>
  Friend Overrides Function ShowsInToolTip() As Boolean
    Return True
  End Function

  ''' <summary>
  ''' Multiplies by the chosen-over-base force ratio and divides by the chosen-over-base length
  ''' ratio raised to the fourth power; displayUnit and the temperature argument play no part.
  ''' Example: with the same force units and a chosen length factor 10 times the base one, the
  ''' result is 1 / 10^4 = 0.0001; doubling the force ratio then gives 0.0002. A zero base factor
  ''' would make the Double division return Infinity or NaN rather than throw.
  ''' </summary>
  Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
                                             ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, _
                                             ByVal baseTemperatureUnits As cUnits.eTemperature) As Double

    ConversionFactor = cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) / Math.Pow((cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)), 4)

  End Function

  ''' <summary>
  ''' Picks places by force unit first, then by length unit. lb, N and kgf give 3 for ft and m and 6
  ''' for inch, micron, mm and cm, while kip, kN and tonf give 6 for every listed length. Example:
  ''' kgf with ft gives 3, and kgf with cm gives 6.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer

    Select Case displayUnit.Force
      Case cUnits.eForce.lb
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 3
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 3
          ' A length outside the six listed, such as NotApplicable, takes the base fallback for
          ' this force instead of a per-force value.
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kip
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.N
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 3
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 3
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kN
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kgf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 3
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 3
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.tonf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      ' A force outside the six listed skips the length lookup entirely and takes the base
      ' fallback.
      Case Else
        Return DefaultNumberDecimalPlacesElse
    End Select

  End Function

  ''' <summary>
  ''' Fixed at 1 whatever the display unit; the argument is ignored.
  ''' </summary>
  Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
    Return 1
  End Function
  ''' <summary>
  ''' Delegates to the base helper with the same display unit, so this class keeps no tolerance
  ''' table of its own.
  ''' </summary>
  Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function

  ''' <summary>
  ''' Builds the label from UnitsItemName.MassOverL3 using the length unit, the force unit and the
  ''' specialUnitName index. Unlike the other classes here, which pass 0, this one forwards the
  ''' caller's index. The temperature, lengthUnitSpecial and suppressUnitlessText arguments exist
  ''' only to match the base signature and are ignored.
  ''' </summary>
  Friend Overloads Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, _
                             ByVal temperatureUnit As cUnits.eTemperature, _
                             Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                             Optional ByVal specialUnitName As Integer = 0, _
                             Optional ByVal suppressUnitlessText As Boolean = False) As String

    Return cDisplayUnit.UnitsItemName.MassOverL3(lengthUnit, forceUnit, specialUnitName)

  End Function

#End Region

#Region "  cUnitTypeMassOverL3 - Set Units  "

  ''' <summary>
  ''' Settles length and force for a preset and writes them into displayUnit together with a
  ''' special-name index. For Consistent, units the caller supplies are kept and only NotApplicable
  ''' ones are filled from the display unit's defaults. Every other listed preset overwrites both
  ''' arguments. The temperature and lengthSpecial arguments are ignored, and NotApplicable is sent
  ''' for both.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
                                       ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                       Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                       Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                       Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                       Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

    ' Starts at 0, and only an m and N pair raises it to 1; the US customary ft and lb pair leaves
    ' it at 0.
    Dim specialUnitTypeIndex As Integer = 0

    Select Case defaultUnitsType

      Case cDisplayUnit.eDefaultUnitsSetType.Consistent
        If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
        If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit
        ' The check runs after the defaults are filled in, so an m and N pair that comes from
        ' displayUnit's defaults also earns index 1. Example: length omitted with default length
        ' m, and force N given, leads to index 1.
        If length = cUnits.eLength.m And force = cUnits.eForce.N Then
          specialUnitTypeIndex = 1
        End If

      ' US customary uses ft and lb here, where the other four classes use inch and kip.
      Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
        length = cUnits.eLength.ft
        force = cUnits.eForce.lb

      ' MetricSI, MetricMKS and MetricMicro all give m and N with index 1 for this quantity; in
      ' the other classes these three presets differ from one another.
      Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
        length = cUnits.eLength.m
        force = cUnits.eForce.N
        specialUnitTypeIndex = 1

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
        length = cUnits.eLength.m
        force = cUnits.eForce.N
        specialUnitTypeIndex = 1

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
        length = cUnits.eLength.m
        force = cUnits.eForce.N
        specialUnitTypeIndex = 1

    End Select

    ' If defaultUnitsType matches no case and the caller passed no units, length and force reach
    ' FillUnitsType still set to NotApplicable.
    displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, specialUnitTypeIndex)

  End Sub

#End Region

End Class


''' <summary>
''' A quantity labelled as the moment name of the chosen units with "-s2" appended. It is scaled by
''' force ratio times length ratio and uses four decimal places for every listed unit pair.
''' </summary>
Friend Class cUnitTypeModMass

  Inherits cUnitTypeBase


#Region "  cUnitTypeModMass - Create  "

  Public Sub New()

  End Sub

#End Region

#Region "  cUnitTypeModMass - Manage Conversion  "

  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.ModMass
  End Function

  ''' <summary>
  ''' Scales as force times length: the chosen-over-base force ratio times the chosen-over-base
  ''' length ratio, with displayUnit and temperature unused. Example: a chosen force factor 1000
  ''' times the base one and a length factor 0.001 times the base one give 1000 × 0.001 = 1. No time
  ''' term enters the factor, which matches the fixed "-s2" in the label.
  ''' </summary>
  Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
                                             ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, _
                                             ByVal baseTemperatureUnits As cUnits.eTemperature) As Double

    ConversionFactor = cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))

  End Function

  ''' <summary>
  ''' Every listed force and length pair returns 4, and only unlisted units reach
  ''' DefaultNumberDecimalPlacesElse. Because the nested layout matches the other classes, one pair
  ''' can be given its own value by changing a single line.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer

    Select Case displayUnit.Force
      Case cUnits.eForce.lb
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 4
          Case cUnits.eLength.micron : Return 4
          Case cUnits.eLength.mm : Return 4
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 4
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kip
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 4
          Case cUnits.eLength.micron : Return 4
          Case cUnits.eLength.mm : Return 4
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 4
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.N
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 4
          Case cUnits.eLength.micron : Return 4
          Case cUnits.eLength.mm : Return 4
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 4
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kN
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 4
          Case cUnits.eLength.micron : Return 4
          Case cUnits.eLength.mm : Return 4
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 4
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kgf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 4
          Case cUnits.eLength.micron : Return 4
          Case cUnits.eLength.mm : Return 4
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 4
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.tonf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 4
          Case cUnits.eLength.micron : Return 4
          Case cUnits.eLength.mm : Return 4
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 4
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case Else
        Return DefaultNumberDecimalPlacesElse
    End Select

  End Function

  ''' <summary>
  ''' Fixed at 1 for any display unit.
  ''' </summary>
  Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
    Return 1
  End Function
  ''' <summary>
  ''' The tolerance comes from the shared base helper, so this class only needs its own
  ''' decimal-place table.
  ''' </summary>
  Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function

  ''' <summary>
  ''' Reuses the moment label with index 0 and appends the literal "-s2". The temperature, special
  ''' length, specialUnitName and suppressUnitlessText arguments are ignored, so a special name
  ''' supplied by the caller has no effect here.
  ''' </summary>
  Friend Overloads Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, _
                             ByVal temperatureUnit As cUnits.eTemperature, _
                             Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                             Optional ByVal specialUnitName As Integer = 0, _
                             Optional ByVal suppressUnitlessText As Boolean = False) As String

    Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0) & "-s2"

  End Function

#End Region

#Region "  cUnitTypeModMass - Set Units  "

  ''' <summary>
  ''' Uses the preset scheme shared with ModParRot, ModParTrans and ModStiff. Consistent fills gaps
  ''' from the display unit's defaults. US customary picks inch and kip, MetricSI m and kN,
  ''' MetricMKS mm and tonf, and MetricMicro micron and N. Temperature and lengthSpecial are
  ''' ignored.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
                                       ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                       Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                       Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                       Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                       Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

    Select Case defaultUnitsType

      ' Units the caller supplies take priority over the defaults; only NotApplicable slots are
      ' replaced.
      Case cDisplayUnit.eDefaultUnitsSetType.Consistent
        If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
        If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit

      Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
        length = cUnits.eLength.inch
        force = cUnits.eForce.kip

      Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
        length = cUnits.eLength.m
        force = cUnits.eForce.kN

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
        length = cUnits.eLength.mm
        force = cUnits.eForce.tonf

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
        length = cUnits.eLength.micron
        force = cUnits.eForce.N

    End Select

    ' The trailing 0 fixes the special-name index, in line with Name passing 0 to the moment
    ' label.
    displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

  End Sub

#End Region

End Class


''' <summary>
''' A quantity labelled and converted like a moment, as force times length, with six decimal places
''' for every listed unit pair.
''' </summary>
Friend Class cUnitTypeModParRot

  Inherits cUnitTypeBase


#Region "  cUnitTypeModParRot - Create  "

  Public Sub New()

  End Sub

#End Region

#Region "  cUnitTypeModParRot - Manage Conversion  "

  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.ModParRot
  End Function

  ''' <summary>
  ''' Same force-times-length factor as ModMass. Example: with kip as both chosen and base force,
  ''' and a chosen length whose factor is 12 times the base one, the result is 1 × 12 = 12.
  ''' </summary>
  Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
                                             ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, _
                                             ByVal baseTemperatureUnits As cUnits.eTemperature) As Double

    ConversionFactor = cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))

  End Function

  ''' <summary>
  ''' Returns 6 for all six listed forces combined with all six listed lengths;
  ''' DefaultNumberDecimalPlacesElse covers any other value on either axis.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer

    Select Case displayUnit.Force
      Case cUnits.eForce.lb
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kip
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.N
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kN
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kgf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.tonf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case Else
        Return DefaultNumberDecimalPlacesElse
    End Select

  End Function

  ''' <summary>
  ''' Fixed at 1; the display unit is not consulted.
  ''' </summary>
  Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
    Return 1
  End Function
  ''' <summary>
  ''' Tolerance is left entirely to the base helper, which receives this display unit.
  ''' </summary>
  Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function

  ''' <summary>
  ''' The label is the plain moment name with index 0 and no suffix, so for the same units it reads
  ''' the same as the ModParTrans and ModStiff labels. The temperature, special-length and suppress
  ''' arguments are ignored.
  ''' </summary>
  Friend Overloads Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, _
                             ByVal temperatureUnit As cUnits.eTemperature, _
                             Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                             Optional ByVal specialUnitName As Integer = 0, _
                             Optional ByVal suppressUnitlessText As Boolean = False) As String

    Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0)

  End Function

#End Region

#Region "  cUnitTypeModParRot - Set Units  "

  ''' <summary>
  ''' The preset table is identical to ModMass. Each class repeats it, so changing one preset here
  ''' does not affect the others.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
                                       ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                       Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                       Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                       Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                       Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

    Select Case defaultUnitsType

      ' Only NotApplicable inputs are replaced, so partial caller choices survive; for example, a
      ' caller-given mm with no force keeps mm and takes the default force.
      Case cDisplayUnit.eDefaultUnitsSetType.Consistent
        If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
        If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit

      Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
        length = cUnits.eLength.inch
        force = cUnits.eForce.kip

      Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
        length = cUnits.eLength.m
        force = cUnits.eForce.kN

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
        length = cUnits.eLength.mm
        force = cUnits.eForce.tonf

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
        length = cUnits.eLength.micron
        force = cUnits.eForce.N

    End Select

    ' Temperature and special length are forced to NotApplicable and the special-name index to 0,
    ' whatever the caller passed.
    displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

  End Sub

#End Region

End Class
''' <summary>
''' A third force-times-length quantity whose members match ModParRot apart from the eType it
''' reports, so a change meant for both needs making in each.
''' </summary>
Friend Class cUnitTypeModParTrans

  Inherits cUnitTypeBase


#Region "  cUnitTypeModParTrans - Create  "

  Public Sub New()

  End Sub

#End Region

#Region "  cUnitTypeModParTrans - Manage Conversion  "

  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.ModParTrans
  End Function

  ''' <summary>
  ''' Force ratio times length ratio. A zero factor for a chosen unit gives 0, while a zero base
  ''' factor would make the Double division return Infinity or NaN.
  ''' </summary>
  Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
                                             ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, _
                                             ByVal baseTemperatureUnits As cUnits.eTemperature) As Double

    ConversionFactor = cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))

  End Function

  ''' <summary>
  ''' Six places for each listed force and length pair, with the base fallback for anything
  ''' unlisted.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer

    Select Case displayUnit.Force
      Case cUnits.eForce.lb
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kip
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.N
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kN
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kgf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.tonf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 6
          Case cUnits.eLength.ft : Return 6
          Case cUnits.eLength.micron : Return 6
          Case cUnits.eLength.mm : Return 6
          Case cUnits.eLength.cm : Return 6
          Case cUnits.eLength.m : Return 6
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case Else
        Return DefaultNumberDecimalPlacesElse
    End Select

  End Function

  ''' <summary>
  ''' Fixed at 1 for any display unit.
  ''' </summary>
  Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
    Return 1
  End Function
  ''' <summary>
  ''' Delegates to the base helper with the same display unit, so the tolerance tracks whatever that
  ''' helper derives for it.
  ''' </summary>
  Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function

  ''' <summary>
  ''' Plain moment label with index 0, so any specialUnitName the caller passes is discarded, along
  ''' with the temperature, special-length and suppress arguments.
  ''' </summary>
  Friend Overloads Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, _
                             ByVal temperatureUnit As cUnits.eTemperature, _
                             Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                             Optional ByVal specialUnitName As Integer = 0, _
                             Optional ByVal suppressUnitlessText As Boolean = False) As String

    Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0)

  End Function

#End Region

#Region "  cUnitTypeModParTrans - Set Units  "

  ''' <summary>
  ''' Consistent keeps caller units and fills gaps from the display unit's defaults. The other four
  ''' presets fix the pair as inch and kip, m and kN, mm and tonf, or micron and N.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
                                       ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                       Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                       Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                       Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                       Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

    Select Case defaultUnitsType

      Case cDisplayUnit.eDefaultUnitsSetType.Consistent
        If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
        If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit

      Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
        length = cUnits.eLength.inch
        force = cUnits.eForce.kip

      Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
        length = cUnits.eLength.m
        force = cUnits.eForce.kN

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
        length = cUnits.eLength.mm
        force = cUnits.eForce.tonf

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
        length = cUnits.eLength.micron
        force = cUnits.eForce.N

    End Select

    ' The caller's temperature and lengthSpecial never reach FillUnitsType; NotApplicable and
    ' index 0 are passed in their place.
    displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

  End Sub

#End Region

End Class

''' <summary>
''' A force-times-length quantity whose default decimal places depend on both force and length. For
''' the kip, kN and tonf forces, the places vary with the length unit.
''' </summary>
Friend Class cUnitTypeModStiff

  Inherits cUnitTypeBase


#Region "  cUnitTypeModStiff - Create  "

  Public Sub New()

  End Sub

#End Region

#Region "  cUnitTypeModStiff - Manage Conversion  "

  Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
    Return cDisplayUnit.eType.ModStiff
  End Function

  ''' <summary>
  ''' Chosen-over-base force ratio times chosen-over-base length ratio. Example: a force ratio of
  ''' 4.448 with a length ratio of 1 gives 4.448, and halving the length ratio halves the result.
  ''' </summary>
  Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
                                             ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, _
                                             ByVal baseTemperatureUnits As cUnits.eTemperature) As Double

    ConversionFactor = cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) * (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))

  End Function

  ''' <summary>
  ''' lb, N and kgf give 2 places for every listed length. kip, kN and tonf give 4 for inch and cm,
  ''' 5 for ft and m, and 3 for micron and mm. Example: kN with mm gives 3, and kN with m gives 5.
  ''' </summary>
  Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer

    Select Case displayUnit.Force
      Case cUnits.eForce.lb
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 2
          Case cUnits.eLength.ft : Return 2
          Case cUnits.eLength.micron : Return 2
          Case cUnits.eLength.mm : Return 2
          Case cUnits.eLength.cm : Return 2
          Case cUnits.eLength.m : Return 2
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      ' kip, kN and tonf share this same length-to-places mapping, so the three blocks need to be
      ' edited together to stay aligned.
      Case cUnits.eForce.kip
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 5
          Case cUnits.eLength.micron : Return 3
          Case cUnits.eLength.mm : Return 3
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 5
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.N
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 2
          Case cUnits.eLength.ft : Return 2
          Case cUnits.eLength.micron : Return 2
          Case cUnits.eLength.mm : Return 2
          Case cUnits.eLength.cm : Return 2
          Case cUnits.eLength.m : Return 2
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kN
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 5
          Case cUnits.eLength.micron : Return 3
          Case cUnits.eLength.mm : Return 3
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 5
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.kgf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 2
          Case cUnits.eLength.ft : Return 2
          Case cUnits.eLength.micron : Return 2
          Case cUnits.eLength.mm : Return 2
          Case cUnits.eLength.cm : Return 2
          Case cUnits.eLength.m : Return 2
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      Case cUnits.eForce.tonf
        Select Case displayUnit.Length
          Case cUnits.eLength.inch : Return 4
          Case cUnits.eLength.ft : Return 5
          Case cUnits.eLength.micron : Return 3
          Case cUnits.eLength.mm : Return 3
          Case cUnits.eLength.cm : Return 4
          Case cUnits.eLength.m : Return 5
          Case Else
            Return DefaultNumberDecimalPlacesElse
        End Select
      ' A force outside the six listed, including NotApplicable, returns the base fallback without
      ' checking length.
      Case Else
        Return DefaultNumberDecimalPlacesElse
    End Select

  End Function

  ''' <summary>
  ''' Fixed at 1 for any display unit.
  ''' </summary>
  Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
    Return 1
  End Function
  ''' <summary>
  ''' No tolerance table is kept here; the base helper receives the display unit and produces the
  ''' value.
  ''' </summary>
  Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
    Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
  End Function

  Friend Overloads Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, _
                             ByVal temperatureUnit As cUnits.eTemperature, _
                             Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
                             Optional ByVal specialUnitName As Integer = 0, _
                             Optional ByVal suppressUnitlessText As Boolean = False) As String

    ' Plain moment name with index 0. The temperature, special-length, specialUnitName and
    ' suppress arguments do not change the label.
    Return cDisplayUnit.UnitsItemName.Moment(lengthUnit, forceUnit, 0)

  End Function

#End Region

#Region "  cUnitTypeModStiff - Set Units  "

  ''' <summary>
  ''' Same preset pairs as ModMass, ModParRot and ModParTrans. An unlisted preset value leaves
  ''' length and force as passed, possibly NotApplicable.
  ''' </summary>
  Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, _
                                       ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, _
                                       Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
                                       Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, _
                                       Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
                                       Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

    Select Case defaultUnitsType

      Case cDisplayUnit.eDefaultUnitsSetType.Consistent
        If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
        If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit

      Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
        length = cUnits.eLength.inch
        force = cUnits.eForce.kip

      Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
        length = cUnits.eLength.m
        force = cUnits.eForce.kN

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
        length = cUnits.eLength.mm
        force = cUnits.eForce.tonf

      Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
        length = cUnits.eLength.micron
        force = cUnits.eForce.N

    End Select

    ' NotApplicable temperature and special length are passed with index 0, whatever the caller
    ' supplied.
    displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)

  End Sub

#End Region

End Class
