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
        ReDim Items(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer Implements iGraphicEntities2D.Count
        If Items Is Nothing Then
            ReDim Items(0)
            Return 0
        End If
        Return Items.GetUpperBound(0)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sLineDotCall
        Get
            If Index > 0 And Index <= Count() Then Return Items(Index)
            Return Nothing
        End Get
        Set(ByVal value As sLineDotCall)
            If Index > Count() Then ReDim Preserve Items(Index)
            If Index >= 0 Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sLineDotCall)
        Dim n As Integer = Count()
        ReDim Preserve Items(n + 1)
        Items(n + 1) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sLineDotCalls)
        For i As Integer = 1 To inItems.Count
            Add(inItems.Items(i))
        Next
    End Sub

    Public Function Duplicate() As sLineDotCalls
        Duplicate = Me
        If Items IsNot Nothing Then Duplicate.Items = CType(Items.Clone, sLineDotCall())
    End Function

    ''' <summary>
    ''' Drops the calls whose Alive is False.
    ''' </summary>
    Public Sub Purge()
        Dim keep As New List(Of sLineDotCall)
        For i As Integer = 1 To Count()
            If Items(i).Alive Then keep.Add(Items(i))
        Next
        ReDim Items(keep.Count)
        For i As Integer = 1 To keep.Count
            Items(i) = keep(i - 1)
        Next
    End Sub

    ''' <summary>
    ''' Drops calls with no lines, no dots and no callout points.
    ''' </summary>
    Public Sub RemoveInvalid()
        For i As Integer = 1 To Count()
            With Items(i)
                If .Lines.Count = 0 And .Dots.Count = 0 And .CallOut.Points.Count = 0 Then .Alive = False
            End With
        Next
        Purge()
    End Sub

    ''' <summary>
    ''' Drops every call whose callout repeats that of an earlier one (same text and points).
    ''' </summary>
    Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
        For i As Integer = 2 To Count()
            For j As Integer = 1 To i - 1
                If Items(j).Alive AndAlso Items(i).CallOut.TextPt.Text = Items(j).CallOut.TextPt.Text AndAlso
                        cApp.CompareObjectsMatch(Items(i).CallOut.Points, Items(j).CallOut.Points, False) Then
                    Items(i).Alive = False
                    Exit For
                End If
            Next
        Next
        Purge()
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Clips each call's lines and dots; calls left with nothing die.
    ''' </summary>
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        For i As Integer = 1 To Count()
            Items(i).Clip(inPg, inRetain)
        Next
    End Sub

    Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
        For i As Integer = 1 To Count()
            Dim e As iGraphicEntity2D = Items(i)
            e.DisplayTag = inTag
            Items(i) = e
        Next
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
        For i As Integer = 1 To Count()
            Items(i).Move(inDx, inDy)
        Next
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
        For i As Integer = 1 To Count()
            Items(i).Rotate(inAngle)
        Next
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
        For i As Integer = 1 To Count()
            Items(i).Rotate(inCX, inCY)
        Next
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
        For i As Integer = 1 To Count()
            Items(i).Scale(inDx, inDy)
        Next
    End Sub

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        For i As Integer = 1 To Count()
            Items(i).FlipAboutAxis(inAxis)
        Next
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        For i As Integer = 1 To Count()
            Items(i).FlipAboutLine(inLine)
        Next
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        For i As Integer = 1 To Count()
            Items(i).UpdateBounds(inBound)
        Next
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
        Dim e As iGraphicEntity2D = Items(Index)
        e.DrawProperties = inProps
        Items(Index) = e
    End Sub

    Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
        Dim e As iGraphicEntity2D = Items(Index)
        e.TextProperties = inProps
        Items(Index) = e
    End Sub

    Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
        Dim e As iGraphicEntity2D = Items(Index)
        e.ArrowStart = inAr1
        e.ArrowEnd = inAr2
        Items(Index) = e
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
        For i As Integer = 1 To Count()
            Items(i).CopyCurrentToPrevious(inDx, inDy)
        Next
    End Sub

    Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
        Me(Index) = inVal
    End Sub

    Private Function EntityItem(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
        Return Me(Index)
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean Implements iGraphicEntities2D.Draw2D
        For i As Integer = 1 To Count()
            Items(i).Draw2D(inPaper, inViewer)
        Next
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntities2D.WriteToXML
        If XMLTag = "" Then XMLTag = "LineDotCalls"
        inFile.WriteNodeStart(XMLTag, inTabs)
        For i As Integer = 1 To Count()
            Items(i).WriteToXML(inFile, inTabs + 1)
        Next
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntities2D.ReadFromXML
        ReDim Items(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "LineDotCall"
                    Dim e As sLineDotCall = New sLineDotCall(0)
                    e.ReadFromXML(inFile, "/LineDotCall")
                    Add(e)
                Case inEndTag, "/LineDotCalls" : Exit While
            End Select
        End While
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        For i As Integer = 1 To Count()
            Items(i).WriteToGraphicFile(inGRF)
        Next
        Return FunctionResponse.OK
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
    End Function

End Structure
