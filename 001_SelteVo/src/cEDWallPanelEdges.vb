''' <summary>
''' Value types for wall panel edges and crossings, plus two growable array wrappers that hold them.
''' Both wrappers keep items from index 1 up. Count returns the array's upper bound and slot 0 stays
''' unused. Add grows the array by one and writes at the new top. For indexes outside 0 to Count,
''' the indexers return a default value and ignore writes.
''' </summary>
Public Structure sEDWallPanelEdge

    Public EdgeType As WallPanelEdgeTypes
    Public PanelID As String
    Public CLine As sLine2D
    Public Thickness As Double
    Public TOffset As Double
    Public Sub New(ByVal inType As WallPanelEdgeTypes, ByVal inID As String, ByVal inCL As sLine2D, _
                   ByVal inT As Double, ByVal inOffSet As Double)
        Me.EdgeType = inType
        Me.PanelID = inID
        Me.CLine = inCL
        Me.Thickness = inT
        Me.TOffset = inOffSet
    End Sub

End Structure
Public Structure sEDWallPanelEdges
    Public Items() As sEDWallPanelEdge
    ''' <summary>
    ''' Allocates slots 0 to inCount and sets slots 1 to inCount to Closed, so New(4) gives four
    ''' usable edges while slot 0 keeps its default type.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Me.Items(inCount)
        Dim Count As Integer
        For Count = 1 To inCount
            Me.Items(Count).EdgeType = WallPanelEdgeTypes.Closed
        Next Count
    End Sub
    Public Function Count() As Integer
        If (Not Items Is Nothing) Then Count = Items.GetUpperBound(0)
    End Function
    ''' <summary>
    ''' The indexer takes a WallEdgeLocations value, so each enum value reads or writes the slot
    ''' whose number equals it.
    ''' </summary>
    Default Public Property Item(ByVal Index As WallEdgeLocations) As sEDWallPanelEdge
        Get
            If (Not Items Is Nothing AndAlso Index >= 0 AndAlso Index <= Count()) Then Item = Items(Index)
        End Get
        Set(ByVal Value As sEDWallPanelEdge)
            If (Not Items Is Nothing AndAlso Index >= 0 AndAlso Index <= Count()) Then Items(Index) = Value
        End Set
    End Property
    ''' <summary>
    ''' When the array is Nothing, Count is 0, so the first Add creates slots 0 and 1 and stores the
    ''' item at 1.
    ''' </summary>
    Public Sub Add(ByVal inObj As sEDWallPanelEdge)
        Dim UB As Integer = Count() + 1
        ReDim Preserve Items(UB)
        Items(UB) = inObj
    End Sub
End Structure
Public Structure sEDWallPanelCross

    Public PanelID As String
    Public CLine As sLine2D
    Public Thickness As Double
    Public MinZ As Double
    Public MaxZ As Double
    Public DistX As Double

    Public Sub New(ByVal inID As String, ByVal inCL As sLine2D, ByVal inT As Double, _
                   ByVal inZ1 As Double, ByVal inZ2 As Double, ByVal inDist As Double)
        Me.PanelID = inID
        Me.CLine = inCL
        Me.Thickness = inT
        Me.MinZ = inZ1
        Me.MaxZ = inZ2
        Me.DistX = inDist
    End Sub
End Structure
Public Structure sEDWallPanelCrossings
    Public Items() As sEDWallPanelCross
    ''' <summary>
    ''' Unlike the edge list, this constructor leaves every slot at its default values.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Me.Items(inCount)
    End Sub
    Public Function Count() As Integer
        If (Not Items Is Nothing) Then Count = Items.GetUpperBound(0)
    End Function
    Default Public Property Item(ByVal Index As Integer) As sEDWallPanelCross
        Get
            If (Not Items Is Nothing AndAlso Index >= 0 AndAlso Index <= Count()) Then Item = Items(Index)
        End Get
        Set(ByVal Value As sEDWallPanelCross)
            If (Not Items Is Nothing AndAlso Index >= 0 AndAlso Index <= Count()) Then Items(Index) = Value
        End Set
    End Property
    Public Sub Add(ByVal inObj As sEDWallPanelCross)
        Dim UB As Integer = Count() + 1
        ReDim Preserve Items(UB)
        Items(UB) = inObj
    End Sub

End Structure
