Option Compare Text

''' <summary>
''' Beam curtailment rules: top and bottom bars. They start as the column-strip top and bottom
''' rules of the same standard.
''' </summary>
Public Structure sDOBarCurtailRulesBeam
    Public TopBars As sDOBarCurtailRulesSpan
    Public BotBars As sDOBarCurtailRulesSpan

    Public Sub New(ByVal inStandards As DetStandards)
        ' A temporary slab-strip rule set for the same standard supplies the defaults. Only its
        ' column-strip top and bottom spans are kept.
        Dim slab As New sDOBarCurtailRulesSlabStrip(inStandards)
        TopBars = slab.ColTop
        BotBars = slab.ColBot
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inXMLTag As String) As Boolean
        ' The node start and end wrap both spans, so a reader can stop at the end tag of inXMLTag.
        inFile.WriteNodeStart(inXMLTag, inTabs)
        TopBars.WriteToXML(inFile, inTabs + 1, "TopBars")
        BotBars.WriteToXML(inFile, inTabs + 1, "BotBars")
        inFile.WriteNodeEnd(inXMLTag, inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                ' Each span reads up to the end tag of its own opening line, so its inner lines do
                ' not end this loop.
                Case "TopBars" : TopBars.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "BotBars" : BotBars.ReadFromXML(inFile, inFile.TagTextEnd)
                ' Tags that are not listed are skipped. Reading stops at inEndTag or at end of
                ' file, and the function returns True either way.
                Case inEndTag : Exit Do
            End Select
        Loop
        Return True
    End Function
End Structure
