' Keeps a collection of geometric objects with versioned streaming, selection bookkeeping and an
' octree spatial index over the items' bounding boxes, used to find the items near a query box.
' The tree is a flat array of region structures: index 0 is the root, children are referenced by
' array index, and leaves store collection positions together with each item's box. CreateOctTree
' builds the tree from the structure bounds and inserts each alive item, and AddtoOctRegion
' inserts one more item, rebuilding when the item lies outside the root or the insertion fails.
' FindNeighbors builds the tree on first use, gathers the positions from the overlapping leaves
' and removes duplicates. When Model.OctRegionsNotPossible is set, no tree is built and every
' position counts as a neighbor. ClearOctRegion empties the tree so that the next query rebuilds
' it.
Imports System.Runtime.InteropServices

Public MustInherit Class cGeometricObjectCollection(Of T As cGeometricObjectBase)
  Inherits cModelNamedCollection(Of T)
  Implements IGeometricObjectCollection

#Region " Class Information "
  Private Const s_ClassVersion As Integer = 1
  ''' <summary>
  ''' Cached count of selected items; it changes only when SetNumberSelected runs.
  ''' </summary>
  Private m_NumberSelected As Integer

#End Region

#Region " Variable definitions "
  ''' <summary>
  ''' Depth limit for the tree, with the root at level 1: a leaf at this level takes any number of
  ''' elements instead of splitting.
  ''' </summary>
  Private Const MaxLevels As Integer = 9
  ''' <summary>
  ''' Ceiling for m_MaxElements when AddtoOctRegion doubles it after a failed insertion; going past
  ''' it disables octree use through Model.KillOctRegions.
  ''' </summary>
  Private Const AbsMaxElements As Integer = 1000
  ''' <summary>
  ''' Base leaf capacity; 0 means unset, and CreateOctTree then uses 100.
  ''' </summary>
  Private m_MaxElements As Integer
  ''' <summary>
  ''' Flat tree storage: entry 0 is the root, and DivideRegion appends children at the end.
  ''' </summary>
  Private m_OctRegion() As TYOctRegion
  Private m_NumberOctRegions As Integer
#End Region

  Public MustOverride Function HasMaterial() As Boolean

  Public Sub New(ByVal oKToDeleteLastItem As Boolean, ByVal oKToDeleteWithCommonTos As Boolean)
    Me.New(True, oKToDeleteLastItem, oKToDeleteWithCommonTos)
  End Sub

  ''' <summary>
  ''' Resets m_MaxElements before Initialize runs, so the first tree build starts from the default
  ''' capacity.
  ''' </summary>
  Public Sub New(ByVal DoInitialize As Boolean, ByVal oKToDeleteLastItem As Boolean, ByVal oKToDeleteWithCommonTos As Boolean)
    MyBase.New(False, oKToDeleteLastItem, oKToDeleteWithCommonTos)
    m_MaxElements = 0
    If DoInitialize Then Initialize()
  End Sub
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)
    Dim ShouldInitialize As Boolean = True
    If value IsNot Nothing Then
      Dim ValueCollection As cGeometricObjectCollection(Of T) = TryCast(value, cGeometricObjectCollection(Of T))
      If ValueCollection IsNot Nothing Then ShouldInitialize = False
    End If
    'Assume that no updates are necessary for this collection
    'This could change if future requirements entail the updating of elements in the geometry collections
    'We do not clone our children because the base collection will clone them later
  End Sub

  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
  End Sub

  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub

#Region " Streaming "
  ''' <summary>
  ''' The version read must equal s_ClassVersion exactly, and both a newer and an older version
  ''' throw. The base data is read between ReadStart and ReadEnd, mirroring the nesting used by
  ''' WriteSelf.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

    Dim ClassVersion As Integer
    With stream
      .ReadStart() ' this class
      .Read("s_ClassVersion", ClassVersion)
      If (ClassVersion > s_ClassVersion) Then
        Throw New cException(cException.eType.UnknownVersion) ' read next version
      ElseIf (ClassVersion = s_ClassVersion) Then
        MyBase.ReadSelf(stream)
      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If 'version
      .ReadEnd() ' this class
    End With 'stream

  End Sub

  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

    With stream
      .WriteStart(Me.GetType.ToString)
      .Write("s_ClassVersion", s_ClassVersion)
      MyBase.WriteSelf(stream)
      .WriteEnd()
    End With 'stream
  End Sub

#End Region

  ''' <summary>
  ''' Swaps Selected and PreviousSelection on every item, so two calls in a row bring back the
  ''' original selection.
  ''' </summary>
  Public Overridable Sub RestorePreviousSelection()
    Dim TempPrevSel As Boolean = False
    For n As Integer = 0 To Me.Count - 1
      TempPrevSel = Me.Item(n).Selected
      Me.Item(n).Selected = Me.Item(n).PreviousSelection
      Me.Item(n).PreviousSelection = TempPrevSel
    Next n
  End Sub

  ''' <summary>
  ''' Copies each item's Selected flag into PreviousSelection and returns True if at least one item
  ''' was selected.
  ''' </summary>
  Public Overridable Function SavePreviousSelection() As Boolean
    Dim PrevSelection As Boolean = False
    For n As Integer = 0 To Me.Count - 1
      Me.Item(n).PreviousSelection = Me.Item(n).Selected
      If Me.Item(n).Selected Then PrevSelection = True
    Next n
    If PrevSelection Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Counts the selected items and caches the result for NumberSelected; callers must run this
  ''' again after the selection changes.
  ''' </summary>
  Public Sub SetNumberSelected()
    m_NumberSelected = 0
    For n As Integer = 0 To Me.Count - 1
      If Me.Item(n).Selected Then
        m_NumberSelected = m_NumberSelected + 1
      End If
    Next
  End Sub

  Public Function NumberSelected() As Integer
    Return m_NumberSelected
  End Function

#Region " Octree Storage "

  Public ReadOnly Property NumberOctRegions() As Integer Implements IGeometricObjectCollection.NumberOctRegions
    Get
      Return m_NumberOctRegions
    End Get
  End Property

  ''' <summary>
  ''' Builds a new tree with a single root region and inserts every alive item by its collection
  ''' position. When maxmingiven is true, the given bounds are widened to also cover the structure
  ''' bounds; otherwise they are replaced by them. Because max and min are ByRef, the caller gets
  ''' back the root box that was used. If any insertion fails, octree use is turned off for the
  ''' model and the loop stops.
  ''' </summary>
  Public Sub CreateOctTree(ByRef max() As Double, ByRef min() As Double, ByVal maxmingiven As Boolean)
    Dim EMax() As Double
    Dim EMin() As Double
    Dim r As Integer
    Dim n As Integer

    'If the Model specifies that OctRegions are not possible for this collection, exit immediately
    If Model.OctRegionsNotPossible Then Exit Sub

    EMax = Nothing
    EMin = Nothing

    GetMaxMin(EMax, EMin)

    If maxmingiven Then
      For j As Integer = 0 To 2
        If max(j) < EMax(j) Then max(j) = EMax(j)
        If min(j) > EMin(j) Then min(j) = EMin(j)
      Next j
    Else
      max = EMax.Clone
      min = EMin.Clone
    End If

    If m_MaxElements = 0 Then
      m_MaxElements = 100
    End If

    m_NumberOctRegions = 1
    ReDim m_OctRegion(m_NumberOctRegions - 1)

    For n = 0 To m_NumberOctRegions - 1
      m_OctRegion(n).Initialize()
    Next n

    With m_OctRegion(0)
      .Level = 1
      .max = max.Clone
      .min = min.Clone
    End With 'm_OctRegion(0)

    For n = 0 To Me.Count - 1
      If Me.Item(n).Alive Then
        Me.Item(n).MaxMin(EMax, EMin)

        r = 0 'start at the root
        ' r is the starting region (the root) and n is the item's collection position; the
        ' parameter names in AddObjecttoOctRegion are swapped relative to these locals.
        If Not AddObjecttoOctRegion(m_OctRegion, m_NumberOctRegions, r, n, EMax, EMin) Then
          Model.KillOctRegions()
          Exit For
        End If
      End If
    Next n

  End Sub

  ''' <summary>
  ''' Returns a box padded by 50 times the length tolerance above and 1 times below. The arrays
  ''' start at zero and are only widened, so the box always contains the origin. If the structure
  ''' size is None, the box is just the padding around the origin.
  ''' </summary>
  Private Sub GetMaxMin(ByRef max() As Double, ByRef min() As Double)
    ReDim max(2)
    ReDim min(2)

    Dim n As Integer
    Model.CalculateStructureBounds(0)

    If Model.StructureSize.None = False Then
      If max(0) < Model.StructureSize.Xmax Then max(0) = Model.StructureSize.Xmax
      If max(1) < Model.StructureSize.Ymax Then max(1) = Model.StructureSize.Ymax
      If max(2) < Model.StructureSize.Zmax Then max(2) = Model.StructureSize.Zmax

      If min(0) > Model.StructureSize.Xmin Then min(0) = Model.StructureSize.Xmin
      If min(1) > Model.StructureSize.Ymin Then min(1) = Model.StructureSize.Ymin
      If min(2) > Model.StructureSize.Zmin Then min(2) = Model.StructureSize.Zmin
    End If

    For n = 0 To 2
      max(n) = max(n) + 50 * Model.Dimensions.LengthTol
      min(n) = min(n) - Model.Dimensions.LengthTol
    Next n

  End Sub

  ''' <summary>
  ''' Inserts element r, whose box is Emax/Emin, starting at region startn, and returns False if no
  ''' region there can take it. The element first goes down to the deepest region that fully
  ''' contains it. If that region has children, the element is added again to each child it
  ''' overlaps, so an element that straddles a boundary is stored in several leaves.
  ''' </summary>
  Private Function AddObjecttoOctRegion(ByRef OctRegion() As TYOctRegion, ByRef NumberOctRegions As Integer, ByVal startn As Integer, ByVal r As Integer, ByRef Emax() As Double, ByRef Emin() As Double) As Boolean
    Dim n As Integer, Answer As Boolean = False
    Dim N1 As Integer
    Dim max() As Double, min() As Double

    n = ObjectRegion(OctRegion, startn, Emax, Emin)
    If n > -1 Then
      If OctRegion(n).NumberofSubRegions > 0 Then
        For Nn As Integer = 0 To OctRegion(n).NumberofSubRegions - 1
          N1 = OctRegion(n).SubRegion(Nn)

          max = OctRegion(N1).max.Clone
          min = OctRegion(N1).min.Clone
          If ObjectInorTraversesRegion(Emax, Emin, max, min) Then
            If Not AddObjecttoOctRegion(OctRegion, NumberOctRegions, N1, r, Emax, Emin) Then GoTo EndFunc
          End If
        Next Nn
      Else
        ' A leaf holds up to m_MaxElements + 10 per level before splitting. With the default of
        ' 100, that is 110 elements at level 1 and 130 at level 3, and at MaxLevels there is no
        ' limit.
        If OctRegion(n).NumberofElements < m_MaxElements + OctRegion(n).Level * 10 Or OctRegion(n).Level >= MaxLevels Then
          'store the object in the oct-region
          OctRegion(n).NumberofElements = OctRegion(n).NumberofElements + 1
          N1 = OctRegion(n).NumberofElements - 1
          ReDim Preserve OctRegion(n).Element(N1)
          OctRegion(n).Element(N1).r = r
          OctRegion(n).Element(N1).max = Emax.Clone
          OctRegion(n).Element(N1).min = Emin.Clone
        Else
          If OctRegion(n).Level >= MaxLevels Then GoTo EndFunc
          ' After the split, the old elements have been moved into the children, and the new
          ' element is routed to each overlapping child in the same way.
          DivideRegion(OctRegion, NumberOctRegions, n)
          For ns As Integer = 0 To OctRegion(n).NumberofSubRegions - 1
            N1 = OctRegion(n).SubRegion(ns)
            max = OctRegion(N1).max.Clone
            min = OctRegion(N1).min.Clone
            If ObjectInorTraversesRegion(Emax, Emin, max, min) Then
              If Not AddObjecttoOctRegion(OctRegion, NumberOctRegions, N1, r, Emax, Emin) Then GoTo EndFunc
            End If
          Next ns
        End If
      End If
    Else
      GoTo EndFunc  'answer should be false, but the *mass is gone
    End If

    Answer = True
EndFunc:
    Return Answer
  End Function

  ''' <summary>
  ''' First checks that the element overlaps startn (otherwise returns -1), then repeatedly moves to
  ''' the first child that fully contains the element, and stops at the region where no child does.
  ''' Because the first matching child wins, an element lying exactly on a midpoint, which fits in
  ''' two children, goes to the lower-ordered one.
  ''' </summary>
  Private Function ObjectRegion(ByRef OctRegion() As TYOctRegion, ByVal startn As Integer, ByRef Emax() As Double, ByRef Emin() As Double) As Integer
    Dim n As Integer, n1 As Integer, answer As Integer
    If ObjectInorTraversesRegion(Emax, Emin, OctRegion(startn).max, OctRegion(startn).min) Then
      'start at the top
      n = startn
      answer = n
    Else
      answer = -1
      GoTo EndSub
    End If
NextRegion:
    n1 = n
    With OctRegion(n1)
      If .NumberofSubRegions > 0 Then
        For ns As Integer = 0 To .NumberofSubRegions - 1
          If ObjectinRegion(Emax, Emin, OctRegion(.SubRegion(ns)).max, OctRegion(.SubRegion(ns)).min) Then
            n = OctRegion(n1).SubRegion(ns)
            Exit For
          End If
        Next ns
      End If
    End With 'OctRegion(n1)
    ' Loops again while the last pass moved down a level.
    If n1 <> n Then GoTo NextRegion
    'region n contains the mass

    answer = n
EndSub:
    Return answer
  End Function

  ''' <summary>
  ''' Full containment test, inclusive on both ends: True only if the element box lies inside
  ''' max/min on all three axes.
  ''' </summary>
  Private Function ObjectinRegion(ByRef Emax() As Double, ByRef Emin() As Double, ByRef max() As Double, ByRef min() As Double) As Boolean
    Dim j As Integer, Answer As Boolean = False

    For j = 0 To 2
      If Emax(j) > max(j) Then GoTo EndFunc
      If Emin(j) < min(j) Then GoTo EndFunc
    Next j

    Answer = True

EndFunc:
    Return Answer
  End Function

  ''' <summary>
  ''' Splits region r at its midpoints into 8 children appended to the array, in x-outer, y, z
  ''' order. For example, with only the root (NumberOctRegions = 1), the children take indices 1 to
  ''' 8 and the count becomes 9. Each existing element of r is copied into every child it overlaps,
  ''' and then r's element list is emptied. Regions therefore hold elements only while they are
  ''' leaves, which GetNeighbors relies on.
  ''' </summary>
  Private Sub DivideRegion(ByRef OctRegion() As TYOctRegion, ByRef NumberOctRegions As Integer, ByVal r As Integer)
    'divides region into 8 sub-regions
    Dim E1min() As Double, E1max() As Double
    Dim i1 As Integer
    Dim n1 As Integer
    Dim NewMin() As Double, NewMax() As Double
    Dim nNewRegions As Integer
    ReDim NewMin(2)
    ReDim NewMax(2)

    '--- divide region r into 8 parts
    n1 = NumberOctRegions - 1
    ' ReDim Preserve replaces the array, which is why OctRegion is passed ByRef; the caller's
    ' array and count both see the growth.
    ReDim Preserve OctRegion(n1 + 8)
    For i1 = n1 + 1 To n1 + 8
      OctRegion(i1).Initialize()
    Next
    NumberOctRegions = NumberOctRegions + 8
    OctRegion(r).NumberofSubRegions = 8
    ReDim OctRegion(r).SubRegion(7)
    nNewRegions = -1
    For x As Integer = 1 To 2
      If x = 1 Then
        NewMin(0) = OctRegion(r).min(0)
        NewMax(0) = (OctRegion(r).min(0) + OctRegion(r).max(0)) / 2
      Else
        NewMin(0) = (OctRegion(r).min(0) + OctRegion(r).max(0)) / 2
        NewMax(0) = OctRegion(r).max(0)
      End If
      For y As Integer = 1 To 2
        If y = 1 Then
          NewMin(1) = OctRegion(r).min(1)
          NewMax(1) = (OctRegion(r).min(1) + OctRegion(r).max(1)) / 2
        Else
          NewMin(1) = (OctRegion(r).min(1) + OctRegion(r).max(1)) / 2
          NewMax(1) = OctRegion(r).max(1)
        End If
        For z As Integer = 1 To 2
          If z = 1 Then
            NewMin(2) = OctRegion(r).min(2)
            NewMax(2) = (OctRegion(r).min(2) + OctRegion(r).max(2)) / 2
          Else
            NewMin(2) = (OctRegion(r).min(2) + OctRegion(r).max(2)) / 2
            NewMax(2) = OctRegion(r).max(2)
          End If
          nNewRegions = nNewRegions + 1
          'next array member
          n1 = n1 + 1
          OctRegion(n1).max = NewMax.Clone
          OctRegion(n1).min = NewMin.Clone
          OctRegion(n1).Level = OctRegion(r).Level + 1
          OctRegion(n1).NumberofSubRegions = 0
          OctRegion(n1).NumberofElements = 0

          OctRegion(r).SubRegion(nNewRegions) = n1
          'put elements from region r into subregion n1

          For i As Integer = 0 To OctRegion(r).NumberofElements - 1
            E1max = OctRegion(r).Element(i).max.Clone
            E1min = OctRegion(r).Element(i).min.Clone
            If ObjectInorTraversesRegion(E1max, E1min, NewMax, NewMin) Then
              OctRegion(n1).NumberofElements = OctRegion(n1).NumberofElements + 1
              i1 = OctRegion(n1).NumberofElements - 1
              ReDim Preserve OctRegion(n1).Element(i1)
              OctRegion(n1).Element(i1) = OctRegion(r).Element(i).Clone()
            End If
          Next i
        Next z
      Next y
    Next x

    OctRegion(r).NumberofElements = 0
    ReDim OctRegion(r).Element(0)

  End Sub

  ''' <summary>
  ''' Overlap test with inclusive bounds: boxes that only touch on a face still count, so an element
  ''' on a split plane goes into both halves.
  ''' </summary>
  Private Function ObjectInorTraversesRegion(ByRef Emax() As Double, ByRef Emin() As Double, ByRef max() As Double, ByRef min() As Double) As Boolean
    Dim j As Integer, answer As Boolean = False

    For j = 0 To 2
      If Emin(j) > max(j) Then GoTo EndFunc
      If Emax(j) < min(j) Then GoTo EndFunc
    Next j

    answer = True

EndFunc:
    Return answer
  End Function

  ''' <summary>
  ''' When the model allows octrees and none exists yet, builds one here. When octrees are not
  ''' possible, returns every position from 0 to Count-1; for an empty collection it sets nneighbors
  ''' to 0 and leaves neighbor unchanged. Otherwise it collects the positions from the leaves that
  ''' overlap the query box and removes duplicates.
  ''' </summary>
  Public Sub FindNeighbors(ByRef neighbor() As Integer, ByRef nneighbors As Integer, ByRef Emax() As Double, ByRef Emin() As Double) Implements IGeometricObjectCollection.FindNeighbors
    Dim n As Integer
    Dim max() As Double, min() As Double

    max = Nothing
    min = Nothing
    If m_NumberOctRegions = 0 And Model.OctRegionsNotPossible = False Then
      CreateOctTree(max, min, False)
    End If

    If (Model.OctRegionsNotPossible) Then
      nneighbors = Me.Count
      If nneighbors > 0 Then
        ReDim neighbor(nneighbors - 1)
        For n = 0 To Me.Count - 1
          neighbor(n) = n
        Next n
        Exit Sub
      Else
        Exit Sub
      End If
    End If

    n = 0 'start with root
    nneighbors = 0
    GetNeighbors(m_OctRegion, n, neighbor, nneighbors, Emax, Emin)

    'Eliminiate Multiples Caused by Oct-Tree Structure
    CleanNeighbors(neighbor, nneighbors, Me.Count)

  End Sub

  ''' <summary>
  ''' Removes duplicate positions using one of two strategies. For short lists (under 200, or under
  ''' the square root of nItems), a pairwise scan marks later copies with -1 and packs the rest,
  ''' keeping first-occurrence order. Longer lists go through a flag table of size nItems, which
  ''' gives ascending order. For example, with nItems = 10000, 150 neighbors use the scan and 500
  ''' use the table.
  ''' </summary>
  Private Sub CleanNeighbors(ByRef neighbors() As Integer, ByRef nneighbors As Integer, ByVal nItems As Integer)
    Dim n As Integer, at As Integer, ok() As Boolean
    Dim m As Integer, k As Integer

    If nneighbors < Math.Sqrt(nItems) Or nneighbors < 200 Then
      'Sort, assuming not too many similar references
      'If number of neighbors < square root of the number of items,
      'OR if the total number of neighbors is less than 200, do the simple thing
      'Note: The square root test assumes that the neighbors number
      'is equal to the square of items times a factor. This assumes that the
      'factor is less than the number of items.
      For n = 0 To nneighbors - 1 - 1
        For m = n + 1 To nneighbors - 1
          If neighbors(n) = neighbors(m) Then neighbors(m) = -1
        Next m
      Next n

      at = -1
      For n = 0 To nneighbors - 1
        If neighbors(n) >= 0 Then
          at = at + 1
          neighbors(at) = neighbors(n)
        End If
      Next n
      nneighbors = at + 1

      ReDim Preserve neighbors(nneighbors)  'Shorten the array to include only those retained
    Else
      ' Every neighbor value must be a valid collection position below nItems, or the lookup into
      ' ok goes out of range.
      ReDim ok(nItems - 1)
      For n = 0 To nneighbors - 1
        'convert only guaranteed re-use
        m = neighbors(n)
        ok(m) = True
      Next n
      nneighbors = 0
      For k = 0 To nItems - 1
        If ok(k) Then
          nneighbors = nneighbors + 1
          neighbors(nneighbors - 1) = k
        End If
      Next k
      ReDim Preserve neighbors(nneighbors)
    End If

  End Sub

  ''' <summary>
  ''' Recursive search from region n. A region that overlaps the query and has elements is a leaf,
  ''' so its elements are appended; otherwise the search descends into its children. Regions that do
  ''' not overlap the query are pruned together with their whole subtree.
  ''' </summary>
  Private Sub GetNeighbors(ByRef OctRegion() As TYOctRegion, ByVal n As Integer, ByRef neighbor() As Integer, ByRef nneighbors As Integer, ByRef Emax() As Double, ByRef Emin() As Double)
    Dim N1 As Integer
    Dim max() As Double = OctRegion(n).max.Clone
    Dim min() As Double = OctRegion(n).min.Clone

    If ObjectInorTraversesRegion(Emax, Emin, max, min) Then
      If OctRegion(n).NumberofElements > 0 Then
        ' Grows the array so that it holds exactly the entries collected so far plus this leaf's
        ' elements.
        ReDim Preserve neighbor(nneighbors - 1 + OctRegion(n).NumberofElements)
        For ne As Integer = 0 To OctRegion(n).NumberofElements - 1
          nneighbors = nneighbors + 1
          neighbor(nneighbors - 1) = OctRegion(n).Element(ne).r
        Next ne
      ElseIf OctRegion(n).NumberofSubRegions > 0 Then
        For ns As Integer = 0 To OctRegion(n).NumberofSubRegions - 1
          N1 = OctRegion(n).SubRegion(ns)
          GetNeighbors(OctRegion, N1, neighbor, nneighbors, Emax, Emin)
        Next ns
      End If
    End If

  End Sub

  ''' <summary>
  ''' Inserts item r into an existing tree, or builds the whole tree if none exists; the full build
  ''' already includes r. If r's box is not fully inside the root, the root box is widened using the
  ''' same padding as GetMaxMin and the tree is rebuilt.
  ''' </summary>
  Public Sub AddtoOctRegion(ByVal r As Integer)
    Dim n As Integer
    Dim max() As Double = Nothing, min() As Double = Nothing
    Dim EMax() As Double = Nothing, EMin() As Double = Nothing

    If Model.OctRegionsNotPossible Then Exit Sub

    Me.Item(r).MaxMin(EMax, EMin)

    If m_NumberOctRegions = 0 Then 'call the old subroutine to creat a new oct-tree
      CreateOctTree(max, min, False)
      GoTo EndFunc
    End If

    max = m_OctRegion(0).max.Clone
    min = m_OctRegion(0).min.Clone

    If Not ObjectinRegion(EMax, EMin, max, min) Then  'create new oct-tree
      For n = 0 To 2
        If max(n) < EMax(n) + 50 * Model.Dimensions.LengthTol Then max(n) = EMax(n) + 50 * Model.Dimensions.LengthTol
        If min(n) > EMin(n) - Model.Dimensions.LengthTol Then min(n) = EMin(n) - Model.Dimensions.LengthTol
      Next n

      CreateOctTree(max, min, True)

      GoTo EndFunc
    End If

    ' On failure, the capacity is doubled and the tree rebuilt over the current root box. Starting
    ' from the default of 100, this goes 200, 400, 800, and then 1600, which exceeds
    ' AbsMaxElements and turns octrees off.
    If Not AddObjecttoOctRegion(m_OctRegion, m_NumberOctRegions, 0, r, EMax, EMin) Then 'start search at root
      m_MaxElements = 2 * m_MaxElements   'try to reconstruct oct-tree with larger maximum number of elements in each region
      If m_MaxElements > AbsMaxElements Then
        Model.KillOctRegions()
        GoTo EndFunc
      End If

      m_NumberOctRegions = 0

      CreateOctTree(max, min, True)

    End If

EndFunc:
    Exit Sub
  End Sub

  ''' <summary>
  ''' Resets the capacity to its default and empties the tree, so the next FindNeighbors or
  ''' AddtoOctRegion rebuilds it from scratch.
  ''' </summary>
  Public Sub ClearOctRegion()
    m_MaxElements = 0
    m_NumberOctRegions = 0
    ReDim m_OctRegion(-1)
  End Sub

  Protected Overrides Sub CommonToNotifyForClean(ByVal commonTo As T, ByVal i As Integer, ByVal j As Integer)
    ' Notice the similarity of code between this class and cModelCollection.CommonToNotifyForClean.
    ' Geometric Objects should execute this code on objects being cleaned
    ' to avoid potentially expensive calls to RecheckGeometry.
    commonTo.SkipAutomaticCheckObjectGeometry = True ' due to shifts, etc.
    commonTo.CommonToNotify(New cCommonToChangeArgsChangeIndex(i, j))
    commonTo.SkipAutomaticCheckObjectGeometry = False ' due to shifts, etc.
    'NO: Do not call checkGeometry here just because we clean. It could destroy a view waiting for design values.
  End Sub

#End Region

  ''' <summary>
  ''' One stored reference in a leaf: r is the item's collection position, and max/min is the item's
  ''' box at the time it was inserted.
  ''' </summary>
  Private Structure TYElement
    Dim r As Integer
    Dim max() As Double
    Dim min() As Double
    Public Function Initialize() As Boolean
      r = Nothing
      ReDim max(2)
      ReDim min(2)
      Return True
    End Function
    ''' <summary>
    ''' Copies the box arrays, so a region's elements do not share arrays with the caller's.
    ''' </summary>
    Public Function Clone() As TYElement
      Clone.r = Me.r
      Clone.max = Me.max.Clone
      Clone.min = Me.min.Clone
    End Function
  End Structure
  ''' <summary>
  ''' A tree node. SubRegion holds array indices of its 8 children when NumberofSubRegions is 8;
  ''' Level is 1 at the root and increases by 1 per split.
  ''' </summary>
  Private Structure TYOctRegion
    Dim NumberofSubRegions As Integer
    Dim SubRegion() As Integer
    Dim Level As Integer
    Dim NumberofElements As Integer
    Dim Element() As TYElement
    Dim max() As Double
    Dim min() As Double
    ''' <summary>
    ''' Resets the counts to 0 and gives the node empty 3-slot box arrays and a one-slot element
    ''' array.
    ''' </summary>
    Public Function Initialize() As Boolean
      NumberofSubRegions = Nothing
      ReDim SubRegion(0)
      Level = Nothing
      NumberofElements = Nothing
      ReDim Element(0)
      Element(0).Initialize()
      ReDim max(2)
      ReDim min(2)
      Return True
    End Function
    Public Function Clone() As TYOctRegion
      Clone = Nothing
      Clone.NumberofSubRegions = Me.NumberofSubRegions
      Clone.SubRegion = Me.SubRegion.Clone
      Clone.Level = Me.Level
      Clone.NumberofElements = Me.NumberofElements
      For iElement As Integer = 0 To Clone.NumberofElements - 1
        Clone.Element(iElement) = Me.Element(iElement).Clone()
      Next iElement
      Clone.max = Me.max.Clone
      Clone.min = Me.min.Clone
    End Function
  End Structure
End Class 'cGeometricObjectCollection
