' Groups bar curtailment rules into spans and slab strip sets, fills them with preset numbers for
' a chosen detailing standard, and saves and loads them as nested XML nodes through cXMLFile. A
' span holds four rules and a flag. A slab strip holds eight spans plus a caption and the
' standard's name, and the top structure pairs the slab set with a beam set. Writing and reading
' must agree on tag names, because each ReadFromXML scans lines, dispatches on the tag text and
' hands nested nodes to the child's own ReadFromXML until that child's end tag. Option Compare
' Text makes those tag matches case-insensitive.
Option Compare Text

''' <summary>
''' One span's rules: two exterior rules (ExtL, ExtR), two interior rules (Int1, Int2) and the UseLn
''' flag, all saved and loaded together.
''' </summary>
Public Structure sDOBarCurtailRulesSpan
    Public ExtL As sDOBarCurtailRule
    Public ExtR As sDOBarCurtailRule
    Public Int1 As sDOBarCurtailRule
    Public Int2 As sDOBarCurtailRule
    Public UseLn As Boolean

    Public XMLTag As String
    Public Sub New(ByVal inExtL As sDOBarCurtailRule, ByVal inExtR As sDOBarCurtailRule, ByVal inInt1 As sDOBarCurtailRule, ByVal inInt2 As sDOBarCurtailRule, ByVal inUseLn As Boolean)
        ExtL = inExtL
        ExtR = inExtR
        Int1 = inInt1
        Int2 = inInt2
        UseLn = inUseLn
    End Sub
    ''' <summary>
    ''' Writes the start tag at inTabs and every child at inTabs + 1, then the end tag. For example,
    ''' a span saved as "ColTop" at 1 tab has its UseLn and rule nodes at 2 tabs.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inXMLTag As String) As Boolean
        inFile.WriteNodeStart(inXMLTag, inTabs)
        inFile.WriteValueLine("UseLn", UseLn, inTabs + 1)
        ExtL.WriteToXML(inFile, inTabs + 1, "ExtL")
        ExtR.WriteToXML(inFile, inTabs + 1, "ExtR")
        Int1.WriteToXML(inFile, inTabs + 1, "Int1")
        Int2.WriteToXML(inFile, inTabs + 1, "Int2")
        inFile.WriteNodeEnd(inXMLTag, inTabs)
    End Function
    ''' <summary>
    ''' Reads onward from the file's current line. A child case passes TagTextEnd so the child stops
    ''' at its own closing tag and control returns here. Unknown tags are skipped, and fields whose
    ''' nodes never appear keep their prior values. If inEndTag is never met, the loop ends at EOF.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "UseLn"
                    UseLn = inFile.ValBool
                Case "ExtL" : ExtL.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "ExtR" : ExtR.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "Int1" : Int1.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "Int2" : Int2.ReadFromXML(inFile, inFile.TagTextEnd)
                ' Checked after the fixed names, so if inEndTag equalled one of them the earlier
                ' case would win.
                Case inEndTag : Exit Do
            End Select
        Loop
    End Function
End Structure
''' <summary>
''' Complete slab strip rule set: top and bottom spans for column and middle strips, a second WDP
''' group of the same four, plus caption, source standard and flags.
''' </summary>
Public Structure sDOBarCurtailRulesSlabStrip
    Public Caption As String
    Public ColTop As sDOBarCurtailRulesSpan
    Public ColBot As sDOBarCurtailRulesSpan
    Public MidTop As sDOBarCurtailRulesSpan
    Public MidBot As sDOBarCurtailRulesSpan

    Public ColTopWDP As sDOBarCurtailRulesSpan
    Public ColBotWDP As sDOBarCurtailRulesSpan
    Public MidTopWDP As sDOBarCurtailRulesSpan
    Public MidBotWDP As sDOBarCurtailRulesSpan

    Public UseLn As Boolean
    Public BasedOn As String

    Public Editable As Boolean
    ''' <summary>
    ''' Fills all eight spans for the ACI or BS standard. Any other value matches no Case, so the
    ''' spans stay at their defaults and only BasedOn is set. Caption and Editable are not set here.
    ''' </summary>
    Public Sub New(ByVal inStandards As DetStandards)
        Select Case inStandards
            Case DetStandards.ACI_315_05
                ' Exterior left rules pass four end codes, Bend90 for the first two and Curtail
                ' for the last two, and the right rule mirrors them. Interior rules omit the codes
                ' and take whatever the rule's shorter constructor gives.
                Dim ex1L As New sDOBarCurtailRule(0.3, 0.2, 50, 50, 6, RebarEndCodes.Bend90, RebarEndCodes.Bend90, RebarEndCodes.Curtail, RebarEndCodes.Curtail)
                Dim ex1R As New sDOBarCurtailRule(0.3, 0.2, 50, 50, 6, RebarEndCodes.Curtail, RebarEndCodes.Curtail, RebarEndCodes.Bend90, RebarEndCodes.Bend90)
                Dim in1L As New sDOBarCurtailRule(0.3, 0.2, 50, 50, 6)
                Dim in1R As New sDOBarCurtailRule(0.3, 0.2, 50, 50, 6)
                ColTop = New sDOBarCurtailRulesSpan(ex1L, ex1R, in1L, in1R, True)

                ' Each reassignment with New makes a fresh rule, so the ColTop span built above
                ' keeps the rules it was given.
                ex1L = New sDOBarCurtailRule(0, 0, 100, 0, 6, RebarEndCodes.Bend90, RebarEndCodes.Bend90, RebarEndCodes.Curtail, RebarEndCodes.Curtail)
                ex1R = New sDOBarCurtailRule(0, 0, 100, 0, 6, RebarEndCodes.Curtail, RebarEndCodes.Curtail, RebarEndCodes.Bend90, RebarEndCodes.Bend90)
                in1L = New sDOBarCurtailRule(0, 0.125, 50, 50, 6)
                in1R = New sDOBarCurtailRule(0, 0.125, 50, 50, 6)
                ColBot = New sDOBarCurtailRulesSpan(ex1L, ex1R, in1L, in1R, True)

                ex1L = New sDOBarCurtailRule(0.22, 0, 100, 0, 6, RebarEndCodes.Bend90, RebarEndCodes.Bend90, RebarEndCodes.Curtail, RebarEndCodes.Curtail)
                ex1R = New sDOBarCurtailRule(0.22, 0, 100, 0, 6, RebarEndCodes.Curtail, RebarEndCodes.Curtail, RebarEndCodes.Bend90, RebarEndCodes.Bend90)
                in1L = New sDOBarCurtailRule(0.22, 0, 100, 0, 6)
                in1R = New sDOBarCurtailRule(0.22, 0, 100, 0, 6)
                MidTop = New sDOBarCurtailRulesSpan(ex1L, ex1R, in1L, in1R, True)

                ex1L = New sDOBarCurtailRule(0, 0, 100, 0, 6, RebarEndCodes.Bend90, RebarEndCodes.Bend90, RebarEndCodes.Curtail, RebarEndCodes.Curtail)
                ex1R = New sDOBarCurtailRule(0, 0, 100, 0, 6, RebarEndCodes.Curtail, RebarEndCodes.Curtail, RebarEndCodes.Bend90, RebarEndCodes.Bend90)
                in1L = New sDOBarCurtailRule(0, 0.15, 50, 50, 6)
                in1R = New sDOBarCurtailRule(0, 0.15, 50, 50, 6)
                MidBot = New sDOBarCurtailRulesSpan(ex1L, ex1R, in1L, in1R, True)

                ' The ACI WDP spans repeat the non-WDP numbers, except ColTopWDP's first value of
                ' 0.33 in place of 0.3.
                ex1L = New sDOBarCurtailRule(0.33, 0.2, 50, 50, 6, RebarEndCodes.Bend90, RebarEndCodes.Bend90, RebarEndCodes.Curtail, RebarEndCodes.Curtail)
                ex1R = New sDOBarCurtailRule(0.33, 0.2, 50, 50, 6, RebarEndCodes.Curtail, RebarEndCodes.Curtail, RebarEndCodes.Bend90, RebarEndCodes.Bend90)
                in1L = New sDOBarCurtailRule(0.33, 0.2, 50, 50, 6)
                in1R = New sDOBarCurtailRule(0.33, 0.2, 50, 50, 6)
                ColTopWDP = New sDOBarCurtailRulesSpan(ex1L, ex1R, in1L, in1R, True)

                ex1L = New sDOBarCurtailRule(0, 0, 100, 0, 6, RebarEndCodes.Bend90, RebarEndCodes.Bend90, RebarEndCodes.Curtail, RebarEndCodes.Curtail)
                ex1R = New sDOBarCurtailRule(0, 0, 100, 0, 6, RebarEndCodes.Curtail, RebarEndCodes.Curtail, RebarEndCodes.Bend90, RebarEndCodes.Bend90)
                in1L = New sDOBarCurtailRule(0, 0.125, 50, 50, 6)
                in1R = New sDOBarCurtailRule(0, 0.125, 50, 50, 6)
                ColBotWDP = New sDOBarCurtailRulesSpan(ex1L, ex1R, in1L, in1R, True)

                ex1L = New sDOBarCurtailRule(0.22, 0, 100, 0, 6, RebarEndCodes.Bend90, RebarEndCodes.Bend90, RebarEndCodes.Curtail, RebarEndCodes.Curtail)
                ex1R = New sDOBarCurtailRule(0.22, 0, 100, 0, 6, RebarEndCodes.Curtail, RebarEndCodes.Curtail, RebarEndCodes.Bend90, RebarEndCodes.Bend90)
                in1L = New sDOBarCurtailRule(0.22, 0, 100, 0, 6)
                in1R = New sDOBarCurtailRule(0.22, 0, 100, 0, 6)
                MidTopWDP = New sDOBarCurtailRulesSpan(ex1L, ex1R, in1L, in1R, True)

                ex1L = New sDOBarCurtailRule(0, 0, 100, 0, 6, RebarEndCodes.Bend90, RebarEndCodes.Bend90, RebarEndCodes.Curtail, RebarEndCodes.Curtail)
                ex1R = New sDOBarCurtailRule(0, 0, 100, 0, 6, RebarEndCodes.Curtail, RebarEndCodes.Curtail, RebarEndCodes.Bend90, RebarEndCodes.Bend90)
                in1L = New sDOBarCurtailRule(0, 0.15, 50, 50, 6)
                in1R = New sDOBarCurtailRule(0, 0.15, 50, 50, 6)
                MidBotWDP = New sDOBarCurtailRulesSpan(ex1L, ex1R, in1L, in1R, True)
            Case DetStandards.BS_8666_05
                ' The BS exterior rules use Bend180 and 12 where ACI used Bend90 and 6. Interior
                ' top rules keep 6, and interior bottom rules use 12.
                Dim ex1L As New sDOBarCurtailRule(0.3, 0.15, 50, 50, 12, RebarEndCodes.Bend180, RebarEndCodes.Bend180, RebarEndCodes.Curtail, RebarEndCodes.Curtail)
                Dim ex1R As New sDOBarCurtailRule(0.3, 0.15, 50, 50, 12, RebarEndCodes.Curtail, RebarEndCodes.Curtail, RebarEndCodes.Bend180, RebarEndCodes.Bend180)
                Dim in1L As New sDOBarCurtailRule(0.3, 0.15, 50, 50, 6)
                Dim in1R As New sDOBarCurtailRule(0.3, 0.15, 50, 50, 6)
                ColTop = New sDOBarCurtailRulesSpan(ex1L, ex1R, in1L, in1R, True)

                ex1L = New sDOBarCurtailRule(0, 0.1, 50, 50, 12, RebarEndCodes.Bend180, RebarEndCodes.Bend180, RebarEndCodes.Curtail, RebarEndCodes.Curtail)
                ex1R = New sDOBarCurtailRule(0, 0.1, 50, 50, 12, RebarEndCodes.Curtail, RebarEndCodes.Curtail, RebarEndCodes.Bend180, RebarEndCodes.Bend180)
                in1L = New sDOBarCurtailRule(0, 0.1, 50, 50, 12)
                in1R = New sDOBarCurtailRule(0, 0.1, 50, 50, 12)
                ColBot = New sDOBarCurtailRulesSpan(ex1L, ex1R, in1L, in1R, True)

                ' Under BS only the two column spans are built; the middle and WDP spans are
                ' assignments of them. Because the span is a Structure, each assignment copies its
                ' fields, so replacing a field of one span later does not change the others.
                MidTop = ColTop
                MidBot = ColBot

                ColTopWDP = ColTop
                ColBotWDP = ColBot
                MidTopWDP = MidTop
                MidBotWDP = MidBot

        End Select
        ' Stores the enum member name, such as "BS_8666_05". It is written and read back as a
        ' plain string and never parsed into the enum here.
        BasedOn = inStandards.ToString
    End Sub
    ''' <summary>
    ''' Writes caption and BasedOn first, then the eight spans, each under its own tag name, which
    ''' ReadFromXML must match.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inXMLTag As String) As Boolean
        inFile.WriteNodeStart(inXMLTag, inTabs)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        inFile.WriteValueLine("BasedOn", BasedOn, inTabs + 1)
        ColTop.WriteToXML(inFile, inTabs + 1, "ColTop")
        ColBot.WriteToXML(inFile, inTabs + 1, "ColBot")
        MidTop.WriteToXML(inFile, inTabs + 1, "MidTop")
        MidBot.WriteToXML(inFile, inTabs + 1, "MidBot")

        ColTopWDP.WriteToXML(inFile, inTabs + 1, "ColTopWDP")
        ColBotWDP.WriteToXML(inFile, inTabs + 1, "ColBotWDP")
        MidTopWDP.WriteToXML(inFile, inTabs + 1, "MidTopWDP")
        MidBotWDP.WriteToXML(inFile, inTabs + 1, "MidBotWDP")

        inFile.WriteNodeEnd(inXMLTag, inTabs)
    End Function
    ''' <summary>
    ''' Accepts child nodes in any order. Reading into a strip made by New(inStandards) keeps the
    ''' standard's defaults for any span node the file lacks.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Caption"
                    Caption = inFile.ValString
                Case "BasedOn"
                    BasedOn = inFile.ValString
                Case "ColTop" : ColTop.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "ColBot" : ColBot.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "MidTop" : MidTop.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "MidBot" : MidBot.ReadFromXML(inFile, inFile.TagTextEnd)

                Case "ColTopWDP" : ColTopWDP.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "ColBotWDP" : ColBotWDP.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "MidTopWDP" : MidTopWDP.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "MidBotWDP" : MidBotWDP.ReadFromXML(inFile, inFile.TagTextEnd)

                Case inEndTag : Exit Do
            End Select
        Loop
    End Function
End Structure
''' <summary>
''' Top-level holder pairing the slab strip rules with the beam rules, both built from the same
''' standard.
''' </summary>
Public Structure sDOBarCurtailRules
    Public Slab As sDOBarCurtailRulesSlabStrip
    Public Beam As sDOBarCurtailRulesBeam
    Public Sub New(ByVal inStandards As DetStandards)
        Slab = New sDOBarCurtailRulesSlabStrip(inStandards)
        Beam = New sDOBarCurtailRulesBeam(inStandards)
    End Sub
    ''' <summary>
    ''' Does the same as the constructor on an existing value. It replaces both sets wholesale, so
    ''' captions and any edited or loaded rules are discarded.
    ''' </summary>
    Public Sub InitialzeForStandards(ByVal inStandards As DetStandards)
        Slab = New sDOBarCurtailRulesSlabStrip(inStandards)
        Beam = New sDOBarCurtailRulesBeam(inStandards)

    End Sub


End Structure
