' Reads a toolbar layout from XML into a list of commands and a list of bands, where each band
' holds its own tool list. sToolManager.ReadFromXML dispatches on the current tag and hands the
' shared cXMLFile reader to sTMCommands or sTMBands. Each of these reads until the end tag it was
' given and then returns to the caller's loop, and sTMBands delegates each band to sTMBand.
' Command and tool entries are built from the reader's comma-split attribute array and not from
' child lines. Arrays start at index 1 with slot 0 left empty, so Count returns the upper bound.
Option Compare Text

Public Structure sTMItem
    Public IDName As String
    Public Caption As String
    Public Desc As String

    ''' <summary>
    ''' Index 0 of inList is ignored, and each field is filled only if the array reaches that index.
    ''' For example, an array with upper bound 2 sets IDName and Caption and leaves Desc as Nothing.
    ''' </summary>
    Public Sub New(ByVal inList() As String)
        If inList IsNot Nothing Then
            Dim upper As Integer = inList.GetUpperBound(0)
            If upper > 0 Then
                IDName = inList(1)
            End If
            If upper > 1 Then
                Caption = inList(2)
            End If
            If upper > 2 Then
                Desc = inList(3)
            End If
        End If
    End Sub
End Structure


Public Structure sTMCommands
    Public Items() As sTMItem

    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Return Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' inItemTag lets the caller choose which tag marks an entry. Capacity starts at 500, grows by
    ''' 100 past the bound, and is trimmed to the number read when inEndTag arrives.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inItemTag As String, ByVal inEndTag As String) As Boolean
        Dim itemCount As Integer = 500
        ReDim Items(itemCount)
        itemCount = 0
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case inItemTag
                    itemCount += 1
                    If itemCount > Items.GetUpperBound(0) Then
                        ReDim Preserve Items(itemCount + 100)
                    End If
                    Items(itemCount) = New sTMItem(inFile.AttributesString(","))
                Case inEndTag
                    ReDim Preserve Items(itemCount)
                    Exit Do
            End Select
        Loop
        Return False
    End Function
End Structure


Public Structure sTMBand
    Public IDName As String
    Public Tools As sTMCommands

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim itemCount As Integer = 500
        ReDim Tools.Items(itemCount)
        itemCount = 0
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName"
                    IDName = inFile.ValString
                Case "TmTool"
                    itemCount += 1
                    ' Tools.Count() returns the upper bound of Tools.Items, so this is the same
                    ' growth check the other readers make.
                    If itemCount > Tools.Count() Then
                        ReDim Preserve Tools.Items(itemCount + 100)
                    End If
                    Tools.Items(itemCount) = New sTMItem(inFile.AttributesString(","))
                Case inEndTag
                    ReDim Preserve Tools.Items(itemCount)
                    Exit Do
            End Select
        Loop
        Return False
    End Function
End Structure


Public Structure sTMBands
    Public Items() As sTMBand

    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Return Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim itemCount As Integer = 500
        ReDim Items(itemCount)
        itemCount = 0
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "TmBand"
                    itemCount += 1
                    If itemCount > Items.GetUpperBound(0) Then
                        ReDim Preserve Items(itemCount + 100)
                    End If
                    Items(itemCount) = New sTMBand()
                    ' Calling ReadFromXML on the array element updates that element in place, and
                    ' the band stops at its own closing tag.
                    Items(itemCount).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    ReDim Preserve Items(itemCount)
                    Exit Do
            End Select
        Loop
        Return False
    End Function
End Structure


Public Structure sToolManager
    Public Commands As sTMCommands
    Public Bands As sTMBands

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "TMCommands"
                    ' Entries inside TMCommands are recognised by the TmCommand tag, compared
                    ' case-insensitively under Option Compare Text.
                    Commands.ReadFromXML(inFile, "TmCommand", inFile.TagTextEnd)
                Case "TMBands"
                    Bands.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    Exit Do
            End Select
        Loop
        Return False
    End Function
End Structure
