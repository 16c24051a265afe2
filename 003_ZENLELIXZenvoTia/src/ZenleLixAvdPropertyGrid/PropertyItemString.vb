' A grid entry holding a String and its default. Value records in Changed whether the last
' assignment altered it. ValueString passes text straight through to Value, and SetDefaultValue
' restores DefaultValue.
Namespace ZenleLixAvdPropertyGrid
Public Class PropertyItemString
  Inherits PropertyItemGeneric

#Region ".:: Member Variables ::."
  Private mValue As String = ""
  Private mDefaultValue As String = ""
#End Region
#Region ".:: Constructors ::."
  Public Sub New()
    Me.Text = "New string item" 'Set default text
  End Sub

  Public Sub New(ByVal text As String, ByVal value As String)
    Me.Text = text
    ' With two arguments the initial value also becomes the default.
    Me.DefaultValue = value
    Me.Value = value
  End Sub

  Public Sub New(ByVal text As String, ByVal value As String, ByVal defaultValue As String)
    Me.Text = text
    Me.DefaultValue = defaultValue
    Me.Value = value
  End Sub
#End Region

#Region ".:: Public Interface ::."
  Public Property Value() As String
    Get
      Return mValue
    End Get
    Set(ByVal value As String)
      Dim currentValue As String = mValue
      mValue = value
      ' VB's string comparison treats Nothing and "" as equal, so switching between them leaves
      ' Changed False.
      Me.Changed = currentValue <> mValue
    End Set
  End Property

  Public Property DefaultValue() As String
    Get
      Return mDefaultValue
    End Get
    Set(ByVal value As String)
      mDefaultValue = value
    End Set
  End Property

  Public Overrides Property ValueString() As String
    Get
      Return mValue
    End Get
    Set(ByVal value As String)
      ' No parsing happens here, so any text is accepted, including "".
      Me.Value = value
    End Set
  End Property

  Public Overrides Sub SetDefaultValue()
    Me.Value = Me.DefaultValue
  End Sub
#End Region
End Class
End Namespace
