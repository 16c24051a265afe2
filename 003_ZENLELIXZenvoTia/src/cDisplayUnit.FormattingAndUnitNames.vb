' Formats model values and unit names for screen display and derives factors between chosen units
' and the database units. Most shared helpers take the display unit set from the given model or
' from xApplication.ObjectModel, and fall back to a static default instance when there is none.
' FormatNumberForScreenDisplay chooses between architectural feet-inch-fraction text and plain
' numeric text; the architectural path relies on GetFeetInchesAndFraction to split the length and
' on ConvertDecimalPartToFraction to reduce the fraction. The cModelBase overrides map the
' SpecialUnitName property between a 1-based index and its name. The nested UnitsItemName builds
' unit labels with plain digit exponents, which SetUnitNameSuperscripts can turn into superscript
' characters.
Imports ZENLELIX.ZenvoTia.cUnits

Partial Public Class cDisplayUnit
    Inherits cModelBase

#Region " Class Variables and Associated Properties and Subs "

    ''' <summary>
    ''' The result is the ratio of the N and kgf force factors, scaled by the length factor of the
    ''' chosen unit over that of metres. When no length unit is given, the database length unit is
    ''' used. Without an object model, a static cUnits is used; it is created once and kept for
    ''' every later call.
    ''' </summary>
    Public Shared Function GravConst(Optional ByVal MyLengthUnit As eLength = eLength.NotApplicable) As Double
        If MyLengthUnit = eLength.NotApplicable Then
            Dim Units As cUnits
            If xApplication.ObjectModel IsNot Nothing Then
                Units = xApplication.ObjectModel.DatabaseUnits
            Else
                Static DefaultUnits As New cUnits
                Units = DefaultUnits
            End If
            MyLengthUnit = Units.Length
        End If
        ' Factor of the length unit actually used, after any substitution of the database unit
        ' above.
        Dim DBFactorLength As Double = Factor.Length(MyLengthUnit)
        Return Factor.Force(eForce.N) / Factor.Force(eForce.kgf) * DBFactorLength / Factor.Length(eLength.m)
    End Function

    ''' <summary>
    ''' Applies the requested default set, with the given length, force and temperature, to every
    ''' unit type in eType. Each type's own UpdateToDefaults decides how they are used.
    ''' </summary>
    Public Shared Sub UpdateCurrentUnitsToDefaults(ByVal DefaultUnitsType As eDefaultUnitsSetType, Optional ByVal Length As eLength = eLength.inch, Optional ByVal Force As eForce = eForce.lb, Optional ByVal Temperature As eTemperature = eTemperature.F)
        For Each mUnitsType As eType In [Enum].GetValues(GetType(eType))
            Dim DisplayUnitSet As cDisplayUnitSet
            ' The set is looked up on each pass, so every type is updated on the model's current
            ' set; when there is no model, all types go to the same static default set.
            If xApplication.ObjectModel IsNot Nothing Then
                DisplayUnitSet = xApplication.ObjectModel.CurrentDisplayUnitSet
            Else
                Static DefaultDisplayUnitSet As New cDisplayUnitSet
                DisplayUnitSet = DefaultDisplayUnitSet
            End If
            With DisplayUnitSet(mUnitsType)
                .UpdateToDefaults(DefaultUnitsType, Length, Force, Temperature)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the conversion factor of every unit type in the model's current display set. There
    ''' is no fallback here, so model must not be Nothing.
    ''' </summary>
    Public Shared Sub UpdateAllDisplayUnitConversionFactors(ByVal model As cModel)
        For Each mUnitsType As eType In [Enum].GetValues(GetType(eType))
            With model.CurrentDisplayUnitSet(mUnitsType)
                ' NotApplicable is passed for all three units, which leaves the choice of units to
                ' SetConversionFactor.
                .SetConversionFactor(eLength.NotApplicable, eForce.NotApplicable, eTemperature.NotApplicable)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Returns display text for a stored number. Lengths may use feet-inch-fraction text; anything
    ''' else uses GetDisplayValue and can have the unit name appended.
    ''' </summary>
    Public Shared Function FormatNumberForScreenDisplay(ByVal Objectmodel As cModel, ByVal Number As Double, _
              ByVal MyUnitsType As eType, ByVal IncludeUnitsText As Boolean, Optional ByVal NoConversionFactor As Boolean = False, _
              Optional ByVal ForceArchitecturalLength As Boolean = False) As String

        Dim strDisplayText As String
        Dim lngFeet As Integer ' Integer that contains the feet part of the length
        Dim lngInches As Integer ' Integer that contains the inch part of the length
        Dim lngNumerator As Integer ' Numerator of the fraction part of the length
        Dim lngDenominator As Integer ' Denominator of the fraction part of the length
        Dim DisplayUnitSet As cDisplayUnitSet
        Dim IsComponentLengthString As Boolean
        Dim ArchitecturalDimensionInd As Boolean

        If Objectmodel IsNot Nothing Then
            DisplayUnitSet = Objectmodel.CurrentDisplayUnitSet()
        Else
            Static DefaultDisplayUnitSet As New cDisplayUnitSet
            DisplayUnitSet = DefaultDisplayUnitSet
        End If

        ' This flag depends only on the AbsDist unit, even when MyUnitsType is Length, because
        ' GetFeetInchesAndFraction also reads only the AbsDist unit.
        Select Case DisplayUnitSet(eType.AbsDist).Length
            Case eLength.inch, eLength.ft
                IsComponentLengthString = True
            Case Else
                IsComponentLengthString = False
        End Select

        ArchitecturalDimensionInd = False
        ' A forced request checks the requested type's own length unit and ignores
        ' UseArchitecturalDimensioning. Otherwise the set's flag must be on and the AbsDist unit
        ' must be inch or ft.
        If ForceArchitecturalLength = True Then
            If (MyUnitsType = eType.Length OrElse MyUnitsType = eType.AbsDist) Then
                Select Case DisplayUnitSet(MyUnitsType).Length
                    Case eLength.inch, eLength.ft
                        ArchitecturalDimensionInd = True
                    Case Else
                        ArchitecturalDimensionInd = False
                End Select
            End If
        Else
            If DisplayUnitSet.UseArchitecturalDimensioning = True Then
                If (MyUnitsType = eType.AbsDist OrElse MyUnitsType = eType.Length) Then
                    If IsComponentLengthString = True Then
                        ArchitecturalDimensionInd = True
                    End If
                End If
            End If
        End If

        If ArchitecturalDimensionInd = True Then
            ' The split can still fail and return False when the AbsDist unit is not inch or ft.
            ' For example, a forced Length in ft with AbsDist in mm falls back to plain text.
            ' Number is passed ByRef but is restored by the callee.
            ArchitecturalDimensionInd = GetFeetInchesAndFraction(Objectmodel, Number, lngFeet, lngInches, lngNumerator, lngDenominator, NoConversionFactor)
        End If
        If ArchitecturalDimensionInd = True Then

            ' A fraction is shown only when there is a non-zero numerator and a positive
            ' denominator. Str puts a leading space before non-negative numbers, so each part is
            ' trimmed.
            If lngNumerator <> 0 And lngDenominator > 0 Then
                If lngFeet <> 0 Then
                    ' Feet 5, inches 3 and a fraction of 1/4 give "5' - 3 1/4''". The inch mark is
                    ' two apostrophes. A negative value carries its minus sign on the first
                    ' non-zero part, so it can give "-5' - 3 1/4''".
                    strDisplayText = Trim(Str(lngFeet)) & "' - " & Trim(Str(lngInches)) & " " & _
                    Trim(Str(lngNumerator)) & "/" & Trim(Str(lngDenominator)) & "''"
                ElseIf lngInches <> 0 Then
                    strDisplayText = Trim(Str(lngInches)) & " " & Trim(Str(lngNumerator)) & "/" & Trim(Str(lngDenominator)) & "''"
                Else
                    ' With feet and inches both zero, a negative length keeps its sign on the
                    ' numerator, as in "-1/4''".
                    strDisplayText = Trim(Str(lngNumerator)) & "/" & Trim(Str(lngDenominator)) & "''"
                End If
            Else
                If lngFeet <> 0 Then
                    strDisplayText = Trim(Str(lngFeet)) & "' - " & Trim(Str(lngInches)) & "''"
                Else
                    strDisplayText = Trim(Str(lngInches)) & "''"
                End If
            End If
        Else
            ' The architectural text never carries a unit name, whatever IncludeUnitsText says. In
            ' this branch the name is appended after a single space.
            strDisplayText = GetDisplayValue(Number, MyUnitsType)
            If IncludeUnitsText = True Then
                strDisplayText = strDisplayText & Space(1) & cReflectionHelper.GetUnitsNameString(MyUnitsType)
            End If
        End If

        FormatNumberForScreenDisplay = strDisplayText

    End Function

    ''' <summary>
    ''' Splits a length into whole feet, whole inches and a reduced fraction of an inch, using the
    ''' AbsDist display unit and its conversion factor. Returns False, with the outputs untouched,
    ''' when that unit is neither inch nor ft. Number is made absolute while working and is restored
    ''' before each return.
    ''' </summary>
    Public Shared Function GetFeetInchesAndFraction(ByVal Objectmodel As cModel, ByRef Number As Double, ByRef Feet As Integer, ByRef Inches As Integer, _
            ByRef Numerator As Integer, ByRef Denominator As Integer, ByVal NoConversionFactor As Boolean) As Boolean

        Dim DisplayUnitSet As cDisplayUnitSet
        Dim UnitsFactor As Double
        Dim FeetInches As Double
        Dim FeetPart As Double
        Dim InchesPart As Double
        Dim FractionNumerator As Integer
        Dim FractionDenominator As Integer
        Dim OriginalNumber As Double

        If Objectmodel IsNot Nothing Then
            DisplayUnitSet = Objectmodel.CurrentDisplayUnitSet()
        Else
            Static DefaultDisplayUnitSet As New cDisplayUnitSet
            DisplayUnitSet = DefaultDisplayUnitSet
        End If

        ' The conversion factor turns the stored number into the display unit. Everything below is
        ' in inches for the inch case, or in feet for the ft case.
        UnitsFactor = DisplayUnitSet(eType.AbsDist).ConversionFactor
        OriginalNumber = Number
        ' The split works on the magnitude; the sign is put back on the outputs near the end.
        Number = Math.Abs(Number)

        Select Case DisplayUnitSet(eType.AbsDist).Length
            Case eLength.inch
                ' Inch case with factor 1 and Number 63.25: feet 5, inches 3.25 floored to 3, and
                ' FeetPart 0.25. Despite its name, FeetPart holds the leftover fraction of an
                ' inch.
                FeetInches = Int(Number * UnitsFactor / 12)
                InchesPart = Number * UnitsFactor - (FeetInches * 12)
                ' When NoConversionFactor is True the inches keep
                ' their fraction, FeetPart becomes zero so no fraction is produced, and the
                ' inches are rounded before the carry check. UnitsFactor is applied either way.
                If NoConversionFactor = False Then
                    InchesPart = Int(InchesPart)
                End If
                FeetPart = Number * UnitsFactor - (FeetInches * 12) - InchesPart
            Case eLength.ft
                ' ft case: 5.27 ft gives feet 5, inches 63.24 - 60 = 3.24 floored to 3, and
                ' FeetPart 0.24 of an inch.
                FeetInches = Int(Number * UnitsFactor)
                InchesPart = Number * UnitsFactor * 12 - (FeetInches * 12)
                If NoConversionFactor = False Then
                    InchesPart = Int(InchesPart)
                End If
                FeetPart = Number * UnitsFactor * 12 - (FeetInches * 12) - InchesPart
            Case Else
                ' Any other unit restores Number and reports failure, so the caller falls back to
                ' plain text.
                Number = OriginalNumber
                Return False
        End Select

        ' With whole-inch precision, no fraction is computed, so FractionNumerator stays 0 and the
        ' output below always has a zero fraction. A remainder of 0.5 or more only rounds the
        ' inches up.
        If DisplayUnitSet.ArchitecturalDimensioningPrecision = cDisplayUnitSet.eArchitecturalDimensionPrecision.Inch Then
            If FeetPart >= 0.5 Then
                InchesPart = InchesPart + 1
                FeetPart = 0
            End If
        Else
            ' The precision enum's integer value is the power of two used as the largest
            ' denominator.
            Call ConvertDecimalPartToFraction(FeetPart, FractionNumerator, FractionDenominator, CInt(DisplayUnitSet.ArchitecturalDimensioningPrecision))
            ' A remainder that scales to a full denominator reduces to 1/1, for example 16/16
            ' halved down to 1/1. This is carried as one more whole inch, and the fraction is
            ' cleared.
            If FractionNumerator = FractionDenominator Then
                InchesPart = InchesPart + 1
                FeetPart = 0
            End If
        End If

        If NoConversionFactor = True Then
            InchesPart = Math.Round(InchesPart)
        End If

        ' A carry can bring the inches to 12, which becomes one more foot and zero inches.
        If InchesPart >= 12 Then
            FeetInches = FeetInches + 1
            If InchesPart > 12 Then
                InchesPart = InchesPart - 12
            Else
                InchesPart = 0
            End If
        End If

        ' A fraction is returned only when both the remainder and the reduced numerator are
        ' positive. A zero remainder reduces to 0/1, and that is reported as 0/0.
        If FeetPart > 0 And FractionNumerator > 0 Then
            Feet = CInt(FeetInches)
            Inches = CInt(InchesPart)
            Numerator = FractionNumerator
            Denominator = FractionDenominator
        Else
            Feet = CInt(FeetInches)
            Inches = CInt(InchesPart)
            Numerator = 0
            Denominator = 0
        End If

        ' Only the first non-zero part is negated. For example, -63.25 inches gives -5, 3 and 1/4,
        ' while -3.25 gives 0, -3 and 1/4.
        If OriginalNumber < 0 Then
            Feet = -Feet
            If Feet = 0 Then Inches = -Inches
            If Feet = 0 AndAlso Inches = 0 Then Numerator = -Numerator
        End If

        ' Restores the caller's variable, which was replaced by its absolute value above.
        Number = OriginalNumber

        Return True

    End Function

    ''' <summary>
    ''' Expresses a fractional remainder as numerator over 2^MaxPower, then halves both parts until
    ''' the numerator is odd or MaxPower halvings have been done.
    ''' </summary>
    Private Shared Sub ConvertDecimalPartToFraction(ByVal DecimalPart As Double, ByRef FractionNumerator As Integer, ByRef FractionDenominator As Integer, ByVal MaxPower As Integer)

        ' returns a fraction numerator and denominator when given a decimal part of a number
        Dim intDenominator As Integer
        Dim intNumerator As Integer
        Dim intI As Integer
        Dim dblDecimal As Double

        ' With MaxPower 4, 0.375 scales to 6/16. Six is even, so it halves to 3/8, and 3 is odd,
        ' which ends the loop with 3/8.
        intDenominator = CInt(2 ^ MaxPower)
        dblDecimal = DecimalPart * intDenominator
        intNumerator = SetDoubleToInteger(dblDecimal)
        ' Both parts are always even when halved here, so CInt of the division is exact.
        For intI = MaxPower To 1 Step -1
            If intNumerator Mod 2 = 1 Then
                FractionNumerator = intNumerator
                FractionDenominator = intDenominator
                Exit Sub
            Else
                intNumerator = CInt(intNumerator / 2)
                intDenominator = CInt(intDenominator / 2)
            End If
        Next intI
        ' Reached when every step halved, for example 16/16 ending as 1/1. A zero numerator ends
        ' as 0/1.
        FractionNumerator = intNumerator
        FractionDenominator = intDenominator

    End Sub

    ''' <summary>
    ''' Ratio of the database length factor to the given unit's factor. This and the other
    ''' *FactorUnitToDB functions need xApplication.ObjectModel to be set.
    ''' </summary>
    Public Shared Function LengthFactorUnitToDB(lengthUnit As eLength) As Double
        Return Factor.Length(xApplication.ObjectModel.DatabaseUnits.Length) / Factor.Length(lengthUnit)
    End Function

    Public Shared Function ForceFactorUnitToDB(forceUnit As eForce) As Double
        Return Factor.Force(xApplication.ObjectModel.DatabaseUnits.Force) / Factor.Force(forceUnit)
    End Function

    Public Shared Function TemperatureFactorUnitToDB(temperatureUnit As eTemperature) As Double
        Return Factor.Temperature(xApplication.ObjectModel.DatabaseUnits.Temperature) / Factor.Temperature(temperatureUnit)
    End Function
    ''' <summary>
    ''' The force ratio divided by the length ratio, for force-per-length quantities.
    ''' </summary>
    Public Shared Function ForceOverLengthFactorUnitToDB(forceUnit As eForce, lengthUnit As eLength) As Double
        Dim forceFactor As Double = Factor.Force(xApplication.ObjectModel.DatabaseUnits.Force) / Factor.Force(forceUnit)
        Return forceFactor / (Factor.Length(xApplication.ObjectModel.DatabaseUnits.Length) / Factor.Length(lengthUnit))
    End Function
    ''' <summary>
    ''' The force ratio multiplied by the length ratio, for force-times-length quantities.
    ''' </summary>
    Public Shared Function MomentFactorUnitToDB(forceUnit As eForce, lengthUnit As eLength) As Double
        Dim forceFactor As Double = Factor.Force(xApplication.ObjectModel.DatabaseUnits.Force) / Factor.Force(forceUnit)
        Return forceFactor * Factor.Length(xApplication.ObjectModel.DatabaseUnits.Length) / Factor.Length(lengthUnit)
    End Function
    ''' <summary>
    ''' The force ratio divided by the square of the length ratio, for force per area.
    ''' </summary>
    Public Shared Function StressFactorUnitToDB(forceUnit As eForce, lengthUnit As eLength) As Double
        Dim forceFactor As Double = Factor.Force(xApplication.ObjectModel.DatabaseUnits.Force) / Factor.Force(forceUnit)
        Return forceFactor / (Factor.Length(xApplication.ObjectModel.DatabaseUnits.Length) / Factor.Length(lengthUnit)) ^ 2
    End Function
    ''' <summary>
    ''' The force ratio divided by the cube of the length ratio, for force per volume.
    ''' </summary>
    Public Shared Function DensityFactorUnitToDB(forceUnit As eForce, lengthUnit As eLength) As Double
        Dim forceFactor As Double = Factor.Force(xApplication.ObjectModel.DatabaseUnits.Force) / Factor.Force(forceUnit)
        Return forceFactor / (Factor.Length(xApplication.ObjectModel.DatabaseUnits.Length) / Factor.Length(lengthUnit)) ^ 3
    End Function

    ''' <summary>
    ''' Replaces every digit 2 to 6 with its superscript character, wherever it stands, so "kN-m2"
    ''' becomes "kN-m²". The digits 0, 1, 7, 8 and 9 are left as they are. It is meant for the plain
    ''' exponents that UnitsItemName appends.
    ''' </summary>
    Public Shared Function SetUnitNameSuperscripts(ByVal unitName As String) As String

        Dim tempString As New System.Text.StringBuilder
        Dim tempChar As String
        Dim i As Integer

        For i = 1 To unitName.Length
            tempChar = unitName.Substring(i - 1, 1)
            Select Case tempChar
                Case "2"
                    tempString.Append("²"c)
                Case "3"
                    tempString.Append("³"c)
                Case "4"
                    tempString.Append("⁴"c)
                Case "5"
                    tempString.Append("⁵"c)
                Case "6"
                    tempString.Append("⁶"c)
                Case Else
                    tempString.Append(tempChar)
            End Select
        Next

        Return tempString.ToString


    End Function
    ''' <summary>
    ''' Inverse of SetUnitNameSuperscripts: superscripts 2 to 6 go back to plain digits, and every
    ''' other character is copied unchanged.
    ''' </summary>
    Public Shared Function RemoveUnitNameSuperscripts(ByVal unitName As String) As String

        Dim tempString As New System.Text.StringBuilder
        Dim tempChar As String
        Dim i As Integer

        For i = 1 To unitName.Length
            tempChar = unitName.Substring(i - 1, 1)
            Select Case tempChar
                Case "²"
                    tempString.Append("2")
                Case "³"
                    tempString.Append("3")
                Case "⁴"
                    tempString.Append("4")
                Case "⁵"
                    tempString.Append("5")
                Case "⁶"
                    tempString.Append("6")
                Case Else
                    tempString.Append(tempChar)
            End Select
        Next

        Return tempString.ToString

    End Function

    ''' <summary>
    ''' Classifies a unit set. Nothing, inch or ft length gives USCustomary whatever the force unit
    ''' is. Any other length unit with kgf or tonf force gives MetricMKS, and everything else gives
    ''' MetricSI, so mm with kN is MetricSI.
    ''' </summary>
    Public Shared Function GetDefaultUnitsSetType(ByVal units As cUnits) As eDefaultUnitsSetType
        If units Is Nothing Then
            Return eDefaultUnitsSetType.USCustomary
        End If
        Select Case units.Length
            Case eLength.inch, eLength.ft
                Return eDefaultUnitsSetType.USCustomary
            Case Else
                Select Case units.Force
                    Case eForce.kgf, eForce.tonf
                        Return eDefaultUnitsSetType.MetricMKS
                    Case Else
                        Return eDefaultUnitsSetType.MetricSI
                End Select
        End Select
    End Function


#End Region

#Region " cModelBase Implementation "

    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As cModelBase.eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        MyBase.SetAttributes(PropertyName, setAttributesFor)
    End Sub

    ''' <summary>
    ''' Defers entirely to the base, passing Nothing in place of oldValue.
    ''' </summary>
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional oldValue As Object = Nothing)
        MyBase.UpdateValues(PropertyName, Nothing)

    End Sub

    ''' <summary>
    ''' Takes the base conversion first and replaces it only for the SpecialUnitName property,
    ''' matched case-insensitively.
    ''' </summary>
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, _
       ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As eType = Nothing) As Object
        ConvertTo = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
        Dim LengthSpecial As Integer
        Dim SpecialUnitNames() As String = Nothing
        Dim SpecialUnitCount As Integer
        If StrComp("SpecialUnitName", PropertyName, vbTextCompare) = 0 Then
            LengthSpecial = CInt(PropertyValue)
            If LengthSpecial = 0 Then
                ConvertTo = ""
            Else
                ' The names array is 1-based, so an index from 1 to the count maps straight to a
                ' name. Index 0, or an index above the count, gives empty text.
                GetSpecialUnitsNames(SpecialUnitCount, SpecialUnitNames)
                If LengthSpecial <= SpecialUnitCount Then
                    ConvertTo = SpecialUnitNames(LengthSpecial)
                Else
                    ConvertTo = ""
                End If
            End If
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Inverse of ConvertTo for SpecialUnitName. The trimmed text is matched case-insensitively
    ''' against the 1-based names; the first match gives its index. Blank or unmatched text gives 0,
    ''' which ConvertTo shows as empty.
    ''' </summary>
    Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional MyUnitsType As eType = Nothing, _
                                         Optional MyEnumType As Type = Nothing) As Object
        ConvertFrom = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
        Dim LengthSpecial As Integer
        Dim SpecialUnitName As String
        Dim SpecialUnitNames() As String = Nothing
        Dim SpecialUnitCount As Integer
        Dim iPos As Integer
        If StrComp("SpecialUnitName", PropertyName, vbTextCompare) = 0 Then
            LengthSpecial = 0
            SpecialUnitName = Trim(CStr(Value))
            If SpecialUnitName <> "" Then
                GetSpecialUnitsNames(SpecialUnitCount, SpecialUnitNames)
                For iPos = 1 To SpecialUnitCount
                    If StrComp(SpecialUnitName, SpecialUnitNames(iPos), vbTextCompare) = 0 Then
                        LengthSpecial = iPos
                        Exit For
                    End If
                Next
            End If
            ConvertFrom = LengthSpecial
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Lets the base fill the list, then replaces it for the unit and special-name properties
    ''' handled here.
    ''' </summary>
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)

        Dim iCounter As Integer
        Dim SpecialUnitNames() As String = Nothing
        Dim SpecialUnitCount As Integer
        If StrComp("Length", PropertyName, vbTextCompare) = 0 Then
            '  "Length"
            Dim LengthList(0) As String
            ' A one-element array holding the NotApplicable description is handed to the enum
            ' filler along with the enum type. The Force and Temperature branches do the same.
            LengthList(0) = cEnumTypeConverter.GetEnumDescription(eLength.NotApplicable, False)
            cComboBoxConverter.FillDescriptionListFromEnum(GetType(eLength), LengthList, DescriptionList)
            Exit Sub
        ElseIf StrComp("Force", PropertyName, vbTextCompare) = 0 Then
            '  "Force"
            Dim ForceList(0) As String
            ForceList(0) = cEnumTypeConverter.GetEnumDescription(eForce.NotApplicable, False)
            cComboBoxConverter.FillDescriptionListFromEnum(GetType(eForce), ForceList, DescriptionList)
            Exit Sub
        ElseIf StrComp("Temperature", PropertyName, vbTextCompare) = 0 Then
            '  "Temperature"
            Dim TemperatureList(0) As String
            TemperatureList(0) = cEnumTypeConverter.GetEnumDescription(eTemperature.NotApplicable, False)
            cComboBoxConverter.FillDescriptionListFromEnum(GetType(eTemperature), TemperatureList, DescriptionList)
            Exit Sub
        ElseIf StrComp("eLengthSpecial", PropertyName, vbTextCompare) = 0 Then
            Dim enumType As Type = GetType(eLengthSpecial)
            Dim EnumList() As String = Nothing
            ' No extra list is passed here, so the filler receives Nothing for it.
            cComboBoxConverter.FillDescriptionListFromEnum(enumType, EnumList, DescriptionList)
            Exit Sub
        ElseIf StrComp("SpecialUnitName", PropertyName, vbTextCompare) = 0 Then
            ' The 1-based special names are copied into a 0-based list. When there are none, the
            ' list has one element that is left as Nothing.
            GetSpecialUnitsNames(SpecialUnitCount, SpecialUnitNames)
            If SpecialUnitCount = 0 Then
                ReDim DescriptionList(0)
            Else
                ReDim DescriptionList(SpecialUnitCount - 1)
                For iCounter = 1 To SpecialUnitCount
                    DescriptionList(iCounter - 1) = SpecialUnitNames(iCounter)
                Next
            End If
            Exit Sub
        End If
    End Sub

#End Region

    Partial Public Class UnitsItemName

        ''' <summary>
        ''' Unit label builders. Powers are written as plain trailing digits, which
        ''' SetUnitNameSuperscripts can later turn into superscripts.
        ''' </summary>
        Public Shared Function Length(ByVal MyLengthUnit As eLength) As String
            Return cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False)
        End Function

        Public Shared Function Length2(ByVal MyLengthUnit As eLength) As String
            Return cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "2"
        End Function

        Public Shared Function Length3(ByVal MyLengthUnit As eLength) As String
            Return cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "3"
        End Function

        Public Shared Function Length4(ByVal MyLengthUnit As eLength) As String
            Return cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "4"
        End Function

        Public Shared Function Length5(ByVal MyLengthUnit As eLength) As String
            Return cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "5"
        End Function

        Public Shared Function Length6(ByVal MyLengthUnit As eLength) As String
            Return cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "6"
        End Function

        Public Shared Function Force(ByVal MyForceUnit As eForce) As String
            Return cEnumTypeConverter.GetEnumDescription(MyForceUnit, False)
        End Function

        ''' <summary>
        ''' Only ft with lb or kip and special index 1 has a short name, "plf" or "klf". Any other
        ''' combination, or index 0, gives the force description, a slash and the length
        ''' description.
        ''' </summary>
        Public Shared Function FOverL(ByVal MyLengthUnit As eLength, ByVal MyForceUnit As eForce, Optional ByVal SpecialUnitName As Integer = 0) As String
            Dim UnitsName As String = ""

            If SpecialUnitName > 0 Then
                Select Case MyLengthUnit
                    Case eLength.ft
                        Select Case MyForceUnit
                            Case eForce.lb
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "plf"
                                End Select
                            Case eForce.kip
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "klf"
                                End Select
                        End Select
                End Select
            End If

            If UnitsName = "" Then
                UnitsName = cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) & "/" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False)
            End If

            Return UnitsName

        End Function

        ''' <summary>
        ''' Special index 1 gives psi and psf for lb, ksi and ksf for kip, MPa and Pa for N with mm
        ''' and m, and kPa for kN with m. Every other combination, including N with cm, falls
        ''' through to force/length with a plain "2".
        ''' </summary>
        Public Shared Function FOverL2(ByVal MyLengthUnit As eLength, ByVal MyForceUnit As eForce, Optional ByVal SpecialUnitName As Integer = 0) As String
            Dim UnitsName As String = ""

            If SpecialUnitName > 0 Then
                Select Case MyForceUnit
                    Case eForce.lb
                        Select Case MyLengthUnit
                            Case eLength.inch
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "psi"
                                End Select
                            Case eLength.ft
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "psf"
                                End Select
                        End Select
                    Case eForce.kip
                        Select Case MyLengthUnit
                            Case eLength.inch
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "ksi"
                                End Select
                            Case eLength.ft
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "ksf"
                                End Select
                        End Select
                    Case eForce.N
                        Select Case MyLengthUnit
                            Case eLength.mm
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "MPa"
                                End Select
                            Case eLength.m
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "Pa"
                                End Select
                            ' This case sets no name, so N over cm always uses the generic label.
                            Case eLength.cm
                        End Select
                    Case eForce.kN
                        Select Case MyLengthUnit
                            Case eLength.m
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "kPa"
                                End Select
                        End Select
                End Select
            End If

            If UnitsName = "" Then
                Return cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) & "/" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "2"
            Else
                Return UnitsName
            End If

        End Function

        ''' <summary>
        ''' Force over length cubed, with no special names.
        ''' </summary>
        Public Shared Function FOverL3(ByVal MyLengthUnit As eLength, ByVal MyForceUnit As eForce) As String
            Return cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) & "/" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "3"
        End Function

        ''' <summary>
        ''' Force and length are joined by a hyphen, then a plain "2" is appended.
        ''' </summary>
        Public Shared Function FTimesL2(ByVal MyLengthUnit As eLength, ByVal MyForceUnit As eForce) As String
            Return cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) & "-" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "2"
        End Function

        ''' <summary>
        ''' Special index 1 with length m gives "J" for N and "kJ" for kN. Other combinations are
        ''' joined as force-length.
        ''' </summary>
        Public Shared Function Moment(ByVal MyLengthUnit As eLength, ByVal MyForceUnit As eForce, Optional ByVal SpecialUnitName As Integer = 0) As String
            Dim UnitsName As String = ""

            If SpecialUnitName > 0 Then
                Select Case MyLengthUnit
                    Case eLength.m
                        Select Case MyForceUnit
                            Case eForce.N
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "J"
                                End Select
                            Case eForce.kN
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "kJ"
                                End Select
                        End Select
                End Select
            End If

            If UnitsName = "" Then
                UnitsName = cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) & "-" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False)
            End If

            Return UnitsName

        End Function

        ''' <summary>
        ''' Moment per length, written with the length description twice, as force-length/length.
        ''' </summary>
        Public Shared Function MomentOverL(ByVal MyLengthUnit As eLength, ByVal MyForceUnit As eForce) As String
            Return cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) & "-" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "/" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False)
        End Function

        Public Shared Function Temp(ByVal MyTemperatureUnit As eTemperature) As String
            Return cEnumTypeConverter.GetEnumDescription(MyTemperatureUnit, False)
        End Function

        Public Shared Function TempOverL(ByVal MyLengthUnit As eLength, ByVal MyTemperatureUnit As eTemperature) As String
            Return cEnumTypeConverter.GetEnumDescription(MyTemperatureUnit, False) & "/" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False)
        End Function

        ''' <summary>
        ''' SpecialUnitName is not read here: m with N always gives "kg", and m with kN gives "ton".
        ''' Any other pair is written as force-s2/length.
        ''' </summary>
        Public Shared Function Mass(ByVal MyLengthUnit As eLength, ByVal MyForceUnit As eForce, _
                                    Optional ByVal SpecialUnitName As Integer = 0) As String
            Dim UnitsName As String = ""

            Select Case MyLengthUnit
                Case eLength.m
                    Select Case MyForceUnit
                        Case eForce.N
                            UnitsName = "kg"
                        Case eForce.kN
                            UnitsName = "ton"
                    End Select
            End Select


            If UnitsName = "" Then
                Return cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) & "-s2/" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False)
            Else
                Return UnitsName
            End If

        End Function

        ''' <summary>
        ''' Only special index 1 with m and N gives "kg/m". Everything else is written as
        ''' force-s2/length with a plain "2".
        ''' </summary>
        Public Shared Function MassOverL(ByVal MyLengthUnit As eLength, ByVal MyForceUnit As eForce, _
                                         Optional ByVal SpecialUnitName As Integer = 0) As String
            Dim UnitsName As String = ""

            If SpecialUnitName > 0 Then
                Select Case MyLengthUnit
                    Case eLength.m
                        Select Case MyForceUnit
                            Case eForce.N
                                Select Case SpecialUnitName
                                    Case 1
                                        UnitsName = "kg/m"
                                End Select
                        End Select
                End Select
            End If

            If UnitsName = "" Then
                Return cEnumTypeConverter.GetEnumDescription(MyForceUnit, False) & "-s2/" & cEnumTypeConverter.GetEnumDescription(MyLengthUnit, False) & "2"
            Else
                Return UnitsName
            End If

        End Function

    End Class

End Class
