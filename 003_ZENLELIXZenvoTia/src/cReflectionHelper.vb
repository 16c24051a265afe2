Option Strict On
Option Explicit On
Option Infer Off
Imports System.Reflection
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports ZENLELIX.ZenvoTia.cUnitAttribute

'*********************************************************
Public Class cReflectionHelper
    'Returns the Property Info of a view-model property given as a lambda expression
    'Note: Use: ObjectInfo.GetPropertyInfos<TObject>( (o) => o.PropertyName) parameter syntax if calling from VB.Net to auto-infer TObject as
    '               the object that is accessed
    'That is, returns the property specifier associated with the given property as
    '       a lambda expression: oObject.GetType.getProperty(p).GetValue(oObject, do not supply value since PropertyInfo is not a class type)
    '
    'Example Usage (typical), where "SubdivisionSize" of variable "oVM" is a double property of object oVM:
    ''       Dim ThisPropertyInfo as PropertyInfo = ObjectInfo.GetPropertyInfo<Double>(oVM, ()=oVM.SubdivisionSize)
    '
    'Example Usage (variant), where "SubdivisionSize" of variable "oVM" is a double property of object oVM:
    '   Here, we also show explictly specifying the type parameters
    '       Dim ThisPropertyInfo as PropertyInfo = ObjectInfo.GetPropertyInfo<vmAnalRAM, Double>(Me, Function(omyVM) omyVM.SubdivisionSize)
    '
    Public Shared Function GetPropertyInfo(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As PropertyInfo
        ' For lambdas with a parameter, such as Function(o) o.X, where TObject is the accessed
        ' object's type.
        Return GetPropertyInfoImpl(p)
    End Function

    ''' <summary>
    ''' For closures over a variable, such as Function() oVM.X, where the object is captured.
    ''' </summary>
    Public Shared Function GetPropertyInfo(Of T)(ByVal p As Expression(Of Func(Of T))) As PropertyInfo
        Return GetPropertyInfoImpl(p)
    End Function

    Public Shared Function GetPropertyInfo(ByVal obj As cModelBase, ByVal propertyName As String) As PropertyInfo
        ' Public properties only, with exact-case name matching. The result is Nothing when no
        ' such property exists. The other name-based overloads rely on this same lookup.
        Return obj.GetType().GetProperty(propertyName)
    End Function

    Private Shared Function GetPropertyInfoImpl(ByVal p As LambdaExpression) As PropertyInfo
        ' The lambda body must be a plain member access. A method call, an indexer, or a
        ' conversion wrapped around the member throws InvalidCastException here. A field access
        ' throws on the next line.
        ' A lambda typed to return Object wraps a value-type property in a conversion.
        Dim bodyExpression As Expression = p.Body
        If bodyExpression.NodeType = ExpressionType.Convert Then bodyExpression = DirectCast(bodyExpression, UnaryExpression).Operand
        Dim body As MemberExpression = DirectCast(bodyExpression, MemberExpression)
        Return DirectCast(body.Member, PropertyInfo)
    End Function

    'Returns the Value from the Property given a variable/object and property name (as an Object, CType to get to appropriate Type)
    Public Shared Function GetPropertyValue(ByVal obj As cModelBase, ByVal propertyName As String) As Object
        ' Any failure, such as a null obj or a getter that throws, is swallowed. A result of
        ' Nothing cannot tell a missing property from a failure or a real Nothing value.
        Try
            Dim pi As PropertyInfo = obj.GetType().GetProperty(propertyName)
            If pi IsNot Nothing Then Return pi.GetValue(obj, Nothing)
        Catch
        End Try
        Return Nothing
    End Function

    'Returns the Name of a view-model property given as a lambda expression
    'That is, returns the property specifier associated with the given property as
    '       a lambda expression: oObject.GetType.getProperty(p).GetValue(oObject, do not supply value since PropertyInfo is not a class type)
    '
    'Example Usage (typical), where "SubdivisionSize" of variable "oVM" is a double property of object oVM:
    ''       Dim sProperty_Name as string = ObjectInfo.GetPropertyInfo<Double>(oVM, ()=oVM.SubdivisionSize)
    '
    'Example Usage (variant), where "SubdivisionSize" of variable "oVM" is a double property of object oVM:
    '   Here, we also show explictly specifying the type parameters
    '       Dim sProperty_Name as string = ObjectInfo.GetPropertyInfo<vmAnalRAM, Double>((omyVM) =omyVM.SubdivisionSize)

    Public Shared Function GetPropertyName(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As String
        Return GetPropertyNameImpl(p)
    End Function

    Public Shared Function GetPropertyName(Of T)(ByVal p As Expression(Of Func(Of T))) As String
        Return GetPropertyNameImpl(p)
    End Function

    Public Shared Function GetPropertyNameImpl(ByVal p As LambdaExpression) As String
        Dim body As MemberExpression = DirectCast(p.Body, MemberExpression)
        Dim pi As PropertyInfo = DirectCast(body.Member, PropertyInfo)
        ' A MemberExpression always carries a member, so a non-property fails at the DirectCast
        ' above before this check is reached.
        If pi Is Nothing Then Return ""
        Return pi.Name 'removes leading Me from property name
    End Function
    'Returns the Full Name (including "Me") of the Object given as a lambda expression
    Public Shared Function GetPropertyNameFull(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As String
        Return GetPropertyNameFullImpl(p)
    End Function

    Public Shared Function GetPropertyNameFull(Of T)(ByVal p As Expression(Of Func(Of T))) As String
        Return GetPropertyNameFullImpl(p)
    End Function

    Public Shared Function GetPropertyNameFullImpl(ByVal p As LambdaExpression) As String
        Dim s As String = p.ToString

        ' The result is everything after the first dot in the lambda's text, skipping a leading
        ' value(Namespace.Type) of a captured object and the $VB$ field of a captured local. For
        ' o => o.Span.Length and () => o.Span.Length it is "Span.Length". A lambda whose text has
        ' no dot gives "".
        Dim iStart As Integer = s.IndexOf("value(", StringComparison.Ordinal)
        If iStart < 0 OrElse iStart > s.IndexOf("."c) Then iStart = 0 Else iStart = Math.Max(0, s.IndexOf(")"c, iStart))
        If String.CompareOrdinal(s, iStart, ").$VB$", 0, 6) = 0 Then
            iStart = s.IndexOf("."c, iStart + 2)
            If iStart < 0 Then Return ""
        End If
        For i As Integer = iStart To s.Length - 1
            If (s.Substring(i, 1) = ".") Then Return s.Substring(i + 1, s.Length - i - 1)
        Next
        Return "" 'shouldn't get here
    End Function
    'Returns the System Type of an AnalRAM VM property
    Public Shared Function GetPropertyType(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As Type
        Return GetPropertyTypeImpl(p)
    End Function

    Public Shared Function GetPropertyType(Of T)(ByVal p As Expression(Of Func(Of T))) As Type
        Return GetPropertyTypeImpl(p)
    End Function

    Public Shared Function GetPropertyTypeImpl(ByVal p As LambdaExpression) As Type
        Dim body As MemberExpression = DirectCast(p.Body, MemberExpression)
        Dim pi As PropertyInfo = DirectCast(body.Member, PropertyInfo)
        If pi Is Nothing Then Return Nothing
        Return pi.PropertyType
    End Function
    'Determines if a property is hidden from the property grid
    'Note: Use: ObjectInfo.GetPropertyInfos<TObject>( (o) => o.PropertyName) parameter syntax if calling from VB.Net to auto-infer TObject as
    '               the object that is accessed
    '
    'Example Usage, where "SubdivisionSize" of variable "oVM" is a double property of object oVM:
    '   Here, we also show explictly specifying the type parameters
    '       bool bBrowsable as boolean = ObjectInfo.GetPropertyBrowsable<vmAnalRAM, Double>(Function(omyVM) omyVM.SubdivisionSize))
    '
    Public Shared Function IsBrowsable(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As Boolean
        Dim propertyInfo As PropertyInfo = GetPropertyInfo(p)
        IsBrowsable = IsBrowsable(propertyInfo)
    End Function
    Public Shared Function IsBrowsable(obj As cModelBase, propertyName As String) As Boolean
        Dim propertyInfo As PropertyInfo = obj.GetType().GetProperty(propertyName)
        IsBrowsable = IsBrowsable(propertyInfo)
    End Function
    Public Shared Function IsBrowsable(propertyInfo As PropertyInfo) As Boolean
        ' A property that cannot be found is shown, not hidden.
        If propertyInfo Is Nothing Then Return True 'show if doesn't exist (in case we are running with an older version)

        Dim attr As Object
        ' Inherited attributes are included. The first BrowsableAttribute returned decides.
        For Each attr In propertyInfo.GetCustomAttributes(True)
            If TypeOf attr Is BrowsableAttribute Then
                Return DirectCast(attr, BrowsableAttribute).Browsable
            End If
        Next

        Return True 'if don't specifically say browsable = false, then it is browsable
    End Function
    'Determines if a property is "readonly" (for example, disabled in the property grid)
    'Note: Use: ObjectInfo.GetPropertyInfos<TObject>( (o) => o.PropertyName) parameter syntax if calling from VB.Net to auto-infer TObject as
    '               the object that is accessed
    '
    'Example Usage, where "SubdivisionSize" of variable "oVM" is a double property of object oVM:
    '   Here, we also show explictly specifying the type parameters
    '       bool bReadOnly as boolean = ObjectInfo.GetPropertyReadOnly<vmAnalRAM, Double>(Function(omyVM) omyVM.SubdivisionSize))
    '
    'Overload 1: Different syntax to call this. Use:
    '       bool bReadOnly as boolean = ObjectInfo.GetPropertyInfos(oGameMode, "SubdivisionSize")
    Public Shared Function IsReadOnly(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As Boolean
        Dim propertyInfo As PropertyInfo = GetPropertyInfo(p)
        IsReadOnly = IsReadOnly(propertyInfo)
    End Function

    Public Shared Function IsReadOnly(obj As cModelBase, propertyName As String) As Boolean
        Dim propertyInfo As PropertyInfo = obj.GetType().GetProperty(propertyName)
        IsReadOnly = IsReadOnly(propertyInfo)
    End Function

    Public Shared Function IsReadOnly(propertyInfo As PropertyInfo) As Boolean
        ' A property that cannot be found, or one with no ReadOnlyAttribute, counts as editable.
        If propertyInfo Is Nothing Then Return False
        Dim attr As Object
        For Each attr In propertyInfo.GetCustomAttributes(True)
            If TypeOf attr Is ReadOnlyAttribute Then
                Return DirectCast(attr, ReadOnlyAttribute).IsReadOnly
            End If
        Next
        Return False
    End Function

    'Determines if a property has an associated description (which will show up in the property grid)
    'Note: Use: ObjectInfo.GetPropertyInfos<TObject>( (o) => o.PropertyName) parameter syntax if calling from VB.Net to auto-infer TObject as
    '               the object that is accessed
    '
    'Example Usage, where "SubdivisionSize" of variable "oVM" is a double property of object oVM:
    '   Here, we also show explictly specifying the type parameters
    '       string sDescription as string = ObjectInfo.GetPropertyDescription(Of vmAnalRAM, Double)(Function(omyVM) omyVM.SubdivisionSize))
    '
    'Overload 1: Different syntax to call this. Use:
    '       string sDescription as string = ObjectInfo.GetPropertyDescription(oGameMode, "SubdivisionSize")
    Public Shared Function GetDescription(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As String
        Dim propertyInfo As PropertyInfo = GetPropertyInfo(p)
        GetDescription = GetDescription(propertyInfo)
    End Function
    Public Shared Function GetDescription(obj As cModelBase, propertyName As String) As String
        Dim propertyInfo As PropertyInfo = obj.GetType().GetProperty(propertyName)
        GetDescription = GetDescription(propertyInfo)
    End Function
    Public Shared Function GetDescription(propertyInfo As PropertyInfo) As String
        If propertyInfo Is Nothing Then Return ""

        Dim attr As Object
        For Each attr In propertyInfo.GetCustomAttributes(True)
            ' TypeOf also matches attributes derived from cDescriptionAttributeBase. The first one
            ' returned wins.
            If TypeOf attr Is cDescriptionAttributeBase Then
                Return DirectCast(attr, cDescriptionAttributeBase).Description
            End If
        Next

        Return "" 'no description
    End Function

    'Determines if a property has an associated DisplayName (usually this is the same as the property name, but may differ due to renaming of properties)
    'Note: Use: ObjectInfo.GetPropertyInfos<TObject>( (o) => o.PropertyName) parameter syntax if calling from VB.Net to auto-infer TObject as
    '               the object that is accessed
    '
    'Example Usage, where "SubdivisionSize" of variable "oVM" is a double property of object oVM:
    '   Here, we also show explictly specifying the type parameters
    '       string sDisplayName as string = ObjectInfo.GetDisplayName(Of vmAnalRAM, Double)(Function(omyVM) omyVM.SubdivisionSize))
    '
    'Overload 1: Different syntax to call this. Use:
    '       string sDisplayName as string = ObjectInfo.GetDisplayName(oGameMode, "SubdivisionSize")

    Public Shared Function GetDisplayName(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As String
        Dim propertyInfo As PropertyInfo = GetPropertyInfo(p)
        GetDisplayName = GetDisplayName(propertyInfo)
    End Function
    Public Shared Function GetDisplayName(obj As cModelBase, propertyName As String) As String
        Dim propertyInfo As PropertyInfo = obj.GetType().GetProperty(propertyName)
        GetDisplayName = GetDisplayName(propertyInfo)
    End Function
    Public Shared Function GetDisplayName(propertyInfo As PropertyInfo) As String
        If propertyInfo Is Nothing Then Return ""

        Dim attr As Object
        For Each attr In propertyInfo.GetCustomAttributes(True)
            ' Same rule as the description lookup: any attribute derived from
            ' cDisplayNameAttributeBase matches, and "" means none was found.
            If TypeOf attr Is cDisplayNameAttributeBase Then
                Return DirectCast(attr, cDisplayNameAttributeBase).DisplayName
            End If
        Next

        Return "" 'no display name
    End Function
    'Gets the Row By Column label as a component or a whole, given a property name
    'Note:  For Colums that are components (ex [My Label].[Component Name]), need to specifiy Row By Column Label and/or both labels.
    '       For Colums that are whole labels (ex, [My Label]), only Row By Column single label is needed.
    'Example Usage: string sRBCLabelSingular as string (the whole or first sublabel), string sRBCLabelPlural as string (the 2nd sublabel)
    'sRBCLabelSingular = ObjectInfo.GetRBCLabelSingular(bsInputColumnsVMs_Name (s))
    Public Shared Function GetRBCLabelSingular(propertyDescriptor As PropertyDescriptor) As String
        If (propertyDescriptor Is Nothing) Then Return "" 'no property descriptor
        Dim attribute As Object
        ' This reads the descriptor's attribute collection rather than PropertyInfo, so it sees
        ' the attributes TypeDescriptor reports for the property. The first cRBCLabelAttribute
        ' found wins.
        For Each attribute In propertyDescriptor.Attributes
            If TypeOf attribute Is cRBCLabelAttribute Then  'if get this type, might might say use type "base label"
                Return DirectCast(attribute, cRBCLabelAttribute).SingularLabel
            End If
        Next
        Return "" 'no label
    End Function
    Public Shared Function GetRBCLabelPlural(propertyDescriptor As PropertyDescriptor) As String
        If (propertyDescriptor Is Nothing) Then Return "" 'no property descriptor
        Dim attribute As Object
        For Each attribute In propertyDescriptor.Attributes
            If TypeOf attribute Is cRBCLabelAttribute Then  'if get this type, might might say use type "base label"
                Return DirectCast(attribute, cRBCLabelAttribute).PluralLabel
            End If
        Next
        Return "" 'no label
    End Function
    Public Shared Function GetUnitsNameString(ByVal MyUnitsType As cDisplayUnit.eType) As String
        Return GetUnitsNameString(MyUnitsType, False, False)
    End Function
    Public Shared Function GetUnitsNameString(ByVal MyUnitsType As cDisplayUnit.eType, _
                                              ByVal SuppressUnitlessText As Boolean) As String
        Return GetUnitsNameString(MyUnitsType, SuppressUnitlessText, False)
    End Function
    Public Shared Function GetUnitsNameString(ByVal MyUnitsType As cDisplayUnit.eType, _
                                              ByVal SuppressUnitlessText As Boolean, _
                                              ByVal NoSuperscripts As Boolean) As String
        Try
            ' Any failure, including a units type that is not in the current display unit set,
            ' yields "".
            Dim myDisplayUnit As cDisplayUnit = xApplication.ObjectModel.CurrentDisplayUnitSet.Item(MyUnitsType)
            'Note cDisplayUnit.Name() adds superscripts to unit name string
            Dim sUnits As String = cDisplayUnit.Name(MyUnitsType, myDisplayUnit.Length, myDisplayUnit.Force, _
                                                           myDisplayUnit.Temperature, myDisplayUnit.LengthUnitSpecial, _
                                                           myDisplayUnit.SpecialUnitName, SuppressUnitlessText)
            myDisplayUnit = Nothing
            ' Superscripts are added only when NoSuperscripts is False. The shorter overloads pass
            ' False, so their names are superscripted.
            If NoSuperscripts Then Return sUnits
            Return cDisplayUnit.SetUnitNameSuperscripts(sUnits)
        Catch ex As Exception
            Return "" 'failed
        End Try
    End Function
    'Overload #2:Gets the name string(s) doing all the work for you, as given by one of the 4
    'key unit types.
    Public Shared Function GetUnitsNameString(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As String
        Return GetUnitsNameString(p, False)
    End Function
    Public Shared Function GetUnitsNameString(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T)), _
                                                             ByVal SuppressUnitlessText As Boolean) As String
        GetUnitsNameString = ""
        Dim propertyInfo As PropertyInfo = GetPropertyInfo(p)
        If propertyInfo Is Nothing Then Exit Function 'this should never happen
        Dim attr As Object
        For Each attr In propertyInfo.GetCustomAttributes(True)
            If TypeOf attr Is cUnitAttribute Then
                Dim u As cDisplayUnit.eType = DirectCast(attr, cUnitAttribute).CurrentUnitsType
                ' Enum.IsDefined skips a numeric value that was cast into eType but has no named
                ' member. The first attribute with a defined type wins.
                If [Enum].IsDefined(GetType(cDisplayUnit.eType), u) Then
                    Return GetUnitsNameString(u, SuppressUnitlessText, False)
                End If
            End If
        Next
        Return GetUnitsNameString 'should get it above unless bad programming
    End Function

    Public Shared Function GetUnitsType(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As cDisplayUnit.eType
        Dim propertyInfo As PropertyInfo = GetPropertyInfo(p)
        Return GetUnitsType(propertyInfo)
    End Function
    Public Shared Function GetUnitsType(ByVal obj As cModelBase, propertyName As String) As cDisplayUnit.eType
        Dim propertyInfo As PropertyInfo = obj.GetType().GetProperty(propertyName)
        Return GetUnitsType(propertyInfo)
    End Function
    Public Shared Function GetUnitsType(ByVal propertyInfo As PropertyInfo) As cDisplayUnit.eType
        ' Text is the result when the property is missing, or when no cUnitAttribute holds a
        ' defined units type.
        GetUnitsType = cDisplayUnit.eType.Text
        If propertyInfo Is Nothing Then Exit Function 'this should never happen
        Dim attr As Object
        For Each attr In propertyInfo.GetCustomAttributes(True)
            If TypeOf attr Is cUnitAttribute Then
                Dim u As cDisplayUnit.eType = DirectCast(attr, cUnitAttribute).CurrentUnitsType
                If [Enum].IsDefined(GetType(cDisplayUnit.eType), u) Then
                    Return u
                End If
            End If
        Next
        Return GetUnitsType 'should get it above unless bad programming
    End Function
    'Get particular validation data, given a property info. This sets a combination particular validation settings by refs
    '(see cUnitAttribute class for details)
    Public Shared Sub GetValidationData(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T)), _
                                               ByRef minimumValueCheck As cUnitAttribute.eCheckMin, _
                                               ByRef maximumValueCheck As cUnitAttribute.eCheckMax, _
                                               ByRef minimumValue As Double, ByRef maximumValue As Double, _
                                               ByRef specialCase As Integer)
        Dim propertyInfo As PropertyInfo = GetPropertyInfo(p)
        Call GetValidationData(propertyInfo, minimumValueCheck, maximumValueCheck, minimumValue, maximumValue, specialCase)
    End Sub
    Public Shared Sub GetValidationData(ByVal obj As cModelBase, propertyName As String, _
                                        ByRef minimumValueCheck As cUnitAttribute.eCheckMin, _
                                        ByRef maximumValueCheck As cUnitAttribute.eCheckMax, _
                                        ByRef minimumValue As Double, ByRef maximumValue As Double, _
                                        ByRef specialCase As Integer)
        Dim propertyInfo As PropertyInfo = obj.GetType().GetProperty(propertyName)
        Call GetValidationData(propertyInfo, minimumValueCheck, maximumValueCheck, minimumValue, maximumValue, specialCase)
    End Sub
    Public Shared Sub GetValidationData(ByVal propertyInfo As PropertyInfo, _
                                        ByRef minimumValueCheck As cUnitAttribute.eCheckMin, _
                                        ByRef maximumValueCheck As cUnitAttribute.eCheckMax, _
                                        ByRef minimumValue As Double, ByRef maximumValue As Double, _
                                        ByRef specialCase As Integer)
        ' Outputs are reset before the lookup, so a missing property or no cUnitAttribute leaves
        ' both checks None, both limits 0 and special case 0.
        minimumValueCheck = eCheckMin.None
        maximumValueCheck = eCheckMax.None
        minimumValue = 0#
        maximumValue = 0#
        specialCase = 0
        If propertyInfo Is Nothing Then Exit Sub 'this should never happen
        Dim attr As Object
        Dim maxv As eCheckMax
        Dim minv As eCheckMin
        Dim uAtt As cUnitAttribute
        ' With several cUnitAttributes the loop does not stop, so the limits and special case come
        ' from the last one. A check that is not a defined enum value keeps the earlier check, so
        ' checks and limits can come from different attributes. GetUnitsType instead takes the
        ' first.
        For Each attr In propertyInfo.GetCustomAttributes(True)
            If TypeOf attr Is cUnitAttribute Then
                uAtt = DirectCast(attr, cUnitAttribute)
                minv = uAtt.MinimumValueCheck
                If [Enum].IsDefined(GetType(eCheckMin), minv) Then minimumValueCheck = minv
                maxv = uAtt.MaximumValueCheck
                If [Enum].IsDefined(GetType(eCheckMax), maxv) Then maximumValueCheck = maxv
                minimumValue = uAtt.MinimumValue
                maximumValue = uAtt.MaximumValue
                specialCase = uAtt.SpecialCase
            End If
        Next
    End Sub
    'Validates a view-model update property, given a lambda expression for the property
    'That is, sees if proposed property satisfy a given min or max value as best that it can
    'Note ProposedValue should be a variant (Object in VB.Net) to automatically infer any numerical type
    Public Shared Function ValidateValue(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T)), _
                                                        ByRef proposedValue As Object) As Boolean
        Dim propertyInfo As PropertyInfo = GetPropertyInfo(p)
        ValidateValue = ValidateValue(propertyInfo, proposedValue)
    End Function
    Public Shared Function ValidateValue(obj As cModelBase, propertyName As String, _
                                         ByRef proposedValue As Object) As Boolean
        Dim propertyInfo As PropertyInfo = obj.GetType().GetProperty(propertyName)
        ValidateValue = ValidateValue(propertyInfo, proposedValue)
    End Function
    Public Shared Function ValidateValue(ByVal propertyInfo As PropertyInfo, _
                                         ByRef proposedValue As Object) As Boolean

        ' Unlike the other lookups, a property that cannot be found is rejected rather than given
        ' a default.
        If propertyInfo Is Nothing Then Return False
        Dim MyUnitsType As cDisplayUnit.eType = cReflectionHelper.GetUnitsType(propertyInfo)
        ' Properties with no cUnitAttribute fall back to the Text units type in GetUnitsType. They
        ' pass here only if UnitsTypeIsText accepts that type.
        If cDisplayUnit.UnitsTypeIsText(MyUnitsType) Then Return True 'no validation needed
        Dim maximumValueCheck As cUnitAttribute.eCheckMax
        Dim minimumValueCheck As cUnitAttribute.eCheckMin
        Dim minimumValue As Double
        Dim maximumValue As Double
        Dim specialCase As Integer

        Call GetValidationData(propertyInfo, minimumValueCheck, maximumValueCheck, _
                                             minimumValue, maximumValue, _
                                             specialCase)

        ' This writes the unit context into the shared calculator settings before the value is
        ' checked. Nothing restores them, so they stay changed after this call, even when
        ' validation fails.
        With xApplication.Calculator.Settings
            .CalculatorUnitType = MyUnitsType
            .DBInteractiveColumnUnits.Length = xApplication.ObjectModel.CurrentDisplayUnitSet.Item(MyUnitsType).Length
            .DBInteractiveColumnUnits.Force = xApplication.ObjectModel.CurrentDisplayUnitSet.Item(MyUnitsType).Force
            .DBInteractiveColumnUnits.Temperature = xApplication.ObjectModel.CurrentDisplayUnitSet.Item(MyUnitsType).Temperature
            .LengthUnitSpecial = xApplication.ObjectModel.CurrentDisplayUnitSet.Item(MyUnitsType).LengthUnitSpecial
        End With
        'Check new number against reasonable input
        Dim t As String = CStr(proposedValue)
        ' CStr of a Nothing object gives Nothing, so a null proposal is rejected here without a
        ' message.
        If t Is Nothing Then Return False
        Dim tmNum As Object
        Dim bIsLong As Boolean = (MyUnitsType = cDisplayUnit.eType.UnitlessInteger)
        If cDisplayUnit.CheckNum(t, bIsLong, False) = False Then
            cPgmMsgBox.Display(t & Space(1) & "is an illegal value!  Value was ignored.", MsgBoxStyle.Exclamation, "", False)
            Return False
        End If
        ' Only when the calculator flags a calculated value, the raw text (not the parsed number)
        ' is stored as its result.
        If xApplication.Calculator.Settings.IsCalculatedValue Then xApplication.Calculator.Settings.CalculatorResult = t
        If MyUnitsType = cDisplayUnit.eType.UnitlessInteger Then
            ' UnitlessInteger values are parsed as Long and all others as Double. The limit checks
            ' below turn tmNum back into text and then into Double, so "12" as an integer is
            ' compared as 12.0.
            tmNum = xMath.CLngX(t)
        Else
            tmNum = xMath.CDblX(t)
        End If

        'Check min value
        Select Case minimumValueCheck
            Case eCheckMin.None
            ' Strict bound: with minimumValue 0, an input of 0 is rejected and 0.001 is accepted.
            Case eCheckMin.CanNotBeLessThanOrEqualTo
                If xMath.CDblX(CStr(tmNum)) <= minimumValue Then
                    cPgmMsgBox.Display("Value must be greater than" & Space(1) & minimumValue & "!", MsgBoxStyle.Exclamation, "", False)
                    Return False
                End If
            ' Inclusive bound: with minimumValue 0, an input of 0 is accepted and -0.001 is
            ' rejected.
            Case eCheckMin.CanNotBeLessThan
                If xMath.CDblX(CStr(tmNum)) < minimumValue Then
                    cPgmMsgBox.Display("Value must be greater than or equal to" & Space(1) & minimumValue & "!", MsgBoxStyle.Exclamation, "", False)
                    Return False
                End If
        End Select

        'Check max value
        Select Case maximumValueCheck
            Case eCheckMax.None
            ' Strict bound: with maximumValue 100, an input of 100 is rejected.
            Case eCheckMax.CanNotBeGreaterThanOrEqualTo
                If xMath.CDblX(CStr(tmNum)) >= maximumValue Then
                    cPgmMsgBox.Display("Value must be less than" & Space(1) & maximumValue & "!", MsgBoxStyle.Exclamation, "", False)
                    Return False
                End If
            ' Inclusive bound: with maximumValue 100, an input of 100 is accepted and 100.001 is
            ' rejected.
            Case eCheckMax.CanNotBeGreaterThan
                If xMath.CDblX(CStr(tmNum)) > maximumValue Then
                    cPgmMsgBox.Display("Value must be less than or equal to" & Space(1) & maximumValue & "!", MsgBoxStyle.Exclamation, "", False)
                    Return False
                End If
        End Select

        ' Also reached when both checks are None, so any parsable number passes.
        Return True

    End Function
    'Determines if a property is exposed in the program (that is, if the programmer has hidden the property)
    'Note: Use: ObjectInfo.GetPropertyInfos<TObject>( (o) => o.PropertyName) parameter syntax if calling from VB.Net to auto-infer TObject as
    '               the object that is accessed
    '
    'Example Usage, where "SubdivisionSize" of variable "oVM" is a double property of object oVM:
    '   Here, we also show explictly specifying the type parameters
    '       bool bIsExposedInProgram as boolean = ObjectInfo.GetPropertyIsExposedInProgram<vmAnalRAM, Double>(Function(omyVM) omyVM.SubdivisionSize))

    'Overload 1: Different syntax to call this. Use:
    'Dim omyVM As vmAnalRAM = xApplication.ObjectModel.CurrentAnalysis.AnalysisVM 
    '       bool bIsExposedInProgram as boolean = ObjectInfo.GetPropertyIsExposedInProgram(omyVM, "SubdivisionSize")

    'Overload 2: Different syntax to call this. Use:
    'Dim ogameType as typeof(vmAnalRAM) = xApplication.ObjectModel.CurrentAnalysis.AnalysisVM.gettype 
    '       bool bIsExposedInProgram as boolean = ObjectInfo.GetPropertyIsExposedInProgram(oGameType, "SubdivisionSize")
    Public Shared Function PropertyIsExposedInProgram(Of TObject, T)(ByVal p As Expression(Of Func(Of TObject, T))) As Boolean
        Dim propertyInfo As PropertyInfo = GetPropertyInfo(p)
        PropertyIsExposedInProgram = PropertyIsExposedInProgram(propertyInfo)
    End Function
    Public Shared Function PropertyIsExposedInProgram(ByVal obj As cModelBase, propertyName As String) As Boolean
        Dim propertyInfo As PropertyInfo = obj.GetType().GetProperty(propertyName)
        PropertyIsExposedInProgram = PropertyIsExposedInProgram(propertyInfo)
    End Function
    Public Shared Function PropertyIsExposedInProgram(ByVal myType As Type, propertyName As String) As Boolean
        Dim propertyInfo As PropertyInfo = myType.GetProperty(propertyName)
        PropertyIsExposedInProgram = PropertyIsExposedInProgram(propertyInfo)
    End Function
    Public Shared Function PropertyIsExposedInProgram(ByVal propertyInfo As PropertyInfo) As Boolean

        ' A property that cannot be found, or one with no cProgAttribute, counts as exposed.
        If propertyInfo Is Nothing Then Return True
        'loop through the attributes 
        Dim attr As Object
        For Each attr In propertyInfo.GetCustomAttributes(True)
            If TypeOf attr Is cProgAttribute Then
                Return DirectCast(attr, cProgAttribute).PropIsExposedInProgram
            End If
        Next
        Return True 'no attribute
    End Function

    'Determines if a class is exposed in the program (hidden to programmer)
    Public Shared Function ClassIsExposedInProgram(ByVal classType As Type) As Boolean

        ' Nothing is rejected with a cException instead of being given a default.
        If classType Is Nothing Then Throw New cException(cException.eType.InvalidParameter, "classType can not be Nothing")

        'loop through the attributes 
        Dim attr As Object
        For Each attr In classType.GetCustomAttributes(True)
            If TypeOf attr Is cProgAttribute Then
                Return DirectCast(attr, cProgAttribute).ClassIsExposedInProgram
            End If
        Next
        Return True 'no attribute
    End Function

    'gets the unique ID text for the class (used if you want to be able to name a class based on an ID--useful if you want to use the same initializing code for all class types)
    Public Shared Function ClassID(ByVal classType As Type) As String

        If classType Is Nothing Then Throw New cException(cException.eType.InvalidParameter, "classType can not be Nothing")

        'loop through the attributes 
        Dim attr As Object
        For Each attr In classType.GetCustomAttributes(True)
            If TypeOf attr Is cClassIDAttribute Then
                Return DirectCast(attr, cClassIDAttribute).Value
            End If
        Next
        ' Returns Nothing, not "", when the class has no cClassIDAttribute.
        Return Nothing
    End Function

    'returns the default class type if the c
    Public Shared Function IsDefaultType(ByVal classType As Type) As Type

        If classType Is Nothing Then Throw New cException(cException.eType.InvalidParameter, "classType can not be Nothing")

        'loop through the attributes (only the first attribute found is used)
        Dim attributes As Object() = classType.GetCustomAttributes(GetType(cClassTypeTextAttributeBase), _
                                                              False)

        Dim typeAttribute As cClassTypeTextAttributeBase
        ' Whatever the branch, the loop returns on its first element, so only the first
        ' cClassTypeTextAttributeBase is examined.
        For Each typeAttribute In attributes
            If typeAttribute.IsDefaultType Then
                Return typeAttribute.BaseType
            Else
                'not the default class type
                Return Nothing
            End If
        Next
        Return Nothing 'no attribute
    End Function
    'Returns the type of object (the text name for what is being classified) - ex "Beam" if you have a cAnalysis "cBeamFEA" and the text attribute is "Beam"
    'Overload 1: Display Name for The Type of an Analysis Type Class, given a General Type (That is, cAnalysis), and a Derived Type (that is, cBeamFEA)
    '            Example usage:
    '                string myAnalysisType as String = ObjectInfo.GetAnalysisTypeText(Of cAnalysis)(cBeamFEA)
    Public Shared Function ClassTypeText(Of T As cModelBase)() As String
        ' The type is fixed at compile time and constrained to cModelBase.
        Return ClassTypeText(GetType(T))
    End Function

    'Overload 2: Display Name for The Type of an Analysis Type Class, given a Derived Type
    '            Example usage:  
    '                string myAnalysisType as String = ObjectInfo.GetAnalysisTypeText(cBeamFEA)
    Public Shared Function ClassTypeText(ByVal classType As Type) As String


        If classType Is Nothing Then Throw New cException(cException.eType.InvalidParameter, "classType can not be Nothing")

        'loop through the attributes (only the first attribute found is used)
        Dim attributes As Object() = classType.GetCustomAttributes(GetType(cClassTypeTextAttributeBase), _
                                                              False)

        Dim typeAttribute As cClassTypeTextAttributeBase
        For Each typeAttribute In attributes
            ' Nothing means the class has no such attribute. "" means the attribute exists but
            ' carries no text.
            If typeAttribute.TypeText IsNot Nothing Then
                Return typeAttribute.TypeText
            Else
                'attribute without type text supplied...so must supply it or don't have this attribute identify itself
                Return ""
            End If
        Next
        Return Nothing 'no attribute
    End Function


    'Recovers all files which are Subclasses of (inherit from) a base class. Parameters baseType (type of base class) and assemblyType (any type within the assembly of interest are input)
    Public Shared Function GetSubClasses(baseType As Type, assemblyType As Type) As IEnumerable(Of Type)
        ' Deferred query. GetTypes runs each time the result is enumerated, and can throw
        ' ReflectionTypeLoadException if a type in the assembly cannot be loaded. IsSubclassOf
        ' excludes baseType itself but includes abstract and indirect subclasses.
        Return (From t In assemblyType.Assembly.GetTypes() Where t.IsSubclassOf(baseType)
                Select t)
    End Function

    'Overload 1: Get dervied class type for a table type
    Public Shared Function GetTableClassType(aType As Type) As Type
        Dim t As Type
        Dim baseType As Type
        ' Static local, so cTable's Type is looked up once and kept across calls.
        Static bType As Type = GetType(cTable)

        ' Every assembly of the types in cObjectFactory.AssemblyList is scanned in list order, and
        ' the first match wins. An assembly reached through two listed types is scanned twice.
        For Each baseType In cObjectFactory.AssemblyList
            For Each t In baseType.Assembly.GetTypes
                ' Only concrete classes derived from cTable qualify. Inherit False in the next
                ' line means the table attribute must be on that class itself.
                If Not t.IsAbstract AndAlso t.IsSubclassOf(bType) Then
                    Dim attributes As Object() = t.GetCustomAttributes(GetType(cClassTypeForTableAttribute), False)
                    Dim attribute As cClassTypeForTableAttribute
                    For Each attribute In attributes
                        ' Exact type equality: a table registered for a base class does not match
                        ' a derived aType.
                        If attribute.ClassType.Equals(aType) Then
                            ' We have a class type equality.  Return it
                            Return t
                        End If
                    Next
                End If
            Next
        Next

        Return Nothing 'no such type

    End Function

    'Gets All the PropertyInfos within the Type TObject (ex, Bridge Station Line Type from Table) that have a property relationship of type TProperty
    '(ex, Bridge Station Line type connected to a Bridge.Section..., inputs of property type TProperty connected to object of type TObject).
    'It then sorts through for those of TProperty type (ex, Bridge.Section).
    'Many other variables inside cAnalysisInstance, or Table, etc., are not of property type cModelObject instance (that is, Bridge.Section), so will be filtered out in final result.
    'Need specify either the TProperty type or Tobject Type (or generally, derived types as well), as you need to tell the program what properties to look for.
    'The properties by name are set in the NotifyPropertyShow methods in Table or Model Object classes (that is, Bridge.CS), where you add properties and set the "PropBool" argument to True
    'That is, for Table classes, use relationship AddReciprocalRecord. For Model object classes, use  ObjectModel.NotifyPropertyShow. However, the "PropBool" argument of both are used
    '
    'To Call this function, use something like:
    '   Imports System.Reflection
    '   Dim enumPropertyInfo As IEnumerable(Of PropertyInfo)
    '   enumPropertyInfos = GetPropertyInfosOfType(Of Double, cAnalysisInstance)()
    '
    '   will get property infos for properties of type Double within cAnalysisInstance class or dervied types.
    '   for trueExcludeOutsideReferences = true (default), excludes properties of a model object outside references from types in model object that extend the Table class type.
    '   Ex: Bridge Section Range is wrapped by Bridge LanesTable. If in cAnalysisInstance, this property info is gotten for property Bridge Section Range,
    '   this lane range will be excluded from the final property info list. 
    '
    'In comparison, GetPropertyInfo(p as Linq.expression) gets the property info of a specified property
    'GetPropertiesOfType returns the properties of the class type rather than the property infos of the class type
    '
    ' Overload 1: Filter on Types / classes (for LINQ) that derive from vmTable or dervied types...for getting property info
    Public Shared Function GetPropertyInfosOfType(Of TProperty As Class, TObject As Class)(Optional excludeOutsideReferences As Boolean = True) As IEnumerable(Of PropertyInfo)
        ' TProperty must be a reference type. Property types assignable to TProperty, including
        ' subclasses and implementers, are kept. The query is deferred, so filtering happens at
        ' enumeration.
        Return From prop In GetType(TObject).GetProperties()
            Where prop.CanRead AndAlso Not IsIndexedProperty(prop) AndAlso GetType(TProperty).IsAssignableFrom(prop.PropertyType)
            Where Not (excludeOutsideReferences AndAlso IsOutsideReferenceProperty(Of TObject)(prop))
            Select prop
    End Function

    Public Shared Function GetPropertyInfosOfType(Of TProperty As Class)(obj As Object, Optional excludeOutsideReferences As Boolean = True) As IEnumerable(Of PropertyInfo)
        Return From prop In obj.GetType().GetProperties()
            Where prop.CanRead AndAlso Not IsIndexedProperty(prop) AndAlso GetType(TProperty).IsAssignableFrom(prop.PropertyType)
            Where Not (excludeOutsideReferences AndAlso IsOutsideReferenceProperty(obj, prop))
            Select prop
    End Function

    'Filter on Types / classes (for LINQ) that derive from vmTable or dervied types...for getting property value
    Public Shared Function GetPropertiesOfType(Of TProperty As Class)(obj As Object, Optional excludeOutsideReferences As Boolean = True) As IEnumerable(Of TProperty)
        Return From prop In obj.GetType().GetProperties()
                Where prop.CanRead AndAlso Not IsIndexedProperty(prop) AndAlso GetType(TProperty).IsAssignableFrom(prop.PropertyType)
                Where Not (excludeOutsideReferences AndAlso IsOutsideReferenceProperty(obj, prop))
                Select prop, m = TryCast(prop.GetValue(obj, Nothing), TProperty)
                Where m IsNot Nothing
                Select m
    End Function

    'Function that tells if a property is an "Outside Reference" property, meaning that there is a cRRTable someplace else (counterExamples would be a location in a bridge, bridge section in a Bridge Section cRRTable, or a List of Locations connected to a bridge via a span or lane uniqueID connection)
    'Overload 1: Tobject is the type of base class (cModelbase or something that identifies a cRRTable as a column cProperty(cRRTable)
    Public Shared Function IsOutsideReferenceProperty(Of Tobject As Class)(ByVal myPropertyInfo As PropertyInfo) As Boolean
        If myPropertyInfo Is Nothing Then Return False
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(Tobject))
        ' The match is by name against the TypeDescriptor view of the type. A name that view does
        ' not list counts as not an outside reference.
        Dim prop As PropertyDescriptor = props(myPropertyInfo.Name)
        If prop Is Nothing Then Return False
        Return TypeOf prop.Attributes(GetType(cOutsideReferenceAttribute)) Is cOutsideReferenceAttribute
    End Function

    'Overload 1: Tobject is the type of base class (cModelbase or something that identifies a cRRTable as a column cProperty(cRRTable)
    Public Shared Function IsOutsideReferenceProperty(ByVal obj As Object, ByVal myPropertyInfo As PropertyInfo) As Boolean
        If obj Is Nothing Then Return False
        If myPropertyInfo Is Nothing Then Return False
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(obj.GetType())
        Dim prop As PropertyDescriptor = props(myPropertyInfo.Name)
        If prop Is Nothing Then Return False
        Return TypeOf prop.Attributes(GetType(cOutsideReferenceAttribute)) Is cOutsideReferenceAttribute
    End Function

    Public Shared Function IsIndexedProperty(myPropertyInfo As PropertyInfo) As Boolean
        ' Indexers have index parameters and cannot be read with GetValue(obj, Nothing), so the
        ' property filters above drop them.
        Return myPropertyInfo.GetIndexParameters.Length > 0
    End Function

    Public Shared Function GetOwnerGrid(context As ITypeDescriptorContext) As System.Windows.Forms.PropertyGrid
        GetOwnerGrid = Nothing
        If context Is Nothing Then Exit Function
        ' The context's runtime type has a public property named OwnerGrid (Mono's grid entry keeps
        ' its grid in the field property_grid). It is looked up by name on each call.
        Dim prop As PropertyInfo = context.GetType().GetProperty("OwnerGrid")
        If prop Is Nothing Then Return TryCast(context.GetType().GetField("property_grid", BindingFlags.Instance Or BindingFlags.NonPublic)?.GetValue(context), System.Windows.Forms.PropertyGrid)
        ' TryCast returns Nothing when the value is not a PropertyGrid.
        GetOwnerGrid = TryCast(prop.GetValue(context, Nothing), System.Windows.Forms.PropertyGrid)
    End Function

End Class
