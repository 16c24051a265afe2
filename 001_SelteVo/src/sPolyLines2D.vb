Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' 1-based list of polylines: PLines(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sPolyLines2D
    Implements iGraphicEntities2D

    Public PLines() As sPolyLine2D
    Public XMLTag As String

    ''' <summary>
    ''' A negative count is clamped to zero, which leaves only the unused slot 0. New(3) gives
    ''' PLines indices 0 to 3.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim PLines(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer Implements iGraphicEntities2D.Count
        Return ListCount(PLines)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sPolyLine2D
        Get
            Return ListItem(PLines, Index)
        End Get
        Set(ByVal value As sPolyLine2D)
            ListSetItem(PLines, Index, value)
        End Set
    End Property

    Public Sub Add(ByVal inItem As sPolyLine2D)
        ListAdd(PLines, inItem)
    End Sub

    Public Sub Add(ByVal inItems As sPolyLines2D)
        ListAddAll(PLines, inItems.PLines)
    End Sub

    Public Function Duplicate() As sPolyLines2D
        ' Assigning Me copies the structure, but both copies still point to the same PLines array.
        ' Cloning the array gives the duplicate its own slots, so replacing or adding items on one
        ' list leaves the other unchanged.
        Duplicate = Me
        If PLines IsNot Nothing Then Duplicate.PLines = CType(PLines.Clone, sPolyLine2D())
    End Function

    Public Function GetLines() As sLines2D
        ' Starts empty and appends each polyline's segments in list order from slot 1 up to Count.
        ' An empty list gives an empty sLines2D.
        GetLines = New sLines2D(0)
        For i As Integer = 1 To Count()
            GetLines.Add(PLines(i).GetLines)
        Next
    End Function

    Public Function GetUniquePoints() As sPoints2D
        ' The points come from the flattened segments, so their de-duplication is whatever
        ' sLines2D.GetUniquePoints applies across all polylines together.
        Return GetLines.GetUniquePoints
    End Function

    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
    End Sub

    Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
        Return FunctionResponse.OK
    End Function

    Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
        ' Each per-item operation hands a lambda to ListEach, which applies it to the stored
        ' polylines; the list itself keeps no geometry of its own.
        ListEach(PLines, Sub(e) e.DisplayTag = inTag)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
        ListEach(PLines, Sub(e) e.Move(inDx, inDy))
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
        ListEach(PLines, Sub(e) e.Rotate(inAngle))
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
        ListEach(PLines, Sub(e) e.Rotate(inCX, inCY))
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
        ListEach(PLines, Sub(e) e.Scale(inDx, inDy))
    End Sub

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        ListEach(PLines, Sub(e) e.FlipAboutAxis(inAxis))
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        ListEach(PLines, Sub(e) e.FlipAboutLine(inLine))
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        ListUpdateBounds(PLines, inBound)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        ' The bounds overload and the rectangle overload both build a closed sPolygon2D and route
        ' to the polygon overload, so every clip goes through one method.
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
        ' Index is 1-based, as in Item.
        ListSetItemProps(PLines, Index, Sub(e) e.DrawProperties = inProps)
    End Sub

    Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
        ListSetItemProps(PLines, Index, Sub(e) e.TextProperties = inProps)
    End Sub

    Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
        ListSetItemArrows(PLines, Index, inAr1, inAr2)
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
        ListEach(PLines, Sub(e) e.CopyCurrentToPrevious(inDx, inDy))
    End Sub

    Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
        ' Goes through the default property, which narrows the entity to sPolyLine2D. Option
        ' Strict Off allows this conversion, and an entity of another type fails with an invalid
        ' cast at run time.
        Me(Index) = inVal
    End Sub

    Private Function EntityItem(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
        ' Kept private so callers see the typed default Item. The interface's Item receives the
        ' polyline as an iGraphicEntity2D.
        Return Me(Index)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntities2D.Draw2D
        Return ListDraw2D(PLines, inPaper, inViewer)
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntities2D.WriteToXML
        ' The default tag is stored back into XMLTag, so later writes on the same value reuse it.
        If XMLTag = "" Then XMLTag = "Polylines2D"
        Return ListWriteToXML(PLines, inFile, inTabs, XMLTag)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntities2D.ReadFromXML
        ' The item tag "PolyLine2D", the closing tag "/Polylines2D" and the factory for empty
        ' polylines are fixed here. They do not follow XMLTag.
        Return ListReadFromXML(PLines, inFile, inEndTag, "/Polylines2D", "PolyLine2D", Function() New sPolyLine2D(0))
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        Return ListWriteToGraphicFile(PLines, inGRF)
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
    End Function

End Structure
