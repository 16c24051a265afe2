Public Class cDefaultTypeAttribute
  Inherits Attribute

#Region "Constructors"
  ''' <summary>
  ''' Despite the parameter name, this takes a Type object, not a name string.
  ''' </summary>
  Public Sub New(ByVal typeFullName As Type)
    m_DefaultType = typeFullName
  End Sub
#End Region

#Region "Properties"

  Public ReadOnly Property DefaultType() As Type
    Get
      Return m_DefaultType
    End Get
  End Property
  Private m_DefaultType As Type

#End Region

End Class
