' Converts numbers between database units and the current display unit set, formats numbers into
' fixed-width text, and parses typed text that may be a plain number, a formula, or a number with
' a unit such as 14ft or 5'6". GetValueInDisplayUnits and SetValueFromDisplayUnits are inverses
' that read both unit sets from xApplication.ObjectModel; absolute temperature and DampNLTrans go
' to their own converters instead of a single factor. Parsing runs CheckNum, then
' CheckForSpecialItems, then the calculator. These steps pass results through shared
' xApplication.Calculator.Settings fields rather than return values: CheckForSpecialItems leaves
' its number in CalculatorResult, and CheckNum copies it into the caller's text.
#Region "Option Statements"
Option Strict On
Option Explicit On
#End Region

Imports System.Globalization
Imports System.Reflection

Partial Public Class cDisplayUnit
    Inherits cModelBase

#Region "Methods"
    ''' <summary>
    ''' Formats a number right-aligned in a field of nchar characters, switching to exponential notation when needed.
    ''' </summary>
    Public Shared Function FloatNum(ByRef ZeroTol As Double, ByRef xx As Double, ByRef nchar As Integer, ByRef NDEC As Integer, Optional ByRef NsigFig As Integer = 3) As String
        Dim LowLimit, HighLimit, FixedLimit As Double
        Dim NumDec, Style As Integer
        Dim Fmt As String
        Dim i, NumPad, TextLen As Integer
        Dim Result As String
        Dim Pad As String = ""
        Result = ""
        Dim dValue As Double = xx
        ' Values within ZeroTol of zero print as exact zero, which also keeps them out of the
        ' exponential style used for tiny nonzero numbers.
        If Math.Abs(dValue) < ZeroTol Then
            dValue = 0
        End If
        ' LowLimit is the smallest magnitude that still shows NsigFig significant digits with NDEC
        ' decimals, and HighLimit is the largest integer with nchar-2 digits. With nchar=10,
        ' NDEC=2 and NsigFig=3, LowLimit is 0.5 and HighLimit is 99999999. FixedLimit is
        ' 99999999/1000, about 100000, and becomes about 1000000 for a non-negative value.
        LowLimit = 0.5 * 10 ^ (NsigFig - NDEC - 1)
        HighLimit = 10 ^ (nchar - 2) - 1
        FixedLimit = HighLimit / 10 ^ (NDEC + 1)
        ' A negative value keeps the smaller FixedLimit because its minus sign takes one more
        ' character of the field.
        If dValue >= 0 Then
            FixedLimit *= 10
        End If
        ' Style 1 is fixed decimals, 2 is integer and 3 is exponential. The checks run in order
        ' and later ones win, so a value at or above HighLimit ends up exponential. With the
        ' limits above, 12.5 gives "12.50", 1234567 gives "1234567" and 0.01 gives "1.000E-02".
        Style = 1
        If Math.Abs(dValue) < LowLimit And Not (Math.Abs(dValue) = 0) Then
            Style = 3
        End If
        If Math.Abs(dValue) > FixedLimit And Math.Abs(dValue) < HighLimit Then
            Style = 2
        End If
        If Math.Abs(dValue) >= HighLimit Then
            Style = 3
        End If
        Select Case Style
            Case 1
                Fmt = "0."
                For i = 1 To NDEC
                    Fmt = Fmt & "0"
                Next i
                Result = dValue.ToString(Fmt)
            Case 2
                Fmt = "0"
                Result = dValue.ToString(Fmt)
            Case 3
                ' Mantissa decimals start at NsigFig-1 with a minimum of 3. They are then capped
                ' at nchar-7, which leaves room for sign, leading digit, point and the
                ' four-character exponent. The cap comes after the minimum, so a narrow field can
                ' get fewer than 3 decimals, but never a negative count.
                NumDec = NsigFig - 1
                If NumDec < 3 Then
                    NumDec = 3
                End If
                If NumDec > nchar - 7 Then
                    NumDec = nchar - 7
                End If
                If NumDec < 0 Then
                    NumDec = 0
                End If
                Fmt = "0."
                For i = 1 To NumDec
                    Fmt = Fmt & "0"
                Next i
                Fmt = Fmt & "E+00"
                Result = dValue.ToString(Fmt)
        End Select
        TextLen = Len(Result)
        ' Text that doesn't fit becomes nchar asterisks instead of being truncated; text that fits
        ' is left-padded with spaces to exactly nchar characters.
        If TextLen > nchar Then
            NumPad = nchar
            Pad = ""
            For i = 1 To NumPad
                Pad = Pad & "*"
            Next i
        Else
            NumPad = nchar - TextLen
            Pad = ""
            For i = 1 To NumPad
                Pad = Pad & " "
            Next i
        End If
        Return Pad & Result
    End Function

    ''' <summary>
    ''' Set all values exactly as they would be displayed.
    ''' </summary>
    Public Shared Function GetValueInDisplayUnits(ByVal value As Double, ByVal unitsType As eType) As Double
        ' Unitless integers and text types pass through unconverted.
        If unitsType = eType.UnitlessInteger Then
            Return value
        End If

        If cDisplayUnit.UnitsTypeIsText(unitsType) Then
            Return value
        End If

        ' Absolute temperature and DampNLTrans use dedicated routines, with database units as the
        ' source and the current display set for this type as the target.
        If unitsType = eType.TempAbsolute Then
            Return ConvertAbsTempUnits(value, xApplication.ObjectModel.DatabaseUnits.Temperature, xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType).Temperature)
        End If

        If unitsType = eType.DampNLTrans Then
            Return cDisplayUnit.ConvertDampNLTrans(value, xApplication.ObjectModel.DatabaseUnits.Length, xApplication.ObjectModel.DatabaseUnits.Force, xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType).Length, xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType).Force)
        End If

        ' Every other type is scaled by the display set's factor. SetValueFromDisplayUnits divides
        ' by the same factor, so the two round-trip.
        Return value * xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType).ConversionFactor
    End Function

    ''' <summary>
    ''' Set all values exactly as they would be displayed. Handles Dampening and NL-Transition cases.
    ''' </summary>
    Public Shared Function GetValueInDisplayUnits(ByVal value As Double, ByVal unitsType As eType, ByVal NLDampCExp As Double) As Double
        ' The exponent goes into shared DisplayUnitSettings and is not reset, so it stays in
        ' effect for any later conversion that reads it.
        DisplayUnitSettings.NLDampCExp = NLDampCExp
        Return GetValueInDisplayUnits(value, unitsType)
    End Function

    ''' <summary>
    ''' Obtain database value from the displayed value.
    ''' </summary>
    Public Shared Function SetValueFromDisplayUnits(ByVal value As Double, ByVal unitsType As eType) As Double
        ' Mirrors GetValueInDisplayUnits with source and target swapped.
        If unitsType = eType.UnitlessInteger Then
            Return value
        End If

        If UnitsTypeIsText(unitsType) Then
            Return value
        End If

        If unitsType = eType.TempAbsolute Then
            Return ConvertAbsTempUnits(value, xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType).Temperature, xApplication.ObjectModel.DatabaseUnits.Temperature)
        End If

        If unitsType = eType.DampNLTrans Then
            Return cDisplayUnit.ConvertDampNLTrans(value, xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType).Length, xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType).Force, xApplication.ObjectModel.DatabaseUnits.Length, xApplication.ObjectModel.DatabaseUnits.Force)
        End If

        ' Because this is Double division, a zero factor gives infinity or NaN rather than an
        ' exception.
        Return value / xApplication.ObjectModel.CurrentDisplayUnitSet(unitsType).ConversionFactor
    End Function

    ''' <summary>
    ''' Obtain database value from the displayed value. Handles Dampening and NL-Transition cases.
    ''' </summary>
    Public Shared Function SetValueFromDisplayUnits(ByVal value As Double, ByVal unitsType As eType, ByVal NLDampCExp As Double) As Double
        DisplayUnitSettings.NLDampCExp = NLDampCExp
        Return SetValueFromDisplayUnits(value, unitsType)
    End Function

    ''' <summary>
    ''' Converts a value in one unit set to the equivalent value in another unit set
    ''' </summary>
    Public Shared Function GetConvertedValue(ByVal inputValue As Double, ByVal unitsType As eType, ByVal originalUnits As cUnits, ByVal newUnits As cUnits) As Double
        Try

            Dim result As Double
            Dim factor As Double

            ' Unlike the methods above, both unit sets come from the caller, not from the object
            ' model.
            If unitsType = eType.TempAbsolute Then
                result = ConvertAbsTempUnits(inputValue, originalUnits.Temperature, newUnits.Temperature)
            ElseIf unitsType = eType.DampNLTrans Then
                result = cDisplayUnit.ConvertDampNLTrans(inputValue, originalUnits.Length, originalUnits.Force, newUnits.Length, newUnits.Force)
            Else

                Dim str As String = unitsType.ToString
                Dim ty As Type = GetType(eType)
                ' The converter class comes from the cEnumClassTypeAttribute on the matching eType
                ' field. GetName returns Nothing for an undefined enum value, so GetField throws
                ' and the Catch below handles it.
                Dim mi As FieldInfo = ty.GetField(System.Enum.GetName(ty, unitsType))
                Dim objs() As cEnumClassTypeAttribute = CType(mi.GetCustomAttributes(GetType(cEnumClassTypeAttribute), False), cEnumClassTypeAttribute())

                ' Types without the attribute are returned unconverted.
                If objs Is Nothing OrElse objs.Length = 0 Then
                    result = inputValue
                Else

                    Dim att As cEnumClassTypeAttribute = objs(0)

                    If att IsNot Nothing Then
                        ' A new converter instance is made on each call. It gets the target set
                        ' plus the source length, force and temperature units, and the value is
                        ' multiplied by the factor it returns.
                        Dim utb As cUnitTypeBase = CType(cObjectFactory.NewObjectAny(att.ClassType), cUnitTypeBase)
                        factor = utb.ConversionFactor(Nothing, newUnits, originalUnits.Length, originalUnits.Force, originalUnits.Temperature)
                        result = inputValue * factor
                    Else
                        result = inputValue
                    End If
                End If

            End If

            Return result
        Catch ex As Exception
            ' Any failure here, including one inside the converters, surfaces as a cException with
            ' this fixed message; the original exception is not attached.
            Throw New cException("Error in CDisplayUnit.GetConvertedValue")
        End Try

    End Function

    ''' <summary>
    ''' This Function tests whether Text is a number or not. If not, it is evaluated as a formula.
    ''' </summary>
    Public Shared Function CheckNum(ByRef Text As String, ByVal TextIsInteger As Boolean, Optional ByRef SuppressMessage As Boolean = False) As Boolean
        Dim Msg As String = ""
        Dim dValue As Double
        Dim lValue As Integer
        ' Text is ByRef and is replaced by a number string on success; the return value says
        ' whether that happened. SkipUnitsMessage stays True while this runs and is set back to
        ' False on each exit path.
        CheckNum = False
        xApplication.Calculator.Settings.SkipUnitsMessage = True
        xApplication.Calculator.Settings.IsCalculatedValue = False

        ' Blank input becomes "0" and so counts as a valid number.
        If Trim(Text) = "" Then Text = "0"

        ' One leading "=" is dropped, so "=2*3" is evaluated as "2*3".
        If Left(Text, 1) = "=" Then
            Text = Right(Text, Len(Text) - 1)
        End If

        ' Plain numbers are accepted as typed, and IsCalculatedValue stays False.
        If IsNumeric(Text) Then
            CheckNum = True
        Else
            ' Here we have special cases only for values to this point in interactive tabular editing
            If CheckForSpecialItems(Text) Then
                ' CheckForSpecialItems leaves its converted number in CalculatorResult. When an
                ' integer is wanted, that number is rounded through SetDoubleToInt32.
                If TextIsInteger Or xApplication.Calculator.Settings.CalculatorResultToBeInteger Then
                    lValue = SetDoubleToInt32(CDblX(xApplication.Calculator.Settings.CalculatorResult))
                    Text = CStr(lValue)
                Else
                    Text = xApplication.Calculator.Settings.CalculatorResult
                End If
                xApplication.Calculator.Settings.IsCalculatedValue = True
                CheckNum = True
            ElseIf xApplication.Calculator.CalculateFormula(Text, True, 0, True, dValue, Msg) Then
                ' Text with no recognised unit is evaluated as a whole formula. An integer result
                ' passes through its string form and CLngX before it is stored.
                If TextIsInteger Or xApplication.Calculator.Settings.CalculatorResultToBeInteger Then
                    Dim s As String = CStr(dValue)
                    lValue = CLngX(s)
                    Text = CStr(lValue)
                Else
                    Text = CStr(dValue)
                End If
                xApplication.Calculator.Settings.IsCalculatedValue = True
                CheckNum = True
            Else
                ' On failure the function returns False, and Text keeps only the blank and "="
                ' changes made above.
                If Not SuppressMessage Then
                    Msg = Text & cI18N.GT(" is an illegal value!")
                End If
                xApplication.Calculator.Settings.SkipUnitsMessage = False
                Exit Function
            End If
        End If
        xApplication.Calculator.Settings.SkipUnitsMessage = False
    End Function

    ''' <summary>
    ''' Deals with entires such as "14ft", "6in", "5cm", "20m", etc.
    ''' </summary>
    Public Shared Function CheckForSpecialItems(ByRef Text As String) As Boolean
        Dim Msg As String = ""
        ' The number part accepts the current culture's decimal separator, but the inches part
        ' after an apostrophe accepts only ".".
        Dim c As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim UnitString As String
        Dim NumberString As String = ""
        Dim ss As String
        Dim i As Integer
        Dim j As Integer
        Dim IsNegative As Boolean = False
        Dim PlusSign As Boolean = False
        Dim DecimalPlace As Boolean
        Dim ExponentePosition As Integer = 0
        Dim Exponente As Boolean = False
        Dim PreviousUnits As cUnits
        Dim AllInches As String = ""

        UnitString = ""

        CheckForSpecialItems = False
        ' The previous calculator units are copied here and restored at DoneCheckForSpecialItems.
        ' Every path reaches that label, so changes made while parsing don't outlive the call.
        PreviousUnits = CType(xApplication.Calculator.Settings.PreviousCalculatorUnits.Clone, cUnits)
        ' The first pass builds NumberString from digits, one sign at the start or right after E,
        ' one E in either case, and one decimal separator before the E. The E resets the sign
        ' flags, so the exponent may carry its own sign. The first other character starts the
        ' unit, so "14ft" and "14 ft" both give 14 and ft. Any other first character jumps to the
        ' space-split fallback.
        For i = 1 To Len(Trim$(Text))
            ss = Mid$(Trim$(Text), i, 1)
            If IsNumeric(ss) Then
                NumberString = NumberString & ss
            ElseIf ss = "-" And Not IsNegative And i = ExponentePosition + 1 Then
                NumberString = NumberString & ss
                IsNegative = True
            ElseIf ss = "+" And PlusSign = False And i = ExponentePosition + 1 Then
                NumberString = NumberString & ss
                PlusSign = True
            ElseIf StrComp(ss, "E", CompareMethod.Text) = 0 And Exponente = False Then
                NumberString = NumberString & ss
                Exponente = True
                ExponentePosition = i
                IsNegative = False
                PlusSign = False
            ElseIf ss = "=" And i = 1 Then
                'A leading "=" is skipped
            ElseIf ss = c And Not DecimalPlace And Exponente = False Then
                DecimalPlace = True
                NumberString = NumberString & ss
            Else
                If i = 1 Then
                    GoTo zeroth
                Else
                    ' After the apostrophe, digits and one "." collect the inches, and spaces or
                    ' hyphens before them are skipped. A double quote ends the scan, and any other
                    ' character falls back. Inches add to the magnitude of the feet: 5'6" gives
                    ' 5.5 ft, -5'6" gives -5.5, and 0'6" takes the zero-sign branch and gives 0.5.
                    If ss = "'" Then

                        'Special case for feet & inches separated by '

                        DecimalPlace = False
                        For j = (i + 1) To Len(Trim(Text))
                            ss = Mid(Trim(Text), j, 1)
                            If IsNumeric(ss) Then
                                AllInches = AllInches & ss
                            ElseIf ss = "." And Not DecimalPlace Then
                                DecimalPlace = True
                                AllInches = AllInches & ss
                            ElseIf AllInches = "" And (ss = "-" Or ss = " ") Then
                                'Do nothing
                            ElseIf ss = Chr(34) Then
                                Exit For
                            Else
                                GoTo zeroth
                            End If
                        Next j
                        UnitString = "ft"

                        If Math.Sign(CDblX(NumberString)) = 0 Then
                            NumberString = CStr(CDblX(NumberString) + (CDblX(AllInches) / 12))
                            GoTo FtIn
                        Else
                            NumberString = CStr(Math.Sign(CDblX(NumberString)) * (Math.Abs(CDblX(NumberString)) + (CDblX(AllInches) / 12)))
                            GoTo FtIn
                        End If

                    ElseIf ss = Chr(34) Then
                        ' A bare double quote after the number means inches, so 6" becomes 6 in.
                        UnitString = "in"
                        Exit For
                    End If
                    UnitString = Trim$(Mid$(Trim$(Text), i, Len(Trim(Text)) - i + 1))
                    Exit For
                End If
            End If
        Next i

FtIn:
        ' If the collected text isn't numeric, as with a lone "-" or "E", parsing goes to the
        ' fallback.
        If Not IsNumeric(NumberString) Then GoTo zeroth 'May be hours, minutes, seconds - not Feet and Inches
        ss = NumberString

        ' MPa is turned into kPa with the number scaled by 1000, so "2MPA" is looked up as 2000
        ' KPA; the comparison ignores case.
        If StrComp(UnitString, "MPA", CompareMethod.Text) = 0 Then
            UnitString = "KPA"
            NumberString = CStr(CDblX(NumberString) * 1000)
        End If
        ' If GetExcelUnits accepts the unit, the number is put in CalculatorResult and the column
        ' units move into SpecialCalculatorUnits. A temporary fCalculator is then told to set
        ' units and convert, and is disposed. CheckNum reads CalculatorResult afterwards.
        If GetExcelUnits(UnitString, xApplication.Calculator.Settings.CalculatorUnitType, xApplication.Calculator.Settings.PreviousCalculatorUnits, xApplication.Calculator.Settings.LengthUnitSpecial, True) Then
            xApplication.Calculator.Settings.CalculatorResult = NumberString
            xApplication.Calculator.Settings.UnitsBoxWasClicked = False
            xApplication.Calculator.Settings.SpecialCalculatorUnits = CType(xApplication.Calculator.Settings.DBInteractiveColumnUnits.Clone, cUnits)
            xApplication.Calculator.Settings.DBInteractiveColumnUnits.Clear()
            With New fCalculator(xApplication.ObjectModel)
                .SetCalculatorUnits()
                .ConvertUnits(True)
                .Dispose()
            End With
            xApplication.Calculator.Settings.CalculatorIsRunning = False
            CheckForSpecialItems = True
        End If
        ' Success skips the fallback.
        If CheckForSpecialItems Then GoTo DoneCheckForSpecialItems

' The fallback splits the text at its first space: the left part is evaluated as a formula and the
' right part is the unit. For example, "2*3 ft" gives 6 if ft is accepted. Both parts must be
' non-empty.
zeroth:                 NumberString = ""
        UnitString = ""

        For i = 1 To Len(Trim(Text))
            ss = Mid$(Trim$(Text), i, 1)
            If ss = " " Then
                UnitString = Trim$(Mid$(Trim$(Text), i, Len(Trim(Text)) - i + 1))
                Exit For
            Else
                NumberString = NumberString & ss
            End If
        Next i

        If Len(NumberString) = 0 Or Len(UnitString) = 0 Then
            GoTo DoneCheckForSpecialItems
        End If
        Dim dValue As Double

        If Not xApplication.Calculator.CalculateFormula(NumberString, True, 0, True, dValue, Msg) Then GoTo DoneCheckForSpecialItems
        ' This lookup uses CalculatorUnits instead of PreviousCalculatorUnits. The column units
        ' are cleared through ClearDBInteractiveColumnUnits without being saved first.
        If GetExcelUnits(UnitString, xApplication.Calculator.Settings.CalculatorUnitType, xApplication.Calculator.Settings.CalculatorUnits, xApplication.Calculator.Settings.LengthUnitSpecial, True) Then
            xApplication.Calculator.Settings.CalculatorResult = dValue.ToString
            xApplication.Calculator.Settings.UnitsBoxWasClicked = False
            xApplication.Calculator.ClearDBInteractiveColumnUnits()
            With New fCalculator(xApplication.ObjectModel)
                .SetCalculatorUnits()
                .ConvertUnits(True)
                .Dispose()
            End With
            xApplication.Calculator.Settings.CalculatorIsRunning = False
            CheckForSpecialItems = True
        End If

DoneCheckForSpecialItems:
        xApplication.Calculator.Settings.PreviousCalculatorUnits = CType(PreviousUnits.Clone, cUnits)
    End Function

#End Region

End Class
