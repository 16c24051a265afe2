Imports System.ComponentModel

'**************************************************************************
'*
'*  FILE:      Radio_Button_Data_Binding_Judged_Enum.vb
'*
'*  PURPOSE:   Handles radio buttons data binding automatically to enums.
'*
'**************************************************************************

Public Class cRadioButtonDataBindingToEnum
    ''' <summary>
    ''' Parameterless callback that runs after a selection has been written to the data source.
    ''' </summary>
    Public Delegate Sub RadioButtonDelegateHandler()

    Private m_RadioButtonDelegate As RadioButtonDelegateHandler
    Private m_DataSource As Object
    Private m_DataMember As String
    ''' <summary>
    ''' m_RadioButtons and m_EnumItem are parallel arrays: button i stands for enum item i.
    ''' </summary>
    Private m_RadioButtons() As RadioButton
    Private m_EnumItem() As Object

    '----------------------------------------------------------------------------
    '  Method   : Initialize
    '  Purpose  : Binds the radio buttons to the enum values of a data member.
    '  Returns  : True when the binding succeeded
    '----------------------------------------------------------------------------
    Function Initialize(ByVal RadioButtons() As RadioButton, _
                        ByVal EnumItem() As Object, _
                        ByVal DataSource As Object, _
                        ByVal DataMember As String, _
                        ByVal FormName As String) As Boolean
        ' Any exception returns False. This includes an unknown DataMember, where the property
        ' lookup gives Nothing, and an EnumItem array shorter than RadioButtons. Handlers attached
        ' before the failure stay attached.
        Try
            Dim UBoundOfPassedRadioButtonsArray As Integer = UBound(RadioButtons)
            m_DataSource = DataSource
            m_DataMember = DataMember
            Dim CurrentSourceProperty As PropertyDescriptor = TypeDescriptor.GetProperties(m_DataSource)(m_DataMember)
            Dim CurrentSourceValue As Object = CurrentSourceProperty.GetValue(DataSource)

            ' Both arrays match the passed button array. A Nothing button leaves an empty slot.
            ReDim m_RadioButtons(UBoundOfPassedRadioButtonsArray)
            ReDim m_EnumItem(UBoundOfPassedRadioButtonsArray)

            Dim RBX As RadioButton
            For CountX As Integer = 0 To UBoundOfPassedRadioButtonsArray
                RBX = RadioButtons(CountX)

                If Not RBX Is Nothing Then
                    '** We need to make sure that we set the radio buttons checked state
                    m_RadioButtons(CountX) = RBX
                    m_EnumItem(CountX) = EnumItem(CountX)

                    '** Add handlers to the radio buttons to be activated when a radio button is selected
                    '** by the user
                    AddHandler RBX.CheckedChanged, AddressOf RadioButton_CheckedChanged

                    '** Check the current radio button which matches the enum
                    If CurrentSourceValue.Equals(m_EnumItem(CountX)) Then
                        RBX.Checked = True
                    End If

                    ' The caption comes from the enum item's description, replacing any designer
                    ' text.
                    RBX.Text = cEnumTypeConverter.GetEnumDescription(m_EnumItem(CountX), False)
                End If
            Next

            Return True

        Catch ex As Exception
            '** We need to return False and see what happens when we receive the call without
            '** initializing the radio buttons.
            Return False
        End Try

    End Function

    '----------------------------------------------------------------------------
    '  Method   : RadioButton_CheckedChanged
    '  Purpose  : Delegate called when the user select one of the radio buttons.
    '  Returns  : nothing
    '----------------------------------------------------------------------------
    Public Sub RadioButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentSourceProperty As PropertyDescriptor

        '** Find out which radio button the user selected
        CurrentSourceProperty = TypeDescriptor.GetProperties(m_DataSource)(m_DataMember)
        For CountX As Integer = 0 To UBound(m_RadioButtons)
            ' CheckedChanged also fires on the button losing its check. Only the newly checked
            ' sender writes a value, and empty slots never match.
            If sender.Equals(m_RadioButtons(CountX)) AndAlso m_RadioButtons(CountX).Checked Then
                '** Set the new value of our data member based on the currently checked radio button
                CurrentSourceProperty.SetValue(m_DataSource, m_EnumItem(CountX))
                If m_RadioButtonDelegate IsNot Nothing Then
                    m_RadioButtonDelegate()
                End If
                Exit For
            End If
        Next
    End Sub

    '----------------------------------------------------------------------------
    '  Method   : OnRadioButtonCheckedChanged
    '  Purpose  : Called by the containing dialog.  A bit ugly because this should
    '             eventually be set up to generate events.  This is a quick fix.
    '  Returns  : nothing
    '----------------------------------------------------------------------------
    Public Sub OnRadioButtonCheckedChanged(ByVal ClientMethod As RadioButtonDelegateHandler)
        ' This replaces any earlier callback, and passing Nothing turns the callback off.
        m_RadioButtonDelegate = ClientMethod
    End Sub

End Class
