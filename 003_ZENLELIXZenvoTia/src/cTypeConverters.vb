' Supplies the TypeConverters a property grid uses to show and edit model properties.
' cGlobalConverter reads the first cUnitAttribute on the edited property to choose a display units
' type and optional minimum and maximum checks. On the way out it turns stored numbers into
' display text; on the way in it parses text, checks limits, multiplies by the reciprocal of the
' display unit's conversion factor, and returns the old property value when input is rejected. The
' two nullable subclasses let an empty entry clear a property and show a null value as "Program
' Determined". cListBoxConverter maps display strings to stored values through the shared
' fFormBase.ListBoxEditorDatas table, and cNameConverter keeps a name that is already used in the
' object's collection from being accepted.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.ComponentModel

''' <summary>
''' Unit-aware converter; a property without a cUnitAttribute is handled with the units type left at
''' its enum default.
''' </summary>
Public Class cGlobalConverter
  Inherits TypeConverter

  ''' <summary>
  ''' Shared by every converter instance for the whole session; each rejection flips it, so with
  ''' messages enabled the first rejection shows a message box, the second is silent, the third
  ''' shows again, and so on.
  ''' </summary>
  Private Shared WarningMessageDisplayedThisSession As Boolean

  ''' <summary>
  ''' Shadows only hides the base members for callers holding a cGlobalConverter reference; through
  ''' a TypeConverter reference the base versions run, and neither path applies any unit conversion.
  ''' </summary>
  Public Shadows Function ConvertToString(ByVal value As Object) As String
    Return CStr(value)
  End Function
  Public Shadows Function ConvertFromString(ByVal text As String) As Object
    Return text
  End Function

  Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
    ' convert only from string.
    If sourceType Is GetType(String) Then
      Return True
    End If
    Return MyBase.CanConvertFrom(context, sourceType)
  End Function 'CanConvertFrom

  ''' <summary>
  ''' Without a context there is no property to read units from, so the base converter handles it. A
  ''' rejected entry still comes back with ok True and the current property value, so the grid keeps
  ''' the old value instead of raising an error.
  ''' </summary>
  Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
    Dim tOk As Boolean
    Dim tRangeErrorOccurred As Boolean
    If context Is Nothing Then Return MyBase.ConvertFrom(context, culture, value)
    Dim nv As Object = ConvertFrom(context.PropertyDescriptor, context.Instance, value, True, tRangeErrorOccurred, tOk)

    ' ok is False only when the value is not a string or descriptor or instance is missing; then
    ' the base converter gets a try.
    If tOk Then
      Return nv
    End If

    Return MyBase.ConvertFrom(context, culture, value)

  End Function 'ConvertFrom

  Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
    Dim tCurrentUnitsType As cDisplayUnit.eType
    Dim tCheckMax As cUnitAttribute.eCheckMax
    Dim tMaximumValue As Double
    Dim tCheckMin As cUnitAttribute.eCheckMin
    Dim tMinimumValue As Double
    If context Is Nothing Then Return MyBase.ConvertTo(context, culture, value, destinationType)

    ' Only the first cUnitAttribute counts.
    For Each tAttr As Attribute In context.PropertyDescriptor.Attributes
      If TypeOf tAttr Is cUnitAttribute Then
        With CType(tAttr, cUnitAttribute)
          tCurrentUnitsType = .CurrentUnitsType
          tCheckMin = .MinimumValueCheck
          tMinimumValue = .MinimumValue
          tCheckMax = .MaximumValueCheck
          tMaximumValue = .MaximumValue
        End With
        Exit For
      End If
    Next tAttr

    ' Text units bypass display conversion entirely.
    If cDisplayUnit.UnitsTypeIsText(tCurrentUnitsType) Then Return value
    ' This converts from 3.8 to a displayed value, say 3.2 Kip.  3.2 will come back in ConvertFrom
    If destinationType Is GetType(String) AndAlso TypeOf value Is Double Then
      Return cDisplayUnit.GetDisplayValue(CDbl(value), tCurrentUnitsType)
    End If

    If destinationType Is GetType(String) AndAlso TypeOf value Is Integer Then
      Return cDisplayUnit.GetDisplayValue(CDbl(value), tCurrentUnitsType)
    End If

    Return MyBase.ConvertTo(context, culture, value, destinationType)
  End Function

  Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
    ' String needs no entry here because the base TypeConverter already reports String as a
    ' target.
    If destinationType Is GetType(Double) Or destinationType Is GetType(Integer) Then Return True

    Return MyBase.CanConvertTo(context, destinationType)

  End Function 'CanConvertTo

  ''' <summary>
  ''' Outcomes: ok False and Nothing for a non-string value or a missing descriptor or instance; raw
  ''' text for text units; the unchanged property value for illegal or out-of-range input, with
  ''' rangeErrorOccurred True only for range failures; otherwise the converted number.
  ''' </summary>
  Public Overloads Shared Function ConvertFrom(ByVal propertyDescriptor As PropertyDescriptor, _
                                     ByVal instance As Object, _
                                     ByVal value As Object, _
                                     ByVal displayMessages As Boolean, _
                                     ByRef rangeErrorOccurred As Boolean, _
                                     ByRef ok As Boolean) As Object

    Dim tMaximumValue As Double
    Dim tCheckMax As cUnitAttribute.eCheckMax
    Dim tMinimumValue As Double
    Dim tCheckMin As cUnitAttribute.eCheckMin
    Dim tCurrentUnitsType As cDisplayUnit.eType
    ok = True
    rangeErrorOccurred = False

    If TypeOf value Is String Then
      If propertyDescriptor Is Nothing Or instance Is Nothing Then
        ok = False
        Return Nothing
      End If

      For Each tAttr As Attribute In propertyDescriptor.Attributes
        If TypeOf tAttr Is cUnitAttribute Then
          With CType(tAttr, cUnitAttribute)
            tCurrentUnitsType = .CurrentUnitsType
            tCheckMin = .MinimumValueCheck
            tMinimumValue = .MinimumValue
            tCheckMax = .MaximumValueCheck
            tMaximumValue = .MaximumValue
          End With
          Exit For
        End If
      Next tAttr

      If cDisplayUnit.UnitsTypeIsText(tCurrentUnitsType) Then Return value

      ' The calculator settings on xApplication are set to this units type and to the length,
      ' force, temperature and special length units of the current display unit set's entry for it
      ' before any parsing, and they stay set after the call returns, whatever the outcome.
      xApplication.Calculator.Settings.CalculatorUnitType = tCurrentUnitsType
      With xApplication.ObjectModel.CurrentDisplayUnitSet
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Length = .Item(tCurrentUnitsType).Length
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Force = .Item(tCurrentUnitsType).Force
        xApplication.Calculator.Settings.DBInteractiveColumnUnits.Temperature = .Item(tCurrentUnitsType).Temperature
        xApplication.Calculator.Settings.LengthUnitSpecial = .Item(tCurrentUnitsType).LengthUnitSpecial
      End With

      Dim tString As String
      Try
        tString = CStr(value)
      Catch ex As Exception
        Throw New ArgumentException(String.Concat("Can not convert '", value.ToString, "' to a string"))
      End Try
      If Not IsNothing(tString) Then
        ' For UnitlessInteger the number check is told to expect an integer.
        Dim tIsUnitlessInteger As Boolean = tCurrentUnitsType = cDisplayUnit.eType.UnitlessInteger
        Dim tStringNum As Object
        If Not cDisplayUnit.CheckNum(tString, tIsUnitlessInteger, False) Then
          ' See the shared flag above: messages alternate between shown and suppressed.
          WarningMessageDisplayedThisSession = Not WarningMessageDisplayedThisSession
          If displayMessages And WarningMessageDisplayedThisSession Then cPgmMsgBox.Display(String.Concat(tString, Space(1), cI18N.GT("is an illegal value!"), Space(1), cI18N.GT("Value was ignored.")), MsgBoxStyle.Exclamation, "", False)
          ' Illegal text leaves rangeErrorOccurred False and ok True, handing back the value the
          ' property already has.
          Return propertyDescriptor.GetValue(instance)
        Else
          If tCurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then
            tStringNum = CInt(tString)
          Else
            tStringNum = CDbl(tString)
          End If
          ' Limits are compared with the typed number in display units, before the conversion
          ' factor below is applied. Example: MinimumValue 0 with CanNotBeLessThanOrEqualTo
          ' rejects "0", while CanNotBeLessThan accepts it and rejects "-1".
          Select Case tCheckMin
            Case cUnitAttribute.eCheckMin.None
            Case cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo
              If xMath.CDblX(CStr(tStringNum)) <= tMinimumValue Then
                WarningMessageDisplayedThisSession = Not WarningMessageDisplayedThisSession
                If displayMessages And WarningMessageDisplayedThisSession Then cPgmMsgBox.Display(String.Concat(cI18N.GT("Value must be greater than"), Space(1), CStr(tMinimumValue), "!", Space(1), cI18N.GT("Value"), Space(1), CStr(tStringNum), Space(1), cI18N.GT("was ignored.")), MsgBoxStyle.Exclamation, "", False)
                rangeErrorOccurred = True
                Return propertyDescriptor.GetValue(instance)
              End If

            Case cUnitAttribute.eCheckMin.CanNotBeLessThan
              If xMath.CDblX(CStr(tStringNum)) < tMinimumValue Then
                WarningMessageDisplayedThisSession = Not WarningMessageDisplayedThisSession
                If displayMessages And WarningMessageDisplayedThisSession Then cPgmMsgBox.Display(String.Concat(cI18N.GT("Value must be greater than or equal to"), Space(1), CStr(tMinimumValue), "!", Space(1), cI18N.GT("Value"), Space(1), CStr(tStringNum), Space(1), cI18N.GT("was ignored.")), MsgBoxStyle.Exclamation, "", False)
                rangeErrorOccurred = True
                Return propertyDescriptor.GetValue(instance)
              End If
          End Select
          ' Example: MaximumValue 100 with CanNotBeGreaterThan accepts "100" and rejects "100.5";
          ' CanNotBeGreaterThanOrEqualTo also rejects "100".
          Select Case tCheckMax
            Case cUnitAttribute.eCheckMax.None
            Case cUnitAttribute.eCheckMax.CanNotBeGreaterThanOrEqualTo
              If xMath.CDblX(CStr(tStringNum)) >= tMaximumValue Then
                WarningMessageDisplayedThisSession = Not WarningMessageDisplayedThisSession
                If displayMessages And WarningMessageDisplayedThisSession Then cPgmMsgBox.Display(String.Concat(cI18N.GT("Value must be less than"), Space(1), CStr(tMaximumValue), "!", Space(1), cI18N.GT("Value"), Space(1), CStr(tStringNum), Space(1), cI18N.GT("was ignored.")), MsgBoxStyle.Exclamation, "", False)
                rangeErrorOccurred = True
                Return propertyDescriptor.GetValue(instance)
              End If
            Case cUnitAttribute.eCheckMax.CanNotBeGreaterThan
              If xMath.CDblX(CStr(tStringNum)) > tMaximumValue Then
                WarningMessageDisplayedThisSession = Not WarningMessageDisplayedThisSession
                If displayMessages And WarningMessageDisplayedThisSession Then cPgmMsgBox.Display(String.Concat(cI18N.GT("Value must be less than or equal to"), Space(1), CStr(tMaximumValue), "!", Space(1), cI18N.GT("Value"), Space(1), CStr(tStringNum), Space(1), cI18N.GT("was ignored.")), MsgBoxStyle.Exclamation, "", False)
                rangeErrorOccurred = True
                Dim tOldValue As Object = propertyDescriptor.GetValue(instance)
                Return propertyDescriptor.GetValue(instance)
              End If
          End Select


          ' The stored value is the typed number times the reciprocal of the display unit's
          ' factor. Example: a ConversionFactor of 2 gives 0.5, so "3.2" returns 1.6. A negative
          ' factor gives a negative reciprocal, which is replaced by 1 so the number is returned
          ' unscaled.
          Dim tConversionFactor As Double = 1 / xApplication.ObjectModel.CurrentDisplayUnitSet(tCurrentUnitsType).ConversionFactor
          If tConversionFactor <= 0# Then tConversionFactor = 1

          ' The integer path scales, turns the product back into text and parses it again with
          ' CLngX, so the result is a Long, not the Integer parsed above.
          If tCurrentUnitsType = cDisplayUnit.eType.UnitlessInteger Then
            tString = CStr(xMath.CLngX(tString) * tConversionFactor)
            Return xMath.CLngX(tString)
          Else
            Return xMath.CDblX(tString) * tConversionFactor
          End If

        End If
      End If
    End If
    ' Reached when the value is not a String.
    ok = False
    Return Nothing
  End Function

End Class

''' <summary>
''' Lets a nullable numeric property be cleared from the grid and shows a null value as "Program
''' Determined".
''' </summary>
Public Class cGlobalNullableConverter
  Inherits cGlobalConverter

  Public Sub New()
  End Sub

  ''' <summary>
  ''' For cModelBase instances the unit display conversion is skipped: a non-null value is shown
  ''' through a plain String conversion. Other instances use the base unit display.
  ''' </summary>
  Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
      Dim tModelBase As cModelBase = TryCast(context.Instance, cModelBase)
      If tModelBase IsNot Nothing Then
        If value IsNot Nothing Then
          Return CType(value, String)
        Else
          Return "Program Determined"
        End If
      End If
    End If

    Return MyBase.ConvertTo(context, culture, value, destinationType)
  End Function
  Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
      ' Nothing or blank text clears the property instead of running the range checks.
      If value Is Nothing Then Return Nothing
      If TypeOf value Is String AndAlso Trim(CStr(value)) = "" Then Return Nothing
      ' Text that IsNumeric rejects is also checked with CheckNum; if that fails too, the property
      ' is cleared rather than keeping its old value with a warning.
      If Not IsNumeric(value) Then
        Dim tbool As Boolean
        Dim tMessagesDisplayed As Boolean
        ' tbool is False, so the integer-only check is off; tMessagesDisplayed starts False.
        If Not ZENLELIX.ZenvoTia.cDisplayUnit.CheckNum(CStr(value), tbool, tMessagesDisplayed) Then
          Return Nothing
        End If
      End If
    End If

    Return MyBase.ConvertFrom(context, culture, value)

  End Function
End Class


''' <summary>
''' Like the nullable converter, but a null value on a "...Specified" property shows the value of
''' its sibling property alongside "Program Determined".
''' </summary>
Public Class cGlobalNullableDualPropertyConverter
  Inherits cGlobalConverter

  Public Sub New()

  End Sub
  Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
      Dim tModelBase As cModelBase = TryCast(context.Instance, cModelBase)
      If tModelBase IsNot Nothing Then
        If value IsNot Nothing Then
          Return CType(value, String)
        Else

          ' Example: for a null "WidthSpecified" the sibling "Width" is read by reflection; if it
          ' holds 12 the grid shows "Program Determined:  (12)", and if it is null only "Program
          ' Determined".
          Dim tProgramDetermined As String = "Program Determined"
          Dim tSpecifiedStr As String = "Specified"
          Dim tDescriptorPropName As String = context.PropertyDescriptor.Name

          If tDescriptorPropName.EndsWith(tSpecifiedStr) Then
            Dim tNameStr As String = tDescriptorPropName.Substring(0, tDescriptorPropName.Length - tSpecifiedStr.Length)
            Dim tPropInfo As Reflection.PropertyInfo = context.Instance.GetType.GetProperty(tNameStr)
            If tPropInfo IsNot Nothing Then
              Dim tPropValue As Object = tPropInfo.GetValue(context.Instance, Nothing)
              If (tPropValue Is Nothing) Then
                Return tProgramDetermined
              Else
                Return tProgramDetermined + ":" + Space(2) + "(" + CType(tPropValue, String) + ")"
              End If
            End If
          End If
        End If
      End If
    End If

    ' Reached for non-cModelBase instances, property names without the suffix, or a sibling that
    ' cannot be found.
    Return MyBase.ConvertTo(context, culture, value, destinationType)
  End Function
  ''' <summary>
  ''' Unlike the nullable converter there is no number pre-check, so non-numeric text reaches the
  ''' base, which keeps the old value and may warn.
  ''' </summary>
  Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
      If value Is Nothing Then Return Nothing
      If TypeOf value Is String AndAlso Trim(CStr(value)) = "" Then Return Nothing
    End If

    Return MyBase.ConvertFrom(context, culture, value)

  End Function

End Class


''' <summary>
''' Maps between the strings shown in a list box editor and the values stored in the property, using
''' entries in fFormBase.ListBoxEditorDatas. A context with an instance and descriptor is required,
''' since both are dereferenced without checks.
''' </summary>
Public Class cListBoxConverter
  Inherits TypeConverter

  Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
    ' convert only from string.
    If sourceType Is GetType(String) Then
      Return True
    End If
    Return MyBase.CanConvertFrom(context, sourceType)
  End Function 'CanConvertFrom

  Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object

    For Each tListBoxEditorData As cListBoxEditorData In fFormBase.ListBoxEditorDatas
      ' An entry matches when its ClassName equals the instance's ToString and its PropertyName
      ' equals the descriptor name, both compared case-insensitively.
      If StrComp(tListBoxEditorData.ClassName, context.Instance.ToString, vbTextCompare) = 0 Then
        If StrComp(tListBoxEditorData.PropertyName, context.PropertyDescriptor.Name, vbTextCompare) = 0 Then
          ' Indexes run from 0 to ListUBound inclusive; the display and value lists are read at
          ' the same index, so they must stay aligned.
          For i As Integer = 0 To tListBoxEditorData.ListUBound
            If StrComp(CStr(value), tListBoxEditorData.DisplayStringList(i), vbTextCompare) = 0 Then
              Return tListBoxEditorData.PropertyValueList(i)
            End If
          Next i
          ' Only the first matching entry is searched; a display string not found in it falls
          ' through to the base converter.
          Exit For
        End If
      End If
    Next tListBoxEditorData
    Return MyBase.ConvertFrom(context, culture, value)
  End Function

  Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

    For Each tListBoxEditorData As cListBoxEditorData In fFormBase.ListBoxEditorDatas
      If StrComp(tListBoxEditorData.ClassName, context.Instance.ToString, vbTextCompare) = 0 Then
        If StrComp(tListBoxEditorData.PropertyName, context.PropertyDescriptor.Name, vbTextCompare) = 0 Then
          For i As Integer = 0 To tListBoxEditorData.ListUBound
            ' Reverse lookup: stored values are compared as strings, case-insensitively, and the
            ' display string at the same index is returned.
            If StrComp(CStr(value), CStr(tListBoxEditorData.PropertyValueList(i)), vbTextCompare) = 0 Then
              Return tListBoxEditorData.DisplayStringList(i)
            End If
          Next i
          Exit For
        End If
      End If
    Next tListBoxEditorData
    Return MyBase.ConvertTo(context, culture, value, destinationType)
  End Function

  Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
    If destinationType Is GetType(String) Or destinationType Is GetType(Integer) Then Return True
    Return MyBase.CanConvertTo(context, destinationType)
  End Function 'CanConvertTo

End Class

''' <summary>
''' Rejects a name that is already used in the collection that contains the object.
''' </summary>
Public Class cNameConverter
  Inherits System.ComponentModel.StringConverter
  ' It's okay to have a null name for an object (such as an area load)
  ' but not okay to have something other than null that matches a name of another object of the same type and in the same collection
  Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

    ' Instances that are not cModelNamed, or that have no containing INamedCollection, get plain
    ' StringConverter behaviour.
    Dim tModelNamed As cModelNamed = TryCast(context.Instance, cModelNamed)
    If tModelNamed IsNot Nothing Then
      Dim tCollectionNamed As INamedCollection = tModelNamed.ContainerOfTypeCollection(Of INamedCollection)()
      If tCollectionNamed IsNot Nothing Then
        Dim tValueStr As String = TryCast(value, String)
        If tValueStr IsNot Nothing Then
          If tCollectionNamed.IsDuplicateName(tValueStr, True) Then
            ' Rejection depends on the owning grid being a cZenleLixPropertyGridBase, which
            ' receives the message to show; with any other grid the duplicate text is passed on to
            ' the base converter.
            Dim tPropertyGridBase As cZenleLixPropertyGridBase = TryCast(cReflectionHelper.GetOwnerGrid(context), cZenleLixPropertyGridBase)
            If tPropertyGridBase IsNot Nothing Then
              tPropertyGridBase.ValidationErrorMessage = cI18N.GT("An item with name") + Space(1) + tValueStr + Space(1) + cI18N.GT("already exists.") + Space(1) + cI18N.GT("Value was ignored.")
              ' The current name is returned, so the property keeps its old value.
              Return context.PropertyDescriptor.GetValue(tModelNamed)
            End If
          End If
        End If
      End If
    End If

    Return MyBase.ConvertFrom(context, culture, value)
  End Function
End Class
