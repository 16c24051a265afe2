' Keeps a list of revision records in a growable array used from index 1, with the array's upper
' bound serving as the count. Records enter through Add, the indexed Item property or the
' ListTable grid. WriteToXML emits a Count line followed by each record. ReadFromXML rebuilds the
' array from "Revision" tags until it reaches the given end tag.
Option Compare Text
Public Structure sRevisions
  ''Revision Items
  Public Items() As sRevison

  ''' <summary>
  ''' Allocates inCount + 1 slots, so Count afterwards equals inCount and slot 0 stays unused.
  ''' </summary>
  Public Sub New(ByVal inCount As Integer)
    ReDim Items(inCount)
  End Sub

  ''' <summary>
  ''' Returns the upper bound, not the length. For example, Items(0 To 3) gives a count of 3.
  ''' </summary>
  Public Function Count() As Integer
    If Items IsNot Nothing Then ''Note: LBound is always 1
      Count = Items.GetUpperBound(0)
    Else
      Count = 0
    End If
  End Function

  ''' <summary>
  ''' Grows the array by one and stores the item at the new upper bound. With Items at Nothing, the
  ''' count is 0 and the item lands in slot 1.
  ''' </summary>
  Public Sub Add(ByVal inItem As sRevison)
    Dim L_Coount As Integer
    L_Coount = Count()
    ReDim Preserve Items(L_Coount + 1)
    Items(L_Coount + 1) = inItem
  End Sub

  Public Sub Add(ByVal inID As String, ByVal inCap As String, ByVal inDate As String, ByVal inBy As String, ByVal inChk As String, ByVal inType As String)
    Add(New sRevison(inID, inCap, inDate, inBy, inChk, inType))
  End Sub

  ''' <summary>
  ''' Valid indexes run from 1 to Count. Reading outside that range returns Nothing.
  ''' </summary>
  Default Public Property Item(ByVal Index As Integer) As sRevison
    Get
      If Index > 0 And Index <= Count() Then
        Item = Items(Index)
      Else
        ''return empty item
        Item = Nothing
      End If
    End Get

    Set(value As sRevison)
      If Index > 0 And Index <= Count() Then
        Items(Index) = value
      ElseIf Index >= 0 Then
        ReDim Preserve Items(Index)
        Items(Index) = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Builds a grid with one row per revision: column 1 holds the index as text, columns 2 to 5 hold
  ''' ID, description, date and author. Row 0 and column 0 are unused.
  ''' </summary>
  Public Property ListTable() As String(,)
    Get
      Dim L_Count As Integer
      Dim L_ColCount As Integer
      Dim i As Integer
      Dim L_Table(,) As String

      L_Count = Me.Count()
      L_ColCount = 5
      ReDim L_Table(L_Count, L_ColCount)
      For i = 1 To L_Count
        L_Table(i, 1) = i.ToString  ''Index
        L_Table(i, 2) = Items(i).IDName
        L_Table(i, 3) = Items(i).Desc
        L_Table(i, 4) = Items(i).RevDate
        L_Table(i, 5) = Items(i).DoneBy
      Next

      Return L_Table
    End Get

    Set(value As String(,))
      Dim L_InDimention As Integer
      Dim i As Integer

      If value IsNot Nothing Then
        ' Input whose second dimension does not end at 5 is ignored. Otherwise all items are
        ' replaced, one per row from 1, and column 1 is not read.
        L_InDimention = value.GetUpperBound(0)

        ''Check if array is having five columns
        If value.GetUpperBound(1) = 5 Then
          ''Resize to lower bound
          ReDim Items(L_InDimention)

          ''Set new items
          For i = 1 To L_InDimention
            Items(i).IDName = value(i, 2)
            Items(i).Desc = value(i, 3)
            Items(i).RevDate = value(i, 4)
            Items(i).DoneBy = value(i, 5)
          Next
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' The new ID is derived from the current count by cApp.IntegerToAlpabet.
  ''' </summary>
  Public Function GenerateNewID() As String
    Return cApp.IntegerToAlpabet(Me.Count())
  End Function

#Region "XML Functions"

  Public XMLTag As String
  Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
    Dim i As Integer
    Dim L_Count As Integer

    L_Count = Count()
    ' An empty XMLTag defaults to "Revisions" and is stored back, so later writes reuse it.
    If XMLTag = "" Then XMLTag = "Revisions"


    With inFile
      .WriteNodeStart(XMLTag, inTabs)
      .WriteValueLine("Count", L_Count, inTabs + 1)
      For i = 1 To L_Count
        Items(i).WriteToXML(inFile, inTabs + 1)
      Next
      .WriteNodeEnd(XMLTag, inTabs)
    End With

  End Function

  ''' <summary>
  ''' Lines whose tag matches neither "Revision" nor inEndTag are skipped, including the Count line.
  ''' </summary>
  Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
    Dim L_Count As Integer

    L_Count = 0
    ReDim Me.Items(L_Count)

    While (Not inFile.EOF)
      inFile.ReadNextLine()
      Select Case inFile.TagText
        Case "Revision"
          ''Reading revision and adding to the collections
          L_Count += 1

          ''Resize
          If L_Count > Me.Count Then
            ' Grows in blocks of ten to avoid a resize per revision. The first record resizes to
            ' 11, and the 12th resizes to 22.
            ReDim Preserve Me.Items(L_Count + 10)
          End If
          Me.Items(L_Count).ReadFromXML(inFile, inFile.TagTextEnd)

        Case inEndTag
          ' Trims the padding so that Count matches the number of records read.
          ReDim Preserve Me.Items(L_Count)
          Exit While
      End Select
    End While

  End Function

#End Region

End Structure
