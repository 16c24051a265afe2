' A grid entry holding a Color and its default. Value tracks in Changed whether the last
' assignment altered it. ValueString converts to and from HTML colour text, and SetDefaultValue
' restores DefaultValue.
Imports System.Drawing
Namespace ZenleLixAvdPropertyGrid
Public Class PropertyItemColor
  Inherits PropertyItemGeneric

#Region ".:: Member Variables ::."
  Private mValue As Color = Color.Black
  Private mDefaultValue As Color = Color.Black
#End Region
#Region ".:: Constructors ::."
  Public Sub New()
    Me.Text = "New color item" 'Set default text
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Color)
    Me.Text = text
    Me.DefaultValue = value
    Me.Value = value
  End Sub

  Public Sub New(ByVal text As String, ByVal value As Color, ByVal defaultValue As Color)
    Me.Text = text
    Me.DefaultValue = defaultValue
    Me.Value = value
  End Sub
#End Region

#Region ".:: Public Interface ::."
  Public Property Value() As Color
    Get
      Return mValue
    End Get
    Set(ByVal value As Color)
      Dim currentValue As Color = mValue
      mValue = value
      ' Color equality also compares the name, so assigning FromArgb(255, 0, 0) over Color.Red
      ' counts as a change.
      Me.Changed = currentValue <> mValue
    End Set
  End Property

  Public Property DefaultValue() As Color
    Get
      Return mDefaultValue
    End Get
    Set(ByVal value As Color)
      mDefaultValue = value
    End Set
  End Property

  ''' <summary>The colour as HTML text: a known name (Red) or #RRGGBB.</summary>
  Public Overrides Property ValueString() As String
    Get
      Return ColorTranslator.ToHtml(mValue)
    End Get
    Set(ByVal value As String)
      ' Text that FromHtml rejects throws, and the exception is swallowed here, so the value stays
      ' as it was.
      Try
        Me.Value = ColorTranslator.FromHtml(value)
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
