''' <summary>
''' Pairs a story ID with an array of object IDs. The constructor creates slot 0 holding 0, so Add
''' fills from index 1.
''' </summary>
Public Structure sEDStoryList
  Public StoryID As Integer
  Public List() As Integer

  Public Sub New(inStoryID As Integer)
    List = Nothing
    StoryID = inStoryID
    Dim lPtr As Integer = 0
    ReDim List(lPtr)
  End Sub

  Public Sub Add(inObjID As Integer)
    Dim lPtr As Integer = List.GetUpperBound(0) + 1
    ReDim Preserve List(lPtr)
    List(lPtr) = inObjID
  End Sub
End Structure
