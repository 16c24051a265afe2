' Converts between text typed into a property grid cell and numeric property values, checking the
' text against the range rules in the property's cUnitAttribute. ConvertFrom reads that attribute
' through the context's property descriptor and returns text-unit values unchanged. Otherwise it
' checks the string with cDisplayUnit.CheckNum and then the minimum and maximum rules. On any
' rejection it posts a message to the owning cZenleLixPropertyGridBase and returns the property's
' current value, so the edit has no effect. ConvertTo formats Double and Integer values through
' cDisplayUnit.GetDisplayValue. When no context is given, both directions skip the attribute and
' convert directly.
Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' The context must expose a PropertyDescriptor and an Instance whenever it is not Nothing, since
''' both directions read them without checking.
''' </summary>
Public Class cDataGridViewConverter
    Inherits TypeConverter

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
        ' A Static local in an instance method lives for the life of this converter instance. It
        ' flips on every rejection, so the message is posted on the first, third, fifth rejection
        ' and so on, and skipped on the ones in between.
        Static guard As Boolean

        If TypeOf value Is String Then
            ' Without a context there is no attribute to read, so the text is converted by CDblX
            ' with no range checks.
            If context Is Nothing Then
                Return CDblX(CStr(value))
            End If

            'Need to set the current units type and min max for the following code
            Dim unitsType As cDisplayUnit.eType
            ' If the property has no cUnitAttribute, these keep their type defaults and the checks
            ' below run against those defaults.
            Dim minCheck As cUnitAttribute.eCheckMin
            Dim minValue As Double
            Dim maxCheck As cUnitAttribute.eCheckMax
            Dim maxValue As Double
            Dim currentUnitsScaleFactor As Double

            Dim MyAttribute As System.Attribute

            For Each MyAttribute In context.PropertyDescriptor.Attributes
                If TypeOf MyAttribute Is cUnitAttribute Then 'Units Attribute
                    Dim unitsAttribute As cUnitAttribute = CType(MyAttribute, cUnitAttribute)
                    unitsType = unitsAttribute.CurrentUnitsType
                    minCheck = unitsAttribute.MinimumValueCheck
                    minValue = unitsAttribute.MinimumValue
                    maxCheck = unitsAttribute.MaximumValueCheck
                    maxValue = unitsAttribute.MaximumValue

                    Exit For    'there is only one instance of a cUnitsAttribute attribute
                End If
            Next

            ' Text-unit properties bypass every numeric check and receive the string exactly as
            ' typed.
            If cDisplayUnit.UnitsTypeIsText(unitsType) Then
                Return value
            End If

            Dim v As Object
            Dim s As String
            Try
                s = CType(value, String)
            Catch ex As Exception
                Throw New ArgumentException("Can not convert '" + value.ToString + "' to a string")
            End Try


            If Not IsNothing(s) Then
                'Check the value for valid input
                Dim bln As Boolean
                ' The integer flag for CheckNum is True only for UnitlessInteger properties.
                bln = (unitsType = cDisplayUnit.eType.UnitlessInteger)

                If Not cDisplayUnit.CheckNum(s, bln, False) Then
                    guard = Not guard
                    If guard Then
                        Dim myGrid As cZenleLixPropertyGridBase
                        myGrid = TryCast(cReflectionHelper.GetOwnerGrid(context), cZenleLixPropertyGridBase)
                        If Not myGrid Is Nothing Then
                            myGrid.ValidationErrorMessage = s & Space(1) & GT("is an illegal value!") & Space(1) & GT("Value was ignored.")
                        End If
                    End If
                    ' Returning the property's current value leaves the grid showing the old
                    ' value, so a rejected edit does not raise an error.
                    Return context.PropertyDescriptor.GetValue(context.Instance)
                End If

                ' Integer units go through CInt and all other units through CDbl. The range checks
                ' below compare either result as a Double.
                If unitsType = cDisplayUnit.eType.UnitlessInteger Then
                    v = CInt(s)
                Else
                    v = CDbl(s)
                End If

                Select Case minCheck
                    ' The bound itself is rejected. With minValue 0, "0" is refused and "0.1" is
                    ' accepted.
                    Case cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo
                        If CDblX(CStr(v)) <= minValue Then
                            guard = Not guard
                            If guard Then
                                Dim myGrid As cZenleLixPropertyGridBase
                                myGrid = TryCast(cReflectionHelper.GetOwnerGrid(context), cZenleLixPropertyGridBase)
                                If Not myGrid Is Nothing Then
                                    myGrid.ValidationErrorMessage = GT("Value must be greater than") & Space(1) & CStr(minValue) & "!" & Space(1) & GT("Value") & Space(1) & CStr(v) & Space(1) & GT("was ignored.")
                                End If
                            End If
                            Return context.PropertyDescriptor.GetValue(context.Instance)
                        End If
                    ' The bound itself is allowed. With minValue 0, "0" is accepted and "-1" is
                    ' refused.
                    Case cUnitAttribute.eCheckMin.CanNotBeLessThan
                        If CDblX(CStr(v)) < minValue Then
                            guard = Not guard
                            If guard Then
                                Dim myGrid As cZenleLixPropertyGridBase
                                myGrid = TryCast(cReflectionHelper.GetOwnerGrid(context), cZenleLixPropertyGridBase)
                                If Not myGrid Is Nothing Then
                                    myGrid.ValidationErrorMessage = GT("Value must be greater than or equal to") & Space(1) & CStr(minValue) & "!" & Space(1) & GT("Value") & Space(1) & CStr(v) & Space(1) & GT("was ignored.")
                                End If
                            End If
                            Return context.PropertyDescriptor.GetValue(context.Instance)
                        End If
                End Select

                Select Case maxCheck
                    ' Exclusive maximum. With maxValue 100, "100" is refused and "99.9" is
                    ' accepted.
                    Case cUnitAttribute.eCheckMax.CanNotBeGreaterThanOrEqualTo
                        If CDblX(CStr(v)) >= maxValue Then
                            guard = Not guard
                            If guard Then
                                Dim myGrid As cZenleLixPropertyGridBase
                                myGrid = TryCast(cReflectionHelper.GetOwnerGrid(context), cZenleLixPropertyGridBase)
                                If Not myGrid Is Nothing Then
                                    myGrid.ValidationErrorMessage = GT("Value must be less than") & Space(1) & CStr(maxValue) & "!" & Space(1) & GT("Value") & Space(1) & CStr(v) & Space(1) & GT("was ignored.")
                                End If
                            End If
                            Return context.PropertyDescriptor.GetValue(context.Instance)
                        End If
                    ' Inclusive maximum. With maxValue 100, "100" is accepted and "100.1" is
                    ' refused.
                    Case cUnitAttribute.eCheckMax.CanNotBeGreaterThan
                        If CDblX(CStr(v)) > maxValue Then
                            guard = Not guard
                            If guard Then
                                Dim myGrid As cZenleLixPropertyGridBase
                                myGrid = TryCast(cReflectionHelper.GetOwnerGrid(context), cZenleLixPropertyGridBase)
                                If Not myGrid Is Nothing Then
                                    myGrid.ValidationErrorMessage = GT("Value must be less than or equal to") & Space(1) & CStr(maxValue) & "!" & Space(1) & GT("Value") & Space(1) & CStr(v) & Space(1) & GT("was ignored.")
                                End If
                            End If
                            Return context.PropertyDescriptor.GetValue(context.Instance)
                        End If
                End Select

                ' A scale factor of zero or less is replaced by 1, so the returned value is never
                ' zeroed or sign-flipped by the multiplication.
                If currentUnitsScaleFactor <= 0 Then
                    currentUnitsScaleFactor = 1
                End If

                If unitsType = cDisplayUnit.eType.UnitlessInteger Then
                    ' Integer units are returned through CLngX, and all other units as a Double
                    ' from CDblX. The scale factor is applied in both cases.
                    Return CLngX(CStr(CLngX(s) * currentUnitsScaleFactor))
                Else
                    Return CDblX(s) * currentUnitsScaleFactor
                End If
            End If
        End If
        ' Non-string input reaches the base TypeConverter, which throws NotSupportedException for
        ' types it cannot handle.
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If context Is Nothing Then
            ' Without a context, the value is converted with a plain CType to String.
            Return CType(value, String)
        End If

        Dim unitsType As cDisplayUnit.eType
        Dim minCheck As cUnitAttribute.eCheckMin
        Dim minValue As Double
        Dim maxCheck As cUnitAttribute.eCheckMax
        Dim maxValue As Double

        Dim MyAttribute As System.Attribute
        For Each MyAttribute In context.PropertyDescriptor.Attributes
            If TypeOf MyAttribute Is cUnitAttribute Then 'Units Attribute
                Dim unitsAttribute As cUnitAttribute = CType(MyAttribute, cUnitAttribute)
                unitsType = unitsAttribute.CurrentUnitsType
                minCheck = unitsAttribute.MinimumValueCheck
                minValue = unitsAttribute.MinimumValue
                maxCheck = unitsAttribute.MaximumValueCheck
                maxValue = unitsAttribute.MaximumValue

                Exit For    'there is only one instance of a cUnitsAttribute attribute
            End If
        Next

        ' Text unit types return the value unchanged, before any formatting.
        If cDisplayUnit.UnitsTypeIsText(unitsType) Then
            Return value
        End If

        ' Doubles and Integers headed for a string are both formatted by GetDisplayValue as
        ' Double, using the unit type read above.
        If destinationType Is GetType(String) AndAlso TypeOf value Is Double Then
            Return cDisplayUnit.GetDisplayValue(CDbl(value), unitsType)
        End If

        If destinationType Is GetType(String) AndAlso TypeOf value Is Integer Then
            Return cDisplayUnit.GetDisplayValue(CDbl(value), unitsType)
        End If

        ' Other value types or destinations go to the base converter.
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, destinationType As Type) As Boolean
        ' Or evaluates all three tests; the result is True if any destination matches.
        If destinationType Is GetType(Double) Or destinationType Is GetType(Integer) Or destinationType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

End Class
