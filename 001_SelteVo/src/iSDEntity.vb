''' <summary>
''' Identity members: model ID, name, caption and a Z offset.
''' </summary>
Public Interface iSDEntity

    Property ModelID() As String
    Property IDName() As String
    Property Caption() As String
    Property OffsetZ() As Double


End Interface
