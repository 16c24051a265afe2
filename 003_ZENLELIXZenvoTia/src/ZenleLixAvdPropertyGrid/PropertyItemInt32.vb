' Holds an integer value for the property grid, along with a default and an optional
' minimum/maximum range. It shows the value as text with an optional engineering unit and parses
' text back into a number. Value and DefaultValue are clamped into the range only while
' ValidationRangeCheck is on. SetValidationRange sets the bounds, turns checking on and clamps the
' current value. The ValueString setter strips any unit text and then goes through Value, so typed
' input gets the same clamping and change notification. Call order matters: a DefaultValue
' assigned before SetValidationRange is never clamped afterwards.
Imports System.Windows.Forms.ComponentModel.Com2Interop

Namespace ZenleLixAvdPropertyGrid

    Public Class PropertyItemInt32
        Inherits PropertyItemGeneric

        ''***********************************************************************
        ''Private variables
        Private mValue As Int32 = 0
        Private mDefaultValue As Int32 = 0
        Private mMinValue As Int32 = 0
        Private mMaxValue As Int32 = 100
        Private mIncrement As Int32 = 1
        Private mValidationRangeCheck As Boolean = False
        Private mEngineeringUnit As String = ""
        Private mHexadecimal As Boolean = False

        ''***********************************************************************
        ''Construction
        Public Sub New()
            Me.Text = "New int32 item"
        End Sub

        Public Sub New(ByVal text As String, ByVal value As Int32)
            Me.Text = text
            ' DefaultValue is set before Value. Because mValue starts at 0, any nonzero value here
            ' marks the item Changed and raises ValueChanged, though nothing can be subscribed
            ' yet.
            Me.DefaultValue = value
            Me.Value = value
        End Sub

        Public Sub New(ByVal text As String, ByVal value As Int32, ByVal defaultValue As Int32)
            Me.Text = text
            Me.DefaultValue = defaultValue
            Me.Value = value
        End Sub

        ''***********************************************************************
        ''Properties
        Public Property Value() As Int32
            Get
                Return mValue
            End Get
            Set(ByVal value As Int32)
                ' The previous value is captured so that a change can be detected after clamping.
                Dim OldValue As Int32 = mValue
                If (Me.mValidationRangeCheck = True) Then

                    ' With range 0..100, assigning 150 stores 100 and assigning -3 stores 0.
                    If value < Me.mMinValue Then
                        mValue = mMinValue
                    ElseIf value > Me.mMaxValue Then
                        mValue = mMaxValue
                    Else
                        mValue = value
                    End If
                Else
                    mValue = value
                End If
                ' Changed is recomputed on every assignment. For example, assigning 150 while
                ' already at the maximum of 100 sets Changed to False and raises no event.
                Me.Changed = Not (OldValue = mValue)
                If Changed Then
                    RaiseValueChanged(mValue)
                End If

            End Set
        End Property

        Public Property DefaultValue() As Int32
            Get
                Return mDefaultValue
            End Get
            Set(ByVal value As Int32)
                ' This clamps the same way as Value but raises no event and does not touch
                ' Changed.
                If (Me.mValidationRangeCheck = True) Then
                    If value < Me.mMinValue Then
                        mDefaultValue = mMinValue
                    ElseIf value > Me.mMaxValue Then
                        mDefaultValue = mMaxValue
                    Else
                        mDefaultValue = value
                    End If
                Else
                    mDefaultValue = value
                End If
            End Set
        End Property

        '*****************************************************
        'Override property
        Overrides Public Property ValueString() As String
            Get
                ' The unit follows the formatted number after a single space, which is the
                ' separator the setter below looks for first.
                If (Me.mEngineeringUnit.Length > 0) Then
                    Return mValue.ToString(Format) + " " + Me.EngineeringUnit
                Else
                    Return mValue.ToString(Format)
                End If
            End Get
            Set(ByVal value As String)
                'Set value by string value
                Try
                    Dim iFirstSpace As Integer
                    Dim sValue As String = value

                    ' remove engineering unit from the value string by searching for first space...
                    iFirstSpace = sValue.IndexOf(" "c)
                    ' The test is > 0 rather than >= 0, so a separator in the first position is
                    ' left alone. For example, "42 mm" becomes "42".
                    If (iFirstSpace > 0) Then
                        sValue = sValue.Remove(iFirstSpace)
                    End If

                    ' This handles units written in brackets without a space, e.g. "42(mm)" or
                    ' "42[mm]" both reduce to "42".
                    iFirstSpace = sValue.IndexOf("("c)
                    If (iFirstSpace > 0) Then
                        sValue = sValue.Remove(iFirstSpace)
                    End If

                    iFirstSpace = sValue.IndexOf("["c)
                    If (iFirstSpace > 0) Then
                        sValue = sValue.Remove(iFirstSpace)
                    End If

                    ' If the text does not parse as an Int32 or is out of its range, the empty
                    ' Catch swallows the error, so Value stays unchanged and no event fires.
                    Dim dlgValue As Int32 = Convert.ToInt32(sValue)
                    Me.Value = dlgValue
                Catch

                End Try
            End Set
        End Property

        Public ReadOnly Property Minimum() As Int32
            Get
                Return mMinValue
            End Get
        End Property

        Public ReadOnly Property Maximum() As Int32
            Get
                Return mMaxValue
            End Get
        End Property

        ''' <summary>
        ''' This step is only stored and returned; nothing in this class uses it for clamping.
        ''' </summary>
        Public ReadOnly Property Increment() As Int32
            Get
                Return mIncrement
            End Get
        End Property

        Public Property EngineeringUnit() As String
            Get
                Return mEngineeringUnit
            End Get
            Set(ByVal value As String)
                ' The unit is trimmed, so a whitespace-only unit counts as empty and adds no
                ' trailing space to ValueString.
                mEngineeringUnit = value.Trim
            End Set
        End Property

        Public Property ValidationRangeCheck() As Boolean
            Get
                Return mValidationRangeCheck
            End Get
            Set(ByVal value As Boolean)
                mValidationRangeCheck = value
            End Set
        End Property

        Public Property Hexadecimal() As Boolean
            Get
                Return mHexadecimal
            End Get
            Set(ByVal value As Boolean)
                mHexadecimal = value
            End Set
        End Property
        ''***********************************************************************
        ''Methods
        Public Sub SetValidationRange(ByVal minValue As Int32, ByVal maxValue As Int32, ByVal incrementStep As Int32)
            ' Equal bounds are rejected. Reversed bounds are swapped, so (10, 0, 1) gives the
            ' range 0..10.
            If minValue = maxValue Then
                Throw New ArgumentException("Parameters minValue and MaxValue can't be equal!", "minValue, maxValue")
            Else
                If (minValue > maxValue) Then
                    mMinValue = maxValue
                    mMaxValue = minValue
                Else
                    mMinValue = minValue
                    mMaxValue = maxValue
                End If
                mIncrement = incrementStep
                Me.ValidationRangeCheck = True
                ' mValue is clamped directly, bypassing the Value setter, so neither Changed nor
                ' ValueChanged reflects this adjustment. mDefaultValue is left as it was.
                If (Me.mValue < Me.mMinValue) Then
                    Me.mValue = Me.mMinValue
                End If
                If (Me.mValue > Me.mMaxValue) Then
                    Me.mValue = Me.mMaxValue
                End If

            End If
        End Sub

        Overrides Sub SetDefaultValue()
            ' Restoring goes through the Value setter, so the default is clamped again and raises
            ' ValueChanged if it differs from the current value.
            Me.Value = DefaultValue
        End Sub

        ''***********************************************************************
        ''Events
        Public Delegate Sub ValueChangedHandle(ByVal sender As Object, ByVal value As Int32)
        ''' <summary>
        ''' Handlers receive the value as stored, i.e. after clamping, not the value that was
        ''' assigned.
        ''' </summary>
        Public Event ValueChanged As ValueChangedHandle
        Private Sub RaiseValueChanged(ByVal value As Int32)
            RaiseEvent ValueChanged(Me, value)
        End Sub

    End Class

End Namespace
