Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' What the rebar extent structures (sRebarExtentRib, sRebarExtentSingle, sRebarExtentStirrup,
''' sRebarExtentStrip) share: their origin, their one-line callout and the XML lines all of them write.
''' Fields of the caller come in ByRef, as a Structure cannot hand itself over to be changed.
''' </summary>
Friend Module modRebarExtent

    Friend Function OriginMovedTo(ByVal inOrigin As sOriginPoint, ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double) As sOriginPoint
        inOrigin.Point = New sPoint3D(inX, inY, inZ)
        Return inOrigin
    End Function

    Friend Function OriginTurnedTo(ByVal inOrigin As sOriginPoint, ByVal inRx As Double, ByVal inRy As Double, ByVal inRz As Double) As sOriginPoint
        inOrigin.Rot = New sPoint3D(inRx, inRy, inRz)
        Return inOrigin
    End Function

    ''' <summary>
    ''' Takes the marks, flips and hiding of inPrev.
    ''' </summary>
    Friend Function SynchoriseRebarExtent(ByVal inPrev As iRebarExtent, ByRef ioBarMark As String, ByRef ioBarMark2 As String, ByRef ioFlipX As Boolean,
                                          ByRef ioFlipY As Boolean, ByRef ioHideInExtents As Boolean) As FunctionResponse
        If inPrev Is Nothing Then Return FunctionResponse.NotOK
        ioBarMark = inPrev.BarMark
        ioBarMark2 = inPrev.BarMark2
        ioFlipX = inPrev.FlipX
        ioFlipY = inPrev.FlipY
        ioHideInExtents = inPrev.HideInExtents
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' inText called out at the middle of the bar line from (inX1, inY) to (inX2, inY).
    ''' </summary>
    Friend Function RebarLineCall(ByVal inText As String, ByVal inX1 As Double, ByVal inX2 As Double, ByVal inY As Double, ByVal inDx As Double, ByVal inDy As Double,
                                  ByVal inParentTag As String) As sLineDotCall
        Dim C As New sCallOut2D(inText, (inX1 + inX2) / 2, inY, inDx, inDy)
        Dim L As New sPolyLines2D(1)
        L.Item(1) = New sPolyLine2D(New sLine2D(inX1, inY, inX2, inY))
        Dim R As New sLineDotCall(C, L)
        R.ParentTag = inParentTag
        Return R
    End Function

    ''' <summary>
    ''' Opens the inTag node and writes the lines every rebar extent has.
    ''' </summary>
    Friend Sub WriteRebarExtentHead(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String, ByVal inExt As iRebarExtent)
        inFile.WriteNodeStart(inTag, inTabs)
        inFile.WriteValueLine("IDName", inExt.IDName, inTabs + 1)
        inFile.WriteValueLine("BarMark", inExt.BarMark, inTabs + 1)
        inFile.WriteValueLine("BarPlace", inExt.BarPlace.ToString, inTabs + 1)
        inFile.WriteValueLine("FlipX", inExt.FlipX.ToString, inTabs + 1)
        inFile.WriteValueLine("FlipY", inExt.FlipY.ToString, inTabs + 1)
        inFile.WriteValueLine("ParentTag", inExt.ParentTag, inTabs + 1)
        inFile.WriteValueLine("BarDesig", inExt.BarDesig, inTabs + 1)
        inFile.WriteValueLine("BarDia", cApp.DblToStr(inExt.BarDia), inTabs + 1)
        With inExt.Origin
            inFile.WriteAttributeLine("Origin", inTabs + 1, New String() {"", "X", "Y", "Z", "RZ"}, New Double() {0, .Point.X, .Point.Y, .Point.Z, .Rot.Z})
        End With
    End Sub

    ''' <summary>
    ''' Reads the line inFile stands on when it is one of those WriteRebarExtentHead writes; False for
    ''' any other line.
    ''' </summary>
    Friend Function ReadRebarExtentLine(ByRef inFile As cXMLFile, ByRef ioIDName As String, ByRef ioBarMark As String, ByRef ioBarPlace As RebarPlacementCodes,
                                        ByRef ioFlipX As Boolean, ByRef ioFlipY As Boolean, ByRef ioParentTag As String, ByRef ioRebar As sRebarShape,
                                        ByRef ioOrigin As sOriginPoint) As Boolean
        Select Case inFile.TagText
            Case "IDName" : ioIDName = inFile.ValString
            Case "BarMark" : ioBarMark = inFile.ValString : ioRebar.Mark = ioBarMark
            Case "BarPlace"
                Try
                    ioBarPlace = CType([Enum].Parse(GetType(RebarPlacementCodes), inFile.ValString), RebarPlacementCodes)
                Catch ex As Exception
                End Try
            Case "FlipX" : ioFlipX = inFile.ValBool
            Case "FlipY" : ioFlipY = inFile.ValBool
            Case "ParentTag" : ioParentTag = inFile.ValString
            Case "BarDesig" : ioRebar.Desig = inFile.ValString
            Case "BarDia" : ioRebar.Dia = inFile.ValDouble
            Case "Origin"
                Dim L() As String = inFile.AttributesPairString(",")
                ioOrigin = OriginMovedTo(ioOrigin, cXMLFile.FindDblAttrFromPairList(L, "X", 0), cXMLFile.FindDblAttrFromPairList(L, "Y", 0), cXMLFile.FindDblAttrFromPairList(L, "Z", 0))
                ioOrigin = OriginTurnedTo(ioOrigin, 0, 0, cXMLFile.FindDblAttrFromPairList(L, "RZ", 0))
            Case Else
                Return False
        End Select
        Return True
    End Function

End Module
