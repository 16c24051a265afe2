' A grid entry holding a DateTime and its default. Value records in Changed whether the last
' assignment altered it. ValueString renders the value with the base Format if one is set,
' otherwise by DateTimeType. It parses edited text with DateTime.TryParse, and text that does not
' parse leaves the value unchanged.
Namespace ZenleLixAvdPropertyGrid
Public Class PropertyItemDateTime
  Inherits PropertyItemGeneric

#Region ".:: Member Variables ::."
  ''' <summary>
  ''' Taken from the date at construction, with the time at midnight.
  ''' </summary>
  Private mValue As DateTime = DateTime.Today
  Private mDefaultValue As DateTime = DateTime.Today
  Private mDateTimeType As DateTimeType = DateTimeType.OnlyDate
#End Region
#Region ".:: Constructors ::."
  Public Sub New()
    Me.Text = "New date/time item" 'Set default text
  End Sub

  Public Sub New(ByVal text As String, ByVal value As DateTime)
    Me.Text = text
    Me.DefaultValue = value
    Me.Value = value
  End Sub

  Public Sub New(ByVal text As String, ByVal value As DateTime, ByVal defaultValue As DateTime)
    Me.Text = text
    Me.DefaultValue = defaultValue
    Me.Value = value
  End Sub
#End Region

#Region ".:: Public Interface ::."
  Public Property Value() As DateTime
    Get
      Return mValue
    End Get
    Set(ByVal value As DateTime)
      Dim currentValue As DateTime = mValue
      mValue = value
      ' DateTime comparison looks at ticks only, so a value that differs only in Kind does not set
      ' Changed.
      Me.Changed = currentValue <> mValue
    End Set
  End Property

  Public Property DefaultValue() As DateTime
    Get
      Return mDefaultValue
    End Get
    Set(ByVal value As DateTime)
      mDefaultValue = value
    End Set
  End Property

  ''' <summary>Which part of the value ValueString shows.</summary>
  Public Property DateTimeType() As DateTimeType
    Get
      Return mDateTimeType
    End Get
    Set(ByVal value As DateTimeType)
      mDateTimeType = value
    End Set
  End Property

  ''' <summary>A Format, when set, wins over DateTimeType.</summary>
  Public Overrides Property ValueString() As String
    Get
      If Me.Format.Length > 0 Then
        ' For example, a Format of "HH:mm" shows only hours and minutes.
        Return mValue.ToString(Me.Format)
      End If
      Select Case mDateTimeType
        ' Time and date strings here follow the current culture.
        Case DateTimeType.OnlyTime : Return mValue.ToLongTimeString()
        Case DateTimeType.DateAndTime : Return mValue.ToString()
        Case Else : Return mValue.ToShortDateString()
      End Select
    End Get
    Set(ByVal value As String)
      Dim dValue As DateTime
      ' Parsing uses the current culture. Text with only a time, as OnlyTime shows, parses to
      ' today's date with that time, so editing such an entry replaces its date part.
      If DateTime.TryParse(value, dValue) Then
        Me.Value = dValue
      End If
    End Set
  End Property

  Public Overrides Sub SetDefaultValue()
    Me.Value = Me.DefaultValue
  End Sub
#End Region
End Class
End Namespace
