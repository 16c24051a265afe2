Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' 1-based list of rebar calls: Items(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sLineDotCalls
    Implements iGraphicEntities2D

    Public Items() As sLineDotCall
    Public XMLTag As String

    Public Sub New(ByVal inCount As Integer)
        ' Negative counts become 0, so the array always has at least the unused slot 0; New(3)
        ' gives slots 0 to 3.
        ReDim Items(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer Implements iGraphicEntities2D.Count
        Return ListCount(Items)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sLineDotCall
        Get
            Return ListItem(Items, Index)
        End Get
        Set(ByVal value As sLineDotCall)
            ListSetItem(Items, Index, value)
        End Set
    End Property

    Public Sub Add(ByVal inItem As sLineDotCall)
        ListAdd(Items, inItem)
    End Sub

    Public Sub Add(ByVal inItems As sLineDotCalls)
        ListAddAll(Items, inItems.Items)
    End Sub

    Public Function Duplicate() As sLineDotCalls
        Duplicate = Me
        ' Array.Clone copies each call structure by value but does not run sLineDotCall.Duplicate,
        ' so the parts inside each call are not duplicated again. A Nothing array stays Nothing in
        ' the copy.
        If Items IsNot Nothing Then Duplicate.Items = CType(Items.Clone, sLineDotCall())
    End Function

    ''' <summary>
    ''' Drops the calls whose Alive is False.
    ''' </summary>
    Public Sub Purge()
        ' Dead calls are removed only here; Clip and RemoveInvalid just mark them.
        ListKeep(Items, Function(x As sLineDotCall) x.Alive)
    End Sub

    ''' <summary>
    ''' Drops calls with no lines, no dots and no callout points.
    ''' </summary>
    Public Sub RemoveInvalid()
        ' With on an array element works on the stored structure, so setting Alive changes the
        ' list itself. Calls that were already dead before this loop are dropped by Purge too.
        For i As Integer = 1 To Count()
            With Items(i)
                If .Lines.Count = 0 And .Dots.Count = 0 And .CallOut.Points.Count = 0 Then .Alive = False
            End With
        Next
        Purge()
    End Sub

    ''' <summary>
    ''' Drops every call whose callout repeats that of an earlier one (same text and points); the
    ''' others stay, alive or not.
    ''' </summary>
    Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
        ' Only the callout is compared: its text by string equality, which ignores case under
        ' Option Compare Text, and its points through cApp.CompareObjectsMatch. The first call of
        ' each match is kept, so calls with the same callout but different bars collapse into the
        ' earlier one.
        Dim Kept As New List(Of sLineDotCall)
        For i As Integer = 1 To Count()
            Dim C As sCallOut2D = Items(i).CallOut
            If Not Kept.Exists(Function(k) k.CallOut.TextPt.Text = C.TextPt.Text AndAlso cApp.CompareObjectsMatch(k.CallOut.Points, C.Points, False)) Then Kept.Add(Items(i))
        Next
        ' ReDim to Kept.Count leaves Kept.Count+1 slots, and CopyTo starts at 1, restoring the
        ' 1-based layout. With 3 calls where the third repeats the first, Kept holds 2 and the
        ' array gets slots 0 to 2. With no calls it is just slot 0.
        ReDim Items(Kept.Count)
        Kept.CopyTo(Items, 1)
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Clips each call's lines and dots; calls left with nothing die.
    ''' </summary>
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        ' Each call is clipped in its array slot; calls that die stay in the list until Purge.
        For i As Integer = 1 To Count()
            Items(i).Clip(inPg, inRetain)
        Next
    End Sub

    Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
        ListEach(Items, Sub(e) e.DisplayTag = inTag)
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
        ListEach(Items, Sub(e) e.Move(inDx, inDy))
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
        ListEach(Items, Sub(e) e.Rotate(inAngle))
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
        ListEach(Items, Sub(e) e.Rotate(inCX, inCY))
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
        ListEach(Items, Sub(e) e.Scale(inDx, inDy))
    End Sub

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        ' inFlipAsGroup is not passed on, so each call flips by itself; FlipAboutLine below does
        ' the same.
        ListEach(Items, Sub(e) e.FlipAboutAxis(inAxis))
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        ListEach(Items, Sub(e) e.FlipAboutLine(inLine))
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        ListUpdateBounds(Items, inBound)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
        ' The lambda sets each call's DrawProperties or TextProperties, which sLineDotCall stores
        ' on its callout.
        ListSetItemProps(Items, Index, Sub(e) e.DrawProperties = inProps)
    End Sub

    Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
        ListSetItemProps(Items, Index, Sub(e) e.TextProperties = inProps)
    End Sub

    Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
        ListSetItemArrows(Items, Index, inAr1, inAr2)
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
        ListEach(Items, Sub(e) e.CopyCurrentToPrevious(inDx, inDy))
    End Sub

    Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
        ' Under Option Strict Off the interface value is converted to sLineDotCall implicitly; any
        ' other entity fails the cast at run time.
        Me(Index) = inVal
    End Sub

    Private Function EntityItem(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
        ' Returning the structure as an interface boxes a copy, so changes made through the
        ' returned value do not reach the list.
        Return Me(Index)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntities2D.Draw2D
        Return ListDraw2D(Items, inPaper, inViewer)
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntities2D.WriteToXML
        ' The default tag is stored in XMLTag and matches the "/RebarCalls" end tag that
        ' ReadFromXML accepts.
        If XMLTag = "" Then XMLTag = "RebarCalls"
        Return ListWriteToXML(Items, inFile, inTabs, XMLTag)
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntities2D.ReadFromXML
        ' ListReadFromXML gets inEndTag and "/RebarCalls" as end tags, "LineDotCall" as the item
        ' tag, and a factory returning New sLineDotCall(0). Each item therefore starts alive with
        ' empty parts before its node is read.
        Return ListReadFromXML(Items, inFile, inEndTag, "/RebarCalls", "LineDotCall", Function() New sLineDotCall(0))
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        Return ListWriteToGraphicFile(Items, inGRF)
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
    End Function

End Structure
