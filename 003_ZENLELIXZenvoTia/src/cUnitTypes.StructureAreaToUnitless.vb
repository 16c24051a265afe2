'=============================
' StructureArea unit type
'=============================

Friend Class cUnitTypeStructureArea
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' Declares no fields and does no set-up; every member below works only from the cDisplayUnit,
	''' cUnits or enum values passed in, so one instance can serve any number of display units.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Tells the caller which cDisplayUnit.eType value this handler stands for. The other classes
	''' below do the same for their own types, so two classes must never return the same value.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.StructureArea
	End Function

	''' <summary>
	''' Returns True for every display unit. The internal classes further down (text, unitless,
	''' 1/sec) do not override this member; they override IsInternalUnitType instead.
	''' </summary>
	Friend Overrides Function ShowsInToolTip() As Boolean
		Return True
	End Function

	''' <summary>
	''' Area scales with the square of length, so the ratio of length factors is squared. Force and
	''' temperature arguments are ignored. For example, if Factor.Length gives 12 for units.Length
	''' and 1 for the base length, the result is (12 / 1) ^ 2 = 144. A zero base factor gives
	''' Infinity under Double division rather than an exception.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return ((cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits)) ^ 2)
	End Function

	''' <summary>
	''' Picks the decimal count from the length part of the display unit, because an area shown in a
	''' small unit needs different rounding from one shown in a large unit. The value is chosen by
	''' test against the user interface, not derived from a formula.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		' Really test to determine which default zero setting looks good in user interface.
		Select Case (displayUnit.Length)
			' Each Return leaves the function at once; a unit that matches none of these cases
			' drops through to the shared base value below.
			Case cUnits.eLength.inch : Return 1 ' originally 2/6/09
			Case cUnits.eLength.ft : Return 2  ' 3 originally, 2/6/09
			Case cUnits.eLength.micron : Return 1 ' 3 originally, 2/6/09
			Case cUnits.eLength.mm : Return 1  ' 4 originally, 2/6/09
			Case cUnits.eLength.cm : Return 1  ' 6 originally, 2/6/09
			' Metres get 2 places, the same as feet.
			Case cUnits.eLength.m : Return 2
		End Select
		' Reached for any length not listed above, including NotApplicable, so a display unit with
		' no length set still gets the base class default.
		Return DefaultNumberDecimalPlacesElse
	End Function

	''' <summary>
	''' Fixed at 1 whatever the display unit holds; the argument is accepted only to match the base
	''' signature.
	''' </summary>
	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1  ' set default to 1 significant figure as default
	End Function

	''' <summary>
	''' Passes the display unit straight to the base helper; this class adds no area-specific
	''' tolerance of its own.
	''' </summary>
	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Builds the label from lengthUnit alone through UnitsItemName.Length2. The force,
	''' temperature, special-length, special-name and suppress arguments have no effect, so an area
	''' always shows a unit label, even when suppressUnitlessText is True.
	''' </summary>
	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		Return cDisplayUnit.UnitsItemName.Length2(lengthUnit)
	End Function

	''' <summary>
	''' Chooses a length for the requested preset and then writes it into the display unit with
	''' FillUnitsType. Of the optional arguments, only length is read; force, temperature and
	''' lengthSpecial are ignored. A preset value not matched by any Case leaves length exactly as
	''' the caller passed it, which may be NotApplicable.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

		'/ set flags

		Select Case (defaultUnitsType)
			' With Consistent, a length supplied by the caller is kept. Only when none was given
			' does the display unit's own DefaultLengthUnit fill the gap.
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent : If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : length = cUnits.eLength.ft
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : length = cUnits.eLength.m
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : length = cUnits.eLength.m
			' The micro preset uses millimetres for area. The temperature-over-length class below
			' picks micron for the same preset, so the two types do not share one length under
			' MetricMicro.
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : length = cUnits.eLength.mm
		End Select

		' Force, temperature and special length are always cleared to NotApplicable and the last
		' argument is 0. Any earlier force or temperature on the display unit is therefore
		' overwritten by this call.
		displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class

'====================================
' Temperature as fixed "X" point
'====================================

Friend Class cUnitTypeTempAbsolute
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No state or set-up; all work is done from the arguments of each call.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Marks this class as the handler for absolute temperature readings, as opposed to the
	''' temperature-change class below.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.TempAbsolute
	End Function

	''' <summary>
	''' Returns True, so absolute temperatures take part in tooltips like the other physical
	''' quantities.
	''' </summary>
	Friend Overrides Function ShowsInToolTip() As Boolean
		Return True
	End Function

	''' <summary>
	''' Always 1, so no scaling passes through this factor whatever the temperature units are. The
	''' TempChange class below, by contrast, returns the ratio of temperature factors.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return 1.0#
	End Function

	''' <summary>
	''' A fixed 3 decimals for every temperature unit; this class does not look at the display unit
	''' at all here.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 3
	End Function

	''' <summary>
	''' Always 1, like the other types in this file.
	''' </summary>
	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' The label depends only on temperatureUnit, through UnitsItemName.Temp; length, force and the
	''' optional arguments are ignored.
	''' </summary>
	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		Return cDisplayUnit.UnitsItemName.Temp(temperatureUnit)
	End Function

	''' <summary>
	''' Sets only temperature: Fahrenheit for US customary, Celsius for all three metric presets.
	''' Length and force are cleared, because an absolute temperature has no length or force part. A
	''' preset not listed leaves the caller's temperature as passed.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		'/ set flags

		Select Case (defaultUnitsType)
			' Consistent keeps a temperature supplied by the caller and falls back to the display
			' unit's DefaultTemperatureUnit only when none was given.
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent : If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : temperature = cUnits.eTemperature.F
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : temperature = cUnits.eTemperature.C
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : temperature = cUnits.eTemperature.C
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : temperature = cUnits.eTemperature.C
		End Select

		' Only the temperature slot is filled; length, force and special length are forced to
		' NotApplicable and the final argument is 0.
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class

'===========================================
' Temperature as relative "delta" point
'===========================================

Friend Class cUnitTypeTempChange
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No state or set-up; each method depends on its arguments alone.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Handler for temperature differences, the relative counterpart of cUnitTypeTempAbsolute
	''' above.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.TempChange
	End Function

	Friend Overrides Function ShowsInToolTip() As Boolean
		Return True
	End Function

	''' <summary>
	''' A difference is scaled by the ratio of temperature factors between the target units and the
	''' base units. For example, factors of 2 for units.Temperature and 1 for the base give 2 / 1 =
	''' 2, so a stored difference of 5 would be multiplied to 10. Length and force are ignored.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits)
	End Function

	''' <summary>
	''' A fixed 3 decimals, the same as for absolute temperature.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 3
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Uses the same label as an absolute temperature, so a change and a reading in the same unit
	''' show identical text.
	''' </summary>
	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		Return cDisplayUnit.UnitsItemName.Temp(temperatureUnit)
	End Function

	''' <summary>
	''' The same choice of temperature per preset as the absolute class: Fahrenheit for US
	''' customary, Celsius for every metric preset. Only the temperature reaches the display unit.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		'/ set flags

		Select Case (defaultUnitsType)
			' Keeps a temperature passed in by the caller; otherwise it takes the display unit's
			' own default.
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent : If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : temperature = cUnits.eTemperature.F
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : temperature = cUnits.eTemperature.C
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : temperature = cUnits.eTemperature.C
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : temperature = cUnits.eTemperature.C
		End Select

		' Length and force are written as NotApplicable, so any earlier values in those slots are
		' cleared.
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class

'==============================
' Temperature Over Length
'==============================

Friend Class cUnitTypeTempOverL
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No fields and no set-up.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Handler for a temperature gradient: temperature divided by length.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.TempOverL
	End Function

	''' <summary>
	''' Returns True, so gradients are shown in tooltips.
	''' </summary>
	Friend Overrides Function ShowsInToolTip() As Boolean
		Return True
	End Function

	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
           ' The temperature ratio is divided by the length ratio, because length sits in the
           ' denominator. For example, a temperature ratio of 2 and a length ratio of 4 give 2 / 4
           ' = 0.5.
           Return (cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits)) / (cUnits.Factor.Length(units.Length) / cUnits.Factor.Length(baseLengthUnits))
       End Function

	''' <summary>
	''' The decimal count follows the length in the display unit alone; the temperature unit plays
	''' no part. The finer lengths (micron, mm) get the most places, and ft and m the fewest.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		' Really test to determine which default zero setting looks good in user interface.
		Select Case (displayUnit.Length)
			Case cUnits.eLength.inch : Return 3  ' originally 6, 2/6/09
			Case cUnits.eLength.ft : Return 2  ' 4 originally, 2/6/09
			' Micron and millimetre both get 4 places.
			Case cUnits.eLength.micron : Return 4  ' 8 originally, 2/6/09
			Case cUnits.eLength.mm : Return 4  ' 8 originally, 2/6/09
			Case cUnits.eLength.cm : Return 3  ' 6 originally, 2/6/09
			' Metres share the 2-place setting with feet.
			Case cUnits.eLength.m : Return 2  ' 6 originally, 2/6/09
		End Select
		' Any other length, including NotApplicable, takes the base class value.
		Return DefaultNumberDecimalPlacesElse
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1  ' set default to 1 significant figure as default
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		' Both parts of the label come from one call to UnitsItemName.TempOverL, which receives
		' both the length and the temperature unit; force and the optional arguments are ignored.
		Return cDisplayUnit.UnitsItemName.TempOverL(lengthUnit, temperatureUnit)
	End Function

	''' <summary>
	''' This is the only class in the file that sets both a length and a temperature default, and
	''' both go to FillUnitsType in a single call.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)

		'/ set flags

		Select Case (defaultUnitsType)
			' Under Consistent, each part is checked on its own, so a caller may supply the length
			' and leave the temperature to default, or the other way round.
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent
				If length = cUnits.eLength.NotApplicable Then length = displayUnit.DefaultLengthUnit()
				If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()

			' US customary pairs feet with Fahrenheit.
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
				length = cUnits.eLength.ft
				temperature = cUnits.eTemperature.F

			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
				length = cUnits.eLength.m
				temperature = cUnits.eTemperature.C

			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
				length = cUnits.eLength.m
				temperature = cUnits.eTemperature.C

			' The micro preset uses micron here. The area class above uses mm for the same preset.
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
				length = cUnits.eLength.micron
				temperature = cUnits.eTemperature.C

		End Select

		' Force and special length are cleared; length and temperature carry the values chosen
		' above, which may still be NotApplicable if no Case matched and the caller passed none.
		displayUnit.FillUnitsType(length, cUnits.eForce.NotApplicable, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class
'=============================
' Temperature Over Time
'=============================

Friend Class cUnitTypeTempOverTime
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No fields and no set-up.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' This class does not override ShowsInToolTip, so the base class decides whether rates appear
	''' in tooltips.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.TempOverTime
	End Function

	''' <summary>
	''' Only temperature is scaled. Time is always seconds, as the label shows, so it needs no
	''' factor. For example, temperature factors of 2 and 1 give 2.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits)
	End Function

	''' <summary>
	''' A fixed 4 decimals for every unit.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 4
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		' The temperature label followed by "/" and the seconds label from UnitsItemName.Sec; time
		' cannot be changed through any argument.
		Return cDisplayUnit.UnitsItemName.Temp(temperatureUnit) & "/" & cDisplayUnit.UnitsItemName.Sec
	End Function

	''' <summary>
	''' Sets a temperature only, the same way as the temperature classes above; time has no slot in
	''' FillUnitsType.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		'/ set flags

		Select Case (defaultUnitsType)
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent : If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : temperature = cUnits.eTemperature.F
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : temperature = cUnits.eTemperature.C
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : temperature = cUnits.eTemperature.C
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : temperature = cUnits.eTemperature.C
		End Select

		' Length and force are cleared, and the final argument is 0, as in every call here.
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class

'=====================
' Text - like fc
'=====================

Friend Class cUnitTypeText
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No fields and no set-up.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Handler for free text values.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.Text
	End Function

	''' <summary>
	''' Returns True to mark this as an internal type. Unlike the physical types above, it does not
	''' override ShowsInToolTip.
	''' </summary>
	Friend Overrides Function IsInternalUnitType() As Boolean
		Return True
	End Function

	''' <summary>
	''' Text is never scaled, so the factor is fixed at 1.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return 1.0#
	End Function

	''' <summary>
	''' Zero decimals, so the zero tolerance below is derived from a count of 0.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 0  ' no decimals
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1  ' set default to 1 significant figure as default
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		' Really test to determine which default zero setting looks good in user interface.
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Ignores every unit argument; the only input that changes the result is suppressUnitlessText.
	''' </summary>
	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		' When suppression is requested, an empty string is returned, so callers can show a bare
		' value with no "unitless" label.
		If suppressUnitlessText Then Return ""

		Return cDisplayUnit.UnitsItemName.Unitless
	End Function

	''' <summary>
	''' Ignores the preset and all optional arguments. Every slot is cleared to NotApplicable, so
	''' calling it under any preset gives the same display unit state.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class

'====================
' Text/yes-no flag
'====================

Friend Class cUnitTypeTextYesNo
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No fields and no set-up.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Handler for a yes/no flag shown as text.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.TextYesNo
	End Function

	''' <summary>
	''' Marked internal, like the other text and unitless types.
	''' </summary>
	Friend Overrides Function IsInternalUnitType() As Boolean
		Return True
	End Function

	''' <summary>
	''' A flag has no unit, so the factor is always 1.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return 1.0#
	End Function

	''' <summary>
	''' No decimals.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 0  ' no decimals
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1  ' set default to 1 significant figure as default
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		' Really test to determine which default zero setting looks good in user interface.
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Like the text type, it returns either nothing or a fixed label; no unit argument changes the
	''' result.
	''' </summary>
	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		' An empty string when suppression is asked for; the yes/no label below is built only
		' otherwise.
		If suppressUnitlessText Then Return ""

		' The label lists both allowed values: the text fFormBaseZero.DBYesNo gives for True, then
		' "/", then the text for False.
		Return fFormBaseZero.DBYesNo(True) & "/" & fFormBaseZero.DBYesNo(False)
	End Function

	''' <summary>
	''' Clears every unit slot whatever preset or arguments are passed, the same as the text type.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class

'================================
' Thermal Coefficient
'================================

Friend Class cUnitTypeThermCoeff
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No fields and no set-up.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Handler for a thermal coefficient, a quantity per degree.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.ThermCoeff
	End Function

	''' <summary>
	''' Returns True, so thermal coefficients appear in tooltips.
	''' </summary>
	Friend Overrides Function ShowsInToolTip() As Boolean
		Return True
	End Function

	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, _
												ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		' Temperature is in the denominator, so the factor is the reciprocal of the temperature
		' ratio. For example, a ratio of 2 gives 1 / 2 = 0.5. Length and force play no part.
		Return 1.0# / (cUnits.Factor.Temperature(units.Temperature) / cUnits.Factor.Temperature(baseTemperatureUnits))
	End Function

	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		' A fixed 8 decimals for every unit, the most of any type in this file.
		Return 8  ' number of decimals
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		' Always 1, matching the other types.
		Return 1  ' set default to 1 significant figure as default
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		' Really test to determine which default zero setting looks good in user interface.
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		' The reciprocal is written into the label by prefixing "1/" to the temperature name.
		Return "1/" & cDisplayUnit.UnitsItemName.Temp(temperatureUnit)
	End Function

	''' <summary>
	''' Temperature only: Fahrenheit for US customary and Celsius for each metric preset, like the
	''' other temperature-based types.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		'/ set flags

		Select Case (defaultUnitsType)
			' A temperature supplied by the caller survives Consistent; otherwise the display
			' unit's default is used.
			Case cDisplayUnit.eDefaultUnitsSetType.Consistent : If temperature = cUnits.eTemperature.NotApplicable Then temperature = displayUnit.DefaultTemperatureUnit()
			Case cDisplayUnit.eDefaultUnitsSetType.USCustomary : temperature = cUnits.eTemperature.F
			Case cDisplayUnit.eDefaultUnitsSetType.MetricSI : temperature = cUnits.eTemperature.C
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS : temperature = cUnits.eTemperature.C
			Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro : temperature = cUnits.eTemperature.C
		End Select

		' Only the temperature slot is filled; all other slots are cleared.
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, temperature, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class

'==============================
' Unitless Double and Integer
'==============================

Friend Class cUnitTypeUnitlessDouble
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No fields and no set-up.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Handler for plain real numbers with no unit.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.UnitlessDouble
	End Function

	''' <summary>
	''' Marked internal; tooltips are left to the base class.
	''' </summary>
	Friend Overrides Function IsInternalUnitType() As Boolean
		Return True
	End Function

	''' <summary>
	''' Unitless values are never scaled.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return 1.0#
	End Function

	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		' 6 decimals for every display unit.
		Return 6  ' default, since no more specific information is available
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1  ' set default to 1 significant figure as default
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		' Really test to determine which default zero setting looks good in user interface.
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' The result depends only on suppressUnitlessText; all unit arguments are ignored.
	''' </summary>
	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		' Lets callers drop the "unitless" label entirely and get an empty string.
		If suppressUnitlessText Then Return ""

		Return cDisplayUnit.UnitsItemName.Unitless()  ' displays as "unitless" text
	End Function

	''' <summary>
	''' Ignores the preset and the optional arguments and clears every unit slot, so the display
	''' unit holds no length, force or temperature afterwards.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class

''' <summary>
''' The integer counterpart of cUnitTypeUnitlessDouble: identical except for its eType value and for
''' using 0 decimals instead of 6.
''' </summary>
Friend Class cUnitTypeUnitlessInteger
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No fields and no set-up.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Handler for whole numbers with no unit.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.UnitlessInteger
	End Function

	''' <summary>
	''' Marked internal, like the double version.
	''' </summary>
	Friend Overrides Function IsInternalUnitType() As Boolean
		Return True
	End Function

	''' <summary>
	''' Never scaled; the factor is always 1.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return 1.0#
	End Function

	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		' 0 decimals, so whole numbers show with no fractional part by default.
		Return 0  ' no decimals
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1  ' set default to 1 significant figure as default
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		' Really test to determine which default zero setting looks good in user interface.
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Either an empty string or the unitless label, chosen only by suppressUnitlessText.
	''' </summary>
	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		' With suppression on, no label is produced at all.
		If suppressUnitlessText Then Return ""

		Return cDisplayUnit.UnitsItemName.Unitless()  ' displays as "unitless" text
	End Function

	''' <summary>
	''' Clears every unit slot whatever is passed, exactly as the double version does.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class

'======================
' Unitless 1/sec
'======================

Friend Class cUnitTypeUnitlessOneOverSec
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No fields and no set-up.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Handler for a per-second rate with no other unit.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.UnitlessOneOverSec
	End Function

	''' <summary>
	''' Marked internal even though its Name returns a real unit label.
	''' </summary>
	Friend Overrides Function IsInternalUnitType() As Boolean
		Return True
	End Function

	''' <summary>
	''' Seconds are the only time unit the label uses, so there is nothing to scale and the factor
	''' stays 1.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return 1.0#
	End Function

	''' <summary>
	''' 4 decimals, the same as the temperature-over-time type.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 4
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1  ' set default to 1 significant figure as default
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		' Really test to determine which default zero setting looks good in user interface.
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' Unlike the other internal types, this one does not check suppressUnitlessText, so the
	''' "1/sec" text is returned even when suppression is requested.
	''' </summary>
	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		' "1/" followed by the seconds label from UnitsItemName.Sec.
		Return "1/" & cDisplayUnit.UnitsItemName.Sec
	End Function

	''' <summary>
	''' Ignores the preset and the optional arguments and clears every unit slot.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class

'=====================================
' Unitless 1/sec{sup 2}
'=====================================

Friend Class cUnitTypeUnitlessOneOverSec2
	Inherits cUnitTypeBase

#Region " Init "

	''' <summary>
	''' No fields and no set-up.
	''' </summary>
	Public Sub New()

	End Sub

#End Region  '/ Init

#Region " Friend Properties and Methods "

	''' <summary>
	''' Handler for a per-second-squared rate with no other unit.
	''' </summary>
	Friend Overrides Function DisplayUnitType() As cDisplayUnit.eType
		Return cDisplayUnit.eType.UnitlessOneOverSec2
	End Function

	''' <summary>
	''' Marked internal, like the per-second type.
	''' </summary>
	Friend Overrides Function IsInternalUnitType() As Boolean
		Return True
	End Function

	''' <summary>
	''' The factor is fixed at 1, since the time unit never changes.
	''' </summary>
	Friend Overrides Function ConversionFactor(ByVal displayUnit As cDisplayUnit, ByVal units As cUnits, ByVal baseLengthUnits As cUnits.eLength, ByVal baseForceUnits As cUnits.eForce, ByVal baseTemperatureUnits As cUnits.eTemperature) As Double
		Return 1.0#
	End Function

	''' <summary>
	''' 4 decimals, matching the per-second type.
	''' </summary>
	Friend Overrides Function DefaultNumberDecimalPlaces(ByVal displayUnit As cDisplayUnit) As Integer
		Return 4
	End Function

	Friend Overrides Function DefaultNumberSignificantFigures(ByVal displayUnit As cDisplayUnit) As Integer
		Return 1  ' set default to 1 significant figure as default
	End Function

	Friend Overrides Function DefaultZeroTolerance(ByVal displayUnit As cDisplayUnit) As Double
		' Really test to determine which default zero setting looks good in user interface.
		Return MyBase.GetDefaultZeroToleranceFromDecimalPlaces(displayUnit)
	End Function

	''' <summary>
	''' As with the per-second type, suppressUnitlessText is not checked, so a label is always
	''' returned.
	''' </summary>
	Friend Overrides Function Name( _
		 ByVal lengthUnit As cUnits.eLength, _
		 ByVal forceUnit As cUnits.eForce, _
		 ByVal temperatureUnit As cUnits.eTemperature, _
		 Optional ByVal lengthUnitSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable, _
		 Optional ByVal specialUnitName As Integer = 0, _
		 Optional ByVal suppressUnitlessText As Boolean = False) As String

		' The square is written as a plain "2" after the seconds label, giving "1/" + Sec + "2"
		' with no superscript formatting.
		Return "1/" & cDisplayUnit.UnitsItemName.Sec & "2"
	End Function

	''' <summary>
	''' Ignores the preset and every optional argument.
	''' </summary>
	Friend Overrides Sub SetDefaultUnits(ByVal displayUnit As cDisplayUnit, ByVal defaultUnitsType As cDisplayUnit.eDefaultUnitsSetType, Optional ByVal length As cUnits.eLength = cUnits.eLength.NotApplicable, _
									Optional ByVal force As cUnits.eForce = cUnits.eForce.NotApplicable, Optional ByVal temperature As cUnits.eTemperature = cUnits.eTemperature.NotApplicable, _
									Optional ByVal lengthSpecial As cDisplayUnit.eLengthSpecial = cDisplayUnit.eLengthSpecial.NotApplicable)
		' All slots are cleared to NotApplicable and the last argument is 0, as in the other
		' unitless classes.
		displayUnit.FillUnitsType(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable, cDisplayUnit.eLengthSpecial.NotApplicable, 0)
	End Sub

#End Region  '/ Friend Properties and Methods

End Class
