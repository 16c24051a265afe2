' A grid entry holding a Font and its default. Both start as Nothing. Value sets Changed by value
' equality. ValueString goes through the framework's Font converter with invariant culture, and
' SetDefaultValue restores DefaultValue.
Imports System.ComponentModel
Imports System.Drawing
Namespace ZenleLixAvdPropertyGrid
Public Class PropertyItemFont
  Inherits PropertyItemGeneric

#Region ".:: Member Variables ::."
  ''' <summary>
  ''' While this is Nothing, ValueString returns "".
  ''' </summary>
  Private mValue As Font = Nothing
  Private mDefaultValue As Font = Nothing
#End Region
#Region ".:: Constructors ::."
  Public Sub New()
    Me.Text = "New font item" 'Set default text
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Font)
    Me.Text = text
    Me.DefaultValue = value
    Me.Value = value
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Font, ByVal defaultValue As Font)
    Me.Text = text
    Me.DefaultValue = defaultValue
    Me.Value = value
  End Sub
#End Region

#Region ".:: Public Interface ::."
  Public Property Value() As Font
    Get
      Return mValue
    End Get
    Set(ByVal value As Font)
      Dim currentValue As Font = mValue
      mValue = value
      ' Object.Equals copes with Nothing on either side. Two distinct Font objects with the same
      ' family, size, style and unit compare equal and leave Changed False.
      Me.Changed = Not Object.Equals(currentValue, mValue)
    End Set
  End Property

  Public Property DefaultValue() As Font
    Get
      Return mDefaultValue
    End Get
    Set(ByVal value As Font)
      mDefaultValue = value
    End Set
  End Property

  ''' <summary>The font as the FontConverter writes it, e.g. "Arial, 9pt, style=Bold".</summary>
  Public Overrides Property ValueString() As String
    Get
      If mValue Is Nothing Then Return ""
      ' Invariant conversion keeps the size text independent of the culture's decimal separator,
      ' e.g. "9.75pt".
      Return TypeDescriptor.GetConverter(GetType(Font)).ConvertToInvariantString(mValue)
    End Get
    Set(ByVal value As String)
      ' Text the converter cannot read throws, and the exception is swallowed, so the value stays
      ' unchanged.
      Try
        Me.Value = CType(TypeDescriptor.GetConverter(GetType(Font)).ConvertFromInvariantString(value), Font)
      Catch
      End Try
    End Set
  End Property

  Public Overrides Sub SetDefaultValue()
    Me.Value = Me.DefaultValue
  End Sub
#End Region
End Class
End Namespace
