' A progress entry whose Value and DefaultValue are both clamped into 0 to 100. ValueString
' appends " %" when showing the value and strips "%" before parsing. The grid makes this kind
' read-only.
Namespace ZenleLixAvdPropertyGrid
''' <summary>
''' A read-out of progress from 0 to 100 percent; values outside are clamped.
''' </summary>
Public Class PropertyItemProgressBar
  Inherits PropertyItemGeneric

#Region ".:: Member Variables ::."
  Private mValue As Int32 = 0
  Private mDefaultValue As Int32 = 0
#End Region
#Region ".:: Constructors ::."
  Public Sub New()
    Me.Text = "New progress bar item" 'Set default text
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Int32)
    Me.Text = text
    Me.DefaultValue = value
    Me.Value = value
  End Sub
#End Region

#Region ".:: Public Interface ::."
  Public Property Value() As Int32
    Get
      Return mValue
    End Get
    Set(ByVal value As Int32)
      Dim currentValue As Int32 = mValue
      ' 150 becomes 100 and -5 becomes 0. Changed compares clamped values, so setting 120 while at
      ' 100 leaves Changed False.
      mValue = Math.Max(0, Math.Min(100, value))
      Me.Changed = currentValue <> mValue
    End Set
  End Property

  Public Property DefaultValue() As Int32
    Get
      Return mDefaultValue
    End Get
    Set(ByVal value As Int32)
      mDefaultValue = Math.Max(0, Math.Min(100, value))
    End Set
  End Property

  Public Overrides Property ValueString() As String
    Get
      Return mValue.ToString() & " %"
    End Get
    Set(ByVal value As String)
      Dim iValue As Int32
      ' "42 %" becomes "42" and then 42. Text such as "4.5" fails to parse and leaves the value as
      ' it was.
      If Int32.TryParse(value.Replace("%", "").Trim(), iValue) Then
        Me.Value = iValue
      End If
    End Set
  End Property

  Public Overrides Sub SetDefaultValue()
    Me.Value = Me.DefaultValue
  End Sub
#End Region
End Class
End Namespace
