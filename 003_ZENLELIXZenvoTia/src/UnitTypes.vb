''' <summary>
''' Defines one cUnitTypeBase subclass per display quantity: force per length squared, two kinds of
''' frequency, four fixed units, and length to the first through fourth power. Each class answers
''' the same overridden questions for its cDisplayUnit.eType. ConversionFactor scales from base
''' length and force units to the display unit's units by raising the length factor ratio to the
''' quantity's power, with force per length squared also multiplying by the force ratio; the
''' fixed-unit classes return 1. DefaultNumberDecimalPlaces picks precision from the display unit's
''' length, and for force per length squared also its force. SetDefaultUnits resolves a length and
''' force from a preset and writes them back through displayUnit.FillUnitsType, passing
''' NotApplicable for anything the quantity does not use.
''' </summary>
Friend Class cUnitTypeFOverL2
	Inherits cUnitTypeBase

	''' <summary>
	''' Returns the FOverL2 member of cDisplayUnit.eType, which ties this class to one display
	''' quantity for callers that hold only a cUnitTypeBase reference.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.FOverL2
	End Function

	''' <summary>
	''' Overridden to True. Of the classes here, only FOverL2, Frequency, Length and Length2
	''' override it this way; the others keep the base behaviour.
	''' </summary>
	Friend Overrides Function ShowsInToolTip() As Boolean
		ShowsInToolTip = True
	End Function

	''' <summary>
	''' Divides the force ratio (display force factor over base force factor) by the square of the
	''' length ratio, because the quantity carries force once and length to the power minus two.
	''' With illustrative ratios, a force ratio of 2 and a length ratio of 4 give 2 / 4^2 = 0.125.
	''' When display and base units match, both ratios are 1 and the factor is 1. Only units.Force
	''' and units.Length are read; displayUnit and the temperature argument are not.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = (cUnits.Factor.Force(units.Force) / cUnits.Factor.Force(baseForceUnits)) / ((cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2)
	End Function

	''' <summary>
	''' Looks up precision in a force-by-length table read from displayUnit. For each listed length,
	''' the kip, kN and tonf rows give one or two more decimal places than the lb, N and kgf rows.
	''' For example, inch gives 3 under lb but 5 under kip, and ft gives 2 under lb but 3 under kip.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		' The outer branch is on force, and each inner Select covers the same six lengths, so a
		' new length unit has to be added to all six inner blocks to get a table value.
		Select Case displayUnit.Force
			' lb, N and kgf share one row: inch 3, ft 2, micron 4, mm 4, cm 3, m 2.
			Case cUnits.eForce.lb
				Select Case displayUnit.Length
					Case cUnits.eLength.inch
						Return 3
					Case cUnits.eLength.ft
						Return 2
					Case cUnits.eLength.micron
						Return 4
					Case cUnits.eLength.mm
						Return 4
					Case cUnits.eLength.cm
						Return 3
					Case cUnits.eLength.m
						Return 2
				End Select
			' kip, kN and tonf share the higher-precision row: inch 5, ft 3, micron 6, mm 6, cm 5,
			' m 3.
			Case cUnits.eForce.kip
				Select Case displayUnit.Length
					Case cUnits.eLength.inch
						Return 5
					Case cUnits.eLength.ft
						Return 3
					Case cUnits.eLength.micron
						Return 6
					Case cUnits.eLength.mm
						Return 6
					Case cUnits.eLength.cm
						Return 5
					Case cUnits.eLength.m
						Return 3
				End Select
			' Same values as the lb row, entry for entry.
			Case cUnits.eForce.N
				Select Case displayUnit.Length
					Case cUnits.eLength.inch
						Return 3
					Case cUnits.eLength.ft
						Return 2
					Case cUnits.eLength.micron
						Return 4
					Case cUnits.eLength.mm
						Return 4
					Case cUnits.eLength.cm
						Return 3
					Case cUnits.eLength.m
						Return 2
				End Select
			' Same values as the kip row, entry for entry.
			Case cUnits.eForce.kN
				Select Case displayUnit.Length
					Case cUnits.eLength.inch
						Return 5
					Case cUnits.eLength.ft
						Return 3
					Case cUnits.eLength.micron
						Return 6
					Case cUnits.eLength.mm
						Return 6
					Case cUnits.eLength.cm
						Return 5
					Case cUnits.eLength.m
						Return 3
				End Select
			' Same values as the lb row.
			Case cUnits.eForce.kgf
				Select Case displayUnit.Length
					Case cUnits.eLength.inch
						Return 3
					Case cUnits.eLength.ft
						Return 2
					Case cUnits.eLength.micron
						Return 4
					Case cUnits.eLength.mm
						Return 4
					Case cUnits.eLength.cm
						Return 3
					Case cUnits.eLength.m
						Return 2
				End Select
			' Same values as the kip row.
			Case cUnits.eForce.tonf
				Select Case displayUnit.Length
					Case cUnits.eLength.inch
						Return 5
					Case cUnits.eLength.ft
						Return 3
					Case cUnits.eLength.micron
						Return 6
					Case cUnits.eLength.mm
						Return 6
					Case cUnits.eLength.cm
						Return 5
					Case cUnits.eLength.m
						Return 3
				End Select

		End Select
		' Reached when the force is not one of the six listed, or the length is not one of the six
		' listed under that force. Neither Select has a Case Else, so this return is the only
		' fallback.
		Return DefaultNumberDecimalPlacesElse
	End Function

	''' <summary>
	''' Fixed at 1 whatever the display unit; every class in this file returns the same value.
	''' </summary>
	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	''' <summary>
	''' Delegates to the base helper, passing the display unit unchanged. All eleven classes here do
	''' the same, so changing that helper changes the zero tolerance of each of them.
	''' </summary>
	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Builds the label from the length unit, force unit and specialUnitName. Temperature, the
	''' special length and suppressUnitlessText are accepted to match the base signature but are not
	''' read.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return cDisplayUnit.UnitsItemName.FOverL2(lengthUnit, forceUnit, specialUnitName)
	End Function

	''' <summary>
	''' Resolves length and force from defaultUnitsType, then ends in one FillUnitsType call.
	''' Consistent keeps any length or force the caller supplied and fills only NotApplicable ones
	''' from the display unit's own defaults. The four preset cases overwrite both values regardless
	''' of what was passed, so MetricSI yields m with kN even if inch and lb were supplied. A
	''' defaultUnitsType matched by no case passes the arguments through untouched, NotApplicable
	''' included.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		Select Case defaultUnitsType
			Case Is = cDisplayUnit.eDefaultUnitsSetType.Consistent
				' Each argument is checked on its own, so a caller can fix the length and let the
				' force default, or the reverse.
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
				If force = cUnits.eForce.NotApplicable Then force = displayUnit.DefaultForceUnit
			Case Is = cDisplayUnit.eDefaultUnitsSetType.USCustomary
				length = cUnits.eLength.ft
				force = cUnits.eForce.lb
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricSI
				length = cUnits.eLength.m
				force = cUnits.eForce.kN
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricMKS
				length = cUnits.eLength.m
				force = cUnits.eForce.kgf
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricMicro
				length = cUnits.eLength.micron
				force = cUnits.eForce.N
		End Select
		' The temperature and lengthSpecial arguments are ignored: NotApplicable and 0 are always
		' sent, since this quantity is built only from length and force.
		displayUnit.FillUnitsType(length, force, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Frequency uses one fixed unit. Its factor is 1 and its name ignores every unit argument, so the
''' displayed value equals the stored value whatever length or force units are active.
''' </summary>
Friend Class cUnitTypeFrequency
	Inherits cUnitTypeBase

	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.Frequency
	End Function

	Friend Overrides Function ShowsInToolTip() As Boolean
		ShowsInToolTip = True
	End Function

	''' <summary>
	''' Returns 1 for every unit setting, so no scaling happens between base and display values.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = 1
	End Function

	''' <summary>
	''' Three decimal places for every display unit, with no lookup and no fallback to
	''' DefaultNumberDecimalPlacesElse.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 3
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Ignores all arguments and returns the shared frequency label from
	''' cDisplayUnit.UnitsItemName.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return cDisplayUnit.UnitsItemName.Frequency
	End Function

	''' <summary>
	''' Whatever preset is requested, every unit is cleared to NotApplicable, because the quantity
	''' has no selectable length, force or temperature; the optional arguments are discarded.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Marked as internal rather than as a tooltip type. Like Frequency it never scales values, but it
''' shows four decimal places and builds its label from two shared name parts.
''' </summary>
Friend Class cUnitTypeFrequencyRadPerSec
	Inherits cUnitTypeBase

	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.FrequencyRadPerSec
	End Function

	''' <summary>
	''' Overridden to True. Of the classes here, FrequencyRadPerSec, Ft, KgOverMeter3, Km and Kpa do
	''' so.
	''' </summary>
	Friend Overrides Function IsInternalUnitType() As Boolean
		IsInternalUnitType = True
	End Function

	''' <summary>
	''' Always 1, so values pass between base and display units unchanged.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = 1
	End Function

	''' <summary>
	''' Four decimal places regardless of the display unit, one more than Frequency uses.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 4
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Joins the rotation and second labels with a slash, so a change to either shared label also
	''' changes this one.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return cDisplayUnit.UnitsItemName.Rotation & "/" & cDisplayUnit.UnitsItemName.Sec
	End Function

	''' <summary>
	''' Same as Frequency: clears every unit, ignoring the preset and any supplied arguments.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Ft, KgOverMeter3, Km and Kpa follow one pattern: internal, a fixed factor of 1, a literal label
''' and all units cleared. They differ only in decimal places and label text.
''' </summary>
Friend Class cUnitTypeFt
	Inherits cUnitTypeBase

	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.ft
	End Function

	Friend Overrides Function IsInternalUnitType() As Boolean
		IsInternalUnitType = True
	End Function

	''' <summary>
	''' Fixed at 1, so the value is treated as already being in the labelled unit; units and the
	''' base units are never read.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = 1
	End Function

	''' <summary>
	''' Two decimal places for every display unit.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 2
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Returns the literal label even when lengthUnit names a different length, because the
	''' argument is not read.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return "ft"
	End Function

	''' <summary>
	''' Clears all units regardless of preset, matching the fixed factor above.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Same fixed-unit pattern as Ft, with three decimal places and its own literal label.
''' </summary>
Friend Class cUnitTypeKgOverMeter3
	Inherits cUnitTypeBase

	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.kgOverMeter3
	End Function

	Friend Overrides Function IsInternalUnitType() As Boolean
		IsInternalUnitType = True
	End Function

	''' <summary>
	''' Always 1; no mass or length conversion is applied whatever units are active.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = 1
	End Function

	''' <summary>
	''' Three decimal places, the same as Kpa and one more than Ft and Km.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 3
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Literal label text; none of the unit arguments affect it.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return "kg/m3"
	End Function

	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Same fixed-unit pattern as Ft, with the same two decimal places but a different literal label.
''' </summary>
Friend Class cUnitTypeKm
	Inherits cUnitTypeBase

	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.kM
	End Function

	Friend Overrides Function IsInternalUnitType() As Boolean
		IsInternalUnitType = True
	End Function

	''' <summary>
	''' Always 1, so the stored value is shown as is under the fixed label.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = 1
	End Function

	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 2
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return "km"
	End Function

	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Same fixed-unit pattern as Ft, with three decimal places. The factor of 1 means no pressure
''' conversion is applied whatever force and length units are active.
''' </summary>
Friend Class cUnitTypeKpa
	Inherits cUnitTypeBase

	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.kpa
	End Function

	Friend Overrides Function IsInternalUnitType() As Boolean
		IsInternalUnitType = True
	End Function

	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = 1
	End Function

	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 3
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Literal label, independent of the force and length arguments that a pressure might otherwise
	''' be built from.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return "kpa"
	End Function

	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' First-power member of the length family. Length2, Length3 and Length4 repeat its shape with the
''' ratio raised to the second, third and fourth power and with their own precision tables.
''' </summary>
Friend Class cUnitTypeLength
	Inherits cUnitTypeBase

	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.Length
	End Function

	Friend Overrides Function ShowsInToolTip() As Boolean
		ShowsInToolTip = True
	End Function

	''' <summary>
	''' Ratio of the display length factor to the base length factor. With an illustrative ratio of
	''' 10, this class returns 10, Length2 returns 100, Length3 returns 1000 and Length4 returns
	''' 10000.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)
	End Function

	''' <summary>
	''' Chooses places by display length only: mm gives 1, micron and cm 3, inch 4, ft and m 5. Any
	''' other length, NotApplicable included, falls to DefaultNumberDecimalPlacesElse through the
	''' Case Else.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Select Case displayUnit.Length
			Case cUnits.eLength.inch
				Return 4
			Case cUnits.eLength.ft
				Return 5
			Case cUnits.eLength.micron
				Return 3
			Case cUnits.eLength.mm
				Return 1
			Case cUnits.eLength.cm
				Return 3
			Case cUnits.eLength.m
				Return 5
			Case Else
				Return DefaultNumberDecimalPlacesElse
		End Select
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Delegates to the per-length label; force, temperature and the special arguments are not
	''' read.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return cDisplayUnit.UnitsItemName.Length(lengthUnit)
	End Function

	''' <summary>
	''' Consistent keeps a supplied length or falls back to displayUnit.DefaultLengthUnit. The
	''' presets pick inch, mm, mm and micron for USCustomary, MetricSI, MetricMKS and MetricMicro.
	''' Any force passed in is dropped.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		Select Case defaultUnitsType
			Case Is = cDisplayUnit.eDefaultUnitsSetType.Consistent
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
			Case Is = cDisplayUnit.eDefaultUnitsSetType.USCustomary
				length = cUnits.eLength.inch
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricSI
				length = cUnits.eLength.mm
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricMKS
				length = cUnits.eLength.mm
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricMicro
				length = cUnits.eLength.micron
		End Select
		' Only the resolved length is forwarded; force and temperature go in as NotApplicable, and
		' lengthSpecial is always sent as NotApplicable with 0.
		displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Shares Length's structure but squares the ratio, and differs in its precision table and in
''' mapping MetricSI to cm instead of mm.
''' </summary>
Friend Class cUnitTypeLength2
	Inherits cUnitTypeBase

	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.Length2
	End Function

	Friend Overrides Function ShowsInToolTip() As Boolean
		ShowsInToolTip = True
	End Function

	''' <summary>
	''' Squares the length ratio because the quantity carries length twice; a ratio of 10 becomes
	''' 100, and a ratio of 1 stays 1.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2
	End Function

	''' <summary>
	''' inch and micron give 2, mm and cm 1, ft and m 4; unlisted lengths fall back to
	''' DefaultNumberDecimalPlacesElse.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Select Case displayUnit.Length
			Case cUnits.eLength.inch
				Return 2
			Case cUnits.eLength.ft
				Return 4
			Case cUnits.eLength.micron
				Return 2
			Case cUnits.eLength.mm
				Return 1
			Case cUnits.eLength.cm
				Return 1
			Case cUnits.eLength.m
				Return 4
			Case Else
				Return DefaultNumberDecimalPlacesElse
		End Select
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Uses the squared-length label for lengthUnit; the other arguments are not read.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return cDisplayUnit.UnitsItemName.Length2(lengthUnit)
	End Function

	''' <summary>
	''' Same resolution as Length, except that MetricSI picks cm here. The force, temperature and
	''' lengthSpecial arguments are not carried into FillUnitsType.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		Select Case defaultUnitsType
			Case Is = cDisplayUnit.eDefaultUnitsSetType.Consistent
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
			Case Is = cDisplayUnit.eDefaultUnitsSetType.USCustomary
				length = cUnits.eLength.inch
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricSI
				length = cUnits.eLength.cm
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricMKS
				length = cUnits.eLength.mm
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricMicro
				length = cUnits.eLength.micron
		End Select
		displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Does not override ShowsInToolTip or IsInternalUnitType, so it keeps the base behaviour for both,
''' unlike Length and Length2.
''' </summary>
Friend Class cUnitTypeLength3
	Inherits cUnitTypeBase

	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.Length3
	End Function

	''' <summary>
	''' Cubes the ratio: 10 gives 1000, and 0.1 gives 0.001.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 3
	End Function

	''' <summary>
	''' ft and m give 6, inch and micron 2, mm and cm 1; the table is identical to Length4's.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Select Case displayUnit.Length
			Case cUnits.eLength.inch
				Return 2
			Case cUnits.eLength.ft
				Return 6
			Case cUnits.eLength.micron
				Return 2
			Case cUnits.eLength.mm
				Return 1
			Case cUnits.eLength.cm
				Return 1
			Case cUnits.eLength.m
				Return 6
			Case Else
				Return DefaultNumberDecimalPlacesElse
		End Select
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Uses the cubed-length label for lengthUnit only.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return cDisplayUnit.UnitsItemName.Length3(lengthUnit)
	End Function

	''' <summary>
	''' Same preset mapping as Length2 and Length4: inch, cm, mm and micron. Consistent falls back
	''' to the display unit's default length only when none is passed.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		Select Case defaultUnitsType
			Case Is = cDisplayUnit.eDefaultUnitsSetType.Consistent
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
			Case Is = cDisplayUnit.eDefaultUnitsSetType.USCustomary
				length = cUnits.eLength.inch
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricSI
				length = cUnits.eLength.cm
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricMKS
				length = cUnits.eLength.mm
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricMicro
				length = cUnits.eLength.micron
		End Select
		displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class

''' <summary>
''' Repeats Length3 with the ratio raised to the fourth power, and likewise leaves ShowsInToolTip
''' and IsInternalUnitType at the base behaviour.
''' </summary>
Friend Class cUnitTypeLength4
	Inherits cUnitTypeBase

	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		DisplayUnitType = cDisplayUnit.eType.Length4
	End Function

	''' <summary>
	''' Fourth power of the ratio: 10 gives 10000 and 2 gives 16, so any difference between display
	''' and base length factors is magnified most strongly in this class.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		ConversionFactor = (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 4
	End Function

	''' <summary>
	''' Same values as Length3, entry for entry, with unlisted lengths sent to
	''' DefaultNumberDecimalPlacesElse.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Select Case displayUnit.Length
			Case cUnits.eLength.inch
				Return 2
			Case cUnits.eLength.ft
				Return 6
			Case cUnits.eLength.micron
				Return 2
			Case cUnits.eLength.mm
				Return 1
			Case cUnits.eLength.cm
				Return 1
			Case cUnits.eLength.m
				Return 6
			Case Else
				Return DefaultNumberDecimalPlacesElse
		End Select
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Uses the fourth-power length label for lengthUnit only.
	''' </summary>
	Friend Overrides Function Name(ByVal lengthUnit As cUnits.eLength, ByVal forceUnit As cUnits.eForce, ByVal temperatureUnit As cUnits.eTemperature, Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, Optional ByVal specialUnitName As Integer = 0, Optional ByVal suppressUnitlessText As Boolean = False) As String
		Return cDisplayUnit.UnitsItemName.Length4(lengthUnit)
	End Function

	''' <summary>
	''' Consistent falls back to displayUnit.DefaultLengthUnit only when no length is passed; the
	''' presets map to inch, cm, mm and micron.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		Select Case defaultUnitsType
			Case Is = cDisplayUnit.eDefaultUnitsSetType.Consistent
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit
			Case Is = cDisplayUnit.eDefaultUnitsSetType.USCustomary
				length = cUnits.eLength.inch
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricSI
				length = cUnits.eLength.cm
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricMKS
				length = cUnits.eLength.mm
			Case Is = cDisplayUnit.eDefaultUnitsSetType.MetricMicro
				length = cUnits.eLength.micron
		End Select
		' FillUnitsType receives only the resolved length. Force and temperature are sent as
		' NotApplicable, and the lengthSpecial argument is not forwarded.
		displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub
End Class
