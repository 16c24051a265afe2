''' <summary>
''' The model's named display unit sets.
''' </summary>
Public Class cDisplayUnitSetCollection
    Inherits cModelNamedCollection(Of cDisplayUnitSet)

    ''' <summary>
    ''' A parameterless construction always runs Initialize, by passing True to the overload below.
    ''' </summary>
    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False, True, False)
        If (DoInitialize) Then Initialize()
    End Sub

    Public Sub New(ByVal value As cDisplayUnitSetCollection)
        MyBase.New(False, True, False)
        ' The copy is filled from value first, and SetContainers and CommonToUpdate then run on
        ' the copied content.
        Me.InitializeMeFrom(value)
        Me.SetContainers()
        Me.CommonToUpdate()
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cDisplayUnitSetCollection(Me)
    End Function

    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        ' A source of any other type sets the root name to "UnitsSet".
        If TryCast(value, cDisplayUnitSetCollection) Is Nothing Then m_RootName = "UnitsSet"
    End Sub
End Class
