''' <summary>
''' Attribute holding the identifier (guid) of a class.
''' </summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class cClassIDAttribute
	Inherits System.Attribute
	Private m_Value As String = String.Empty

	Public ReadOnly Property Value As String
		Get
			Return m_Value
		End Get
	End Property

	Public Sub New(ByVal guid As String)
		' The value is stored as given and is not checked to be a guid.
		m_Value = guid
	End Sub
End Class
