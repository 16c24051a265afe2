''' <summary>
''' Attribute that stores the Type passed to its constructor and returns it through a read-only
''' property.
''' </summary>
Public Class cDefaultTypeAttribute
  Inherits Attribute

#Region "Constructors"
  Public Sub New(ByVal defaultType As Type)
    m_DefaultType = defaultType
  End Sub
#End Region

#Region "Properties"

  Public ReadOnly Property DefaultType() As Type
    Get
      Return m_DefaultType
    End Get
  End Property
  ''' <summary>
  ''' Assigned only in the constructor; it holds Nothing if Nothing was passed.
  ''' </summary>
  Private m_DefaultType As Type

#End Region

End Class
