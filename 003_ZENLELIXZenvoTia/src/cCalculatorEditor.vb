' Edits a numeric property in a modal calculator and checks the result against the property's unit
' limits. EditValue first reduces the incoming value to a plain number: it unwraps cDesignDouble
' or cDesignInteger, or falls back to a sibling property or 0. It then reads the unit type and the
' bounds from the first cUnitAttribute. The number goes to the calculator through the shared
' xApplication.Calculator.Settings, and the answer is read back from the same settings once
' ShowCalculator returns. The shared fFormBaseZero.FormCancelled flag decides whether that answer
' is used.
Option Strict Off
Option Explicit On
Option Compare Text
Imports System.Drawing.Design
Imports System.ComponentModel

Public Class cCalculatorEditor
    Inherits UITypeEditor
    Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, ByVal value As Object) As Object
        Dim ReturnObject As Object
        ' CurrentObject keeps the original object, which may be a wrapper, so SpecifiedValue can
        ' be written back into that same instance at the end; value is overwritten with the plain
        ' number.
        Dim CurrentObject = value
        Dim MaximumValue, MinimumValue As Double
        Dim MaximumValueCheck As ZenvoTia.cUnitAttribute.eCheckMax
        Dim MinimumValueCheck As ZenvoTia.cUnitAttribute.eCheckMin
        Dim CheckProp As String
        Dim UnitType As cDisplayUnit.eType
        If TypeOf value Is ZenvoTia.cDesignDouble Then
            value = CType(value, ZenvoTia.cDesignDouble).SpecifiedValue
        ElseIf TypeOf value Is ZenvoTia.cDesignInteger Then
            value = CType(value, ZenvoTia.cDesignInteger).SpecifiedValue
        End If
        ' With no specified value, the number is read from the sibling property named without
        ' the ZenleLixTextSpecified_NoTranslation suffix. For example, "Length" plus the suffix
        ' reads "Length". Nothing becomes 0.
        If value Is Nothing Then
            ' Only the wrapper types get the sibling-property lookup; a Nothing of any other kind
            ' becomes 0 at once.
            If TypeOf CurrentObject Is ZenvoTia.cDesignDouble OrElse TypeOf CurrentObject Is ZenvoTia.cDesignInteger Then
                If Not context Is Nothing AndAlso Not context.Instance Is Nothing Then
                    If context.PropertyDescriptor.Name.EndsWith(ZenvoTia.xApplication.ZenleLixTextSpecified_NoTranslation) Then
                        'Then we have to manufacture the current value of the number, but only if the property is not a bool or text.
                        CheckProp = context.PropertyDescriptor.Name.Substring(0, (context.PropertyDescriptor.Name.Length - ZenvoTia.xApplication.ZenleLixTextSpecified_NoTranslation.Length))
                        value = context.Instance.GetType().GetProperty(CheckProp).GetValue(context.Instance, Nothing)
                        If value Is Nothing Then value = 0
                    End If
                End If
            Else
                value = 0
            End If
        End If

        ' A string with no context is returned as it is, before anything below reads
        ' context.PropertyDescriptor.
        If TypeOf value Is String AndAlso context Is Nothing Then
            Return value
        End If

        'This code works for cDesignDouble and cDesignInteger
        For Each attribute As Attribute In context.PropertyDescriptor.Attributes
            If TypeOf attribute Is ZenvoTia.cUnitAttribute Then
                With CType(attribute, ZenvoTia.cUnitAttribute)
                    UnitType = .CurrentUnitsType
                    MinimumValueCheck = .MinimumValueCheck
                    MinimumValue = .MinimumValue
                    MaximumValueCheck = .MaximumValueCheck
                    MaximumValue = .MaximumValue
                End With
                Exit For
            End If
        Next
        ' Text unit types skip the calculator and return the value unchanged.
        If cDisplayUnit.UnitsTypeIsText(UnitType) = True Then Return value

        ' When the caller is the property grid's own entry, the stored number is converted to
        ' display units before the calculator shows it. Other callers pass the number straight
        ' through. With Option Compare Text, StrComp matches the type name without regard to case.
        If StrComp(context.GetType.ToString(), "System.Windows.Forms.PropertyGridInternal.PropertyDescriptorGridEntry") = 0 Then
            ZenvoTia.xApplication.Calculator.Settings.CalculatorInput = xMath.CDblX(ZenvoTia.cDisplayUnit.GetDisplayValue(xMath.CDblX(CStr(value)), UnitType))
        Else
            ZenvoTia.xApplication.Calculator.Settings.CalculatorInput = xMath.CDblX(CStr(value))
        End If
        ZenvoTia.xApplication.Calculator.Settings.CalculatorUnitType = UnitType
        ' ShowCalculator reads CalculatorInput and CalculatorUnitType, so both must be set before
        ' this call.
        ZenvoTia.xApplication.Calculator.ShowCalculator()
        ' On cancel, CurrentObject is returned untouched, so the property keeps its old value.
        If fFormBaseZero.FormCancelled = False Then
            'We are responsible for validating all the parameters desired. Here they are:
            If UnitType = cDisplayUnit.eType.UnitlessInteger Then
                ReturnObject = xMath.CLngX(ZenvoTia.xApplication.Calculator.Settings.CalculatorResult)
            Else
                ReturnObject = xMath.CDblX(ZenvoTia.xApplication.Calculator.Settings.CalculatorResult)
            End If
            ' Example: with MinimumValue 0, CanNotBeLessThan accepts 0 but
            ' CanNotBeLessThanOrEqualTo rejects it and accepts 0.001. A rejection shows a message
            ' and returns the property's current value read through the descriptor, so nothing
            ' changes.
            Select Case MinimumValueCheck
                Case ZenvoTia.cUnitAttribute.eCheckMin.None
                    'skip this
                Case ZenvoTia.cUnitAttribute.eCheckMin.CanNotBeLessThan
                    If xMath.CDblX(CStr(ReturnObject)) < MinimumValue Then
                        ZenvoTia.cPgmMsgBox.Display("Value must be greater than or equal to" & Space(1) & MinimumValue & "!  Value" & Space(1) & CStr(ReturnObject) & Space(1) & "was ignored.", MsgBoxStyle.Exclamation, "", False)
                        Return context.PropertyDescriptor.GetValue(context.Instance)
                    End If
                Case ZenvoTia.cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo
                    If xMath.CDblX(CStr(ReturnObject)) <= MinimumValue Then
                        ZenvoTia.cPgmMsgBox.Display("Value must be greater than" & Space(1) & MinimumValue & "!  Value" & Space(1) & CStr(ReturnObject) & Space(1) & "was ignored.", MsgBoxStyle.Exclamation, "", False)
                        Return context.PropertyDescriptor.GetValue(context.Instance)
                    End If
            End Select
            ' Same scheme for the upper bound: with MaximumValue 100, CanNotBeGreaterThan accepts
            ' 100 and CanNotBeGreaterThanOrEqualTo rejects it.
            Select Case MaximumValueCheck
                Case ZenvoTia.cUnitAttribute.eCheckMax.None
                    'skip this
                Case ZenvoTia.cUnitAttribute.eCheckMax.CanNotBeGreaterThan
                    If xMath.CDblX(CStr(ReturnObject)) > MaximumValue Then
                        ZenvoTia.cPgmMsgBox.Display("Value must be less than or equal to" & Space(1) & MaximumValue & "!  Value" & Space(1) & CStr(ReturnObject) & Space(1) & "was ignored.", MsgBoxStyle.Exclamation, "", False)
                        Return context.PropertyDescriptor.GetValue(context.Instance)
                    End If
                Case ZenvoTia.cUnitAttribute.eCheckMax.CanNotBeGreaterThanOrEqualTo
                    If xMath.CDblX(CStr(ReturnObject)) >= MaximumValue Then
                        ZenvoTia.cPgmMsgBox.Display("Value must be less than" & Space(1) & MaximumValue & "!  Value" & Space(1) & CStr(ReturnObject) & Space(1) & "was ignored.", MsgBoxStyle.Exclamation, "", False)
                        Return context.PropertyDescriptor.GetValue(context.Instance)
                    End If
            End Select
            ' At this point, the minimum and maximum are OK, so return the new value.
            If CInt(UnitType) = CInt(cDisplayUnit.eType.UnitlessInteger) Then
                Dim j As Integer = xMath.SetDoubleToInt32(xMath.CDblX(ZenvoTia.xApplication.Calculator.Settings.CalculatorResult))
                ZenvoTia.xApplication.Calculator.Settings.CalculatorResult = CStr(j)
                ' A wrapper is updated in place and the same reference is returned. Any other
                ' value is replaced by a plain Long.
                If TypeOf CurrentObject Is ZenvoTia.cDesignInteger Then
                    CType(CurrentObject, ZenvoTia.cDesignInteger).SpecifiedValue = xMath.CLngX(ZenvoTia.xApplication.Calculator.Settings.CalculatorResult)
                Else
                    CurrentObject = xMath.CLngX(ZenvoTia.xApplication.Calculator.Settings.CalculatorResult)
                End If
            Else
                ' On the double path, a cDesignDouble has its SpecifiedValue set in place, and any
                ' other value is replaced by a plain Double.
                If TypeOf CurrentObject Is ZenvoTia.cDesignDouble Then
                    CType(CurrentObject, ZenvoTia.cDesignDouble).SpecifiedValue = xMath.CDblX(ZenvoTia.xApplication.Calculator.Settings.CalculatorResult)
                Else
                    CurrentObject = xMath.CDblX(ZenvoTia.xApplication.Calculator.Settings.CalculatorResult)
                End If
            End If
        End If
        Return CurrentObject
    End Function
End Class
