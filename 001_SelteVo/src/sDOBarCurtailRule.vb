Option Compare Text

''' <summary>
''' One curtailment rule: bar 1 and bar 2 extend Len1 and Len2 (fractions of the span) with Perc1
''' and Perc2 percent of the bars, laps at least MinLap, and end codes for the left ends of bars 1
''' and 2, then the right ends of bars 1 and 2.
''' </summary>
Public Structure sDOBarCurtailRule
    Public Len1 As Double
    Public Len2 As Double
    Public Perc1 As Double
    Public Perc2 As Double
    Public MinLap As Double
    Public EndL1 As RebarEndCodes
    Public EndL2 As RebarEndCodes
    Public EndR1 As RebarEndCodes
    Public EndR2 As RebarEndCodes

    Public Sub New(ByVal inLen1 As Double, ByVal inLen2 As Double, ByVal inPerc1 As Double, ByVal inPerc2 As Double, ByVal inMinLap As Double,
                   Optional ByVal inEndL1 As RebarEndCodes = RebarEndCodes.Curtail, Optional ByVal inEndL2 As RebarEndCodes = RebarEndCodes.Curtail,
                   Optional ByVal inEndR1 As RebarEndCodes = RebarEndCodes.Curtail, Optional ByVal inEndR2 As RebarEndCodes = RebarEndCodes.Curtail)
        Len1 = inLen1 : Len2 = inLen2 : Perc1 = inPerc1 : Perc2 = inPerc2 : MinLap = inMinLap
        EndL1 = inEndL1 : EndL2 = inEndL2 : EndR1 = inEndR1 : EndR2 = inEndR2
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inXMLTag As String) As Boolean
        inFile.WriteAttributeLine(inXMLTag, inTabs, "Len1", cApp.DblToStr(Len1), "Len2", cApp.DblToStr(Len2),
                                  "Perc1", cApp.DblToStr(Perc1), "Perc2", cApp.DblToStr(Perc2), "MinLap", cApp.DblToStr(MinLap),
                                  "EndL1", EndL1.ToString, "EndL2", EndL2.ToString, "EndR1", EndR1.ToString, "EndR2", EndR2.ToString)
        Return True
    End Function

    ''' <summary>
    ''' Reads the attribute line WriteToXML wrote (the line ReadFromXML's caller has just read);
    ''' inEndTag is not needed for a one-line rule.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim l() As String = inFile.AttributesPairString(",")
        Len1 = cXMLFile.FindDblAttrFromPairList(l, "Len1", Len1)
        Len2 = cXMLFile.FindDblAttrFromPairList(l, "Len2", Len2)
        Perc1 = cXMLFile.FindDblAttrFromPairList(l, "Perc1", Perc1)
        Perc2 = cXMLFile.FindDblAttrFromPairList(l, "Perc2", Perc2)
        MinLap = cXMLFile.FindDblAttrFromPairList(l, "MinLap", MinLap)
        EndL1 = GetRebarEndCodeFromText(cXMLFile.FindStrAttrFromPairList(l, "EndL1", ""), EndL1)
        EndL2 = GetRebarEndCodeFromText(cXMLFile.FindStrAttrFromPairList(l, "EndL2", ""), EndL2)
        EndR1 = GetRebarEndCodeFromText(cXMLFile.FindStrAttrFromPairList(l, "EndR1", ""), EndR1)
        EndR2 = GetRebarEndCodeFromText(cXMLFile.FindStrAttrFromPairList(l, "EndR2", ""), EndR2)
        Return True
    End Function
End Structure
