Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' 1-based list of notes of any entity type (text boxes, callouts, symbols, section cuts), held as
''' boxed iGraphicEntity2D values: Items(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sAnnotations2D
    Implements iGraphicEntities2D

    Public Items() As Object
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

    Default Public Property Item(ByVal Index As Integer) As Object
        Get
            If Index > 0 And Index <= Count() Then Return Items(Index)
            Return Nothing
        End Get
        Set(ByVal value As Object)
            If Index > Count() Then ReDim Preserve Items(Index)
            If Index >= 0 Then Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As Object)
        Dim n As Integer = Count()
        ReDim Preserve Items(n + 1)
        Items(n + 1) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sAnnotations2D)
        For i As Integer = 1 To inItems.Count
            Add(inItems.Items(i))
        Next
    End Sub

    Public Function Duplicate() As sAnnotations2D
        Duplicate = Me
        If Items IsNot Nothing Then Duplicate.Items = CType(Items.Clone, Object())
    End Function

    Public Sub Clear()
        ReDim Items(0)
    End Sub

    ''' <summary>
    ''' Drops the notes whose reference point falls outside (Inside) or inside (Outside) inPg.
    ''' </summary>
    Public Sub Clip(ByVal inPg As sPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        If inRetain <> ClipReturnTypes.Inside And inRetain <> ClipReturnTypes.Outside Then Exit Sub
        Dim keep As New List(Of Object)
        For i As Integer = 1 To Count()
            Dim b As sBounds2D = CType(Items(i), iGraphicEntity2D).GetBounds
            If inPg.CheckPointInside(b.GetMidPoint) = (inRetain = ClipReturnTypes.Inside) Then keep.Add(Items(i))
        Next
        ReDim Items(keep.Count)
        For i As Integer = 1 To keep.Count
            Items(i) = keep(i - 1)
        Next
    End Sub

    Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
        Return FunctionResponse.OK
    End Function

    Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
        For i As Integer = 1 To Count()
            Dim e As iGraphicEntity2D = Items(i)
            e.DisplayTag = inTag
            Items(i) = e
        Next
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
        For i As Integer = 1 To Count()
            CType(Items(i), iGraphicEntity2D).Move(inDx, inDy)
        Next
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
        For i As Integer = 1 To Count()
            CType(Items(i), iGraphicEntity2D).Rotate(inAngle)
        Next
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
        For i As Integer = 1 To Count()
            CType(Items(i), iGraphicEntity2D).Rotate(inCX, inCY)
        Next
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
        For i As Integer = 1 To Count()
            CType(Items(i), iGraphicEntity2D).Scale(inDx, inDy)
        Next
    End Sub

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        For i As Integer = 1 To Count()
            CType(Items(i), iGraphicEntity2D).FlipAboutAxis(inAxis)
        Next
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        For i As Integer = 1 To Count()
            CType(Items(i), iGraphicEntity2D).FlipAboutLine(inLine)
        Next
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        For i As Integer = 1 To Count()
            CType(Items(i), iGraphicEntity2D).UpdateBounds(inBound)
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
            CType(Items(i), iGraphicEntity2D).CopyCurrentToPrevious(inDx, inDy)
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
            CType(Items(i), iGraphicEntity2D).Draw2D(inPaper, inViewer)
        Next
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntities2D.WriteToXML
        If XMLTag = "" Then XMLTag = "Annotations2D"
        inFile.WriteNodeStart(XMLTag, inTabs)
        For i As Integer = 1 To Count()
            CType(Items(i), iGraphicEntity2D).WriteToXML(inFile, inTabs + 1)
        Next
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntities2D.ReadFromXML
        ReDim Items(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "TextBox"
                    Dim e As sTextBox = New sTextBox
                    e.ReadFromXML(inFile, "/TextBox")
                    Add(e)
                Case "Callout"
                    Dim e As sCallOut2D = New sCallOut2D("")
                    e.ReadFromXML(inFile, "/Callout")
                    Add(e)
                Case "Symbol2D"
                    Dim e As sSymbol2D = New sSymbol2D
                    e.ReadFromXML(inFile, "/Symbol2D")
                    Add(e)
                Case "SectionCut2D"
                    Dim e As sSectionCut2D = New sSectionCut2D
                    e.ReadFromXML(inFile, "/SectionCut2D")
                    Add(e)
                Case inEndTag, "/Annotations2D" : Exit While
            End Select
        End While
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        For i As Integer = 1 To Count()
            CType(Items(i), iGraphicEntity2D).WriteToGraphicFile(inGRF)
        Next
        Return FunctionResponse.OK
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
    End Function

End Structure
