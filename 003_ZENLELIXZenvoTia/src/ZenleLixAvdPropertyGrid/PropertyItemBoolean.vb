' A grid entry holding a Boolean with its own default. Assigning Value records in Changed whether
' that assignment altered it. ValueString exposes the value as "True" or "False", and
' SetDefaultValue copies DefaultValue back into Value.
Namespace ZenleLixAvdPropertyGrid
Public Class PropertyItemBoolean
  Inherits PropertyItemGeneric

#Region ".:: Member Variables ::."
  Private mValue As Boolean = False
  Private mDefaultValue As Boolean = False
#End Region
#Region ".:: Constructors ::."
  Public Sub New()
    Me.Text = "New boolean item" 'Set default text
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Boolean)
    Me.Text = text
    ' With two arguments the initial value also becomes the default.
    Me.DefaultValue = value
    Me.Value = value
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Boolean, ByVal defaultValue As Boolean)
    Me.Text = text
    Me.DefaultValue = defaultValue
    Me.Value = value
  End Sub
#End Region

#Region ".:: Public Interface ::."
  Public Property Value() As Boolean
    Get
      Return mValue
    End Get
    Set(ByVal value As Boolean)
      Dim currentValue As Boolean = mValue
      mValue = value
      ' Changed reflects only the last assignment. Setting True and then True again leaves Changed
      ' False.
      Me.Changed = currentValue <> mValue
    End Set
  End Property

  Public Property DefaultValue() As Boolean
    Get
      Return mDefaultValue
    End Get
    Set(ByVal value As Boolean)
      mDefaultValue = value
    End Set
  End Property

  Public Overrides Property ValueString() As String
    Get
      ' The "True" or "False" text returned here is read back by Boolean.TryParse in the setter.
      Return mValue.ToString()
    End Get
    Set(ByVal value As String)
      ' Text that is not True or False leaves the value as it is.
      Dim bValue As Boolean
      If Boolean.TryParse(value, bValue) Then
        Me.Value = bValue
      End If
    End Set
  End Property

  Public Overrides Sub SetDefaultValue()
    Me.Value = Me.DefaultValue
  End Sub
#End Region
End Class
End Namespace
