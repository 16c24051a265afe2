Option Compare Text

''' <summary>
''' Base of the program's 0-based object lists. The items live in the protected List of
''' CollectionBase; derived lists add typed Add and Item members. The list itself carries an ID,
''' a caption and the XML tag it is saved under, like cBaseObject.
''' </summary>
Public Class cBaseCollection
    Inherits System.Collections.CollectionBase

    Public Sub New()
    End Sub

    Public Property IDName As String = ""
    Public Property Caption As String = ""
    Public Property Description As String = ""
    Public Property XMLTag As String = ""
    Public Property ClassName As String = ""
    Public Property Alive As Boolean = True

    Public Function Add(ByVal inObj As Object, Optional ByVal inKey As String = "") As Object
        List.Add(inObj)
        Return inObj
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Object
        Get
            Return List.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' Number of items whose Alive flag is set; items without one count as alive.
    ''' </summary>
    Public Function AliveCount() As Integer
        Dim N As Integer = 0
        For Each O As Object In List
            If IsItemAlive(O) Then N += 1
        Next
        Return N
    End Function

    ''' <summary>
    ''' First item with this caption (Option Compare Text: any case), or Nothing.
    ''' </summary>
    Public Function FindByCaption(ByVal inCap As String) As Object
        For Each O As Object In List
            If CStr(CallByName(O, "Caption", CallType.Get)) = inCap Then Return O
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' First item with this ID, or Nothing.
    ''' </summary>
    Public Function FindByIDName(ByVal inID As String) As Object
        For Each O As Object In List
            If CStr(CallByName(O, "IDName", CallType.Get)) = inID Then Return O
        Next
        Return Nothing
    End Function

    Private Shared Function IsItemAlive(ByVal inObj As Object) As Boolean
        If TypeOf inObj Is cBaseObject Then Return CType(inObj, cBaseObject).Alive
        If TypeOf inObj Is cBaseCollection Then Return CType(inObj, cBaseCollection).Alive
        Return True
    End Function

    ''' <summary>
    ''' Writes the live items that are cBaseObjects or lists under XMLTag.
    ''' </summary>
    Public Overridable Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart(XMLTag, inTabs)
        If IDName <> "" Then inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        If Caption <> "" Then inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        For Each O As Object In List
            If IsItemAlive(O) Then
                If TypeOf O Is cBaseObject Then CType(O, cBaseObject).WriteToXML(inFile, inTabs + 1)
                If TypeOf O Is cBaseCollection Then CType(O, cBaseCollection).WriteToXML(inFile, inTabs + 1)
            End If
        Next
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    ''' <summary>
    ''' Reads the list's own ID and caption up to inEndTag; derived lists read their items.
    ''' </summary>
    Public Overridable Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName" : IDName = inFile.ValString
                Case "Caption" : Caption = inFile.ValString
                Case inEndTag, "/" & XMLTag : Exit Do
            End Select
        Loop
        Return True
    End Function

End Class
