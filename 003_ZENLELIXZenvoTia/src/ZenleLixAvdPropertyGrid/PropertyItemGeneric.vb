Namespace ZenleLixAvdPropertyGrid
''' <summary>
''' Base of every grid entry: its caption, the display format, whether the last assignment changed
''' it, and the text form of its value. Each kind declares its own typed Value and DefaultValue.
''' </summary>
Public Class PropertyItemGeneric

#Region ".:: Member Variables ::."
  Private mText As String = ""
  Private mFormat As String = ""
  Private mChanged As Boolean = False
#End Region

#Region ".:: Public Interface ::."
  Public Property Text() As String
    Get
      Return mText
    End Get
    Set(ByVal value As String)
      mText = value
    End Set
  End Property

  ''' <summary>Format string used by the kinds that format their value (ToString(Format)).</summary>
  Public Property Format() As String
    Get
      Return mFormat
    End Get
    Set(ByVal value As String)
      mFormat = value
    End Set
  End Property

  Public Property Changed() As Boolean
    Get
      Return mChanged
    End Get
    Set(ByVal value As Boolean)
      mChanged = value
    End Set
  End Property

  ''' <summary>The value as the grid shows and edits it. An entry without a value shows nothing.</summary>
  Public Overridable Property ValueString() As String
    Get
      Return ""
    End Get
    Set(ByVal value As String)
    End Set
  End Property

  Public Overridable Sub SetDefaultValue()
  End Sub
#End Region
End Class
End Namespace
