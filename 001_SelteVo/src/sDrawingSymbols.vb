' Holds drawing symbol choices: dimension arrowheads, the view caption, the north symbol, the
' cross-section bar pointer, and start and end section marks for each member category. It saves
' and restores most of them as one named XML node. The constructor fills the defaults, WriteToXML
' emits value lines between a start tag and an end tag, and ReadFromXML walks lines from the
' file's current position and parses each recognised value back into its enum. Option Compare Text
' makes the string comparisons here, including tag matching, case-insensitive. The arrowhead, fill
' and bar pointer settings are neither written nor read, so they keep their constructed values.
Option Compare Text

Public Structure sDrawingSymbols
    Public DimArrowHead As ArrowHeadTypes
    Public DimArrowFilled As Boolean
    ' Section Mark Types for Table-type and XSecs
    Public SectSymbStart() As SectionMarkTypes
    ''' <summary>
    ''' Indexed from 1 like SectSymbStart. Element 0 is allocated but never set or saved, and slot 5
    ''' is set by the constructor but never written to or read from XML.
    ''' </summary>
    Public SectSymbEnd() As SectionMarkTypes
    Public ViewCaption As ViwCapTypes
    Public NorthSymbol As NorthSymbolTypes
    Public XSBarPointer As XSBarPointerTypes
    ' XML File Commands
    Public XMLTag As String
    ''' <summary>
    ''' Fills the defaults and does not use its argument. Every category gets a CircTriLine end
    ''' mark. Wall group, wall stack and frame types get a Simple start mark, and all other
    ''' categories get None.
    ''' </summary>
    Public Sub New(inDef As Double)
        Dim mCnt As Integer = 11
        ' An upper bound of 11 gives 12 elements, 0 to 11, so indices 1 to 11 fit and index 0
        ' keeps the enum's zero value.
        ReDim SectSymbStart(mCnt), SectSymbEnd(mCnt)
        SectSymbStart(1) = SectionMarkTypes.None ' Slab/Ztns
        SectSymbStart(2) = SectionMarkTypes.None ' rcBeams
        SectSymbStart(3) = SectionMarkTypes.None ' Materials Global Defaults
        SectSymbStart(4) = SectionMarkTypes.None ' RC Footings
        SectSymbStart(5) = SectionMarkTypes.None ' Unknown
        SectSymbStart(6) = SectionMarkTypes.None ' rcColumns
        SectSymbStart(7) = SectionMarkTypes.Simple ' Wall Group
        SectSymbStart(8) = SectionMarkTypes.Simple ' Wall Stack
        SectSymbStart(9) = SectionMarkTypes.Simple ' FrameTypes
        SectSymbStart(10) = SectionMarkTypes.None ' sgDesign.BmHRS()
        SectSymbStart(11) = SectionMarkTypes.None ' sgDesign.ClmHRS()
        SectSymbEnd(1) = SectionMarkTypes.CircTriLine ' Slab/Ztns
        SectSymbEnd(2) = SectionMarkTypes.CircTriLine ' rcBeams
        SectSymbEnd(3) = SectionMarkTypes.CircTriLine ' Materials Global Defaults
        SectSymbEnd(4) = SectionMarkTypes.CircTriLine ' RC Footings
        SectSymbEnd(5) = SectionMarkTypes.CircTriLine ' Unknown
        SectSymbEnd(6) = SectionMarkTypes.CircTriLine ' rcColumns
        SectSymbEnd(7) = SectionMarkTypes.CircTriLine ' Wall Group
        SectSymbEnd(8) = SectionMarkTypes.CircTriLine ' Wall Stack
        SectSymbEnd(9) = SectionMarkTypes.CircTriLine ' FrameTypes
        SectSymbEnd(10) = SectionMarkTypes.CircTriLine ' sgDesign.BmHRS()
        SectSymbEnd(11) = SectionMarkTypes.CircTriLine ' sgDesign.ClmHRS()
        DimArrowHead = ArrowHeadTypes.Triangle
        DimArrowFilled = True
        ViewCaption = ViwCapTypes.CircleScale
        NorthSymbol = NorthSymbolTypes.ArrowCircle
        XSBarPointer = XSBarPointerTypes.Simple
        ' Default node name used by both WriteToXML and ReadFromXML; the reader treats "/" plus
        ' this tag as the end of the node.
        XMLTag = "DrawingSymbols"
    End Sub
    ''' <summary>
    ''' Writes the start tag at indent inTabs, one value line per saved setting at inTabs + 1, then
    ''' the matching end tag. The arrays must have been sized by the constructor, since a
    ''' default-initialised structure holds Nothing arrays and indexing them throws.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As SelteVo.cXMLFile, ByVal inTabs As Integer) As Boolean
        ' In VB an empty or Nothing tag compares equal to "", so either case falls back to the
        ' default and the start and end tags are never blank.
        If XMLTag = "" Then XMLTag = "DrawingSymbols"
        inFile.WriteNodeStart(XMLTag, inTabs)
        inFile.WriteValueLine("North", NorthSymbol.ToString, inTabs + 1)
        inFile.WriteValueLine("ViewCaption", ViewCaption.ToString, inTabs + 1)
        ' Start marks are written under plain names and end marks under the same names with a
        ' trailing 2. ReadFromXML maps these names back to the same indices, so renaming one side
        ' breaks the round trip.
        inFile.WriteValueLine("SMSlabs", SectSymbStart(1).ToString, inTabs + 1)
        inFile.WriteValueLine("SMBeamsRC", SectSymbStart(2).ToString, inTabs + 1)
        inFile.WriteValueLine("SMMats", SectSymbStart(3).ToString, inTabs + 1)
        inFile.WriteValueLine("SMFootings", SectSymbStart(4).ToString, inTabs + 1)
        ' Index 5 is skipped here and in ReadFromXML, so its value always comes from the
        ' constructor.
        inFile.WriteValueLine("SMColumnsRC", SectSymbStart(6).ToString, inTabs + 1)
        inFile.WriteValueLine("SMWallGroup", SectSymbStart(7).ToString, inTabs + 1)
        inFile.WriteValueLine("SMWallStack", SectSymbStart(8).ToString, inTabs + 1)
        inFile.WriteValueLine("SMFrame", SectSymbStart(9).ToString, inTabs + 1)
        inFile.WriteValueLine("SMBeamsHRS", SectSymbStart(10).ToString, inTabs + 1)
        inFile.WriteValueLine("SMColumnsHRS", SectSymbStart(11).ToString, inTabs + 1)
        inFile.WriteValueLine("SMSlabs2", SectSymbEnd(1).ToString, inTabs + 1)
        inFile.WriteValueLine("SMBeamsRC2", SectSymbEnd(2).ToString, inTabs + 1)
        inFile.WriteValueLine("SMMats2", SectSymbEnd(3).ToString, inTabs + 1)
        inFile.WriteValueLine("SMFootings2", SectSymbEnd(4).ToString, inTabs + 1)
        inFile.WriteValueLine("SMColumnsRC2", SectSymbEnd(6).ToString, inTabs + 1)
        inFile.WriteValueLine("SMWallGroup2", SectSymbEnd(7).ToString, inTabs + 1)
        inFile.WriteValueLine("SMWallStack2", SectSymbEnd(8).ToString, inTabs + 1)
        inFile.WriteValueLine("SMFrame2", SectSymbEnd(9).ToString, inTabs + 1)
        inFile.WriteValueLine("SMBeamsHRS2", SectSymbEnd(10).ToString, inTabs + 1)
        inFile.WriteValueLine("SMColumnsHRS2", SectSymbEnd(11).ToString, inTabs + 1)
        inFile.WriteNodeEnd(XMLTag, inTabs)
    End Function
    ''' <summary>
    ''' Expects the node's start tag to be consumed already, because each pass reads the next line
    ''' before testing it. Unrecognised tags are ignored, and settings absent from the file keep
    ''' their current values. Reading stops at end of file, at the closing tag of XMLTag or at
    ''' inEndTag.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim tStr As String
        Do Until inFile.EOF
            inFile.ReadNextLine()
            tStr = inFile.TagText
            Select Case tStr
                ' Enum.Parse throws on a value that names no member, so one bad line ends the read
                ' with earlier lines already applied. The returned Object is converted implicitly
                ' to the field's enum type.
                Case "North" : NorthSymbol = System.Enum.Parse(GetType(NorthSymbolTypes), inFile.ValString)
                Case "ViewCaption" : ViewCaption = System.Enum.Parse(GetType(ViwCapTypes), inFile.ValString)
                Case "SMSlabs" : SectSymbStart(1) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMBeamsRC" : SectSymbStart(2) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMMats" : SectSymbStart(3) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMFootings" : SectSymbStart(4) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMColumnsRC" : SectSymbStart(6) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMWallGroup" : SectSymbStart(7) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMWallStack" : SectSymbStart(8) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMFrame" : SectSymbStart(9) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMBeamsHRS" : SectSymbStart(10) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMColumnsHRS" : SectSymbStart(11) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMSlabs2" : SectSymbEnd(1) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMBeamsRC2" : SectSymbEnd(2) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMMats2" : SectSymbEnd(3) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMFootings2" : SectSymbEnd(4) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMColumnsRC2" : SectSymbEnd(6) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMWallGroup2" : SectSymbEnd(7) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMWallStack2" : SectSymbEnd(8) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMFrame2" : SectSymbEnd(9) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMBeamsHRS2" : SectSymbEnd(10) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                Case "SMColumnsHRS2" : SectSymbEnd(11) = System.Enum.Parse(GetType(SectionMarkTypes), inFile.ValString)
                ' With the default tag, a line tagged /DrawingSymbols ends the loop, and because
                ' of Option Compare Text /drawingsymbols ends it too. A line matching inEndTag
                ' also ends the loop.
                Case "/" & XMLTag, inEndTag : Exit Do
            End Select
        Loop
    End Function
End Structure
