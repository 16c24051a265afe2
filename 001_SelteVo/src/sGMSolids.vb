Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' 1-based list of solids: Solids(0) is never used and Count is the upper bound.
''' </summary>
Public Structure sGMSolids
    ''' <summary>
    ''' Slot 0 is unused. Every loop below runs from 1 to Count().
    ''' </summary>
    Public Solids() As sGMSolid

    Public Sub New(ByVal inCount As Integer)
        ' New(n) leaves n default solids in slots 1 to n; a negative n is clamped to 0.
        ReDim Solids(Math.Max(inCount, 0))
    End Sub

    Public Function Count() As Integer
        ' A list that was never sized gets just its unused slot here. Later loops then run zero
        ' times, and Item's Set can grow the array with ReDim Preserve.
        If Solids Is Nothing Then
            ReDim Solids(0)
            Return 0
        End If
        Return Solids.GetUpperBound(0)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sGMSolid
        Get
            Return Solids(Index)
        End Get
        Set(ByVal value As sGMSolid)
            ' Assigning past the end grows the array and keeps existing solids. Setting index 5 on
            ' a list of 2 leaves slots 3 and 4 as default solids.
            If Index > Count() Then ReDim Preserve Solids(Index)
            Solids(Index) = value
        End Set
    End Property

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        For i As Integer = 1 To Count()
            ' The call goes through the array element Solids(i) itself, so its faces are changed
            ' in place rather than on a copy.
            Solids(i).Faces.Move(inDx, inDy, inDz)
        Next
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        For i As Integer = 1 To Count()
            Solids(i).Faces.Scale(inSx, inSy, inSz)
        Next
    End Sub

    Public Sub RotateAboutZ(ByVal inCX As Double, ByVal inCY As Double)
        For i As Integer = 1 To Count()
            ' Each solid's faces get the same pair of values in one pass.
            Solids(i).Faces.RotateAboutZ(inCX, inCY)
        Next
    End Sub

    Public Sub TransformByMatrix(ByVal inMat As sMatrix)
        For i As Integer = 1 To Count()
            Solids(i).Faces.TransformByMatrix(inMat)
        Next
    End Sub

    Public Sub ProjectByMatrix(ByVal inMat As sMatrix)
        For i As Integer = 1 To Count()
            ' ProjectByMatrix is applied face list by face list. This puts projected coordinates
            ' in place for UpdateBounds2D and Draw2D, whose default reads Projected.
            Solids(i).Faces.ProjectByMatrix(inMat)
        Next
    End Sub

    Public Sub CopyModelToProj()
        For i As Integer = 1 To Count()
            Solids(i).Faces.CopyModelToProj()
        Next
    End Sub

    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Model)
        For i As Integer = 1 To Count()
            ' The bound is shared by all solids, so the result covers the whole list in model
            ' coordinates by default.
            Solids(i).Faces.UpdateBounds3D(inBound, inCoord)
        Next
    End Sub

    Public Sub UpdateBounds2D(ByRef inBound As sBounds2D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Projected)
        For i As Integer = 1 To Count()
            Solids(i).Faces.UpdateBounds2D(inBound, inCoord)
        Next
    End Sub

    Public Function SelectAtPoint2D(ByVal inXp As Double, ByVal inYp As Double) As sGMAreas
        ' The result starts empty and gathers the picked faces of solid 1, then solid 2, and so
        ' on. It stays empty when nothing lies at the point.
        SelectAtPoint2D = New sGMAreas(0)
        For i As Integer = 1 To Count()
            SelectAtPoint2D.AddAreas(Solids(i).Faces.SelectAtPoint2D(inXp, inYp))
        Next
    End Function

    Public Sub ClearSelection()
        For i As Integer = 1 To Count()
            Solids(i).Faces.ClearSelection()
        Next
    End Sub

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI, Optional ByVal inSetDrawProps As Boolean = True, Optional ByVal inDrawInvisible As Boolean = False) As Boolean
        For i As Integer = 1 To Count()
            ' The face lists' own results are not checked, so this always returns True.
            Solids(i).Faces.Draw2D(inPaper, inViewer, inSetDrawProps, inDrawInvisible)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Hands every solid's faces to the 3D viewer.
    ''' </summary>
    Public Function RenderOnOGL(ByVal inViewer As cGraphicViewrOGL) As FunctionResponse
        ' A missing viewer returns NotOK before any faces are handed over.
        If inViewer Is Nothing Then Return FunctionResponse.NotOK
        For i As Integer = 1 To Count()
            ' The viewer gets each solid's Faces list whole, in list order.
            inViewer.AddAreas(Solids(i).Faces)
        Next
        Return FunctionResponse.OK
    End Function
End Structure
