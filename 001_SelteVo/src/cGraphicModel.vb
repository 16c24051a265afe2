Option Compare Text
Imports System.Drawing

''' <summary>
''' What a viewer shows: an ordered list of graphic objects (drawn in Z order when UseZOrder is
''' set, otherwise in list order), the current selection and selection/z-order operations.
''' </summary>
Public Class cGraphicModel
    Private myGrObjects As New cGraphicObjects
    Private mySelected As New cGraphicObjects
    Private myNewSelection As New cGraphicObjects
    Private myUseZOrder As Boolean

    Public Sub New()
    End Sub

    Public Property GrObjects As cGraphicObjects
        Get
            Return myGrObjects
        End Get
        Set(value As cGraphicObjects)
            myGrObjects = value
        End Set
    End Property
    ''' <summary>
    ''' Selected objects in model order, rebuilt on each read. An object deleted (made dead)
    ''' while selected stays in the list until the next selection, so a loop that deletes the
    ''' items it reads keeps its indices.
    ''' </summary>
    Public ReadOnly Property SelectedObjects As cGraphicObjects
        Get
            mySelected.Clear()
            Dim L As cGraphicObjects = GetDisplayObjects()
            For I As Integer = 0 To L.Count - 1
                If L(I).Selected Then mySelected.Add(L(I))
            Next
            Return mySelected
        End Get
    End Property
    ''' <summary>
    ''' Objects picked by the last selection action only.
    ''' </summary>
    Public ReadOnly Property NewSelection As cGraphicObjects
        Get
            Return myNewSelection
        End Get
    End Property
    Public Property UseZOrder As Boolean
        Get
            Return myUseZOrder
        End Get
        Set(value As Boolean)
            myUseZOrder = value
        End Set
    End Property

    ''' <summary>
    ''' The objects the viewer draws and picks from. A drawing or page adds its own views here.
    ''' </summary>
    Public Overridable Function GetDisplayObjects() As cGraphicObjects
        Return myGrObjects
    End Function
    ''' <summary>
    ''' Display objects in drawing order: by ZOrder (stable) when UseZOrder is on.
    ''' </summary>
    Public Function GetDrawOrder() As List(Of cGraphicObject)
        Dim L As cGraphicObjects = GetDisplayObjects()
        Dim R As New List(Of cGraphicObject)
        For I As Integer = 0 To L.Count - 1
            R.Add(L(I))
        Next
        If myUseZOrder Then
            R = R.Select(Function(o, i) New With {o, i}).OrderBy(Function(a) a.o.ZOrder).ThenBy(Function(a) a.i).Select(Function(a) a.o).ToList
        End If
        Return R
    End Function
    ''' <summary>
    ''' Draws the sheet (if any) and then every live object.
    ''' </summary>
    Public Overridable Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        For Each O As cGraphicObject In GetDrawOrder()
            If O.Alive Then
                Try
                    O.Draw2D(inPaper, inViewer)
                Catch ex As Exception
                End Try
                inPaper.ResetTransform()
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Bounds of all live objects; a model with none gives an inverted (invalid) box.
    ''' </summary>
    Public Overridable Function GetBounds() As sBounds2D
        Dim B As New sBounds2D(0)
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            If L(I).Alive Then
                Dim E As sBounds2D = L(I).GetBounds
                If E.IsValid Then B.Update(E)
            End If
        Next
        Return B
    End Function
    Public Function GetSelectionBounds() As sBounds2D
        Dim B As New sBounds2D(0)
        Dim L As cGraphicObjects = SelectedObjects
        For I As Integer = 0 To L.Count - 1
            If Not L(I).Alive Then Continue For
            Dim E As sBounds2D = L(I).GetBounds
            If E.IsValid Then B.Update(E)
        Next
        Return B
    End Function

    ''' <summary>
    ''' The top-most live, selectable object at the point (last in drawing order), or Nothing.
    ''' </summary>
    Public Function GetObjectsAtPoint(ByVal inX As Double, ByVal inY As Double, ByVal inTol As Double) As cGraphicObjects
        Dim R As New cGraphicObjects
        Dim L As List(Of cGraphicObject) = GetDrawOrder()
        For I As Integer = L.Count - 1 To 0 Step -1
            If L(I).Alive And L(I).Selectable Then
                If L(I).SelectAtPoint(inX, inY, inTol) Then R.Add(L(I))
            End If
        Next
        Return R
    End Function
    ''' <summary>
    ''' Selects the given objects; with inAdd False the old selection is cleared first. A picked
    ''' object that is already selected is deselected when added again (toggle).
    ''' </summary>
    Public Sub SelectObjects(ByVal inObjs As cGraphicObjects, ByVal inAdd As Boolean)
        If Not inAdd Then ClearSelection()
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            If Not L(I).Alive Then L(I).Selected = False
        Next
        myNewSelection.Clear()
        For I As Integer = 0 To inObjs.Count - 1
            If inAdd And inObjs(I).Selected Then
                inObjs(I).Selected = False
            Else
                inObjs(I).Selected = True
                myNewSelection.Add(inObjs(I))
            End If
        Next
    End Sub
    Public Function SelectInRectangle(ByVal inRect As sRectangle2D, ByVal inAdd As Boolean) As cGraphicObjects
        Dim R As New cGraphicObjects
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            If L(I).Alive And L(I).Selectable Then
                If L(I).SelectInRectangle(inRect) Then R.Add(L(I))
            End If
        Next
        SelectObjects(R, inAdd)
        Return R
    End Function
    Public Sub ClearSelection()
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            L(I).Selected = False
        Next
    End Sub
    Public Sub SelectAll()
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            If L(I).Alive And L(I).Selectable Then L(I).Selected = True
        Next
    End Sub
    Public Sub InvertSelection()
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            If L(I).Alive And L(I).Selectable Then L(I).Selected = Not L(I).Selected
        Next
    End Sub
    ''' <summary>
    ''' Hidden objects are marked dead (as delete does) and deselected; ShowAll brings every
    ''' object back.
    ''' </summary>
    Public Sub HideSelected()
        Dim L As cGraphicObjects = SelectedObjects
        For I As Integer = L.Count - 1 To 0 Step -1
            L(I).Selected = False
            L(I).Alive = False
        Next
    End Sub
    Public Sub ShowAll()
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            L(I).Alive = True
        Next
    End Sub

    Public Sub IncreaseZOrder(ByVal inObjs As cGraphicObjects)
        For I As Integer = 0 To inObjs.Count - 1
            inObjs(I).ZOrder += 1
        Next
    End Sub
    Public Sub DecreaseZOrder(ByVal inObjs As cGraphicObjects)
        For I As Integer = 0 To inObjs.Count - 1
            inObjs(I).ZOrder -= 1
        Next
    End Sub
    ''' <summary>
    ''' Puts the objects just above the highest ZOrder among the others (the view held at
    ''' Integer.MaxValue/MinValue keeps its place).
    ''' </summary>
    Public Sub SetZOrderToTop(ByVal inObjs As cGraphicObjects)
        Dim Z As Integer = 0
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            If Not inObjs.Contains(L(I)) And L(I).ZOrder < Integer.MaxValue - 1 Then Z = Math.Max(Z, L(I).ZOrder)
        Next
        For I As Integer = 0 To inObjs.Count - 1
            inObjs(I).ZOrder = Z + 1
        Next
    End Sub
    Public Sub SetZOrderToBotttom(ByVal inObjs As cGraphicObjects)
        Dim Z As Integer = 0
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            If Not inObjs.Contains(L(I)) And L(I).ZOrder > Integer.MinValue + 1 Then Z = Math.Min(Z, L(I).ZOrder)
        Next
        For I As Integer = 0 To inObjs.Count - 1
            inObjs(I).ZOrder = Z - 1
        Next
    End Sub

    ''' <summary>
    ''' Reverses the model's own undo entries: "Move" (Parameters dx, dy) moves the targets back.
    ''' Any other entry returns NotOK.
    ''' </summary>
    Public Function UndoEnitityOperation(ByVal inOper As cOperation) As FunctionResponse
        Select Case inOper.IDName
            Case "Move"
                Dim Dx As Double = inOper.Parameters(0), Dy As Double = inOper.Parameters(1)
                For J As Integer = 0 To inOper.TargetObjets.Count - 1
                    CType(inOper.TargetObjets.Item(J), cGraphicObject).Move(-Dx, -Dy)
                Next
                Return FunctionResponse.OK
        End Select
        Return FunctionResponse.NotOK
    End Function

    Public Function GetSnapLines() As sLines2D
        Dim R As sLines2D = Nothing
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            If L(I).Alive Then R.Add(L(I).GetSnapLines())
        Next
        Return R
    End Function
    Public Function GetSnapPoints() As sPoints2D
        Dim R As New sPoints2D(0)
        Dim L As cGraphicObjects = GetDisplayObjects()
        For I As Integer = 0 To L.Count - 1
            If L(I).Alive Then R.Add(L(I).GetSnapPoints())
        Next
        Return R
    End Function
End Class
