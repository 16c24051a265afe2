Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' Title of a view: main caption and sub caption, each with its display tag. Bounds holds where the
''' main caption was last drawn (drawing coordinates once MainBoundsUpdated is set).
''' </summary>
Public Structure sViewCaption
    Public MainText As String
    Public MainDispTag As String
    Public SubText As String
    Public SubDispTag As String
    Public Visible As Boolean
    Public Bounds As sBounds2D
    ''' <summary>
    ''' Neither Bounds nor this flag is written to or read from XML.
    ''' </summary>
    Public MainBoundsUpdated As Boolean

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        With inFile
            .WriteNodeStart("ViewCaption", inTabs)
            .WriteValueLine("MainText", MainText, inTabs + 1)
            .WriteValueLine("MainDispTag", MainDispTag, inTabs + 1)
            .WriteValueLine("SubText", SubText, inTabs + 1)
            .WriteValueLine("SubDispTag", SubDispTag, inTabs + 1)
            ' Visible is written as text and read back with ValBool.
            .WriteValueLine("Visible", Visible.ToString, inTabs + 1)
            .WriteNodeEnd("ViewCaption", inTabs)
        End With
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        While inFile.EOF = False
            inFile.ReadNextLine()
            ' Tag matching is case-insensitive under Option Compare Text. Unknown tags are
            ' skipped.
            Select Case inFile.TagText
                Case "MainText" : MainText = inFile.ValString
                Case "MainDispTag" : MainDispTag = inFile.ValString
                Case "SubText" : SubText = inFile.ValString
                Case "SubDispTag" : SubDispTag = inFile.ValString
                Case "Visible" : Visible = inFile.ValBool
                ' Reading stops at whichever comes first, the caller's end tag or /ViewCaption.
                Case inEndTag, "/ViewCaption" : Exit While
            End Select
        End While
        ' The flag is cleared so that Bounds of a freshly read caption is not taken as its drawn
        ' position.
        MainBoundsUpdated = False
        Return True
    End Function
End Structure
