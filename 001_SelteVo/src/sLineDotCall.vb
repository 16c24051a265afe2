Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' A rebar call: the bar lines (polylines), the bar dots, the callout naming them and any
''' dimension lines; ParentTag names the object the call belongs to.
''' </summary>
Public Structure sLineDotCall
    Implements iGraphicEntity2D

    ''' <summary>
    ''' CallOut holds the call's text, its own points and all the styling that DrawProperties,
    ''' TextProperties, ArrowStart and ArrowEnd read and write; those properties never reach the
    ''' bars, dots or dimension lines.
    ''' </summary>
    Public CallOut As sCallOut2D
    Public Lines As sPolyLines2D
    Public Dots As sPoints2D
    Public DimLines As sDimLines2D
    Public DispTag As String
    Public ParentTag As String
    ''' <summary>
    ''' When Alive is False, Draw2D and WriteToGraphicFile skip the call and sLineDotCalls.Purge can
    ''' drop it; Clip sets it False once no bar lines or dots remain.
    ''' </summary>
    Public Alive As Boolean
    Public XMLTag As String

    ''' <summary>
    ''' A structure cannot declare a parameterless constructor, so the unused integer only selects
    ''' this one. It gives every part an empty collection and marks the call alive. DispTag,
    ''' ParentTag and XMLTag stay Nothing, which compares equal to "" under VB string rules.
    ''' </summary>
    Public Sub New(ByVal inDummy As Integer)
        CallOut = New sCallOut2D("")
        Lines = New sPolyLines2D(0)
        Dots = New sPoints2D(0)
        DimLines = New sDimLines2D(0)
        Alive = True
    End Sub

    Public Sub New(ByVal inCallOut As sCallOut2D, ByVal inDots As sPoints2D)
        ' Chaining to New(0) first means the part not passed in (Lines here, Dots in the next
        ' constructor) still starts as an empty collection instead of Nothing.
        Me.New(0)
        CallOut = inCallOut
        Dots = inDots
    End Sub

    Public Sub New(ByVal inCallOut As sCallOut2D, ByVal inLines As sPolyLines2D)
        Me.New(0)
        CallOut = inCallOut
        Lines = inLines
    End Sub

    Public Function Duplicate() As sLineDotCall
        ' Assigning Me copies every field of the structure; Lines, Dots and DimLines are then
        ' replaced by their own Duplicate results, while CallOut stays as the field copy.
        Duplicate = Me
        Duplicate.Lines = Lines.Duplicate
        Duplicate.Dots = Dots.Duplicate
        Duplicate.DimLines = DimLines.Duplicate
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        ' Every transform is passed unchanged to all four parts so that callout, bars, dots and
        ' dimensions stay together; Rotate and Scale below follow the same pattern.
        CallOut.Move(inDx, inDy)
        Lines.Move(inDx, inDy)
        Dots.Move(inDx, inDy)
        DimLines.Move(inDx, inDy)
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        CallOut.Rotate(inAngle)
        Lines.Rotate(inAngle)
        Dots.Rotate(inAngle)
        DimLines.Rotate(inAngle)
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
        CallOut.Rotate(inCX, inCY)
        Lines.Rotate(inCX, inCY)
        Dots.Rotate(inCX, inCY)
        DimLines.Rotate(inCX, inCY)
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        CallOut.Scale(inDx, inDy)
        Lines.Scale(inDx, inDy)
        Dots.Scale(inDx, inDy)
        DimLines.Scale(inDx, inDy)
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        ' inBound is ByRef, so each part widens the same bounds in turn and the result covers all
        ' four.
        CallOut.UpdateBounds(inBound)
        Lines.UpdateBounds(inBound)
        Dots.UpdateBounds(inBound)
        DimLines.UpdateBounds(inBound)
    End Sub

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
        ' Starts from a fresh sBounds2D(0) and lets UpdateBounds grow it, so asking for bounds
        ' does not change the call.
        GetBounds = New sBounds2D(0)
        UpdateBounds(GetBounds)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntity2D.Draw2D
        ' A dead call draws nothing and reports False. The callout is drawn last, so under GDI
        ' painting order it lands over the bars, dots and dimensions.
        If Not Alive Then Return False
        Lines.Draw2D(inPaper, inViewer)
        Dots.Draw2D(inPaper, inViewer)
        DimLines.Draw2D(inPaper, inViewer)
        CallOut.Draw2D(inPaper, inViewer)
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        ' A dead call writes nothing but still answers OK, so the result does not tell a skipped
        ' call from a written one.
        If Not Alive Then Return FunctionResponse.OK
        Lines.WriteToGraphicFile(inGRF)
        Dots.WriteToGraphicFile(inGRF)
        DimLines.WriteToGraphicFile(inGRF)
        CallOut.WriteToGraphicFile(inGRF)
        Return FunctionResponse.OK
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntity2D.WriteToXML
        ' The default tag is stored back into the field, so later writes of this same value reuse
        ' it.
        If XMLTag = "" Then XMLTag = "LineDotCall"
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            ' Empty tags are left out; ReadFromXML then leaves those fields as they were.
            If DispTag <> "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1)
            If ParentTag <> "" Then .WriteValueLine("ParentTag", ParentTag, inTabs + 1)
            ' Children are written one level deeper than the call's own node. ReadFromXML matches
            ' them by the tags "Callout", "Polylines2D", "Points2D" and "DimLines".
            CallOut.WriteToXML(inFile, inTabs + 1)
            Lines.WriteToXML(inFile, inTabs + 1)
            Dots.WriteToXML(inFile, inTabs + 1)
            DimLines.WriteToXML(inFile, inTabs + 1)
            .WriteNodeEnd(XMLTag, inTabs)
        End With
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntity2D.ReadFromXML
        ' Reads line by line until a closing tag or the end of the file, and skips tags it does
        ' not recognise. Each part reads up to its own closing tag, so the loop resumes after it.
        ' Parts are read into the existing collections, and sLineDotCalls supplies a fresh New
        ' sLineDotCall(0) for each item. Under Option Compare Text the Select Case matches ignore
        ' case.
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "DispTag" : DispTag = inFile.ValString
                Case "ParentTag" : ParentTag = inFile.ValString
                Case "Callout" : CallOut.ReadFromXML(inFile, "/Callout")
                Case "Polylines2D" : Lines.ReadFromXML(inFile, "/Polylines2D")
                Case "Points2D" : Dots.ReadFromXML(inFile, "/Points2D")
                Case "DimLines" : DimLines.ReadFromXML(inFile, "/DimLines")
                ' Either the caller's end tag or "/LineDotCall" ends the call, whichever comes
                ' first.
                Case inEndTag, "/LineDotCall" : Exit While
            End Select
        End While
        Return True
    End Function

    Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
        Get
            Return DispTag
        End Get
        Set(ByVal value As String)
            DispTag = value
        End Set
    End Property

    ''' <summary>
    ''' Drawing, text and arrow properties all map to the callout alone, so setting them restyles
    ''' the callout and nothing else.
    ''' </summary>
    Public Property DrawProperties As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            Return CallOut.DrawProps
        End Get
        Set(ByVal value As sDrawProperties)
            CallOut.DrawProps = value
        End Set
    End Property

    Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            Return CallOut.TextProperties
        End Get
        Set(ByVal value As sTextProperties)
            CallOut.TextProperties = value
        End Set
    End Property

    Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get
            Return CallOut.Arrow1
        End Get
        Set(ByVal value As sArrowHead)
            CallOut.Arrow1 = value
        End Set
    End Property

    Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get
            Return CallOut.Arrow2
        End Get
        Set(ByVal value As sArrowHead)
            CallOut.Arrow2 = value
        End Set
    End Property

    Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            Return Alive
        End Get
        Set(ByVal value As Boolean)
            Alive = value
        End Set
    End Property

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
        ' Bars and dots take False as their second flip argument; the callout takes only the axis.
        Lines.FlipAboutAxis(inAxis, False)
        Dots.FlipAboutAxis(inAxis, False)
        CallOut.FlipAboutAxis(inAxis)
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D) Implements iGraphicEntity2D.FlipAboutLine
        Lines.FlipAboutLine(inLine, False)
        Dots.FlipAboutLine(inLine, False)
        CallOut.FlipAboutLine(inLine)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        ' Bounds and rectangles are turned into a polygon so every clip runs through the polygon
        ' overload below.
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    ''' <summary>
    ''' Keeps the pieces of the bar lines and the dots retained by inPg; with nothing left the call
    ''' dies.
    ''' </summary>
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        ' Each polyline is split into its straight segments, and those segments are clipped. Every
        ' surviving segment becomes a separate two-point polyline that keeps the other fields of
        ' its source through Duplicate. For example, take a bar A-B-C where A-B lies inside and
        ' B-C leaves the polygon at P: retaining the inside, it becomes two polylines, A-B and
        ' B-P.
        Dim pls As New sPolyLines2D(0)
        For i As Integer = 1 To Lines.Count
            Dim lns As sLines2D = Lines.PLines(i).GetLines
            lns.Clip(inPg, inRetain)
            For j As Integer = 1 To lns.Count
                Dim pl As sPolyLine2D = Lines.PLines(i).Duplicate
                ' Slot 0 holds a blank point because the point list is 1-based; only slots 1 and 2
                ' carry the segment ends.
                pl.Points = New sPoints2D(New sPoint2D() {New sPoint2D, lns.Lines(j).Pt1, lns.Lines(j).Pt2})
                pls.Add(pl)
            Next
        Next
        ' The callout and dimension lines are not clipped, and the call dies only when both bars
        ' and dots are gone. A dead call stays in its list until sLineDotCalls.Purge.
        Lines = pls
        Dots.Clip(inPg, inRetain)
        If Lines.Count = 0 And Dots.Count = 0 Then Alive = False
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
        ' Only the callout is asked to keep a previous position; bars, dots and dimension lines
        ' are not touched.
        CallOut.CopyCurrentToPrevious(inDx, inDy)
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
    End Sub

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        ' The callout is tried first, then each bar polyline, and a hit on any of them selects the
        ' call; dots and dimension lines are not tested.
        If CallOut.SelectAtPoint(inX, inY) Then Return True
        For i As Integer = 1 To Lines.Count
            If Lines.PLines(i).SelectAtPoint(inX, inY) Then Return True
        Next
        Return False
    End Function

    Public Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        ' Rectangle selection looks at the callout only.
        Return CallOut.SelectInRectangle(inRect)
    End Function

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        Return GrEntityTypes.sLineDotCall.ToString
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return ObjectCompareResults.None
    End Function

End Structure
