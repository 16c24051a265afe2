Option Compare Text

''' <summary>
''' Sheet setup of the drawings: sheet family and size (cAppDet.DrgSizes), default scale
''' (cAppDet.DrgScales), margins and title block (inches), basic text/symbol/line sizes (inches on
''' paper) and the drawing-number format. The defaults apply only through New(x).
''' </summary>
Public Structure sDODrawingSetup
    Public LogoFile As String
    Public DrgSizesID As Integer        ' family in cAppDet.DrgSizes, 1-based
    Public DrgSizeID As Integer         ' sheet size in that family, 1-based
    Public DrgScalesID As Integer       ' scale list in cAppDet.DrgScales (its ScalesID), 1-based
    Public MarginLeft As Double
    Public MarginRight As Double
    Public MarginTop As Double
    Public MarginBottom As Double
    Public TitleBlockWidth As Double
    Public BasicTextH As Double
    Public BasicSymbH As Double
    Public BasicLineTh As Double
    Public DrgNoPrefix As String
    Public DrgNoDigits As Integer

    Public Sub New(ByVal inDef As Double)
        LogoFile = ""
        DrgSizesID = 3 : DrgSizeID = 4      ' ANSI D, 22 x 34 in
        DrgScalesID = 1                     ' Engineering, until the units pick the list
        MarginLeft = 1.0 : MarginRight = 0.5 : MarginTop = 0.5 : MarginBottom = 0.5
        TitleBlockWidth = 4.0
        BasicTextH = 0.1 : BasicSymbH = 0.25 : BasicLineTh = 0.01
        DrgNoPrefix = "S-" : DrgNoDigits = 2
    End Sub

#Region "Sizes"
    ''' <summary>
    ''' Sheet width in inches.
    ''' </summary>
    Public Function GetWidth() As Double
        If cAppDet.DrgSizes.Items Is Nothing Then Return 0
        Return cAppDet.DrgSizes.GetDrawingWidth(SizesID, SizeID)
    End Function

    Public Function GetHeight() As Double
        If cAppDet.DrgSizes.Items Is Nothing Then Return 0
        Return cAppDet.DrgSizes.GetDrawingHeight(SizesID, SizeID)
    End Function

    ''' <summary>
    ''' Width inside the margins, less the title block.
    ''' </summary>
    Public Function GetNetWidth() As Double
        Return GetWidth() - MarginLeft - MarginRight - TitleBlockWidth
    End Function

    Public Function GetNetHeight() As Double
        Return GetHeight() - MarginTop - MarginBottom
    End Function

    Private Function SizesID() As Integer
        Return Math.Max(1, Math.Min(DrgSizesID, cAppDet.DrgSizes.Items.GetUpperBound(0)))
    End Function

    Private Function SizeID() As Integer
        Return Math.Max(1, Math.Min(DrgSizeID, cAppDet.DrgSizes.Items(SizesID).Count))
    End Function
#End Region

#Region "Model-unit sizes"
    ''' <summary>
    ''' Model units per inch of paper at inScale (0 takes the default scale, 1"=4'-0" or 1:50).
    ''' </summary>
    Private Function ModelPerPaperInch(ByVal inScale As Double) As Double
        If inScale <= 0 Then
            inScale = 1
            If cAppDet.DrgScales.Items IsNot Nothing Then inScale = cAppDet.DrgScales.GetFactor(8)
        End If
        Return inScale * If(cApp.WorkUnits Is Nothing, 1.0, cApp.WorkUnits.InchToModel())
    End Function

    ''' <summary>
    ''' Gap between a line and its text: one and a half basic text heights.
    ''' </summary>
    Public Function TextGapInModelUnits(Optional ByVal inScale As Double = 0) As Double
        Return 1.5 * BasicTextH * ModelPerPaperInch(inScale)
    End Function

    ''' <summary>
    ''' Length of inChars characters of font size inSize (10 = basic text), width 0.6 of height.
    ''' </summary>
    Public Function TextLengthInModelUnits(ByVal inSize As Double, ByVal inChars As Integer, Optional ByVal inScale As Double = 0) As Double
        Return inChars * 0.6 * BasicTextH * inSize / 10 * ModelPerPaperInch(inScale)
    End Function

    Public Function CallOutSizeInModelUnits(ByVal inScale As Double) As Double
        Return BasicSymbH * ModelPerPaperInch(inScale)
    End Function
#End Region

    ''' <summary>
    ''' e.g. 3 gives "S-03".
    ''' </summary>
    Public Function FormatDrawingNumber(ByVal inNo As Integer) As String
        Return DrgNoPrefix & inNo.ToString.PadLeft(Math.Max(DrgNoDigits, 1), "0"c)
    End Function

#Region "XML"
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inXMLTag As String) As Boolean
        inFile.WriteNodeStart(inXMLTag, inTabs)
        inFile.WriteValueLine("LogoFile", LogoFile, inTabs + 1)
        inFile.WriteValueLine("DrgSizesID", DrgSizesID.ToString, inTabs + 1)
        inFile.WriteValueLine("DrgSizeID", DrgSizeID.ToString, inTabs + 1)
        inFile.WriteValueLine("DrgScalesID", DrgScalesID.ToString, inTabs + 1)
        inFile.WriteAttributeLine("Margins", inTabs + 1, "Left", cApp.DblToStr(MarginLeft), "Right", cApp.DblToStr(MarginRight),
                                  "Top", cApp.DblToStr(MarginTop), "Bottom", cApp.DblToStr(MarginBottom), "TitleBlock", cApp.DblToStr(TitleBlockWidth))
        inFile.WriteAttributeLine("Basic", inTabs + 1, "TextH", cApp.DblToStr(BasicTextH), "SymbH", cApp.DblToStr(BasicSymbH), "LineTh", cApp.DblToStr(BasicLineTh))
        inFile.WriteValueLine("DrgNoPrefix", DrgNoPrefix, inTabs + 1)
        inFile.WriteValueLine("DrgNoDigits", DrgNoDigits.ToString, inTabs + 1)
        inFile.WriteNodeEnd(inXMLTag, inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "LogoFile" : LogoFile = inFile.ValString
                Case "DrgSizesID" : DrgSizesID = inFile.ValInteger
                Case "DrgSizeID" : DrgSizeID = inFile.ValInteger
                Case "DrgScalesID" : DrgScalesID = inFile.ValInteger
                Case "DrgNoPrefix" : DrgNoPrefix = inFile.ValString
                Case "DrgNoDigits" : DrgNoDigits = inFile.ValInteger
                Case "Margins"
                    Dim l() As String = inFile.AttributesPairString(",")
                    MarginLeft = cXMLFile.FindDblAttrFromPairList(l, "Left", MarginLeft)
                    MarginRight = cXMLFile.FindDblAttrFromPairList(l, "Right", MarginRight)
                    MarginTop = cXMLFile.FindDblAttrFromPairList(l, "Top", MarginTop)
                    MarginBottom = cXMLFile.FindDblAttrFromPairList(l, "Bottom", MarginBottom)
                    TitleBlockWidth = cXMLFile.FindDblAttrFromPairList(l, "TitleBlock", TitleBlockWidth)
                Case "Basic"
                    Dim l() As String = inFile.AttributesPairString(",")
                    BasicTextH = cXMLFile.FindDblAttrFromPairList(l, "TextH", BasicTextH)
                    BasicSymbH = cXMLFile.FindDblAttrFromPairList(l, "SymbH", BasicSymbH)
                    BasicLineTh = cXMLFile.FindDblAttrFromPairList(l, "LineTh", BasicLineTh)
                Case inEndTag : Exit Do
            End Select
        Loop
        Return True
    End Function
#End Region

End Structure
