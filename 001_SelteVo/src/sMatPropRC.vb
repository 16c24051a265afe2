Option Compare Text

''' <summary>
''' Concrete and rebar strengths and the top, bottom and side covers of an RC member.
''' </summary>
Public Structure sMatPropRC
    Public ConcFc As Double
    Public RebarFy As Double
    Public RebarFys As Double
    Public CoverT As Double
    Public CoverB As Double
    Public CoverS As Double

    ''' <summary>
    ''' All three covers start at inCover; the strengths start at 0.
    ''' </summary>
    Public Sub New(ByVal inCover As Double)
        CoverT = inCover
        CoverB = inCover
        CoverS = inCover
    End Sub

    ''' <summary>
    ''' A cover that is not positive becomes inDefCover. When inSize is given, a cover of half of
    ''' it or more (no room left for bars) also becomes inDefCover.
    ''' </summary>
    Public Sub CheckAndFix(ByVal inDefCover As Double, Optional ByVal inSize As Double = 0)
        CoverT = FixCover(CoverT, inDefCover, inSize)
        CoverB = FixCover(CoverB, inDefCover, inSize)
        CoverS = FixCover(CoverS, inDefCover, inSize)
    End Sub

    Private Shared Function FixCover(ByVal inCover As Double, ByVal inDef As Double, ByVal inSize As Double) As Double
        If inCover <= 0 Then Return inDef
        If inSize > 0 AndAlso inCover >= inSize / 2 Then Return inDef
        Return inCover
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "ConcFc" : ConcFc = inFile.ValDouble
                Case "RebarFy" : RebarFy = inFile.ValDouble
                Case "RebarFys" : RebarFys = inFile.ValDouble
                Case "CoverT" : CoverT = inFile.ValDouble
                Case "CoverB" : CoverB = inFile.ValDouble
                Case "CoverS" : CoverS = inFile.ValDouble
                Case inEndTag : Exit Do
            End Select
        Loop
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteNodeStart(inTag, inTabs)
        inFile.WriteValueLine("ConcFc", cApp.DblToStr(ConcFc), inTabs + 1)
        inFile.WriteValueLine("RebarFy", cApp.DblToStr(RebarFy), inTabs + 1)
        inFile.WriteValueLine("RebarFys", cApp.DblToStr(RebarFys), inTabs + 1)
        inFile.WriteValueLine("CoverT", cApp.DblToStr(CoverT), inTabs + 1)
        inFile.WriteValueLine("CoverB", cApp.DblToStr(CoverB), inTabs + 1)
        inFile.WriteValueLine("CoverS", cApp.DblToStr(CoverS), inTabs + 1)
        inFile.WriteNodeEnd(inTag, inTabs)
        Return True
    End Function
End Structure
