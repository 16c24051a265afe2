''' <summary>
''' Describes six display quantities as subclasses of cUnitTypeBase that override the same hooks,
''' with dimensions of force per length squared, force per length cubed, force per rotation, length
''' per length, and force per area (twice, for input and output stress). ConversionFactor turns the
''' chosen units into a multiplier relative to the base units by dividing the ratio of cUnits.Factor
''' force values by the length ratio raised to the quantity's length power.
''' DefaultNumberDecimalPlaces reads a fixed table keyed by the display unit's force and then its
''' length. DefaultZeroTolerance hands the display unit to an inherited helper. Name builds the
''' label from cDisplayUnit.UnitsItemName pieces, and SetDefaultUnits picks units for a preset
''' system and passes them to displayUnit.FillUnitsType.
''' </summary>
Friend Class cUnitTypeStiffnessTransOverL
	Inherits cUnitTypeBase
	''' <summary>
	''' Ties this class to the StiffnessTransOverL enum member, which is the tag the base machinery
	''' sees for it.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.StiffnessTransOverL
	End Function
	''' <summary>
	''' The dimension is force per length squared, so the force ratio is divided by the square of
	''' the length ratio. Worked case: a force ratio
	''' Factor.Force(units.Force)/Factor.Force(baseForceUnits) of 1000 and a length ratio of 10 give
	''' 1000 / 10^2 = 10. When units equal the base units, both ratios are 1 and the factor is 1.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		' This is Double arithmetic, so a zero length factor for the base unit yields infinity or
		' NaN here rather than an exception, and that value goes straight back to the caller.
		Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) / ((cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2)
	End Function
	''' <summary>
	''' Returns a hard-coded place count for each force and length pair, matching force first and
	''' then length inside it. Example: kip with inch gives 5, and lb with inch gives 2. Any force
	''' or length value outside the six listed ones falls back to the inherited
	''' DefaultNumberDecimalPlacesElse.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		' The lb, N and kgf rows share one pattern of 2 or 3 places, and the kip, kN and tonf rows
		' share another of 3 to 6 places.
		Select Case displayUnit.Force
			Case cUnits.eForce.lb
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 2
					Case cUnits.eLength.ft : Return 2
					' In the lighter force rows, micron and mm get one place more than the other
					' lengths.
					Case cUnits.eLength.micron : Return 3
					Case cUnits.eLength.mm : Return 3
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
			Case cUnits.eForce.N
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 2
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 3
					Case cUnits.eLength.mm : Return 3
					Case cUnits.eLength.cm : Return 2
					Case cUnits.eLength.m : Return 2
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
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
					Case cUnits.eLength.micron : Return 3
					Case cUnits.eLength.mm : Return 3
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
			' Reached when displayUnit.Force is none of the six listed units; the length is then
			' not inspected at all.
			Case Else : Return DefaultNumberDecimalPlacesElse
		End Select
	End Function
	''' <summary>
	''' Fixed at 1 whatever units the display unit holds; the parameter is not read.
	''' </summary>
	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function
	''' <summary>
	''' The tolerance is not tabulated in this class; the inherited helper receives the whole
	''' display unit and computes it.
	''' </summary>
	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function
	''' <summary>
	''' Builds a force-per-length piece, a slash, and one more length, so the label carries length
	''' twice, matching the squared length in ConversionFactor. The temperature, special-length,
	''' specialUnitName and suppressUnitlessText arguments are not used.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		' The third argument to FOverL is fixed at 0, so any specialUnitName passed in never
		' reaches it, unlike in the stress classes below.
		Return cDisplayUnit.UnitsItemName.FOverL(lengthUnit, forceUnit, 0) & "/" & cDisplayUnit.UnitsItemName.Length(lengthUnit)
	End Function
	''' <summary>
	''' Picks length and force for the requested preset and stores them through FillUnitsType. Only
	''' Consistent honours the caller's length and force; each of the other four listed presets
	''' overwrites both. A preset value not listed in the Select leaves the arguments as passed,
	''' possibly NotApplicable.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		Select Case defaultUnitsType
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent
				' Each NotApplicable argument is replaced by the display unit's own default, so a
				' caller can pin one unit and let the other fall back. For example, passing only
				' force = kN keeps kN and takes the length from DefaultLengthUnit.
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
				If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit
			' Each preset pair (inch/kip, m/kN, mm/tonf, micron/N) has an entry in the
			' decimal-place table, so none of them reaches the fallback.
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.inch : force = cUnits.eForce.kip
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.m : force = cUnits.eForce.kN
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.mm : force = cUnits.eForce.tonf
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.micron : force = cUnits.eForce.N
		End Select
		' Temperature and special length always go through as NotApplicable and the special name
		' as 0, whatever the caller supplied for them.
		displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Same shape as the per-length class above but for force per length cubed; the length exponent,
''' the decimal table and the label differ, while the defaults are identical.
''' </summary>
Friend Class cUnitTypeStiffnessTransOverL2
	Inherits cUnitTypeBase
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.StiffnessTransOverL2
	End Function
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		' Here the length ratio is cubed. Worked case: a force ratio of 1000 and a length ratio of
		' 10 give 1000 / 10^3 = 1. With a length ratio of 0.1, the same force ratio gives 1000 /
		' 0.001 = 1,000,000, so this factor swings the most with the length unit.
		Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) / ((cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 3)
	End Function
	''' <summary>
	''' Compared with the per-length table, inch with lb, N or kgf gains a place (3), and inch and
	''' cm with kip, kN or tonf rise to 6. Example: kN with cm returns 6 here against 5 in the
	''' per-length class.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Select Case displayUnit.Force
			Case cUnits.eForce.lb
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 3
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 3
					Case cUnits.eLength.mm : Return 3
					Case cUnits.eLength.cm : Return 2
					Case cUnits.eLength.m : Return 2
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.kip
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 6
					Case cUnits.eLength.ft : Return 3
					Case cUnits.eLength.micron : Return 6
					Case cUnits.eLength.mm : Return 6
					Case cUnits.eLength.cm : Return 6
					Case cUnits.eLength.m : Return 3
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.N
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 3
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 3
					Case cUnits.eLength.mm : Return 3
					Case cUnits.eLength.cm : Return 2
					Case cUnits.eLength.m : Return 2
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.kN
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 6
					Case cUnits.eLength.ft : Return 3
					Case cUnits.eLength.micron : Return 6
					Case cUnits.eLength.mm : Return 6
					Case cUnits.eLength.cm : Return 6
					Case cUnits.eLength.m : Return 3
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.kgf
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 3
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 3
					Case cUnits.eLength.mm : Return 3
					Case cUnits.eLength.cm : Return 2
					Case cUnits.eLength.m : Return 2
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.tonf
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 6
					Case cUnits.eLength.ft : Return 3
					Case cUnits.eLength.micron : Return 6
					Case cUnits.eLength.mm : Return 6
					Case cUnits.eLength.cm : Return 6
					Case cUnits.eLength.m : Return 3
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			' As in the other tables, an unlisted force skips the length lookup and takes the
			' inherited fallback.
			Case Else : Return DefaultNumberDecimalPlacesElse
		End Select
	End Function
	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function
	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		' Builds force per length, a slash, and the Length2 text, mirroring the cube in
		' ConversionFactor; the special name argument is again fixed at 0 and the extra parameters
		' are ignored.
		Return cDisplayUnit.UnitsItemName.FOverL(lengthUnit, forceUnit, 0) & "/" & cDisplayUnit.UnitsItemName.Length2(lengthUnit)
	End Function
	''' <summary>
	''' Same preset pairs as the per-length class: Consistent fills gaps from the display unit, and
	''' the four other listed presets fix both units.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		Select Case defaultUnitsType
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
				If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.inch : force = cUnits.eForce.kip
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.m : force = cUnits.eForce.kN
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.mm : force = cUnits.eForce.tonf
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.micron : force = cUnits.eForce.N
		End Select
		displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Force per rotation: only the force unit affects the factor, the decimal places and the label.
''' </summary>
Friend Class cUnitTypeStiffnessTransRot
	Inherits cUnitTypeBase
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.StiffnessTransRot
	End Function
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		' There is no length term. A force ratio of 1000 gives a factor of 1000 whatever the
		' length units are, and baseLengthUnits is not read.
		Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)
	End Function
	''' <summary>
	''' Single-level lookup on force: lb, N and kgf get 2 places, kip, kN and tonf get 4, and
	''' anything else gets the inherited fallback. The display unit's length is never read.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Select Case displayUnit.Force
			Case cUnits.eForce.lb : Return 2
			Case cUnits.eForce.kip : Return 4
			Case cUnits.eForce.N : Return 2
			Case cUnits.eForce.kN : Return 4
			Case cUnits.eForce.kgf : Return 2
			Case cUnits.eForce.tonf : Return 4
			Case Else : Return DefaultNumberDecimalPlacesElse
		End Select
	End Function
	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function
	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		' The label is the force text, a slash, and the rotation text, which takes no unit
		' argument; lengthUnit is ignored.
		Return cDisplayUnit.UnitsItemName.Force(forceUnit) & "/" & cDisplayUnit.UnitsItemName.Rotation()
	End Function
	''' <summary>
	''' Only force is chosen; the length argument is ignored even for Consistent.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		Select Case defaultUnitsType
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent
				If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : force = cUnits.eForce.kip
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : force = cUnits.eForce.kN
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : force = cUnits.eForce.tonf
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : force = cUnits.eForce.N
		End Select
		' FillUnitsType receives NotApplicable for length in every case, along with NotApplicable
		' temperature and special length.
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Dimensionless ratio of one length to another.
''' </summary>
Friend Class cUnitTypeStrain
	Inherits cUnitTypeBase
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.Strain
	End Function
	''' <summary>
	''' Returns True, unlike the three stiffness classes above, which keep the inherited answer.
	''' </summary>
	Friend Overrides Function ShowsInToolTip() As Boolean
		Return True
	End Function
	''' <summary>
	''' Always 1 because the length units cancel; neither units nor any base unit is read.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return 1
	End Function
	''' <summary>
	''' A fixed 6 places whatever unit is chosen, since the displayed value does not change with
	''' units.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 6
	End Function
	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function
	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		' The length text is fetched once and placed on both sides of the slash, so the label is
		' that text, a slash, and the same text again.
		Dim strLength As String = cDisplayUnit.UnitsItemName.Length(lengthUnit)
		Return strLength & "/" & strLength
	End Function
	''' <summary>
	''' Only a length is chosen. For MetricSI it is mm, not the m used by the stiffness classes, so
	''' MetricSI and MetricMKS give the same result here.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		Select Case defaultUnitsType
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.inch
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.mm
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.mm
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.micron
		End Select
		' Force, temperature and special length all go through as NotApplicable, and the special
		' name goes through as 0.
		displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Force per area for input values. Apart from the enum tag it returns, every member matches
''' cUnitTypeStressOutput below.
''' </summary>
Friend Class cUnitTypeStressInput
	Inherits cUnitTypeBase
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.StressInput
	End Function
	Friend Overrides Function ShowsInToolTip() As Boolean
		Return True
	End Function
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		' Same squared-length formula as the per-length stiffness. For example, a force ratio of 1
		' and a length ratio of 1000 give 1 / 1,000,000 = 0.000001.
		Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) / ((cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2)
	End Function
	''' <summary>
	''' The lb, N and kgf rows return 2 for every listed length. The kip, kN and tonf rows return 3
	''' for inch and cm, 2 for ft and m, and 4 for micron and mm. Example: tonf with mm gives 4.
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
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.kip
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 3
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 4
					Case cUnits.eLength.mm : Return 4
					Case cUnits.eLength.cm : Return 3
					Case cUnits.eLength.m : Return 2
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.N
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 2
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 2
					Case cUnits.eLength.mm : Return 2
					Case cUnits.eLength.cm : Return 2
					Case cUnits.eLength.m : Return 2
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.kN
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 3
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 4
					Case cUnits.eLength.mm : Return 4
					Case cUnits.eLength.cm : Return 3
					Case cUnits.eLength.m : Return 2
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
					Case cUnits.eLength.inch : Return 3
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 4
					Case cUnits.eLength.mm : Return 4
					Case cUnits.eLength.cm : Return 3
					Case cUnits.eLength.m : Return 2
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			' An unlisted force returns the inherited fallback without looking at the length.
			Case Else : Return DefaultNumberDecimalPlacesElse
		End Select
	End Function
	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function
	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		' Unlike the stiffness labels, specialUnitName is forwarded to FOverL2, so the flag chosen
		' in SetDefaultUnits reaches the label builder.
		Return cDisplayUnit.UnitsItemName.FOverL2(lengthUnit, forceUnit, specialUnitName)
	End Function
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		' Starts at 0 and becomes 1 only for the mm with N pairing, whether it comes through
		' Consistent or is forced by MetricSI.
		Dim specialUnitName As Integer = 0
		Select Case defaultUnitsType
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
				If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit
				' Tested after the fallbacks, so a pairing reached through the display unit's
				' defaults also sets the flag. VB's And evaluates both comparisons, which has no
				' side effects here.
				If length = cUnits.eLength.mm And force = cUnits.eForce.N Then specialUnitName = 1
			' The US customary stress preset uses lb, whereas the stiffness classes use kip for
			' the same preset.
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.inch : force = cUnits.eForce.lb
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.mm : force = cUnits.eForce.N : specialUnitName = 1
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.mm : force = cUnits.eForce.kgf
			' MetricMicro also yields N, but with micron, so the flag stays 0. MetricMKS pairs mm
			' with kgf and likewise leaves it 0.
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.micron : force = cUnits.eForce.N
		End Select
		' This is the only place in this group where a non-zero special name can reach
		' FillUnitsType.
		displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, specialUnitName)
	End Sub
End Class

''' <summary>
''' Output counterpart of cUnitTypeStressInput with the same factor, table, tooltip flag, label and
''' defaults; only the tag returned differs, so the two display alike unless one of them is edited.
''' </summary>
Friend Class cUnitTypeStressOutput
	Inherits cUnitTypeBase
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.StressOutput
	End Function
	Friend Overrides Function ShowsInToolTip() As Boolean
		Return True
	End Function
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		' Force ratio over the squared length ratio; a force ratio of 1000 with a length ratio of
		' 10 gives 10.
		Return cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits) / ((cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2)
	End Function
	''' <summary>
	''' This table matches the input stress table entry for entry, and unlisted values fall back the
	''' same way.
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
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.kip
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 3
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 4
					Case cUnits.eLength.mm : Return 4
					Case cUnits.eLength.cm : Return 3
					Case cUnits.eLength.m : Return 2
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.N
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 2
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 2
					Case cUnits.eLength.mm : Return 2
					Case cUnits.eLength.cm : Return 2
					Case cUnits.eLength.m : Return 2
					Case Else : Return DefaultNumberDecimalPlacesElse
				End Select
			Case cUnits.eForce.kN
				Select Case displayUnit.Length
					Case cUnits.eLength.inch : Return 3
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 4
					Case cUnits.eLength.mm : Return 4
					Case cUnits.eLength.cm : Return 3
					Case cUnits.eLength.m : Return 2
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
					Case cUnits.eLength.inch : Return 3
					Case cUnits.eLength.ft : Return 2
					Case cUnits.eLength.micron : Return 4
					Case cUnits.eLength.mm : Return 4
					Case cUnits.eLength.cm : Return 3
					Case cUnits.eLength.m : Return 2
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
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		' Forwards specialUnitName to FOverL2, as the input stress class does.
		Return cDisplayUnit.UnitsItemName.FOverL2(lengthUnit, forceUnit, specialUnitName)
	End Function
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		' The flag is set to 1 only for mm with N, either through Consistent or by MetricSI, and
		' is 0 otherwise.
		Dim specialUnitName As Integer = 0
		Select Case defaultUnitsType
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
				If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit
				' As in the input class, this test runs after any NotApplicable argument has taken
				' the display unit's default.
				If length = cUnits.eLength.mm And force = cUnits.eForce.N Then specialUnitName = 1
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.inch : force = cUnits.eForce.lb
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.mm : force = cUnits.eForce.N : specialUnitName = 1
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.mm : force = cUnits.eForce.kgf
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.micron : force = cUnits.eForce.N
		End Select
		' Temperature and special length are sent as NotApplicable; only length, force and the
		' flag vary with the preset.
		displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, specialUnitName)
	End Sub
End Class
