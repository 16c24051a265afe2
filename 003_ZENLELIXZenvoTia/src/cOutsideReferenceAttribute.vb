''' <summary>
''' Marker attribute with no data; only its presence on a member can matter.
''' </summary>
Public Class cOutsideReferenceAttribute
  Inherits Attribute

  Public Sub New()
  End Sub

End Class
