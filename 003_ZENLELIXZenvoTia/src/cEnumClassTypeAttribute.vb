''' <summary>
''' Represents the class type that provides the actual enum value data 
''' represented by a particular enum type.
''' </summary>
Public Class cEnumClassTypeAttribute
  Inherits Attribute

  Public ReadOnly Property ClassType() As Type
    Get
      Return m_ClassType
    End Get
  End Property
  Private m_ClassType As Type

  ''' <summary>
  ''' Stored as given; ClassType returns it unchanged, including Nothing.
  ''' </summary>
  Public Sub New(ByVal ClassType As Type)
    m_ClassType = ClassType
  End Sub

End Class
