Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' One grid line: Cord is its coordinate across Direction (X lines sit at X = Cord). CLLocal and
''' CLGlobal are its drawn line in the grid system's own axes and in the model; CLine is the one in
''' use.
''' </summary>
Public Structure sGridLine2D
    Public Caption As String
    Public Direction As GridLineDirections
    ''' <summary>
    ''' For an X line, Cord is its X value; for a Y line, Cord is its Y value.
    ''' </summary>
    Public Cord As Double
    Public GridType As GridLineTypes
    ''' <summary>
    ''' New sets this to AtStart. BubbleText reads it to pick the captioned end, or to hide the
    ''' caption when it is None.
    ''' </summary>
    Public BubbleLoc As GridBubleLocations
    Public CLine As sLine2D
    Public CLLocal As sLine2D
    Public CLGlobal As sLine2D
    Public DrawProperties As sDrawProperties
    Public TextProperties As sTextProperties
    ''' <summary>
    ''' False for a default structure. Draw2D and WriteToGraphicFile skip such a line, and both New
    ''' and ReadFromXML set it True.
    ''' </summary>
    Public Alive As Boolean

    Public Sub New(ByVal inCap As String, ByVal inDir As GridLineDirections, ByVal inCord As Double, Optional ByVal inType As GridLineTypes = GridLineTypes.Plan)
        Caption = inCap
        Direction = inDir
        Cord = inCord
        GridType = inType
        BubbleLoc = GridBubleLocations.AtStart
        Alive = True
    End Sub

    ''' <summary>
    ''' The line in use (CLine); before one is laid out, a unit line across Cord.
    ''' </summary>
    Public Function GetRayLine() As sLine2D
        ' A CLine of zero length counts as not laid out yet; a default line has both ends at the
        ' origin.
        If CLine.Length > 0 Then Return CLine
        ' Direction Y with Cord 5 gives (0,5)-(1,5). Any other direction, such as X with Cord 3,
        ' gives (3,0)-(3,1).
        If Direction = GridLineDirections.Y Then Return New sLine2D(0, Cord, 1, Cord)
        Return New sLine2D(Cord, 0, Cord, 1)
    End Function

    ''' <summary>
    ''' The caption at the bubble end of the line (none when BubbleLoc is None).
    ''' </summary>
    Private Function BubbleText() As sTextBox
        Dim ln As sLine2D = GetRayLine()
        ' AtEnd places the caption at Pt2. AtStart and None place it at Pt1, and None is hidden on
        ' the next line anyway.
        Dim tb As New sTextBox(Caption, If(BubbleLoc = GridBubleLocations.AtEnd, ln.Pt2, ln.Pt1), 0)
        tb.TextProperties = TextProperties
        ' A blank caption also hides the bubble, so an unnamed line draws only its line.
        tb.Alive = BubbleLoc <> GridBubleLocations.None And Caption <> ""
        Return tb
    End Function

    Public Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        ' A dead line draws nothing and reports False, while WriteToGraphicFile treats the same
        ' case as OK.
        If Not Alive Then Return False
        Dim ln As sLine2D = GetRayLine()
        ' ln is a copy, so setting its draw properties leaves CLine unchanged.
        ln.DrawProps = DrawProperties
        ln.Draw2D(inPaper, inViewer)
        Dim tb As sTextBox = BubbleText()
        If tb.Alive Then tb.Draw2D(inPaper, inViewer)
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
        ' A dead line is skipped without error, so writing a list of lines never stops on one.
        If Not Alive Then Return FunctionResponse.OK
        Dim ln As sLine2D = GetRayLine()
        ln.DrawProps = DrawProperties
        inGRF.WriteLine2D(ln)
        Dim tb As sTextBox = BubbleText()
        If tb.Alive Then inGRF.WriteTextBox2D(tb)
        Return FunctionResponse.OK
    End Function

    Public Function Duplicate() As sGridLine2D
        ' The structure copy is the whole duplicate. Class objects reachable through its lines are
        ' not copied separately.
        Return Me
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        With inFile
            .WriteNodeStart("GridLine2D", inTabs)
            .WriteValueLine("Caption", Caption, inTabs + 1)
            .WriteValueLine("Direction", Direction.ToString, inTabs + 1)
            .WriteValueLine("Cord", cApp.DblToStr(Cord), inTabs + 1)
            .WriteValueLine("GridType", GridType.ToString, inTabs + 1)
            .WriteValueLine("BubbleLoc", BubbleLoc.ToString, inTabs + 1)
            ' Copies are tagged so that the stored lines keep their own XMLTag. The tags CLine and
            ' CLGlobal are the ones ReadFromXML matches; CLLocal is not written.
            Dim L1 As sLine2D = CLine, L2 As sLine2D = CLGlobal
            L1.XMLTag = "CLine" : L1.WriteToXML(inFile, inTabs + 1)
            L2.XMLTag = "CLGlobal" : L2.WriteToXML(inFile, inTabs + 1)
            .WriteNodeEnd("GridLine2D", inTabs)
        End With
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' Lines are read one at a time and unknown tags are ignored. Option Compare Text makes the
        ' Case matches below ignore letter case.
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Caption" : Caption = inFile.ValString
                ' Enum.TryParse sets its result to the enum's default value on failure, so an
                ' unreadable Direction does not keep its old value.
                Case "Direction" : [Enum].TryParse(inFile.ValString, True, Direction)
                Case "Cord" : Cord = inFile.ValDouble
                Case "GridType" : [Enum].TryParse(inFile.ValString, True, GridType)
                Case "BubbleLoc" : [Enum].TryParse(inFile.ValString, True, BubbleLoc)
                ' The nested reader consumes lines up to /CLine, and the loop then resumes after
                ' that node.
                Case "CLine" : CLine.ReadFromXML(inFile, "/CLine")
                Case "CLGlobal" : CLGlobal.ReadFromXML(inFile, "/CLGlobal")
                ' Reading stops at the caller's end tag, at /GridLine2D, or at end of file.
                Case inEndTag, "/GridLine2D" : Exit While
            End Select
        End While
        ' The line is marked alive whatever was read, even if the file ended first.
        Alive = True
        Return True
    End Function
End Structure
