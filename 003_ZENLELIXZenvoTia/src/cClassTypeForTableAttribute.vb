Option Strict On
''' <summary>
''' cModelNamedCollection(Of T As cModelNamed) These collections are all WorkDefined collections,
''' and must implement the interface ImyWorkDefineCollection. The force to implement the interface
''' make a derived class of cModelNamedCollection be created as holder for the attribute. This class
''' is then referenced in the custom attribute of the properties, telling the CentralTable where to 
''' find the collection for the values.
''' </summary>
''' <remarks></remarks>
Public Class cClassTypeForTableAttribute
	Inherits System.Attribute
	Private m_ClassType As Type
	Sub New(ByVal classType As Type)
		' The type is stored unchecked; nothing here makes sure it is a collection type.
		m_ClassType = classType
	End Sub
	Public ReadOnly Property ClassType As Type
		Get
			Return m_ClassType
		End Get
	End Property
End Class
