Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' 1-based list of grid systems: GridSys(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sGridSystems2D
    Implements iGraphicEntities2D

    ''' <summary>
    ''' Slot 0 is unused, so items run from 1 to Count().
    ''' </summary>
    Public GridSys() As sGridSystem2D
    ''' <summary>
    ''' This is the node name used by WriteToXML. If it is empty when writing starts, it is set to
    ''' GridSystems2D and keeps that value afterwards.
    ''' </summary>
    Public XMLTag As String

    Public Sub New(ByVal inCount As Integer)
        ' New(3) gives three default systems in slots 1 to 3; a negative count is clamped to 0.
        ReDim GridSys(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer Implements iGraphicEntities2D.Count
        Return ListCount(GridSys)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sGridSystem2D
        Get
            ' Index reads and writes go through ListItem and ListSetItem rather than touching the
            ' array directly.
            Return ListItem(GridSys, Index)
        End Get
        Set(ByVal value As sGridSystem2D)
            ListSetItem(GridSys, Index, value)
        End Set
    End Property

    Public Sub Add(ByVal inItem As sGridSystem2D)
        ListAdd(GridSys, inItem)
    End Sub

    Public Sub Add(ByVal inItems As sGridSystems2D)
        ' This appends every system of inItems, passing that list's whole array.
        ListAddAll(GridSys, inItems.GridSys)
    End Sub

    Public Function Duplicate() As sGridSystems2D
        ' Me is copied field by field, so until the next line the copy shares this array.
        Duplicate = Me
        ' The clone gives the copy its own array, so reassigning its slots leaves this list
        ' unchanged.
        If GridSys IsNot Nothing Then Duplicate.GridSys = CType(GridSys.Clone, sGridSystem2D())
    End Function

    ''' <summary>
    ''' The plan grid lines of every system that inLine crosses.
    ''' </summary>
    Public Function GetPlanGridLinesAccrossLine(ByVal inLine As sLine2D) As sGridLines2D
        ' r starts as a default list, so no systems, or no crossings, give an empty result.
        Dim r As New sGridLines2D
        For i As Integer = 1 To Count()
            ' Each system adds its own plan lines crossed by inLine, in system order 1 to Count().
            r.Add(GridSys(i).GetPlanGridLinesAccrossLine(inLine))
        Next
        Return r
    End Function

    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
    End Sub

    Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
        Return FunctionResponse.OK
    End Function

    Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
        ' The same display tag is applied to every system.
        ListEach(GridSys, Sub(e) e.DisplayTag = inTag)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
        ListEach(GridSys, Sub(e) e.Move(inDx, inDy))
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
        ListEach(GridSys, Sub(e) e.Rotate(inAngle))
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
        ListEach(GridSys, Sub(e) e.Rotate(inCX, inCY))
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
        ListEach(GridSys, Sub(e) e.Scale(inDx, inDy))
    End Sub

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        ' inFlipAsGroup is not passed on: each system runs its own FlipAboutAxis with inAxis only.
        ListEach(GridSys, Sub(e) e.FlipAboutAxis(inAxis))
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        ListEach(GridSys, Sub(e) e.FlipAboutLine(inLine))
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        ' inBound is ByRef, so the caller's bound is widened to cover every system.
        ListUpdateBounds(GridSys, inBound)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        ' The bounds are turned into a rectangle and then a polygon, so this overload behaves
        ' exactly as the polygon Clip.
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        ' A rectangle is wrapped in a polygon and routed to the same polygon Clip.
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
        ' Only the system at Index gets the new draw properties; the others are untouched.
        ListSetItemProps(GridSys, Index, Sub(e) e.DrawProperties = inProps)
    End Sub

    Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
        ' Only the system at Index gets the new text properties.
        ListSetItemProps(GridSys, Index, Sub(e) e.TextProperties = inProps)
    End Sub

    Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
        ' Start and end arrowheads are handed together for the single item at Index.
        ListSetItemArrows(GridSys, Index, inAr1, inAr2)
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
        ' The same offsets go to every system.
        ListEach(GridSys, Sub(e) e.CopyCurrentToPrevious(inDx, inDy))
    End Sub

    Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
        ' With Option Strict Off, inVal is converted to sGridSystem2D at run time. Any other
        ' entity type throws InvalidCastException.
        Me(Index) = inVal
    End Sub

    Private Function EntityItem(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
        ' The system is returned boxed as iGraphicEntity2D. Because a structure is copied when
        ' boxed, changes made through the result do not reach the array.
        Return Me(Index)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntities2D.Draw2D
        ' Drawing of every system is left to ListDraw2D, and its result is returned as is.
        Return ListDraw2D(GridSys, inPaper, inViewer)
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntities2D.WriteToXML
        ' An empty tag is replaced here rather than in New, so a list built with New still writes
        ' a named node.
        If XMLTag = "" Then XMLTag = "GridSystems2D"
        Return ListWriteToXML(GridSys, inFile, inTabs, XMLTag)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntities2D.ReadFromXML
        ' The caller's end tag, this list's own closing tag, the item tag GridSystem2D, and a
        ' factory making a blank sGridSystem2D with an empty name are all passed to
        ' ListReadFromXML.
        Return ListReadFromXML(GridSys, inFile, inEndTag, "/GridSystems2D", "GridSystem2D", Function() New sGridSystem2D(""))
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        ' Each system's graphic-file output is left to ListWriteToGraphicFile.
        Return ListWriteToGraphicFile(GridSys, inGRF)
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
    End Function

End Structure
