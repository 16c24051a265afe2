' A numeric grid item holding a current and a default Double, with an optional range that clamps
' both when checking is Automatic. Every write to Value, whether direct, from parsed text in
' ValueString or from SetDefaultValue, passes through the Value setter. That setter sets Changed
' and raises ValueChanged only when the stored number actually differs. The range defaults to 0 to
' 100, but nothing is clamped until Automatic checking is selected, usually through
' SetValidationRange.
Namespace ZenleLixAvdPropertyGrid
Public Class PropertyItemDouble
  Inherits PropertyItemGeneric

#Region ".:: Member Variables ::."
  Private mValue As Double = 0.0
  Private mDefaultValue As Double = 0.0
  Private mMinValue As Double = 0
  Private mMaxValue As Double = 100
  Private mIncrement As Double = 1
  ''' <summary>
  ''' Disabled by default, so values outside the range are stored as given.
  ''' </summary>
  Private mValidationRangeCheck As ValidationRangeCheckType = ValidationRangeCheckType.Disabled
  Private mEngineeringUnit As String = ""
  Private mDecimalPlaces As Integer = 1
#End Region
#Region ".:: Constructors ::."
  Public Sub New()
    Me.Text = "New double item" 'Set default text
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Double)
    Me.Text = text
    ' DefaultValue is set first; a start value of 0.0 equals the initial mValue, so Changed stays
    ' False.
    Me.DefaultValue = value
    Me.Value = value
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Double, ByVal defaultValue As Double)
    Me.Text = text
    Me.DefaultValue = defaultValue
    Me.Value = value
  End Sub
#End Region

#Region ".:: Public Interface ::."
  Public Property Value() As Double
    Get
      Return mValue
    End Get
    Set(ByVal value As Double)
      Dim currentValue As Double = mValue
      If mValidationRangeCheck = ValidationRangeCheckType.Automatic Then
        If value < mMinValue Then
          mValue = mMinValue
        ElseIf value > mMaxValue Then
          mValue = mMaxValue
        Else
          mValue = value
        End If
      Else
        mValue = value
      End If
      ' Changed reflects only the last assignment: with range 0 to 100 in Automatic mode and
      ' mValue already 100, setting 150 clamps to 100, so Changed becomes False and no event
      ' fires.
      Me.Changed = currentValue <> mValue
      If Me.Changed Then
        RaiseValueChanged(mValue)
      End If
    End Set
  End Property

  Public Property DefaultValue() As Double
    Get
      Return mDefaultValue
    End Get
    Set(ByVal value As Double)
      If mValidationRangeCheck = ValidationRangeCheckType.Automatic Then
        If value < mMinValue Then
          mDefaultValue = mMinValue
        ElseIf value > mMaxValue Then
          mDefaultValue = mMaxValue
        Else
          mDefaultValue = value
        End If
      Else
        mDefaultValue = value
      End If
    End Set
  End Property

  Public Overrides Property ValueString() As String
    Get
      If mEngineeringUnit.Length > 0 Then
        ' The unit follows one space, which the setter below cuts off again when parsing.
        Return mValue.ToString(Me.Format) & " " & Me.EngineeringUnit
      Else
        Return mValue.ToString(Me.Format)
      End If
    End Get
    Set(ByVal value As String)
      Try
        Dim dValue As Double
        Dim idx As Integer
        Dim textValue As String = value
        ' The text is cut at the first space, "(" or "[", so "12.5 mm" becomes "12.5"; a match at
        ' index 0 is left in place.
        idx = textValue.IndexOf(" "c)
        If idx > 0 Then
          textValue = textValue.Remove(idx)
        End If
        idx = textValue.IndexOf("("c)
        If idx > 0 Then
          textValue = textValue.Remove(idx)
        End If
        idx = textValue.IndexOf("["c)
        If idx > 0 Then
          textValue = textValue.Remove(idx)
        End If

        ' Text that cannot be parsed, or a Nothing input, throws; the empty Catch then leaves
        ' Value as it was.
        dValue = Convert.ToDouble(textValue)
        ' Going through the Value setter applies clamping, Changed and ValueChanged to typed
        ' input.
        Me.Value = dValue
      Catch
      End Try
    End Set
  End Property

  Public ReadOnly Property Minimum() As Double
    Get
      Return mMinValue
    End Get
  End Property

  Public ReadOnly Property Maximum() As Double
    Get
      Return mMaxValue
    End Get
  End Property

  Public ReadOnly Property Increment() As Double
    Get
      Return mIncrement
    End Get
  End Property

  Public Property EngineeringUnit() As String
    Get
      Return mEngineeringUnit
    End Get
    Set(ByVal value As String)
      ' Surrounding blanks are dropped so ValueString checks only for a real unit; a Nothing value
      ' throws here.
      mEngineeringUnit = value.Trim
    End Set
  End Property

  Public Property ValidationRangeCheck() As ValidationRangeCheckType
    Get
      Return mValidationRangeCheck
    End Get
    Set(ByVal value As ValidationRangeCheckType)
      mValidationRangeCheck = value
    End Set
  End Property

  Public Property DecimalPlaces() As Integer
    Get
      Return mDecimalPlaces
    End Get
    Set(ByVal value As Integer)
      ' Keeps the count within 0 to 10, so 12 is stored as 10 and -1 as 0.
      If value < 0 Then
        mDecimalPlaces = 0
      ElseIf value > 10 Then
        mDecimalPlaces = 10
      Else
        mDecimalPlaces = value
      End If
    End Set
  End Property

  Public Sub SetValidationRange(ByVal minValue As Double, ByVal maxValue As Double, ByVal incrementStep As Double, ByVal validationRangeCheck As ValidationRangeCheckType)
    If minValue = maxValue Then
      Throw New ArgumentException("Parameters minValue and MaxValue can't be equal!", "minValue, maxValue")
    End If

    ' Swapped bounds are accepted: (100, 0) gives a minimum of 0 and a maximum of 100.
    If minValue > maxValue Then
      'map min and max
      mMinValue = maxValue
      mMaxValue = minValue
    Else
      mMinValue = minValue
      mMaxValue = maxValue
    End If

    mIncrement = incrementStep
    Me.ValidationRangeCheck = validationRangeCheck
    ' The current value is clamped directly, bypassing the setter, so Changed and ValueChanged are
    ' not touched; mDefaultValue is not re-clamped and may lie outside the new range.
    If validationRangeCheck = ValidationRangeCheckType.Automatic Then
      If mValue < mMinValue Then
        mValue = mMinValue
      End If
      If mValue > mMaxValue Then
        mValue = mMaxValue
      End If
    End If
  End Sub

  Public Overrides Sub SetDefaultValue()
    ' Uses the Value setter, so the default is clamped to the current range and ValueChanged fires
    ' if the value moves.
    Me.Value = Me.DefaultValue
  End Sub
#End Region
#Region ".:: Events ::."
  Public Delegate Sub ValueChangedHandle(ByVal sender As Object, ByVal value As Double)
  Public Event ValueChanged As ValueChangedHandle

  Private Sub RaiseValueChanged(ByVal value As Double)
    RaiseEvent ValueChanged(Me, value)
  End Sub
#End Region
End Class
End Namespace
