' Holds the stories in a 1-based array. Count is the array's upper bound, so slot 0 is never
' filled by ReadFromXML. The indexer returns a default story for indices outside 0..Count and
' ignores writes to them. ReadFromXML reads each Story tag and, at the end tag, appends a Base
' story.
Option Compare Text

Public Structure sEDStorys
  Public Items() As sEDStory

  Public Function Count() As Integer
    If Items IsNot Nothing Then
      Count = Items.GetUpperBound(0)
    Else
      Count = 0
    End If
  End Function

  Default Public Property Item(ByVal Index As Integer) As sEDStory
    Get
      If (Index >= 0) AndAlso (Index <= Me.Count) Then
        Return Items(Index)
      Else
        Return New sEDStory()
      End If
    End Get
    Set(ByVal value As sEDStory)
      If (Index >= 0) AndAlso (Index <= Me.Count) Then
        Items(Index) = value
      End If
    End Set
  End Property

  Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
    Dim lCount As Integer = 10
    ReDim Items(lCount)

    lCount = 0
    Do While inFile.EOF = False
      inFile.ReadNextLine()
      Select Case inFile.TagText
        Case "Story"
          lCount += 1
          If lCount > Items.GetUpperBound(0) Then ReDim Preserve Items(lCount + 10)
          Items(lCount) = New sEDStory(inFile.AttributesPairString(","))

        Case inEndTag
          ' Base sits at the last story read minus its height; a last story at Z 3 with H 3 puts
          ' Base at 0. The array is then trimmed, so Count is the number of stories plus one.
          Dim bottomZ As Double = Items(lCount).Elevation - Items(lCount).Height
          lCount += 1
          If lCount > Items.GetUpperBound(0) Then ReDim Preserve Items(lCount + 10)
          Items(lCount) = New sEDStory(0, "Base", bottomZ, 0)
          ReDim Preserve Items(lCount)
          Exit Do
      End Select
    Loop

  End Function

End Structure
