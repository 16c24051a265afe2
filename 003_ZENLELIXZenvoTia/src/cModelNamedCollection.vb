''' <summary>
''' Keeps a collection of named model items, with a name-to-position index (m_SortedData,
''' case-insensitive when built here) alongside the base storage, so items can be found by name,
''' checked for duplicate names and given unique default names. Add, the Item setter, Remove,
''' RemoveAt, Flip, Clean, Clear and the UpdateName callback each update this index next to the base
''' operation, so keys and positions stay in step. Default names join a root name to a rising
''' counter kept for each root. OKToDelete checks immutable positions, a minimum count and CommonTo
''' references, and reports any refusal to the model's messages. Persistence writes the version,
''' root name, base data and immutable positions, and reads them back in the same order.
''' </summary>
Public MustInherit Class cModelNamedCollection(Of T As cModelNamed)
   Inherits cModelBaseCollection(Of T)
   Implements INamedCollection, cModelNamed.IUpdate

#Region "Class version"
   ''' <summary>
   ''' Written to the stream on save; ReadSelf rejects any stored version above this value.
   ''' </summary>
   Private Const s_ClassVersion As Integer = 1
#End Region

#Region "Shared Data Members"

   'protected field scope assists in object persistence.
   Protected m_RootName As String

   'sorted data for quickly indexing names
   Private m_SortedData As SortedDictionary(Of String, Integer)

   'Use a List of Integers so we can use Contains to check for membership (immutable)
   Private m_ImmutableItems As List(Of Integer)

   ''' <summary>
   ''' Read by OKToDelete: when False, a deletion is refused if it would leave no live,
   ''' non-immutable item.
   ''' </summary>
   Protected m_OKToDeleteLastItem As Boolean = True
   ''' <summary>
   ''' Read by OKToDelete: when False, an item that still has CommonTo references counted by
   ''' CommonToCountForOkToDelete cannot be deleted.
   ''' </summary>
   Protected m_OKToDeleteWithCommonTos As Boolean = False

#End Region

#Region "Constructors"

   ''' <summary>
   ''' Delegates with DoInitialize set to True, so the collection is usable right after
   ''' construction.
   ''' </summary>
   Public Sub New(ByVal oKToDeleteLastItem As Boolean, ByVal oKToDeleteWithCommonTos As Boolean)
      Me.New(True, oKToDeleteLastItem, oKToDeleteWithCommonTos)
   End Sub

   'Use 2nd constructors for items that must be visited before Initialize
   Public Sub New(ByVal DoInitialize As Boolean, ByVal oKToDeleteLastItem As Boolean, ByVal oKToDeleteWithCommonTos As Boolean)
      ' The flags are assigned before Initialize runs, so any initialization step that consults
      ' them sees the caller's values rather than the field defaults.
      MyBase.New(False)
      m_OKToDeleteLastItem = oKToDeleteLastItem
      m_OKToDeleteWithCommonTos = oKToDeleteWithCommonTos
      If DoInitialize Then Me.Initialize()
   End Sub

   ''' <summary>
   ''' A source of the same closed generic type shares its root name and gets its own copies of the
   ''' index and immutable list, so later edits here leave the source unchanged. A null or
   ''' different-typed source falls through to empty defaults.
   ''' </summary>
   Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
      MyBase.InitializeMeFrom(value)

      Dim doInitialize As Boolean = True
      If (value IsNot Nothing) Then
         Dim value2 As cModelNamedCollection(Of T) = TryCast(value, cModelNamedCollection(Of T))
         If (value2 IsNot Nothing) Then
            doInitialize = False

            Me.m_RootName = value2.m_RootName

            'the index needs to be copy of Parent, so we don't change the parents values.
            Me.m_SortedData = value2.m_SortedData
            If (Me.m_SortedData IsNot Nothing) Then
               Me.m_SortedData = New SortedDictionary(Of String, Integer)(Me.m_SortedData)
            End If

            Me.m_ImmutableItems = value2.m_ImmutableItems

            If (Me.m_ImmutableItems IsNot Nothing) Then
               Me.m_ImmutableItems = New List(Of Integer)(Me.m_ImmutableItems)
            End If

         End If
      End If

      If doInitialize Then

         Me.m_RootName = ""
         ' Case-insensitive lookup means "Layer1" and "layer1" count as the same name for
         ' GetIndex, IsDuplicateName and default-name checks.
         Me.m_SortedData = New SortedDictionary(Of String, Integer)(StringComparer.CurrentCultureIgnoreCase)

         Me.m_ImmutableItems = New List(Of Integer)

      End If

   End Sub

   Protected Overrides Sub SetContainers()
      MyBase.SetContainers()
   End Sub

   Protected Overrides Sub FillRequiredItems()
      MyBase.FillRequiredItems()
   End Sub

#End Region

#Region "Properties"

   ' Members of INamedCollection.
   Private ReadOnly Property INamedCollection_Index(ByVal obj As cModelBase) As Integer Implements INamedCollection.Item
      Get
         Return Index(obj)
      End Get
   End Property

   Private Property INamedCollection_Item(ByVal n As Integer) As cModelNamed Implements INamedCollection.Item
      Get
         Return Me.Item(n)
      End Get
      Set(ByVal value As cModelNamed)
         Me.Item(n) = DirectCast(value, T)
      End Set
   End Property

   ''' <summary>
   ''' The setter keeps the index in step with a replacement item: a same-reference assignment does
   ''' nothing, and the index is re-keyed only when the old and new names differ ignoring case.
   ''' </summary>
   Default Public Overrides Property Item(ByVal n As Integer) As T
      Get
         Return MyBase.Item(n)
      End Get
      Set(ByVal value As T)

         If Object.ReferenceEquals(value, Me.Item(n)) Then
            Return
         End If

         ' The old item's key is removed first so that the incoming item may reuse a name the
         ' outgoing one held. An empty or already-taken name is replaced by a generated default
         ' before the new key is added at position n.
         If Not String.Compare(MyBase.Item(n).Name, value.Name, True) = 0 Then

            'remove name from sorted data
            Me.m_SortedData.Remove(MyBase.Item(n).Name)

            If value.Name = "" Then
               value.Name = GetDefaultName(value.RootName)
            ElseIf Me.Count > 0 Then
               If m_SortedData.ContainsKey(value.Name) Then
                  value.Name = GetDefaultName(value.RootName)
               End If
            End If

            'add new name to sorted data
            Me.m_SortedData.Add(value.Name, n)

         End If

         MyBase.Item(n) = value
      End Set
   End Property

   ''' <summary>
   ''' Membership is by position, not by item reference, so the answer belongs to whatever item
   ''' currently sits at that index.
   ''' </summary>
   Public ReadOnly Property IsImmutable(ByVal index As Integer) As Boolean Implements INamedCollection.IsImmutable
      Get
         Return m_ImmutableItems.Contains(index)
      End Get
   End Property

   Protected ReadOnly Property ImmutableItems() As List(Of Integer)
      Get
         Return Me.m_ImmutableItems
      End Get
   End Property

   ''' <summary>
   ''' Used by GetDefaultName as the fallback root when a caller passes an empty root name.
   ''' </summary>
   <System.ComponentModel.Browsable(False)> _
   Public ReadOnly Property RootName() As String
      Get
         Return Me.m_RootName
      End Get
   End Property

#End Region

#Region "Methods"

   ''' <summary>
   ''' Passes the item's own RootName so that any generated default name is based on it, not on the
   ''' collection's root.
   ''' </summary>
   Public Overrides Function Add(value As T) As Integer
      'explicitly declaring the value's RootName in case the form
      'contains additional predefined rootnames for a single
      'class such as material properties in a pressure sensitive material 
      'class (hot mix asphalt). This is likely to change.
      Return Add(value, value.RootName)
   End Function

   Public Overloads Function Add(ByVal value As cModelNamed, ByVal rootName As String) As Integer Implements INamedCollection.Add
      Return Add(value, rootName, True)
   End Function

   ''' <summary>
   ''' The name is settled before the base add, so the index key recorded afterwards is final. An
   ''' empty name, or one already in the index ignoring case, is replaced by
   ''' GetDefaultName(rootName). The CType cast raises InvalidCastException for an item that is not
   ''' a T.
   ''' </summary>
   Public Overridable Overloads Function Add(ByVal value As cModelNamed, ByVal rootName As String, ByVal setContainer As Boolean) As Integer

      If value Is Nothing Then
         Throw New cException(cException.eType.NullPointer)
      End If

      If value.Name = "" Then
         value.Name = GetDefaultName(rootName)
      ElseIf Me.Count > 0 Then
         If m_SortedData.ContainsKey(value.Name) Then
            value.Name = GetDefaultName(rootName)
         End If
      End If

      Dim newIndex As Integer = -1
      ' The base add reports the new position through newIndex, and that position is what the
      ' index stores and what this function returns.
      Add(CType(value, T), setContainer, newIndex)

      m_SortedData.Add(value.Name, newIndex)

      Return newIndex

   End Function

   Public Overrides Sub Remove(ByVal value As T)
      ' The name is removed before the base removal while the item's current name is still known.
      Me.m_SortedData.Remove(value.Name)
      MyBase.Remove(value)
   End Sub

   Public Overrides Sub RemoveAt(ByVal n As Integer)
      ' Item(n) must be read before the base removal, after which position n may hold a different
      ' item or none.
      Me.m_SortedData.Remove(Me.Item(n).Name)
      MyBase.RemoveAt(n)
   End Sub

   Public Function GetDefaultName() As String Implements INamedCollection.GetDefaultName
      Return GetDefaultName(Me.m_RootName)
   End Function

   ''' <summary>
   ''' The counter is a Static local and so persists between calls for this instance, one entry per
   ''' root. It keeps rising and never reuses lower numbers. Example: for root "Layer" with no
   ''' entry, tries start at Layer1; if Layer1 is taken and Layer2 is free, Layer2 is returned and 2
   ''' is stored, so the next call starts with Layer3 even if Layer1 has since been freed.
   ''' </summary>
   Public Function GetDefaultName(ByVal rootName As String) As String Implements INamedCollection.GetDefaultName

      Dim defaultName As String
      If rootName = "" Then
         defaultName = Me.m_RootName
      Else
         defaultName = rootName
      End If

      Dim index As Integer

      Static defaultNameIndex As New SortedDictionary(Of String, Integer)
      If defaultNameIndex.ContainsKey(defaultName) Then
         index = defaultNameIndex.Item(defaultName)
      Else
         defaultNameIndex.Add(defaultName, 0)
         index = 0
      End If

      Dim returnName As String

      While (True)
         index += 1
         ' Guards the counter before it can approach Integer.MaxValue, where index += 1 would
         ' overflow.
         If index > 2147483600 Then
            Throw New cException("Error getting default name for item in Named Collection!")
         End If
         returnName = defaultName & index
         If Me.CheckDefaultName(returnName) Then
            defaultNameIndex.Item(defaultName) = index
            Return returnName
         End If
      End While

   End Function

   ''' <summary>
   ''' Overridable so derived collections can reject more candidate names than those already in the
   ''' index; returning True accepts the name.
   ''' </summary>
   Protected Overridable Function CheckDefaultName(ByVal proposedDefaultName As String) As Boolean
      Return Not m_SortedData.ContainsKey(proposedDefaultName)
   End Function

   Private Sub cModelNamed_IUpdate_UpdateName(ByVal item As cModelNamed, ByRef name As String) Implements cModelNamed.IUpdate.UpdateName
      If item Is Nothing Then
         Throw New ArgumentException("Null pointer")
      End If

      ' The position comes from the base Index lookup, not from the name index, so the item is
      ' found even while its name is being changed.
      Dim n As Integer = Me.Index(item)
      If (n < 0) Then
         Throw New cException(cException.eType.NotContainedInCollection)
      End If

      Dim oldName As String = item.Name
      ' The index is re-keyed only when the names differ ignoring case. Dictionary.Add throws
      ' if another item already holds the new name, before the old key is removed, so the
      ' caller must check for duplicates first.
      If Not String.Compare(oldName, name, True) = 0 Then
         Me.m_SortedData.Add(name, n)
         Me.m_SortedData.Remove(oldName)
      End If
   End Sub

   ''' <summary>
   ''' Silent lookup: passes SkipMessage True with no current index, so any item holding the name,
   ''' ignoring case, counts.
   ''' </summary>
   Public Function Contains(ByVal name As String) As Boolean
      Return Me.IsDuplicateName(name, True)
   End Function

   Public Function IsDuplicateName(ByVal NewName As String) As Boolean Implements INamedCollection.IsDuplicateName
      Return IsDuplicateName(NewName, -1, False)
   End Function

   Public Function IsDuplicateName(ByVal NewName As String, ByVal CurrentIndex As Integer) As Boolean Implements INamedCollection.IsDuplicateName
      Return IsDuplicateName(NewName, CurrentIndex, False)
   End Function

   Public Function IsDuplicateName(ByVal NewName As String, ByVal SkipMessage As Boolean) As Boolean Implements INamedCollection.IsDuplicateName
      Return IsDuplicateName(NewName, -1, SkipMessage)
   End Function

   ''' <summary>
   ''' An index entry that maps to currentIndex is the item being renamed keeping its own name, so
   ''' it is not reported. Example: the item at 3 is named "Base"; IsDuplicateName("base", 3, True)
   ''' is False, while IsDuplicateName("base", -1, True) is True. The shorter overloads pass -1, so
   ''' any match counts.
   ''' </summary>
   Public Overridable Function IsDuplicateName(ByVal newName As String, ByVal currentIndex As Integer, ByVal skipMessage As Boolean) As Boolean Implements INamedCollection.IsDuplicateName

      If Me.m_SortedData.ContainsKey(newName) AndAlso GetIndex(newName) <> currentIndex Then
         If Not skipMessage Then
            cPgmMsgBox.Msg(cPgmMsgBox.eMsg.DuplicateName, Space(2) & newName, MsgBoxStyle.Exclamation, "", False)
         End If
         Return True
      End If

      Return False

   End Function

   ''' <summary>
   ''' Returns Nothing instead of throwing when no item holds the name, ignoring case.
   ''' </summary>
   Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
      Get
         Dim n As Integer = Me.GetIndex(name)
         If n >= 0 Then Return Me.Item(n)
         Return Nothing
      End Get
   End Property

   ''' <summary>
   ''' Returns -1 when the name is not indexed; callers such as Item(name) and IsDuplicateName treat
   ''' a negative result as absent.
   ''' </summary>
   Public Function GetIndex(ByVal name As String) As Integer Implements INamedCollection.GetIndex
      Dim n As Integer
      If Me.m_SortedData.TryGetValue(name, n) Then Return n
      Return -1
   End Function

   ''' <summary>
   ''' The base swap runs first, so Item(index1) and Item(index2) already hold the swapped items.
   ''' Both keys are removed before either is re-added because Add throws while a key is still
   ''' present. Example: A at 0 and B at 1 become B at 0 and A at 1, and the index ends with B→0 and
   ''' A→1.
   ''' </summary>
   Public Overrides Sub Flip(ByVal index1 As Integer, ByVal index2 As Integer)
      MyBase.Flip(index1, index2)
      Me.m_SortedData.Remove(Me.Item(index1).Name)
      Me.m_SortedData.Remove(Me.Item(index2).Name)
      Me.m_SortedData.Add(Me.Item(index1).Name, index1)
      Me.m_SortedData.Add(Me.Item(index2).Name, index2)
      'A CommonTo is an item's View of the Items that motivate its visibility.
      'Those items only need to change index numbers.
      CommonToNotifyForFlip(index1, index2)
   End Sub

   ''' <summary>
   ''' Fields are read in the same order WriteSelf writes them: version, root name, base data,
   ''' immutable positions. The index is cleared just before the base data is read.
   ''' </summary>
   Protected Overrides Sub ReadSelf(stream As IStreamRead)
      If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
      Dim storedVersion As Integer
      With stream
         .ReadStart()
         .Read("s_ClassVersion", storedVersion)
         If storedVersion > s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)
         Select Case storedVersion
            Case 1
               .Read("m_RootName", Me.m_RootName)

               Me.m_SortedData.Clear()
               MyBase.ReadSelf(stream)

               .Read("m_ImmutableItems", Me.m_ImmutableItems)

            Case Else
               Throw New cException(cException.eType.UnknownVersion)
         End Select
         .ReadEnd()
      End With
   End Sub

   ''' <summary>
   ''' The type name passed to WriteStart and the field order here must match what ReadSelf expects.
   ''' </summary>
   Protected Overrides Sub WriteSelf(stream As IStreamWrite)
      If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
      With stream
         .WriteStart(Me.GetType.ToString)
         .Write("s_ClassVersion", s_ClassVersion)
         .Write("m_RootName", Me.m_RootName)
         MyBase.WriteSelf(stream)
         .Write("m_ImmutableItems", Me.m_ImmutableItems)
         .WriteEnd()
      End With
   End Sub

   ' Members of INamedCollection.
   Private Sub INamedCollection_CommonToAdd(ByVal commonTo As IObserver) Implements INamedCollection.CommonToAdd
      Me.CommonToAdd(commonTo)
   End Sub
   Private Sub INamedCollection_CommonToRemove(ByVal commonTo As IObserver) Implements INamedCollection.CommonToRemove
      Me.CommonToRemove(commonTo)
   End Sub

   ''' <summary>
   ''' Clears CommonTo links on the collection itself and then on every item, alive or not.
   ''' </summary>
   Public Overrides Sub CommonToClear() Implements INamedCollection.CommonToClear
      MyBase.CommonToClear()
      Dim item As cModelNamed
      For Each item In Me
         item.CommonToClear()
      Next
   End Sub

   ''' <summary>Instruct objects not to issue notifications.</summary>
   Public Overrides Sub CommonToSuspendNotify()
      ' Suspends notification on every contained item as well as the collection, so bulk changes
      ' do not set off per-item notices.
      MyBase.CommonToSuspendNotify()
      Dim obj As cModelBase
      For Each obj In Me
         obj.CommonToSuspendNotify()
      Next
   End Sub
   ''' <summary>Instruct objects to resume issuing notifications when CommonToNotify() is called.</summary>
   Public Overrides Sub CommonToResumeNotify()
      MyBase.CommonToResumeNotify()
      Dim obj As cModelBase
      For Each obj In Me
         obj.CommonToResumeNotify()
      Next
   End Sub

   ''' <summary>
   ''' An out-of-range position is ignored silently instead of throwing.
   ''' </summary>
   Public Sub CommonToAddItem(ByVal n As Integer, ByVal commonTo As IObserver) Implements INamedCollection.CommonToAddItem
      If Me.InRange(n) Then
         Me.Item(n).CommonToAdd(commonTo)
      End If
   End Sub

   Public Sub CommonToRemoveItem(ByVal n As Integer, ByVal commonTo As IObserver) Implements INamedCollection.CommonToRemoveItem
      If Me.InRange(n) Then
         Me.Item(n).CommonToRemove(commonTo)
      End If
   End Sub

   ''' <summary>
   ''' An out-of-range position reports False, the same as an item without that observer.
   ''' </summary>
   Public Function CommonToExistsItem(ByVal n As Integer, ByVal commonTo As IObserver) As Boolean Implements INamedCollection.CommonToExistsItem
      If Not Me.InRange(n) Then
         Return False
      End If
      Return Me.Item(n).CommonToExists(commonTo)
   End Function

   ''' <summary>
   ''' Overridable hook called by Clean for each live item whose position moves; i is the old
   ''' position and j the new one.
   ''' </summary>
   Protected Overridable Sub CommonToNotifyForClean(commonTo As T, i As Integer, j As Integer)
      commonTo.CommonToNotify(New cCommonToChangeArgsChangeIndex(i, j))
   End Sub

   ''' <summary>
   ''' After the swap, each of the two items is told about its new position paired with the other
   ''' position, so its observers can update stored index numbers without rebuilding.
   ''' </summary>
   Private Sub CommonToNotifyForFlip(ByVal index1 As Integer, ByVal index2 As Integer)
      Me.Item(index1).CommonToNotify(New cCommonToChangeArgsChangeIndexFlip(index1, index2))
      Me.Item(index2).CommonToNotify(New cCommonToChangeArgsChangeIndexFlip(index2, index1))
   End Sub

   ''' <summary>
   ''' The result starts as True and each test can clear it in turn: immutable position, minimum
   ''' live count, then CommonTo references. found records that references were the reason, so the
   ''' message also lists the referring items from GetObserverInfo. Any refusal is added to
   ''' Model.Messages as well as returned as False.
   ''' </summary>
   Public Overridable Function OKToDelete(ByVal namedObject As cModelNamed) As Boolean Implements INamedCollection.OKToDelete
      If namedObject Is Nothing Then Throw New cException(cException.eType.NullPointer, "namedObject is Nothing")
      If Me.Index(namedObject) = -1 Then Throw New cException(cException.eType.NotContainedInCollection, "namedObject is not containwed in the collection")

      Dim oKToDeleteWithCommonTos As Boolean = True
      Dim msg As String
      Dim found As Boolean = False
      Dim index As Integer = Me.Index(namedObject)

      If oKToDeleteWithCommonTos AndAlso Me.IsImmutable(index) Then
         oKToDeleteWithCommonTos = False
      End If

      If oKToDeleteWithCommonTos AndAlso Not m_OKToDeleteLastItem Then
         ' Live items minus protected positions must stay at least 1. With 3 live items and 2
         ' immutable the difference is 1 and deletion may go ahead. With 2 and 2 it is 0 and
         ' deletion is refused. The last live item is never deleted either.
         If (Me.CountAlive - Me.ImmutableItems.Count) < 1 OrElse Me.CountAlive <= 1 Then
            oKToDeleteWithCommonTos = False
         End If
      End If

      If oKToDeleteWithCommonTos AndAlso Not m_OKToDeleteWithCommonTos Then
         If namedObject.CommonToCountForOkToDelete > 0 Then
            oKToDeleteWithCommonTos = False
            found = True
         End If
      End If

      If Not oKToDeleteWithCommonTos Then
         msg = cI18N.GT("The program does not allow the following item to be deleted:", "cModelNamedCollection") & vbLf & vbTab & namedObject.ClassDescription & ":" & Space(2) & namedObject.Name
         If found Then
            msg &= vbLf & Space(2) & cI18N.GT("because it is referenced by the following items:", "cModelNamedCollection") & vbLf
            Dim item As cMessage
            For Each item In namedObject.GetObserverInfo
               msg &= vbTab & item.Message
            Next
         End If
         Me.Model.Messages.Add(New cMessageInfo(msg))
      End If

      Return oKToDeleteWithCommonTos

   End Function

   ''' <summary>
   ''' Null arguments are ignored; otherwise the change is passed up to the container, if there is
   ''' one, unchanged.
   ''' </summary>
   Public Overrides Sub OnContainedObjectChange(changedObj As cModelBase, args As cCommonToChangeArgs)

      If changedObj Is Nothing Then Exit Sub
      If args Is Nothing Then Exit Sub

      If Not Me.Container Is Nothing Then
         Me.Container.OnContainedObjectChange(changedObj, args)
      End If

   End Sub

#Region "CollectionEx"
   Public Overrides Sub Clear()
      ' The index is emptied along with the items so that no stale name blocks a later Add.
      Me.m_SortedData.Clear()
      MyBase.Clear()
   End Sub

   ''' <summary>Remove any items marked as not alive.</summary>
   Public Overrides Sub Clean()
      ' index counts every position walked and i counts only live items, so i is each live item's
      ' position after compaction. Example: [A live, B dead, C live]: A stays at 0, B's name is
      ' dropped, C moves from 2 to 1, its index entry is set to 1 and its observers get (2, 1).
      ' The base Clean then removes the dead items so positions match the updated index.
      Dim index As Integer = -1
      Dim i As Integer = -1
      Dim item As T
      For Each item In Me
         index += 1
         If item.Alive Then
            i += 1
            If index <> i Then
               Me.m_SortedData.Item(item.Name) = i
               Me.CommonToNotifyForClean(item, index, i)
            End If
         Else
            Me.m_SortedData.Remove(item.Name)
         End If
      Next
      MyBase.Clean()
   End Sub
#End Region

   Public Function CheckAnySelected() As Boolean
      Dim nCurve As cModelNamed
      For Each nCurve In Me
         ' Only live items count; a selected item that is no longer alive is ignored.
         If nCurve.Alive = True And nCurve.Selected = True Then
            Return True
         End If
      Next

      Return False
   End Function

   ''' <summary>
   ''' Returns name list of alive items
   ''' </summary>
   Public Overridable Overloads Function GetNameList() As String() Implements INamedCollection.GetNameList
      Dim NameList As New List(Of String)
      Dim item As T
      For Each item In Me
         If item.Alive Then
            NameList.Add(item.Name)
         End If
      Next
      Return NameList.ToArray
   End Function

   ''' <summary>
   ''' Returns name list of alive items of Type DesiredType
   ''' </summary>
   Public Overloads Function GetNameList(Of DesiredType As T)() As String()
      Dim NameList As New List(Of String)
      Dim item As T
      For Each item In Me
         If item.Alive AndAlso TypeOf item Is DesiredType Then
            NameList.Add(item.Name)
         End If
      Next
      Return NameList.ToArray
   End Function

   ''' <summary>
   ''' Returns name list of alive items of DesiredType
   ''' </summary>
   Public Overridable Overloads Function GetNameList(ByVal desiredType As Type) As String()
      Dim NameList As New List(Of String)
      ' A desiredType not assignable to T cannot match any item, so the list comes back empty
      ' without walking the collection.
      If GetType(T).IsAssignableFrom(desiredType) Then
         Dim item As T
         For Each item In Me
            If item.Alive AndAlso desiredType.IsAssignableFrom(item.GetType) Then
               NameList.Add(item.Name)
            End If
         Next
      End If
      Return NameList.ToArray
   End Function

   ''' <summary>
   ''' Returns name list of alive items of DesiredTypes
   ''' </summary>
   Public Overridable Overloads Function GetNameList(ByVal desiredTypes() As Type) As String()
      Dim NameList As New List(Of String)
      For Each desiredType As Type In desiredTypes
         If GetType(T).IsAssignableFrom(desiredType) Then
            For Each item As T In Me
               If item.Alive AndAlso desiredType.IsAssignableFrom(item.GetType) Then
                  NameList.Add(item.Name)
               End If
            Next
         End If
      Next
      Return NameList.ToArray
   End Function

   ''' <summary>
   ''' Returns name list of alive items of Type DesiredType excluding items of Type ExcludedType
   ''' </summary>
   Public Overloads Function GetNameList(Of DesiredType As T, ExcludedType As T)() As String()
      Dim NameList As New List(Of String)
      Dim item As T
      For Each item In Me
         If item.Alive AndAlso TypeOf item Is DesiredType And Not TypeOf item Is ExcludedType Then
            NameList.Add(item.Name)
         End If
      Next
      Return NameList.ToArray
   End Function

   ''' <summary>
   ''' Returns name list of alive items of DesiredType excluding items of ExcludedType
   ''' </summary>
   Public Overridable Overloads Function GetNameList(ByVal desiredType As Type, ByVal excludedType As Type) As String()
      Dim NameList As New List(Of String)
      ' Both types must be assignable to T; if either is not, the list comes back empty even when
      ' desiredType on its own would match items.
      If GetType(T).IsAssignableFrom(desiredType) And GetType(T).IsAssignableFrom(excludedType) Then
         Dim item As T
         For Each item In Me
            If item.Alive AndAlso desiredType.IsAssignableFrom(item.GetType) And Not excludedType.IsAssignableFrom(item.GetType) Then
               NameList.Add(item.Name)
            End If
         Next
      End If
      Return NameList.ToArray
   End Function

   ''' <summary>
   ''' Returns name list of alive items of DesiredType excluding items of ExcludedTypes
   ''' </summary>
   Public Overridable Overloads Function GetNameList(ByVal desiredType As Type, ByVal excludedTypes() As Type) As String()
      ' An item is kept when it is alive, matches desiredType and matches none of excludedTypes;
      ' the inner loop stops at the first excluded type that matches.
      Dim NameList As New List(Of String)
      If GetType(T).IsAssignableFrom(desiredType) Then
         Dim item As T
         For Each item In Me
            If item.Alive Then
               Dim itemType As Type = item.GetType
               If desiredType.IsAssignableFrom(itemType) Then
                  Dim Ok As Boolean = True
                  For Each excludedType As Type In excludedTypes
                     If excludedType.IsAssignableFrom(itemType) Then
                        Ok = False
                        Exit For
                     End If
                  Next
                  If Ok Then
                     NameList.Add(item.Name)
                  End If
               End If
            End If
         Next
      End If
      Return NameList.ToArray
   End Function

#End Region

End Class
