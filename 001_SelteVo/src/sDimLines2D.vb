' Keeps a growable, 1-based list of dimension lines behind the shared entity-collection interface.
' Element 0 of DimLines is allocated but never used, so Count is the array's upper bound, and
' Count itself allocates a one-slot array when none exists. Drawing, moving, scaling and bounds
' are forwarded to each sDimLine2D, with drawing and graphic-file output skipping lines that are
' not Alive. XML output writes a Count followed by the live lines, and ReadFromXML rebuilds the
' array from those nodes and trims it to the number actually read.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Drawing

''' <summary>
''' Because DimLines is an array, copies of this structure share the same elements until Duplicate
''' is used.
''' </summary>
Public Structure sDimLines2D
    Implements iGraphicEntities2D

    Public DimLines() As sDimLine2D

    Public XMLTag As String
    Public Sub New(ByVal inCount As Integer)
        ReDim DimLines(inCount)
    End Sub

    ''' <summary>
    ''' Appends every entry of inLins after the existing ones; for example, 3 existing lines plus 2
    ''' added gives an upper bound of 5, with the new lines at 4 and 5.
    ''' </summary>
    Public Sub Add(ByVal inLins As sDimLines2D)
        Dim lCntAdd As Integer = inLins.Count
        Dim lCountExist As Integer = Count()
        ReDim Preserve DimLines(lCountExist + lCntAdd)
        Dim lCnt As Integer
        For lCnt = 1 To lCntAdd
            DimLines(lCountExist + lCnt) = inLins(lCnt)
        Next lCnt
    End Sub

    ''' <summary>
    ''' Grows the array by exactly one slot on each call.
    ''' </summary>
    Public Sub Add(ByVal inLin As sDimLine2D)
        Dim lCountExist As Integer = Count()
        ReDim Preserve DimLines(lCountExist + 1)
        DimLines(lCountExist + 1) = inLin
    End Sub

    ''' <summary>
    ''' Copies the structure, then gives the copy its own array so later element changes do not
    ''' reach this instance; slot 0 is not copied.
    ''' </summary>
    Public Function Duplicate() As sDimLines2D
        Duplicate = Me
        If DimLines Is Nothing Then Exit Function
        Dim lUB As Integer = DimLines.GetUpperBound(0)
        ReDim Duplicate.DimLines(lUB)
        Dim lCnt As Integer
        For lCnt = 1 To lUB
            Duplicate.DimLines(lCnt) = DimLines(lCnt)
        Next
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntities2D.WriteToXML
        If XMLTag = "" Then XMLTag = "DimLines"
        Dim lCount As Integer = Count()
        Dim i As Integer
        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            ' Count is the total including dead lines, while only Alive lines are written; the
            ' reader trims the array to the number of DimLine nodes it actually finds.
            .WriteValueLine("Count", lCount, inTabs + 1)
            For i = 1 To lCount
                If DimLines(i).Alive Then DimLines(i).WriteToXML(inFile, inTabs + 1)
            Next i
            .WriteNodeEnd(XMLTag, inTabs)
        End With
    End Function
    ''' <summary>
    ''' Count presizes the array, and each DimLine node takes the next slot, with ten slots added
    ''' whenever the size is exceeded. The closing tag trims the array back; for example, Count 5
    ''' with 3 DimLine nodes fills slots 1-3 and ends with an upper bound of 3.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntities2D.ReadFromXML
        Dim lUpperBound As Integer
        Dim lCount As Integer
        With inFile
            Do Until .EOF
                .ReadNextLine()
                Select Case .TagText
                    Case "Caption" 'Do nothing with the caption
                    Case "Count" : lUpperBound = .ValInteger : ReDim DimLines(lUpperBound)
                    Case "DimLine"
                        lCount = lCount + 1
                        If lCount > lUpperBound Then
                            lUpperBound = lUpperBound + 10 'More space for the next, just in case
                            ReDim Preserve DimLines(lUpperBound)
                        End If
                        ' Each line starts from the constructor defaults, so any tags absent from
                        ' the file leave those values in place.
                        DimLines(lCount) = New sDimLine2D("")
                        DimLines(lCount).ReadFromXML(inFile, "/DimLine")
                    Case inEndTag, "/DimLines"
                        If lCount < lUpperBound Then
                            ReDim Preserve DimLines(lCount)
                        End If
                        Exit Do
                End Select
            Loop
        End With
    End Function
    ''' <summary>
    ''' Reading outside 1..Count returns a default sDimLine2D with Alive False instead of throwing.
    ''' Writing past Count grows the array to Index, and writes at 0 or below are ignored.
    ''' </summary>
    Default Public Property DimLine(ByVal Index As Integer) As sDimLine2D
        Get
            If Index > 0 And Index <= Count() Then
                DimLine = DimLines(Index)
            Else
                Return New sDimLine2D
            End If
        End Get
        Set(ByVal value As sDimLine2D)
            If Index > 0 And Index <= Count() Then
                DimLines(Index) = value
            ElseIf Index > Count() Then
                ReDim Preserve DimLines(Index)
                DimLines(Index) = value
            End If
        End Set
    End Property

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntities2D.Draw2D
        Dim lCount As Integer = Count()
        Dim lCnt As Integer
        For lCnt = 1 To lCount
            If DimLines(lCnt).Alive = True Then
                DimLines(lCnt).Draw2D(inPaper, inViewer)
            End If
        Next lCnt
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
        Dim lCount As Integer = Count()
        Dim lCnt As Integer
        For lCnt = 1 To lCount
            DimLines(lCnt).Move(inDx, inDy)
        Next lCnt
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate

    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate

    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
        Dim lCount As Integer = Count()
        Dim lCnt As Integer
        For lCnt = 1 To lCount
            DimLines(lCnt).Scale(inDx, inDy)
        Next lCnt
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        Dim lCount As Integer = Count()
        Dim lCnt As Integer
        For lCnt = 1 To lCount
            DimLines(lCnt).UpdateBounds(inBound)
        Next lCnt
    End Sub
    ''' <summary>
    ''' Allocating DimLines when it is Nothing lets every loop here index the array without a
    ''' separate check.
    ''' </summary>
    Public Function Count() As Integer Implements iGraphicEntities2D.Count
        If Not DimLines Is Nothing Then
            Count = DimLines.GetUpperBound(0)
        Else
            ReDim DimLines(0)
            Count = 0
        End If
    End Function

    ''' <summary>
    ''' Returns a boxed copy, so changes to it reach the array only when passed back through
    ''' SetItem.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
        Item = Me(Index)
    End Function

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle

    End Sub

    ''' <summary>
    ''' Indexes the array directly, so an index outside its bounds raises an exception here.
    ''' </summary>
    Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
        DimLines(Index).DrawProps = inProps
    End Sub
    Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
        Return FunctionResponse.OK
    End Function
    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile

    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        Dim lCount As Integer = Count()
        Dim lCnt As Integer
        For lCnt = 1 To lCount
            If DimLines(lCnt).Alive Then DimLines(lCnt).WriteToGraphicFile(inGRF)
        Next lCnt
    End Function

    Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
        DimLines(Index).TextProps = inProps
    End Sub
    ''' <summary>
    ''' Giving every line a non-empty tag makes each one write only DispTag instead of its styling
    ''' in WriteToXML.
    ''' </summary>
    Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
        Dim lCount As Integer = Count()
        Dim lCnt As Integer
        For lCnt = 1 To lCount
            DimLines(lCnt).DisplayTag = inTag
        Next lCnt
    End Sub
    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip

    End Sub

    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip

    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip

    End Sub

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis

    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine

    End Sub

    Public Sub SetItem(ByVal index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
        ' CType unboxes inVal, so it must hold an sDimLine2D; the default property's setter then
        ' replaces or appends it.
        Me(index) = CType(inVal, sDimLine2D)
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious

    End Sub
    ''' <summary>
    ''' Any exception, such as one from an out-of-range index, is caught and discarded, leaving the
    ''' list unchanged.
    ''' </summary>
    Public Sub SetItemArrowProperties(ByVal Index As Integer, inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
        Try
            DimLines(Index).Arrow1 = inAr1
            DimLines(Index).Arrow2 = inAr2
        Catch ex As Exception

        End Try
    End Sub

End Structure
