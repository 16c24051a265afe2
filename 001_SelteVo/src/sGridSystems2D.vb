Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' 1-based list of grid systems: GridSys(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sGridSystems2D
    Implements iGraphicEntities2D

    Public GridSys() As sGridSystem2D
    Public XMLTag As String

    Public Sub New(ByVal inCount As Integer)
        ReDim GridSys(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer Implements iGraphicEntities2D.Count
        If GridSys Is Nothing Then
            ReDim GridSys(0)
            Return 0
        End If
        Return GridSys.GetUpperBound(0)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sGridSystem2D
        Get
            If Index > 0 And Index <= Count() Then Return GridSys(Index)
            Return Nothing
        End Get
        Set(ByVal value As sGridSystem2D)
            If Index > Count() Then ReDim Preserve GridSys(Index)
            If Index >= 0 Then GridSys(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inItem As sGridSystem2D)
        Dim n As Integer = Count()
        ReDim Preserve GridSys(n + 1)
        GridSys(n + 1) = inItem
    End Sub

    Public Sub Add(ByVal inItems As sGridSystems2D)
        For i As Integer = 1 To inItems.Count
            Add(inItems.GridSys(i))
        Next
    End Sub

    Public Function Duplicate() As sGridSystems2D
        Duplicate = Me
        If GridSys IsNot Nothing Then Duplicate.GridSys = CType(GridSys.Clone, sGridSystem2D())
    End Function

    ''' <summary>
    ''' The plan grid lines of every system that inLine crosses.
    ''' </summary>
    Public Function GetPlanGridLinesAccrossLine(ByVal inLine As sLine2D) As sGridLines2D
        Dim r As New sGridLines2D
        For i As Integer = 1 To Count()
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
        For i As Integer = 1 To Count()
            Dim e As iGraphicEntity2D = GridSys(i)
            e.DisplayTag = inTag
            GridSys(i) = e
        Next
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
        For i As Integer = 1 To Count()
            GridSys(i).Move(inDx, inDy)
        Next
    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
        For i As Integer = 1 To Count()
            GridSys(i).Rotate(inAngle)
        Next
    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
        For i As Integer = 1 To Count()
            GridSys(i).Rotate(inCX, inCY)
        Next
    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
        For i As Integer = 1 To Count()
            GridSys(i).Scale(inDx, inDy)
        Next
    End Sub

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        For i As Integer = 1 To Count()
            GridSys(i).FlipAboutAxis(inAxis)
        Next
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As sLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        For i As Integer = 1 To Count()
            GridSys(i).FlipAboutLine(inLine)
        Next
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        For i As Integer = 1 To Count()
            GridSys(i).UpdateBounds(inBound)
        Next
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inBounds.ToRectangle), inRetain)
    End Sub

    Public Sub Clip(ByVal inRect As sRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Clip(New sPolygon2D(inRect), inRetain)
    End Sub

    Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
        Dim e As iGraphicEntity2D = GridSys(Index)
        e.DrawProperties = inProps
        GridSys(Index) = e
    End Sub

    Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
        Dim e As iGraphicEntity2D = GridSys(Index)
        e.TextProperties = inProps
        GridSys(Index) = e
    End Sub

    Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
        Dim e As iGraphicEntity2D = GridSys(Index)
        e.ArrowStart = inAr1
        e.ArrowEnd = inAr2
        GridSys(Index) = e
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As sRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    End Sub

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
        For i As Integer = 1 To Count()
            GridSys(i).CopyCurrentToPrevious(inDx, inDy)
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
            GridSys(i).Draw2D(inPaper, inViewer)
        Next
        Return True
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean Implements iGraphicEntities2D.WriteToXML
        If XMLTag = "" Then XMLTag = "GridSystems2D"
        inFile.WriteNodeStart(XMLTag, inTabs)
        For i As Integer = 1 To Count()
            GridSys(i).WriteToXML(inFile, inTabs + 1)
        Next
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean Implements iGraphicEntities2D.ReadFromXML
        ReDim GridSys(0)
        While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "GridSystem2D"
                    Dim e As sGridSystem2D = Nothing
                    e.ReadFromXML(inFile, "/GridSystem2D")
                    Add(e)
                Case inEndTag, "/GridSystems2D" : Exit While
            End Select
        End While
        Return True
    End Function

    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        For i As Integer = 1 To Count()
            GridSys(i).WriteToGraphicFile(inGRF)
        Next
        Return FunctionResponse.OK
    End Function

    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
    End Function

End Structure
