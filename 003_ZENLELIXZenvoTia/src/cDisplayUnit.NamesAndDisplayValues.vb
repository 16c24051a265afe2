' Converts model values between database units and display units, formats them as text for grids
' and text boxes, and reads text back into database values. Each unit type carries a
' cEnumClassTypeAttribute naming a helper class, which reflection finds and instantiates to supply
' names, tooltip visibility and conversion factors. The shared FormatNum and SetDisplayValue paths
' are inverses: the first multiplies by the display set's ConversionFactor and the second divides
' by it. Absolute temperature and nonlinear damping take their own conversion routes. Flags on
' xApplication.DisplayUnitSettings are raised around formatting calls and must be cleared
' afterwards.
Imports System.Reflection
Imports System.Globalization

Partial Public Class cDisplayUnit
    Inherits cModelBase


    ''' <summary>
    ''' Maps this unit's type, force and length to one conventional short name, such as "psi" for a
    ''' stress in lb and inch. The array is redimensioned to upper bound 1 and only element 1 is
    ''' filled, so callers must read it from index 1. When no case matches, the function falls
    ''' through with its default return of False and leaves SpecialName untouched.
    ''' </summary>
    Public Overloads Function GetSpecialUnitsNames(ByRef NumberSpecialNames As Integer, ByRef SpecialName() As String) As Boolean

        ' Reset first so that every unmatched combination reports zero names to the caller.
        NumberSpecialNames = 0

        ' Example: FOverL with Force lb and Length ft sets SpecialName(1) to "plf" and returns
        ' True; the same type with kip and inch matches nothing and returns False.
        Select Case UnitsType

            Case eType.FOverL
                Select Case Force
                    Case cUnits.eForce.lb
                        Select Case Length
                            Case cUnits.eLength.ft
                                NumberSpecialNames = 1
                                ' ReDim discards any earlier contents of the caller's array, and
                                ' element 0 stays Nothing.
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "plf"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                    Case cUnits.eForce.kip
                        Select Case Length
                            Case cUnits.eLength.ft
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "klf"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                End Select

            ' These four types are all force over length squared, so they share the pressure
            ' names.
            Case eType.FOverL2, eType.Modulus, eType.StressInput, eType.StressOutput
                Select Case Force
                    Case cUnits.eForce.lb
                        Select Case Length
                            Case cUnits.eLength.ft
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "psf"
                                GetSpecialUnitsNames = True
                                Exit Function

                            Case cUnits.eLength.inch
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "psi"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                    Case cUnits.eForce.kip
                        Select Case Length
                            Case cUnits.eLength.ft
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "ksf"
                                GetSpecialUnitsNames = True
                                Exit Function

                            Case cUnits.eLength.inch
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "ksi"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                    Case cUnits.eForce.N
                        Select Case Length
                            Case cUnits.eLength.mm
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "MPa"
                                GetSpecialUnitsNames = True
                                Exit Function

                            Case cUnits.eLength.m
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "Pa"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                    Case cUnits.eForce.kN
                        Select Case Length
                            Case cUnits.eLength.m
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "kPa"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                End Select


            ' Mass names appear only for the N and m pair, for example "kg".
            Case eType.Mass
                Select Case Force
                    Case cUnits.eForce.N
                        Select Case Length
                            Case cUnits.eLength.m
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "kg"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                End Select

            Case eType.MassOverL
                Select Case Force
                    Case cUnits.eForce.N
                        Select Case Length
                            Case cUnits.eLength.m
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "kg/m"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                End Select

            Case eType.MassOverL2
                Select Case Force
                    Case cUnits.eForce.N
                        Select Case Length
                            Case cUnits.eLength.m
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "kg/m2"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                End Select

            Case eType.MassOverL3
                Select Case Force
                    Case cUnits.eForce.N
                        Select Case Length
                            Case cUnits.eLength.m
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "kg/m3"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                End Select

            ' Energy gives "J" for N with m and "kJ" for kN with m; every other pair returns
            ' False.
            Case eType.Energy
                Select Case Force
                    Case cUnits.eForce.N
                        Select Case Length
                            Case cUnits.eLength.m
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "J"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select


                    Case cUnits.eForce.kN
                        Select Case Length
                            Case cUnits.eLength.m
                                NumberSpecialNames = 1
                                ReDim SpecialName(NumberSpecialNames)
                                SpecialName(1) = "kJ"
                                GetSpecialUnitsNames = True
                                Exit Function

                        End Select

                End Select


        End Select

    End Function

    ''' <summary>
    ''' Gives False when the unit type has no helper class or that class cannot be created;
    ''' otherwise the helper decides.
    ''' </summary>
    Public Function IsShownInUnitsToolTip() As Boolean

        Dim unitTypeData As cUnitTypeBase = GetUnitTypeData()

        If (unitTypeData Is Nothing) Then
            Return False
        End If

        Return unitTypeData.ShowsInToolTip()

    End Function


    ''' <summary>
    ''' Reflects on the eType field that matches m_UnitsType, reads its first
    ''' cEnumClassTypeAttribute, and builds a new instance of the class that attribute names. Any
    ''' exception along the way, including a value with no matching enum field, is caught and turned
    ''' into Nothing, so callers only need a Nothing check.
    ''' </summary>
    Private Function GetUnitTypeData() As cUnitTypeBase


        Try

            Dim etypeType As Type = GetType(cDisplayUnit.eType)

            Dim typeName As String = m_UnitsType.ToString()
            ' Enum.GetName returns the declared member name, and GetField looks up the public
            ' static field of that name to reach its attributes.
            Dim etypeField As FieldInfo = etypeType.GetField([Enum].GetName(etypeType, m_UnitsType))

            Dim attribs As cEnumClassTypeAttribute() =
                CType(etypeField.GetCustomAttributes(GetType(cEnumClassTypeAttribute), False), cEnumClassTypeAttribute())

            ' Unit types declared without the attribute have no helper class.
            If (attribs Is Nothing OrElse attribs.Length = 0) Then
                Return Nothing
            End If

            Dim typeAttrib = attribs(0)

            If typeAttrib IsNot Nothing Then
                Dim myType As Type = typeAttrib.ClassType()
                ' A fresh helper object is made on each call; none is cached on this instance.
                Return DirectCast(cObjectFactory.NewObjectAny(myType), cUnitTypeBase)
            End If

            Return Nothing

        Catch ex As Exception

            ' Turning failures into Nothing makes SetUnitsFromUnitsText fall back to database
            ' units and IsShownInUnitsToolTip return False.
            Return Nothing

        End Try


    End Function


    ''' <summary>
    ''' Parses a units string through the helper class and stores the parsed length, force,
    ''' temperature and special length on this instance, then recomputes m_ConversionFactor against
    ''' the database units. Returns False when no helper exists, and in that case resets the
    ''' instance to database units with a factor of 1.
    ''' </summary>
    Public Function SetUnitsFromUnitsText(unitsText As String) As Boolean

        Dim unitTypeData As cUnitTypeBase = GetUnitTypeData()

        If (unitTypeData) IsNot Nothing Then

            Dim forceUnit As cUnits.eForce

            Dim lengthUnit As cUnits.eLength
            Dim lengthUnitSpecial As eLengthSpecial

            Dim specialUnitName As Integer

            Dim tempUnit As cUnits.eTemperature

            ' The helper fills every ByRef output; specialUnitName is received here but not stored
            ' on the instance.
            unitTypeData.GetUnitsFromUnitsText(unitsText, lengthUnit, forceUnit, tempUnit, lengthUnitSpecial, specialUnitName)

            m_Units.Length = lengthUnit
            m_Units.Force = forceUnit
            m_Units.Temperature = tempUnit
            m_LengthUnitSpecial = lengthUnitSpecial

            ' The factor is recomputed after the new units are stored, because the helper receives
            ' Me and m_Units and so must see the updated values.
            m_ConversionFactor = unitTypeData.ConversionFactor(Me, m_Units,
                                                               xApplication.ObjectModel.DatabaseUnits.Length,
                                                               xApplication.ObjectModel.DatabaseUnits.Force,
                                                               xApplication.ObjectModel.DatabaseUnits.Temperature)
            Return True

        Else

            ' Falls back to database units with a factor of 1, so FormatNum and SetDisplayValue
            ' pass values through without scaling.
            m_Units.Length = xApplication.ObjectModel.DatabaseUnits.Length
            m_Units.Force = xApplication.ObjectModel.DatabaseUnits.Force
            m_Units.Temperature = xApplication.ObjectModel.DatabaseUnits.Temperature
            m_LengthUnitSpecial = eLengthSpecial.NotApplicable
            m_ConversionFactor = 1

            Return False

        End If
    End Function


    ''' <summary>
    ''' Returns the units name for the specified units type.
    ''' </summary>
    Public Shared Function Name(MyUnitsType As eType, Optional SuppressUnitlessText As Boolean = False) As String

        ' With no object model loaded, a default cDisplayUnitSet is made once on the first call
        ' and reused by later calls of this overload.
        Dim displayUnitSet As cDisplayUnitSet

        If (xApplication.ObjectModel IsNot Nothing) Then
            displayUnitSet = xApplication.ObjectModel.CurrentDisplayUnitSet
        Else
            ' This will do "New" on allocation.
            Static displayUnits As New cDisplayUnitSet()

            displayUnitSet = displayUnits
        End If

        ' Reads the display units stored for this type and passes them to the overload that does
        ' the lookup.
        Dim displayUnitSetValues As cDisplayUnit = displayUnitSet(MyUnitsType)

        Return Name(MyUnitsType,
                    displayUnitSetValues.Length, displayUnitSetValues.Force, displayUnitSetValues.Temperature,
                    displayUnitSetValues.LengthUnitSpecial, displayUnitSetValues.SpecialUnitName, SuppressUnitlessText)

    End Function


    ''' <summary>
    ''' Returns the units name for the specified units type.
    ''' </summary>
    Public Shared Function Name(DisplayUnitSet As cDisplayUnitSet, MyUnitsType As eType,
                                Optional SuppressUnitlessText As Boolean = False) As String


        ' Same as the overload above, but with a caller-supplied unit set in place of the current
        ' one.
        Dim displayUnitSetValues As cDisplayUnit = DisplayUnitSet(MyUnitsType)

        Return Name(MyUnitsType,
                    displayUnitSetValues.Length, displayUnitSetValues.Force, displayUnitSetValues.Temperature,
                    displayUnitSetValues.LengthUnitSpecial, displayUnitSetValues.SpecialUnitName, SuppressUnitlessText)

    End Function

    ''' <summary>
    ''' Returns the units name for the specified units type.
    ''' </summary>
    Public Shared Function Name(MyUnitsType As eType,
                                MyLengthUnit As cUnits.eLength, MyForceUnit As cUnits.eForce, MyTemperatureUnit As cUnits.eTemperature,
                                Optional MyLengthUnitSpecial As eLengthSpecial = eLengthSpecial.NotApplicable,
                                Optional MySpecialUnitName As Integer = 0,
                                Optional SuppressUnitlessText As Boolean = False) As String

        ' Uses the same reflection path as GetUnitTypeData, but without the Try, so a missing
        ' attribute raises IllegalArgument instead of returning Nothing.
        Dim etypeType As Type = GetType(cDisplayUnit.eType)

        Dim typeName As String = MyUnitsType.ToString()
        ' If MyUnitsType is not a declared member, GetName returns Nothing and GetField throws
        ' ArgumentNullException, which propagates to the caller.
        Dim etypeField As FieldInfo = etypeType.GetField([Enum].GetName(etypeType, MyUnitsType))

        Dim attribs As cEnumClassTypeAttribute() =
                CType(etypeField.GetCustomAttributes(GetType(cEnumClassTypeAttribute), False), cEnumClassTypeAttribute())

        If (attribs Is Nothing OrElse attribs.Length = 0) Then
            Throw New cException(cException.eType.IllegalArgument)
        End If

        Dim typeAttrib = attribs(0)

        If typeAttrib IsNot Nothing Then

            ' The helper class builds the actual text; SuppressUnitlessText is passed on to it
            ' unchanged.
            Dim unitTypeData As cUnitTypeBase = DirectCast(cObjectFactory.NewObjectAny(typeAttrib.ClassType), cUnitTypeBase)

            Return unitTypeData.Name(MyLengthUnit, MyForceUnit, MyTemperatureUnit, MyLengthUnitSpecial, MySpecialUnitName, SuppressUnitlessText)

        End If

        ' Reached only when the first attribute entry is Nothing.
        Return ""

    End Function


    ''' <summary>
    ''' The text comes from the enum member's description through cEnumTypeConverter; the False flag
    ''' is passed as given.
    ''' </summary>
    Public Shared Function Description(MyUnitsType As eType) As String

        Return cEnumTypeConverter.GetEnumDescription(MyUnitsType, False)

    End Function


    ''' <summary>
    ''' String values are only trimmed; myUnitsType is accepted for overload symmetry but ignored.
    ''' </summary>
    Public Shared Function GetDisplayValue(ByVal value As String, ByVal myUnitsType As eType) As String

        value = Trim(value)

        GetDisplayValue = value

    End Function


    ''' <summary>
    ''' Uses default settings: no units text and trailing zeros trimmed.
    ''' </summary>
    Public Shared Function GetDisplayValue(ByVal value As Double, ByVal myUnitsType As eType) As String
        GetDisplayValue = GetDisplayValue(value, myUnitsType, False, False)
    End Function

    ''' <summary>
    ''' Sets the shared m_UseSpecifiedNumberofCharacters flag for one call, so the four-argument
    ''' overload formats without trimming or integer handling. A NumberCharacters of 0 or less
    ''' leaves the flag unset.
    ''' </summary>
    Public Shared Function GetDisplayValue(ByVal value As Double, ByVal myUnitsType As eType, ByVal NumberCharacters As Integer) As String

        If NumberCharacters > 0 Then
            m_UseSpecifiedNumberofCharacters = True
            m_SpecifiedNumberofCharacters = NumberCharacters
        End If
        GetDisplayValue = GetDisplayValue(value, myUnitsType, False, False)
        ' Cleared unconditionally after the call, so the setting never carries over to later
        ' calls.
        m_UseSpecifiedNumberofCharacters = False

    End Function

    Public Shared Function GetDisplayValue(ByVal value As Double, ByVal myUnitsType As eType, ByVal includeUnitsText As Boolean) As String
        GetDisplayValue = GetDisplayValue(value, myUnitsType, includeUnitsText, False)
    End Function

    ''' <summary>
    ''' Central path for numbers: it converts and formats through FormatNum, optionally strips
    ''' trailing zeros, and optionally appends the units name.
    ''' </summary>
    Public Shared Function GetDisplayValue(ByVal value As Double, ByVal myUnitsType As eType, ByVal includeUnitsText As Boolean, ByVal doNotTrimExtraneousZeros As Boolean) As String

        ' When the caller asked for a character count, the raw FormatNum result is returned with
        ' no trim and no zero cleanup.
        If m_UseSpecifiedNumberofCharacters Then
            GetDisplayValue = FormatNum(value, myUnitsType)
        Else
            ' Unitless integers skip unit conversion entirely and are rounded through CLngX; the
            ' Long result becomes the string return value.
            If myUnitsType = eType.UnitlessInteger Then
                GetDisplayValue = xMath.CLngX(CStr(value))
            Else
                ' Raised only while this value is formatted and lowered right afterwards, so other
                ' formatting calls do not see it.
                xApplication.DisplayUnitSettings.IgnoreCurrentTableControl = True
                GetDisplayValue = Trim(FormatNum(value, myUnitsType))
                If Not doNotTrimExtraneousZeros Then
                    ' Example: a formatted "12.500" becomes "12.5"; doNotTrimExtraneousZeros keeps
                    ' the original width.
                    GetDisplayValue = cDisplayUnit.CleanExtraneousZerosFromDisplayValue(GetDisplayValue)
                End If
                xApplication.DisplayUnitSettings.IgnoreCurrentTableControl = False
            End If
        End If

        ' Units text is appended after a single space and is never trimmed away, e.g. "12.5 kip".
        If includeUnitsText Then
            GetDisplayValue = GetDisplayValue & Space(1) & cReflectionHelper.GetUnitsNameString(myUnitsType, True)
        End If

    End Function


    ''' <summary>
    ''' Formats a value that is already in display units. Dividing by the factor here is undone when
    ''' FormatNum multiplies by the same factor, so only the formatting remains. Example: factor 12
    ''' and Value 24 give NewValue 2, and FormatNum turns that back into 24.
    ''' </summary>
    Public Shared Function GetDisplayValueWithNoConversion(ByVal Value As Double, ByVal MyUnitsType As eType) As String

        Dim NewValue As Double

        If MyUnitsType = eType.UnitlessInteger Then
            GetDisplayValueWithNoConversion = CStr(xMath.CLngX(CStr(Value)))
        Else
            xApplication.DisplayUnitSettings.IgnoreCurrentTableControl = True
            If xApplication.ObjectModel IsNot Nothing Then
                ' The factor comes from the current display set, so it matches the one FormatNum
                ' will use when an object model is loaded.
                NewValue = Value / xApplication.ObjectModel.CurrentDisplayUnitSet.Item(MyUnitsType).ConversionFactor
                ' FormatNum's temperature step is undone the same way.
                If MyUnitsType = eType.TempAbsolute Then NewValue = ConvertAbsTempUnits(NewValue, xApplication.ObjectModel.CurrentDisplayUnitSet.Item(MyUnitsType).Temperature, xApplication.ObjectModel.DatabaseUnits.Temperature)
            Else
                ' Static will do the "New" on allocation.
                Static displayUnits As New cDisplayUnitSet()

                ' Without an object model, this method's own static default set supplies the
                ' factor, and no temperature step is undone.
                NewValue = Value / displayUnits.Item(MyUnitsType).ConversionFactor
            End If

            ' Trailing zeros are always stripped here, unlike the four-argument GetDisplayValue.
            GetDisplayValueWithNoConversion = Trim(FormatNum(NewValue, MyUnitsType))
            GetDisplayValueWithNoConversion = cDisplayUnit.CleanExtraneousZerosFromDisplayValue(GetDisplayValueWithNoConversion)
            xApplication.DisplayUnitSettings.IgnoreCurrentTableControl = False
        End If

    End Function


    ''' <summary>
    ''' Uses the default of no units text.
    ''' </summary>
    Public Shared Function GetDisplayValueWithNoFormatting(ByVal Value As Double, ByVal MyUnitsType As eType) As String
        GetDisplayValueWithNoFormatting = GetDisplayValueWithNoFormatting(Value, MyUnitsType, False)
    End Function
    ''' <summary>
    ''' Converts to display units like FormatNum but skips all formatting: CStr gives the full
    ''' Double text, and only trailing zeros are removed.
    ''' </summary>
    Public Shared Function GetDisplayValueWithNoFormatting(ByVal Value As Double, ByVal MyUnitsType As eType, ByVal includeUnitsText As Boolean) As String

        Dim newValue As Double

        If MyUnitsType = eType.UnitlessInteger Then
            GetDisplayValueWithNoFormatting = CStr(xMath.CLngX(CStr(Value)))
        Else

            If xApplication.ObjectModel IsNot Nothing Then
                ' Multiplies into display units, the same direction FormatNum takes.
                newValue = Value * xApplication.ObjectModel.CurrentDisplayUnitSet.Item(MyUnitsType).ConversionFactor
                ' Absolute temperature is then converted from database to display units, as in FormatNum.
                If MyUnitsType = eType.TempAbsolute Then newValue = ConvertAbsTempUnits(newValue, xApplication.ObjectModel.DatabaseUnits.Temperature, xApplication.ObjectModel.CurrentDisplayUnitSet.Item(MyUnitsType).Temperature)
            Else
                ' Static will do the "New" on allocation.
                Static displayUnits As New cDisplayUnitSet()

                newValue = Value * displayUnits.Item(MyUnitsType).ConversionFactor
            End If

            ' CStr follows the current culture, so the decimal separator matches the one
            ' CleanExtraneousZerosFromDisplayValue searches for.
            GetDisplayValueWithNoFormatting = Trim(CStr(newValue))
            GetDisplayValueWithNoFormatting = CleanExtraneousZerosFromDisplayValue(GetDisplayValueWithNoFormatting)

        End If

        If includeUnitsText Then
            GetDisplayValueWithNoFormatting = GetDisplayValueWithNoFormatting & Space(1) & cReflectionHelper.GetUnitsNameString(MyUnitsType, True)
        End If

    End Function

    'Pass in a UnitsType and a value and return the actual internal value
    ' The value returned by SetDisplayValue is suitable for DB inputs
    ' The value passed into SetDisplayValue is for the model display directly
    Public Shared Function SetDisplayValue(ByVal Value As String, ByVal MyUnitsType As eType) As Object

        ' Turns text typed in display units back into a database value, the inverse of FormatNum.
        ' The result is Double in general and Long for UnitlessInteger, so it is returned as
        ' Object.
        Dim displayUnitSet As cDisplayUnitSet
        Dim cUnitsValues As cUnits

        If xApplication.ObjectModel IsNot Nothing Then
            displayUnitSet = xApplication.ObjectModel.CurrentDisplayUnitSet
            cUnitsValues = xApplication.ObjectModel.DatabaseUnits
        Else
            ' These two will do the "New" on allocation.
            Static displayUnits As New cDisplayUnitSet()
            Static defaultUnits As New cUnits()

            displayUnitSet = displayUnits
            cUnitsValues = defaultUnits
        End If

        ' Absolute temperature needs an offset, so it cannot use a factor; it is converted from
        ' display temperature to database temperature.
        If MyUnitsType = eType.TempAbsolute Then
            SetDisplayValue = ConvertAbsTempUnits(xMath.CDblX(Value), displayUnitSet.Item(MyUnitsType).Temperature, cUnitsValues.Temperature)
        ElseIf MyUnitsType = eType.DampNLTrans Then
            ' Nonlinear damping converts from display length and force to database length and
            ' force using the damping exponent.
            SetDisplayValue = ConvertDampNLTrans(Value, displayUnitSet.Item(MyUnitsType).Length, displayUnitSet.Item(MyUnitsType).Force, cUnitsValues.Length, cUnitsValues.Force)
        Else
            ' This is the general case
            SetDisplayValue = xMath.CDblX(Value) / displayUnitSet.Item(MyUnitsType).ConversionFactor
            ' If display value is unitless integer (number of mode shapes, etc.) convert to a long data type
            If MyUnitsType = eType.UnitlessInteger Then
                ' Rounds to a whole number after the division; for example "3.6" with factor 1
                ' becomes a Long of 4 through CLngX.
                SetDisplayValue = xMath.CLngX(CStr(SetDisplayValue))
            End If
        End If

    End Function


    'Textbox routines to set and get tagged textbox values directly to the specified property.
    Public Shared Function SetTextBoxTextDouble(ByVal MyTextBox As Object, ByRef MyValue As Double) As Boolean

        Dim textBoxCtl As System.Windows.Forms.TextBox

        textBoxCtl = TryCast(MyTextBox, System.Windows.Forms.TextBox)

        If textBoxCtl Is Nothing Then
            Throw New cException(cException.eType.ObjectIsNothing, "Textbox object is Nothing")
        End If

        ' The TextBox Tag must hold the eType; the Object result of SetDisplayValue is converted
        ' to Double when it is assigned to MyValue.
        MyValue = SetDisplayValue(textBoxCtl.Text, CType(textBoxCtl.Tag, eType))

        SetTextBoxTextDouble = True

    End Function


    Public Shared Function SetTextBoxTextSingle(ByVal MyTextBox As Object, ByRef MyValue As Single) As Boolean

        Dim textBoxCtl As System.Windows.Forms.TextBox

        textBoxCtl = TryCast(MyTextBox, System.Windows.Forms.TextBox)

        If textBoxCtl Is Nothing Then
            Throw New cException(cException.eType.ObjectIsNothing, "Textbox object is Nothing")
        End If

        ' Same as the Double version; the result is narrowed to Single on assignment.
        MyValue = SetDisplayValue(textBoxCtl.Text, CType(textBoxCtl.Tag, eType))

        SetTextBoxTextSingle = True

    End Function


    Public Shared Function SetTextBoxTextInteger(ByVal MyTextBox As Object, ByRef MyValue As Integer) As Boolean

        Dim textBoxCtl As System.Windows.Forms.TextBox

        textBoxCtl = TryCast(MyTextBox, System.Windows.Forms.TextBox)

        If textBoxCtl Is Nothing Then
            Throw New cException(cException.eType.ObjectIsNothing, "Textbox object is Nothing")
        End If

        ' Same as the Double version; the result is narrowed to Integer on assignment.
        MyValue = SetDisplayValue(textBoxCtl.Text, CType(textBoxCtl.Tag, eType))

        SetTextBoxTextInteger = True

    End Function

    ' Property * TextBox.text = displayvalue
    Public Shared Function FillTextBoxText(ByRef MyTextBox As Object, ByVal MyValue As Object) As Boolean

        Dim textBoxCtl As System.Windows.Forms.TextBox

        ' The Object overload is chosen when the caller's variable is typed Object; anything other
        ' than a TextBox raises ObjectIsNothing.
        textBoxCtl = TryCast(MyTextBox, System.Windows.Forms.TextBox)

        If textBoxCtl Is Nothing Then
            Throw New cException(cException.eType.ObjectIsNothing, "Textbox object is Nothing")
        End If


        'Retain the displayformatted value as the string value of the textbox text
        '   This value is used for comparison where ValueHasBeenChanged is checked
        textBoxCtl.Text = GetDisplayValue(CDbl(MyValue), CType(textBoxCtl.Tag, eType))

        FillTextBoxText = True

    End Function


    ''' <summary>
    ''' Typed overload with no cast and no Nothing check; the Tag must still hold the eType.
    ''' </summary>
    Public Shared Function FillTextBoxText(ByRef MyTextBox As System.Windows.Forms.TextBox, ByVal MyValue As Object) As Boolean

        MyTextBox.Text = GetDisplayValue(CDbl(MyValue), CType(MyTextBox.Tag, eType))

        FillTextBoxText = True

    End Function


    ''' <summary>
    ''' Removes trailing zeros after the current culture's decimal separator, and the separator too
    ''' when nothing follows it. Strings with no separator, such as "100", are returned unchanged.
    ''' Examples: "12.500" becomes "12.5", "3.000" becomes "3", and "0.000" becomes "0".
    ''' </summary>
    Public Shared Function CleanExtraneousZerosFromDisplayValue(ByVal Value As String) As String

        Dim S As String
        Dim NumberDecimalSeparator As String
        Dim Number As Integer
        Dim Part1 As String
        Dim Part2 As String
        Dim J As Integer
        Dim K As Integer
        Dim ignored As Integer

        NumberDecimalSeparator = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        S = Value

        ' Any "E" in either case marks exponent form; only the mantissa is cleaned, and the
        ' exponent text is kept as is.
        J = InStr(S, "E", Microsoft.VisualBasic.CompareMethod.Text)
        If J > 0 Then
            'Take care of exponential format first using recursion...
            Part1 = Microsoft.VisualBasic.Left(S, J - 1)
            ' Part2 keeps the "E" and everything after it. Example: "1.50E+03" splits into "1.50"
            ' and "E+03" and is rebuilt as "1.5E+03".
            Part2 = Microsoft.VisualBasic.Right(S, Len(S) - J + 1)
            Part1 = CleanExtraneousZerosFromDisplayValue(Part1)
            S = Part1 & Part2
        Else
            'Process Standard Notation...
            K = InStr(S, NumberDecimalSeparator, Microsoft.VisualBasic.CompareMethod.Text)    'Check if there is a decimal separator
            If K > 0 Then   ' Check if there is a decimal separator
                ignored = 0
                ' Counts trailing zeros from the end and stops at position 2, so the first
                ' character is never removed by this loop.
                For Number = Len(S) To 2 Step -1
                    If Mid(S, Number, 1) = "0" Then
                        ignored = ignored + 1
                    Else
                        Exit For
                    End If
                Next
                If ignored > 0 Then
                    S = Microsoft.VisualBasic.Left(S, Len(S) - ignored)
                End If
                ' After zero stripping, a trailing separator is dropped: "3." becomes "3".
                If Microsoft.VisualBasic.Right(S, 1) = NumberDecimalSeparator Then
                    S = Microsoft.VisualBasic.Left(S, Len(S) - 1)
                End If
                ' Example: ".0" loses its zero and then its separator, leaving an empty string,
                ' which is replaced by "0".
                If Trim(S) = "" Then                        'Take care of case where zero entered and default value is zero.
                    S = "0"
                End If
            End If
        End If

        CleanExtraneousZerosFromDisplayValue = S

    End Function


    ''' <summary>
    ''' Picks the current display set, or a static default when no object model exists, and passes
    ''' that type's stored tolerance, decimals, significant figures and character count to the full
    ''' overload.
    ''' </summary>
    Public Shared Function FormatNum(ByVal Value As Object, ByVal MyUnitsType As eType) As Object

        Dim displayUnitSet As cDisplayUnitSet
        Dim displayUnitSetValues As cDisplayUnit

        If xApplication.ObjectModel IsNot Nothing Then
            displayUnitSet = xApplication.ObjectModel.CurrentDisplayUnitSet
        Else
            ' Static will do the "New" on allocation.
            Static displayUnits As New cDisplayUnitSet()

            displayUnitSet = displayUnits
        End If

        ' Indexing the set by type returns the cDisplayUnit that holds this type's formatting
        ' settings.
        displayUnitSetValues = displayUnitSet(MyUnitsType)

        Return FormatNum(Value, MyUnitsType,
                         displayUnitSetValues.ZeroTolerance, displayUnitSetValues.NumberDecimalPlaces,
                         displayUnitSetValues.NumberSignificantFigures, displayUnitSetValues.NumberCharacters)

    End Function

    ''' <summary>
    ''' Converts a database value to display units and formats it. Conversion is skipped while
    ''' DBInteractive or DoNotConvertUnits is set. Temperature and damping then apply their own
    ''' conversions. The last two settings are ByRef and are handed to FloatNum.
    ''' </summary>
    Public Shared Function FormatNum(ByVal Value As Object, ByVal MyUnitsType As eType,
                                     ByVal ZeroTolerance As Double, ByVal NumberDecimalPlaces As Integer,
                                     ByRef NumberSignificantFigures As Integer, ByRef NumberCharacters As Integer) As Object
        Dim DoNotUseFixed As Boolean = False
        Dim RunningValue As Double
        Dim displayUnitSet As cDisplayUnitSet
        Dim cUnitsValues As cUnits

        If xApplication.ObjectModel IsNot Nothing Then
            displayUnitSet = xApplication.ObjectModel.CurrentDisplayUnitSet
            cUnitsValues = xApplication.ObjectModel.DatabaseUnits
        Else
            ' These two will do the "New" on allocation.
            Static displayUnits As New cDisplayUnitSet()
            Static defaultUnits As New cUnits()

            displayUnitSet = displayUnits
            cUnitsValues = defaultUnits
        End If

        'This happens when called from the processor or Database
        If xApplication.DisplayUnitSettings.DBInteractive = True Or xApplication.DisplayUnitSettings.DoNotConvertUnits = True Then
            ' The value goes through CStr and CDblX, so it may arrive as a number or as numeric
            ' text.
            RunningValue = xMath.CDblX(CStr(Value))
        Else
            RunningValue = xMath.CDblX(CStr(Value)) * displayUnitSet.Item(MyUnitsType).ConversionFactor
        End If

        ' Converts from database temperature to display temperature after scaling; the inverse
        ' step is in SetDisplayValue.
        If MyUnitsType = eType.TempAbsolute Then
            RunningValue = ConvertAbsTempUnits(RunningValue, cUnitsValues.Temperature, displayUnitSet.Item(MyUnitsType).Temperature)
        End If
        If MyUnitsType = eType.DampNLTrans Then
            ' For damping, the result is recomputed from the raw Value, replacing the
            ' factor-scaled number computed above.
            RunningValue = ConvertDampNLTrans(Value, cUnitsValues.Length, cUnitsValues.Force, displayUnitSet.Item(eType.DampNLTrans).Length, displayUnitSet.Item(eType.DampNLTrans).Force)
        End If

        ' DoNotUseFixed is always False in this method, so plain CStr output depends only on the
        ' two settings flags.
        If DoNotUseFixed = True Or xApplication.DisplayUnitSettings.ShowUnformatted = True Or xApplication.DisplayUnitSettings.CreatingTablesForDBInteractive = True Then
            FormatNum = CStr(RunningValue)
        Else
            FormatNum = FloatNum(ZeroTolerance, RunningValue, NumberCharacters, NumberDecimalPlaces, NumberSignificantFigures)
        End If

    End Function


    ''' <summary>
    ''' Formats a number with fixed settings (10 characters, 4 decimal places, 3 significant
    ''' figures) and no unit conversion, then strips trailing zeros.
    ''' </summary>
    Public Shared Function FloatTxt(ByVal Value As Double) As String  ' Helper function for floating point numbers

        Dim ZeroTolerance As Double
        Dim NumberCharacters As Integer
        Dim NumberDecimalPlaces As Integer
        Dim NumberSignificantFigures As Integer

        ' A tolerance this small leaves nearly every nonzero value to be formatted as is.
        ZeroTolerance = 0.0000000000000000000001
        NumberCharacters = 10
        NumberDecimalPlaces = 4
        NumberSignificantFigures = 3

        FloatTxt = FloatNum(ZeroTolerance, Value, NumberCharacters, NumberDecimalPlaces, NumberSignificantFigures)
        FloatTxt = CleanExtraneousZerosFromDisplayValue(FloatTxt)

    End Function


    ''' <summary>
    ''' Converts between Fahrenheit and Celsius with offsets, so it suits absolute temperatures and
    ''' not differences. Example: 100 C to F gives 9*100/5+32 = 212, and 212 F to C gives
    ''' 5*(212-32)/9 = 100.
    ''' </summary>
    Public Shared Function ConvertAbsTempUnits(ByVal AbsTemp As Double, ByVal FromUnits As cUnits.eTemperature, ByVal ToUnits As cUnits.eTemperature) As Double

        'Converts temperature units
        Dim ErrorFoundConvertingUnits As Boolean = False

        ErrorFoundConvertingUnits = False

        ' The outer Select is on the target unit and the inner one on the source unit; identical
        ' units return the value unchanged.
        Select Case ToUnits
            Case cUnits.eTemperature.F
                Select Case FromUnits
                    Case cUnits.eTemperature.F
                        ConvertAbsTempUnits = AbsTemp
                    Case cUnits.eTemperature.C
                        ConvertAbsTempUnits = 9.0# * AbsTemp / 5.0# + 32.0#
                    Case Else
                        ErrorFoundConvertingUnits = True
                End Select
            Case cUnits.eTemperature.C
                Select Case FromUnits
                    Case cUnits.eTemperature.F
                        ConvertAbsTempUnits = 5.0# * (AbsTemp - 32.0#) / 9.0#
                    Case cUnits.eTemperature.C
                        ConvertAbsTempUnits = AbsTemp
                    Case Else
                        ErrorFoundConvertingUnits = True
                End Select
            Case Else
                ErrorFoundConvertingUnits = True
        End Select

        ' An unsupported unit pair shows a message box and returns the input unchanged, so callers
        ' always get a number.
        If ErrorFoundConvertingUnits Then
            cPgmMsgBox.Display("Error occurred converting temperature units!", MsgBoxStyle.Exclamation, "", False)
            ConvertAbsTempUnits = AbsTemp
        End If

    End Function


    ''' <summary>
    ''' The damping coefficient is scaled by the force ratio and divided by the length ratio raised
    ''' to NLDampCExp. Example: equal force factors, length factors 2 to 1 and an exponent of 1 give
    ''' a divisor of 2, so 10 becomes 5.
    ''' </summary>
    Public Shared Function ConvertDampNLTrans(ByVal Value As Object, ByVal FromLengthUnit As cUnits.eLength, ByVal FromForceUnit As cUnits.eForce, ByVal ToLengthUnit As cUnits.eLength, ByVal ToForceUnit As cUnits.eForce) As Double
        Dim ToDampCUnitConversionFactor As Double

        ' Sets a defined return value before the factor arithmetic.
        ConvertDampNLTrans = 0#

        ' The result is the ratio of target to source force factors; the length step follows on
        ' the next line.
        ToDampCUnitConversionFactor = cUnits.Factor.Force(ToForceUnit) / cUnits.Factor.Force(FromForceUnit)
        ToDampCUnitConversionFactor = ToDampCUnitConversionFactor / (cUnits.Factor.Length(ToLengthUnit) ^ xApplication.DisplayUnitSettings.NLDampCExp / cUnits.Factor.Length(FromLengthUnit) ^ xApplication.DisplayUnitSettings.NLDampCExp)

        ' Value may be numeric text or a number, because it passes through CStr and CDblX.
        ConvertDampNLTrans = xMath.CDblX(CStr(Value)) * ToDampCUnitConversionFactor

    End Function


    ''' <summary>
    ''' Only Text and TextYesNo count as text; every other type is numeric.
    ''' </summary>
    Public Shared Function UnitsTypeIsText(ByVal MyUnitsType As eType) As Boolean

        Select Case MyUnitsType
            Case eType.Text, eType.TextYesNo
                Return True
            Case Else
                Return False
        End Select

    End Function


    ''' <summary>
    ''' Text types and a fixed set of listed types return True; any type not listed here returns
    ''' False.
    ''' </summary>
    Public Shared Function UnitsTypeIsInternal(ByVal MyUnitsType As eType) As Boolean

        If UnitsTypeIsText(MyUnitsType) Then
            Return True
        End If

        Select Case MyUnitsType

            ' The listed cases are grouped only for layout; each group returns the same True.
            Case eType.UnitlessInteger, eType.UnitlessDouble,
                     eType.m, eType.ft
                Return True

            Case eType.FrequencyRadPerSec, eType.EigenValue,
                eType.kpa, eType.mps, eType.rpm, eType.kgOverMeter3, eType.psf
                Return True

            Case eType.UnitlessPercent, eType.UnitlessOneOverSec, eType.UnitlessOneOverSec2, eType.Pa,
                eType.mph, eType.kM
                Return True

            Case Else
                Return False


        End Select

    End Function

End Class
