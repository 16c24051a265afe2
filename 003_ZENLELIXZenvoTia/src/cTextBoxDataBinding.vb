Imports ZENLELIX.ZenvoTia.xMath
Imports ZENLELIX.ZenvoTia.eCommonFunctions
Imports ZENLELIX.ZenvoTia.xString
Imports System.Windows.Forms
Imports System.ComponentModel


Public Class cTextBoxDataBinding
    ''' <summary>
    ''' propertyName must name a property of myDataSource. Otherwise the descriptor lookup in
    ''' SetPropertyDisplayName gets Nothing and throws before the binding is added to the text box.
    ''' </summary>
    Public Sub New(ByVal myLabel As Label, ByVal myTextBox As TextBox, ByVal myLblUnits As Label, ByVal myToolTip As ToolTip, ByVal myDataSource As Object, ByVal propertyName As String, ByVal formName As String)
        ' Binds a textbox to the property grid object property in myDataSource.  MyLabel myLblUnits and myTooltip are set with
        ' the properties in myDataSource for the user.  myLabel is optional; myLblUnits can be nothing.  Nothing wrong with
        ' passing nothing for any of the above variables.
        m_Binding = New Binding("Text", myDataSource, propertyName)
        'SetPropertyDisplayName is an old forms style option that looks for attributes in the property of the object myDataSource
        'that match the property propertyName
        SetPropertyDisplayName(myDataSource, propertyName, myLabel, myLblUnits, myToolTip, formName)

        'The following adds the binding logic to the textbox
        Try
            ' A failed Add is only shown in a message box. The constructor still goes on to attach
            ' the double-click handler.
            myTextBox.DataBindings.Add(Binding)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        AddHandler myTextBox.DoubleClick, AddressOf TextBox_DoubleClick
    End Sub
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach Format and Parse. Assigning a new Binding
    ''' through the property moves both handlers to it, but does not add it to any text box.
    ''' </summary>
    Private WithEvents m_Binding As Binding
    Public Delegate Sub TextBoxDelegateHandler(ComponentName As String, PropertyName As String)
    Private m_TextBoxDelegate As TextBoxDelegateHandler

    Public Property Binding() As Binding
        Get
            'the following property is added since the binding variable m_binding is a private Variable
            Return m_Binding
        End Get
        Set(ByVal value As Binding)
            m_Binding = value
        End Set
    End Property
    Public Sub oBinding_Format(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs) Handles m_Binding.Format
        'This routine adjusts the data from m_Binding to display the appropriate unit formatting.
        'this now sets e.value
        'so the display in the property grid is formatted

        Dim Units As cDisplayUnit.eType
        ' The descriptor is looked up on every format. Only the first cUnitAttribute is used. With
        ' no cUnitAttribute, Units keeps the enum's default value.
        Dim pInfo As System.ComponentModel.PropertyDescriptor = TypeDescriptor.GetProperties(m_Binding.DataSource)(m_Binding.BindingMemberInfo.BindingMember)
        Dim Attr As System.Attribute
        For Each Attr In pInfo.Attributes
            If TypeOf Attr Is cUnitAttribute Then
                Dim uAttr As cUnitAttribute = Attr
                Units = uAttr.CurrentUnitsType
                Exit For
            End If
        Next
        'change value to reflect units
        If cDisplayUnit.UnitsTypeIsText(Units) Then Return '3-2017

        ' Text unit types return above with e.Value untouched. Numeric values go from the stored
        ' SI value to display units.
        e.Value = cDisplayUnit.GetDisplayValue(e.Value, Units)
    End Sub
    Public Sub OBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs) Handles m_Binding.Parse
        'this routine switches the values to SI when the data is passed to the m_Binding
        'values passed are e.Value = what is in the textbox and sender.DisplayText = what is shown in the textbox
        If TypeOf e.Value Is String Then
            'Code the valid responses into the validation routine!
            Dim pInfo As System.ComponentModel.PropertyDescriptor = TypeDescriptor.GetProperties(m_Binding.DataSource)(m_Binding.BindingMemberInfo.BindingMember)
            Dim MinimumCheck As cUnitAttribute.eCheckMin : Dim MinimumValue As Double
            Dim MaximumCheck As cUnitAttribute.eCheckMax : Dim MaximumValue As Double
            Dim myUnitsType As cDisplayUnit.eType
            Dim Attr As System.Attribute
            ' The first cUnitAttribute supplies the unit type and both limits. With none, every
            ' field keeps its default value.
            For Each Attr In pInfo.Attributes
                If TypeOf Attr Is cUnitAttribute Then
                    Dim uAttr As cUnitAttribute = Attr
                    myUnitsType = uAttr.CurrentUnitsType
                    MinimumCheck = uAttr.MinimumValueCheck : MinimumValue = uAttr.MinimumValue
                    MaximumCheck = uAttr.MaximumValueCheck : MaximumValue = uAttr.MaximumValue
                    Exit For
                End If
            Next
            'change value to reflect units -- this might not work good for relative temperature
            'exit if text unit type set above!
            If cDisplayUnit.UnitsTypeIsText(myUnitsType) Then Return '3-2017

            'setup the calculator's conversion units since it expects to be outside of a dialog
            'conversions to SI units from DbInteractive
            xApplication.Calculator.Settings.CalculatorUnitType = myUnitsType
            ' These calculator settings are shared. Every parse of a numeric field overwrites them
            ' with the current display units for its own unit type.
            xApplication.Calculator.Settings.DBInteractiveColumnUnits.Length = xApplication.ObjectModel.CurrentDisplayUnitSet(myUnitsType).Length
            xApplication.Calculator.Settings.DBInteractiveColumnUnits.Force = xApplication.ObjectModel.CurrentDisplayUnitSet(myUnitsType).Force
            xApplication.Calculator.Settings.DBInteractiveColumnUnits.Temperature = xApplication.ObjectModel.CurrentDisplayUnitSet(myUnitsType).Temperature
            xApplication.Calculator.Settings.LengthUnitSpecial = xApplication.ObjectModel.CurrentDisplayUnitSet(myUnitsType).LengthUnitSpecial

            Dim sTmpWidth As String
            Try
                sTmpWidth = CType(e.Value, String)
            Catch exE As Exception
                Throw New ArgumentException("Can not convert '" & e.Value.ToString & "' to a string")
            End Try
            'we know we have a string here, and we do in DII


            If Not IsNothing(sTmpWidth) Then
                Dim SimpleOutFormat As Boolean
                'If e.value is not a valid number or the empty string, then reset the
                'text back to the value passed in.
                'we can only do this if we are converting the value for formula here!
                SimpleOutFormat = myUnitsType = cDisplayUnit.eType.UnitlessInteger
                ' On a rejected entry, e.Value is replaced with a fixed non-numeric string and
                ' pInfo.SetValue is skipped, so this routine leaves the stored value unchanged.
                ' The same pattern is used by every limit check below.
                If Not cDisplayUnit.CheckNum(sTmpWidth, SimpleOutFormat, False) Then
                    cPgmMsgBox.Display(sTmpWidth & Space(1) & "is an illegal value!  Value was ignored.", MsgBoxStyle.Exclamation, "", False)
                    e.Value = "SomeText" '3-2017
                    Return
                End If

                'reset the value to a number if it passed the number check
                Dim TmpValue
                ' UnitlessInteger is the only type parsed as an integer. It is also the only type
                ' that passes SimpleOutFormat to CheckNum.
                If myUnitsType = cDisplayUnit.eType.UnitlessInteger Then
                    TmpValue = CInt(sTmpWidth)
                Else
                    TmpValue = CDbl(sTmpWidth)
                End If


                'Minimum Value Checks
                Select Case MinimumCheck
                    ' The limits are compared with the number as typed, in display units, before
                    ' the SI conversion further down.
                    Case cUnitAttribute.eCheckMin.None
                        'anything goes!
                    Case cUnitAttribute.eCheckMin.CanNotBeLessThanOrEqualTo
                        If CDblX(CStr(TmpValue)) <= MinimumValue Then
                            cPgmMsgBox.Display( _
                             "Value must be greater than" & Space(1) & _
                             MinimumValue & Space(1) & "!  Value" & Space(1) & _
                             TmpValue & Space(1) & "was ignored.", _
                                MsgBoxStyle.Exclamation, "", False)
                            e.Value = "SomeText" '3-2017
                            Return
                        End If
                    ' This is an inclusive bound. An entry equal to MinimumValue passes.
                    Case cUnitAttribute.eCheckMin.CanNotBeLessThan
                        If CDblX(CStr(TmpValue)) < MinimumValue Then
                            cPgmMsgBox.Display( _
                             "Value must be greater than or equal to" & Space(1) & _
                             MinimumValue & Space(1) & "!  Value" & Space(1) & _
                             TmpValue & Space(1) & "was ignored.", _
                                MsgBoxStyle.Exclamation, "", False)
                            e.Value = "SomeText" '3-2017
                            Return
                        End If

                End Select

                'maximum value
                Select Case MaximumCheck
                    Case cUnitAttribute.eCheckMax.None
                        'anything goes!
                    Case cUnitAttribute.eCheckMax.CanNotBeGreaterThanOrEqualTo
                        If CDblX(CStr(TmpValue)) >= MaximumValue Then
                            cPgmMsgBox.Display( _
                             "Value must be less than" & Space(1) & _
                             MaximumValue & Space(1) & "!  Value" & Space(1) & _
                             TmpValue & Space(1) & "was ignored.", _
                                MsgBoxStyle.Exclamation, "", False)
                            e.Value = "SomeText" '3-2017
                            Return
                        End If
                    ' This is an inclusive bound. An entry equal to MaximumValue passes.
                    Case cUnitAttribute.eCheckMax.CanNotBeGreaterThan
                        If CDblX(CStr(TmpValue)) > MaximumValue Then
                            cPgmMsgBox.Display( _
                             "Value must be less than or equal to" & Space(1) & _
                             MaximumValue & Space(1) & "!  Value" & Space(1) & _
                             TmpValue & Space(1) & "was ignored.", _
                                MsgBoxStyle.Exclamation, "", False)
                            e.Value = "SomeText" '3-2017
                            Return
                        End If
                End Select

                'output
                Dim SI_MulFactor As Double
                ' The entry is divided by the display set's conversion factor. For example, with
                ' ConversionFactor 1000, a typed 2500 is stored as 2.5. A negative result falls
                ' back to 1, which stores the number unconverted.
                SI_MulFactor = 1 / xApplication.ObjectModel.CurrentDisplayUnitSet(myUnitsType).ConversionFactor
                If SI_MulFactor <= 0 Then SI_MulFactor = 1
                If myUnitsType = cDisplayUnit.eType.UnitlessInteger Then
                    ' For integers, the product goes through a string back to a Long, so the
                    ' stored value stays a whole number.
                    e.Value = CLngX(CStr(CLngX(sTmpWidth) * SI_MulFactor))
                Else
                    e.Value = CDblX(sTmpWidth) * SI_MulFactor
                End If
                'actually set the property grid value
                'e.Value and pInfo.SetValue are both needed...that should not be true
                pInfo.SetValue(m_Binding.DataSource, e.Value)
                ' The client is notified only after SetValue succeeds. Rejected entries return
                ' earlier and never reach this call.
                If Not m_TextBoxDelegate Is Nothing Then
                    m_TextBoxDelegate(pInfo.ComponentType.Name, pInfo.Name)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Only one client method is held, so each call replaces the previous one.
    ''' </summary>
    Public Sub OnTextBoxChanged(ByVal ClientMethod As TextBoxDelegateHandler)
        m_TextBoxDelegate = ClientMethod
    End Sub
    Private Sub TextBox_DoubleClick(ByVal EventSender As Object, ByVal e As System.EventArgs)
        ' The cast holds because the constructor attaches this handler only to a TextBox.
        fFormBase.TextBoxDoubleClickShared(xApplication.ObjectModel, CType(EventSender, TextBox), False)
    End Sub
    Private Sub SetPropertyDisplayName(ByVal Obj As Object, ByVal PropertyName As String, Optional ByRef MyLabel As Label = Nothing, Optional ByRef MyLblUnits As Label = Nothing, Optional ByRef MyToolTip As ToolTip = Nothing, Optional ByRef MyFormName As String = "UseObjectProperty")
        '1-27-11
        'updates the Display Name that appears in the property grid for a property of obj
        'specified by propertyname
        'see cGradingContainer, cFastenerContainer, and cTensileStrength for examples of 
        'propertyname attributes set
        Dim PropertyAttrbCol As System.ComponentModel.AttributeCollection
        ' This stays Text when the property has no cUnitAttribute. In that case the unit label and
        ' its tooltip are left unchanged.
        Dim DisplayUnitType As cDisplayUnit.eType = cDisplayUnit.eType.Text
        Dim Attrb As System.Attribute
        Dim TmpDisplayName As String = ""
        Dim TmpDescription As String = ""
        Dim TmpUnit As String = ""
        Dim TmpUnit_dft As String = ""
        Dim TmpUnitsString As String = ""

        'Find display unit attribute (i.e. cUnitAttribute) for the property specified by propertyname
        PropertyAttrbCol = TypeDescriptor.GetProperties(Obj)(PropertyName).Attributes
        For Each Attrb In PropertyAttrbCol
            If TypeOf Attrb Is cUnitAttribute Then
                Dim TmpAttr As cUnitAttribute = Attrb
                DisplayUnitType = TmpAttr.CurrentUnitsType
                ' This uses the same display unit set that Parse later uses for the SI conversion,
                ' so the label names the unit the typed number is read in.
                With xApplication.ObjectModel.CurrentDisplayUnitSet.Item(DisplayUnitType)
                    'set the units in the attribute after resolving the settings
                    TmpUnit = cDisplayUnit.Name(DisplayUnitType, .Length, .Force, .Temperature, .LengthUnitSpecial, 0, True)
                    If Not MyLblUnits Is Nothing Then
                        'set the unit label with the correct resolved unit
                        MyLblUnits.Text = TmpUnit
                        TmpUnitsString = cEnumTypeConverter.GetEnumDescription(DisplayUnitType, False)
                        ' The units tooltip reads as the unit name, two spaces, then the unit
                        ' type's description in brackets.
                        If Not MyToolTip Is Nothing Then
                            'set the unit label tooltip with the correct resolved unit                            
                            MyToolTip.SetToolTip(MyLblUnits, TmpUnit & Space(2) & "[" & TmpUnitsString & "]")
                        End If
                    End If
                    'Remove objects from memory
                End With
                Exit For
            End If
        Next

        ' TmpDisplayName starts as "", so this search always runs. A property with no
        ' DisplayNameAttribute leaves the label text empty.
        If TmpDisplayName = "" Then
            'display name attrbute was not found so use the display name
            For Each Attrb In PropertyAttrbCol
                'Have to step through all to find the FIRST one as it does
                If TypeOf Attrb Is System.ComponentModel.DisplayNameAttribute Then
                    ' The loop has no Exit For, so if several attributes match, the last one found
                    ' wins.
                    Dim TmpAttr As System.ComponentModel.DisplayNameAttribute = Attrb
                    TmpDisplayName = TmpAttr.DisplayName
                End If
            Next
        End If

        'Description is the first choice - override these settings with the description attribrute
        For Each Attrb In PropertyAttrbCol
            ' The loop has no Exit For here either, so the last DescriptionAttribute found wins.
            ' With none, the label tooltip is set to "".
            If TypeOf Attrb Is System.ComponentModel.DescriptionAttribute Then
                Dim TmpAttr As System.ComponentModel.DescriptionAttribute = Attrb
                TmpDescription = TmpAttr.Description
            End If
        Next


        ' The label tooltip is set only when a label is passed.
        If Not MyLabel Is Nothing Then
            'Assign the property names
            MyLabel.Text = TmpDisplayName
            If Not MyToolTip Is Nothing Then
                'Assign longer name as the tooltip for the properties
                MyToolTip.SetToolTip(MyLabel, TmpDescription)
            End If
        End If
    End Sub

End Class
