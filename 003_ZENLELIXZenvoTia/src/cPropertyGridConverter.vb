Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Type converter for unit-bearing properties in the property grid. Values are shown with their
''' display units, and typed text is checked against the property's cUnitAttribute bounds before
''' being scaled by the unit factor.
''' </summary>
Public Class cPropertyGridConverter
    Inherits TypeConverter

    '******************************************************************************
    '*
    '*  FUNCTION:      ConvertToString
    '*
    '******************************************************************************
    Function ConvertToString(ByVal value As Object) As String

        Return CStr(value)

    End Function
    '******************************************************************************
    '*
    '*  FUNCTION:      ConvertFromString
    '*
    '******************************************************************************
    Function ConvertFromString(ByVal text As String) As Object

        Return text

    End Function
    '******************************************************************************
    '*
    '*  FUNCTION:      CanConvertFrom
    '*
    '******************************************************************************
    Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean

        ' Accepting String lets the grid pass typed text to ConvertFrom; every other source type
        ' is left to the base class.
        If sourceType Is GetType(System.String) Then Return True

        Return MyBase.CanConvertFrom(context, sourceType)

    End Function

    '******************************************************************************
    '*
    '*  FUNCTION:      ConvertFrom
    '*
    '******************************************************************************
    Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object

        Dim rangeErrorOccurred, ok As Boolean
        ' Without a context there is no PropertyDescriptor to read the unit attribute from.
        If context Is Nothing Then Return MyBase.ConvertFrom(context, culture, value)
        ' The TryCast yields Nothing when the owner is not a cZenleLixPropertyGridBase, and the
        ' shared overload then skips its messages.
        Dim ownerGrid As cZenleLixPropertyGridBase = TryCast(cReflectionHelper.GetOwnerGrid(context), cZenleLixPropertyGridBase)

        ' Messages are requested here because this path runs on user edits, but they appear only
        ' when an owner grid was found.
        Dim result As Object = ConvertFrom(ownerGrid, context.PropertyDescriptor, context.Instance, value, True, rangeErrorOccurred, ok)
        ' ok is False only when the text was not handled, so the base class decides, and it
        ' normally raises NotSupportedException.
        If ok Then Return result

        Return MyBase.ConvertFrom(context, culture, value)

    End Function

    '******************************************************************************
    '*
    '*  FUNCTION:      ConvertTo
    '*
    '******************************************************************************
    Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

        Dim unitType As cDisplayUnit.eType

        ' Double and Int32 are converted directly, matching what CanConvertTo reports.
        If (destinationType Is GetType(System.Double) Or destinationType Is GetType(System.Int32)) AndAlso TypeOf value Is IConvertible Then
            Return Convert.ChangeType(value, destinationType, culture)
        End If

        '** Check to see if there's no context; if so, bail
        If ((context Is Nothing)) Then
            ' Without a context there is no PropertyDescriptor to read the unit attribute from.
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If

        '** Get the Display Units Attribute - should exist for all UNIT properties
        For Each attr As System.Attribute In context.PropertyDescriptor.Attributes
            ' Only the first cUnitAttribute counts. If there is none, unitType keeps its default
            ' value.
            If TypeOf attr Is cUnitAttribute Then
                Dim unitAttribute As cUnitAttribute = CType(attr, cUnitAttribute)
                unitType = unitAttribute.CurrentUnitsType
                Dim minCheck As cUnitAttribute.eCheckMin = unitAttribute.MinimumValueCheck
                Dim minimum As Double = unitAttribute.MinimumValue
                Dim maxCheck As cUnitAttribute.eCheckMax = unitAttribute.MaximumValueCheck
                Dim maximumValue As Double = unitAttribute.MaximumValue
                Exit For
            End If
        Next

        '** Just return text unedited for text properties
        If cDisplayUnit.UnitsTypeIsText(unitType) Then Return value

        '** Add the units string for units types
        If destinationType Is GetType(System.String) AndAlso TypeOf value Is System.Double Then
            Return cDisplayUnit.GetDisplayValue(CDbl(value), unitType)
        End If

        If destinationType Is GetType(System.String) AndAlso TypeOf value Is System.Int32 Then
            ' An Int32 is widened to Double so it is formatted the same way as a Double.
            Return cDisplayUnit.GetDisplayValue(CDbl(value), unitType)
        End If

        '** Call the base class's conversion method
        Return MyBase.ConvertTo(context, culture, value, destinationType)

    End Function

    '******************************************************************************
    '*
    '*  FUNCTION:      CanConvertTo
    '*
    '******************************************************************************
    Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean

        ' Double and Int32 are reported as convertible without looking at the context.
        If destinationType Is GetType(System.Double) Or destinationType Is GetType(System.Int32) Then Return True

        Return MyBase.CanConvertTo(context, destinationType)

    End Function

    '******************************************************************************
    '*
    '*  FUNCTION:      ConvertFrom
    '*
    '******************************************************************************
    Public Shared Overloads Function ConvertFrom(ByVal ownerGrid As cZenleLixPropertyGridBase, ByVal propertyDescriptor As System.ComponentModel.PropertyDescriptor, ByVal instance As Object, ByVal value As Object, ByVal displayMessages As Boolean, ByRef rangeErrorOccurred As Boolean, ByRef ok As Boolean) As Object

        ' ok is False when the value was not handled: it was not a string, a descriptor or
        ' instance was missing, or CStr gave Nothing. rangeErrorOccurred is True when a min or max
        ' bound rejected the entry. Every rejection returns the property's current value, so the
        ' old value stays in place.
        Dim strValue As String
        Dim result As Object
        Dim testvalue As Object
        Dim valueAsString As String
        Dim unitType As cDisplayUnit.eType
        Dim minimum As Double
        Dim maximumValue As Double
        Dim conversionFactor As Double
        Dim integers As Boolean
        Dim maxCheck As cUnitAttribute.eCheckMax
        Dim minCheck As cUnitAttribute.eCheckMin
        Dim unitAttribute As System.Attribute
        Dim unitAttributeX As cUnitAttribute
        Dim enumerator As System.Collections.IEnumerator

        '** Initialization
        ok = True
        ' Both ByRef flags are reset on every call, so they describe only this call.
        rangeErrorOccurred = False

        '** Check to make sure we are really converting from a string
        If TypeOf value Is String Then

            '** Check to make sure we got a valid ProperyDescriptor and instance.  Property Grid will not always
            '** provide a value.  When a number is entered as a string, the instance is nor provided in all cases.
            If ((propertyDescriptor Is Nothing) Or (instance Is Nothing)) Then
                ok = False
                Return Nothing
            End If

            '** Get the Display Units Attribute - should exist for all UNIT properties
            Try
                enumerator = propertyDescriptor.Attributes.GetEnumerator
                While enumerator.MoveNext
                    unitAttribute = CType(enumerator.Current, System.Attribute)
                    If TypeOf unitAttribute Is cUnitAttribute Then
                        unitAttributeX = CType(unitAttribute, cUnitAttribute)
                        unitType = unitAttributeX.CurrentUnitsType
                        minCheck = unitAttributeX.MinimumValueCheck
                        minimum = unitAttributeX.MinimumValue
                        maxCheck = unitAttributeX.MaximumValueCheck
                        maximumValue = unitAttributeX.MaximumValue
                        Exit While
                    End If
                End While
            Finally
                ' The Finally disposes the enumerator even if reading the attributes throws.
                If TypeOf enumerator Is System.IDisposable Then
                    TryCast(enumerator, System.IDisposable).Dispose()
                End If
            End Try

            ' Text unit types skip calculator setup, the numeric check and scaling, and the string
            ' is returned as typed.
            If cDisplayUnit.UnitsTypeIsText(unitType) Then Return value

            ' These shared calculator settings stay set to this property's unit type after the
            ' call returns.
            xApplication.Calculator.Settings.CalculatorUnitType = unitType
            xApplication.Calculator.Settings.DBInteractiveColumnUnits.Length = xApplication.ObjectModel.CurrentDisplayUnitSet(unitType).Length
            xApplication.Calculator.Settings.DBInteractiveColumnUnits.Force = xApplication.ObjectModel.CurrentDisplayUnitSet(unitType).Force
            xApplication.Calculator.Settings.DBInteractiveColumnUnits.Temperature = xApplication.ObjectModel.CurrentDisplayUnitSet(unitType).Temperature
            xApplication.Calculator.Settings.LengthUnitSpecial = xApplication.ObjectModel.CurrentDisplayUnitSet(unitType).LengthUnitSpecial

            '** Cast the value to a string for further processing
            Try
                strValue = CStr(value)
            Catch
                Throw New ArgumentException("Can not convert '" & value.ToString & "' to a string")
            End Try

            '** Check to make sure our value to a string succeeded
            If IsNothing(strValue) Then
                ok = False
                Return Nothing
            End If

            '** Allow an integer in a cell and have the calculator evaluate it as an integer.
            integers = (unitType = cDisplayUnit.eType.UnitlessInteger)

            '** This code is especially important as it checks for valid values for units types
            '** The result is a value converted to a double or an empty value when the value is not number
            If Not cDisplayUnit.CheckNum(strValue, integers, False) Then

                '** Don't display the message when the code calls this.  Only when the
                '** end user causes the problem.
                If displayMessages AndAlso ownerGrid IsNot Nothing Then
                    ' A non-numeric entry leaves rangeErrorOccurred False and ok True. Only the
                    ' min and max checks set the range flag.
                    ownerGrid.ValidationErrorMessage = strValue & Space(1) & cI18N.GT("is an illegal value!") & Space(1) & cI18N.GT("Value was ignored.")
                End If

                '** Leave the data in the display unit as the current value
                Return propertyDescriptor.GetValue(instance)

            Else

                '** If our value is an integer simply assign it since cachekeygen may
                '** try to then assign it back to an integer which will eliminate a
                '** site where a user may enter an integer as a single precision number
                '** then the program converts it to a double when it really needs to be
                '** an integer.  Alternately, analysis to compute the number of stations
                '** in a structure, for example, did not intergerize the number of cables
                '** in a tendon because they were entered as 3.5.  Allowing this
                '** situation to continue SHOULD only cause the program to blow up until
                '** we figure out a VERY clever way to rewrite the software such that if
                '** an integer is necessary, it is an integer.  I don't see such a
                '** solution at our current level of thought.
                If unitType = cDisplayUnit.eType.UnitlessInteger Then
                    ' CInt rounds a fractional string to the nearest even number: "2.5" gives 2
                    ' and "3.5" gives 4. A value outside the Int32 range throws OverflowException.
                    testvalue = CInt(strValue)
                Else
                    testvalue = CDbl(strValue)
                End If
            End If

            '** Verfy values entered in fields obey any range restrictions
            '** defined for them.
            Select Case minCheck
                Case cUnitAttribute.eCheckMin.None
                Case cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo
                    ' Bounds are compared against the entry in display units, before scaling. With
                    ' minimum 0, both 0 and any negative value are rejected.
                    valueAsString = CStr(testvalue)
                    If CDblX(valueAsString) <= minimum Then
                        If displayMessages AndAlso ownerGrid IsNot Nothing Then
                            ownerGrid.ValidationErrorMessage = cI18N.GT("Value must be greater than") & Space(1) & CStr(minimum) & "!" & Space(1) & cI18N.GT("Value") & Space(1) & CStr(testvalue) & Space(1) & cI18N.GT("was ignored.")
                        End If
                        rangeErrorOccurred = True
                        Return propertyDescriptor.GetValue(instance)
                    End If
                ' The minimum itself is accepted here: with minimum 0, an entry of 0 passes.
                Case cUnitAttribute.eCheckMin.CanNotBeLessThan
                    valueAsString = CStr(testvalue)
                    If CDblX(valueAsString) < minimum Then
                        If displayMessages AndAlso ownerGrid IsNot Nothing Then
                            ownerGrid.ValidationErrorMessage = cI18N.GT("Value must be greater than or equal to") & Space(1) & CStr(minimum) & "!" & Space(1) & cI18N.GT("Value") & Space(1) & CStr(testvalue) & Space(1) & cI18N.GT("was ignored.")
                        End If
                        rangeErrorOccurred = True
                        Return propertyDescriptor.GetValue(instance)
                    End If
            End Select

            '** Verfy values entered in fields obey any range restrictions
            '** defined for them.
            Select Case maxCheck
                Case cUnitAttribute.eCheckMax.None
                ' The maximum itself is rejected: with maximum 1, an entry of 1 fails.
                Case cUnitAttribute.eCheckMax.CanNotBeGreaterThanOrEqualTo
                    valueAsString = CStr(testvalue)
                    If CDblX(valueAsString) >= maximumValue Then
                        If displayMessages AndAlso ownerGrid IsNot Nothing Then
                            ownerGrid.ValidationErrorMessage = cI18N.GT("Value must be less than") & Space(1) & CStr(maximumValue) & "!" & Space(1) & cI18N.GT("Value") & Space(1) & CStr(testvalue) & Space(1) & cI18N.GT("was ignored.")
                        End If
                        rangeErrorOccurred = True
                        Return propertyDescriptor.GetValue(instance)
                    End If
                ' The maximum itself is accepted here.
                Case cUnitAttribute.eCheckMax.CanNotBeGreaterThan
                    valueAsString = CStr(testvalue)
                    If CDblX(valueAsString) > maximumValue Then
                        If displayMessages AndAlso ownerGrid IsNot Nothing Then
                            ownerGrid.ValidationErrorMessage = cI18N.GT("Value must be less than or equal to") & Space(1) & CStr(maximumValue) & "!" & Space(1) & cI18N.GT("Value") & Space(1) & CStr(testvalue) & Space(1) & cI18N.GT("was ignored.")
                        End If
                        rangeErrorOccurred = True
                        result = propertyDescriptor.GetValue(instance)
                        Return propertyDescriptor.GetValue(instance)
                    End If
            End Select

            Dim dictKey As String
            '** Scale the entered value by the inverse of the display unit's conversion factor.
            conversionFactor = (1 / xApplication.ObjectModel.CurrentDisplayUnitSet(unitType).ConversionFactor)
            If conversionFactor <= 0 Then conversionFactor = 1.0

            If unitType = cDisplayUnit.eType.UnitlessInteger Then
                '** handle the case where integer numbers given in the UI should be accepted...
                dictKey = CStr(CLngX(strValue) * conversionFactor)
                Return CLngX(dictKey)
            Else
                Return CDblX(strValue) * conversionFactor
            End If
        End If

        ' This is reached only when the value was not a string.
        ok = False
        Return Nothing

    End Function

End Class
