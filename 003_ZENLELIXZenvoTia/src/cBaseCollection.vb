''' <summary>Base class for all generic collections of model objects</summary>
''' <typeparam name="T">Type stored in collection</typeparam>
''' <remarks>All indices in collection start with 0. This is constant
''' The following are allowable generic collections:
''' Collection of class derived classed from cModelNamed
''' Collection of class derived from cModelBase that are owned by another object.
''' >>Objects require persistance and su-collections are not persistant
''' </remarks>
Public MustInherit Class cModelBaseCollection(Of T As cModelBase)
  Inherits cModelNamed
  Implements IEnumerable(Of T), IBaseCollection

#Region "Constructors"
  ''' <summary>Default constructor. Initializes collection</summary>
  ''' <remarks>No file reation is associated with this object,
  ''' Force a call to Initialize </remarks>
  Sub New()
    Me.New(True)
  End Sub

  ''' <summary>Overloaded constructor.</summary>
  ''' <param name="DoInitialize">True: initialize, false: call Initialize directly</param>
  ''' <remarks>No file reation is associated with this object,
  ''' Force a call to Initialize directly if necessary</remarks>
  Sub New(ByVal DoInitialize As Boolean)
    MyBase.New(False)
    ' With DoInitialize False, m_Data stays Nothing until Initialize is called. Every member
    ' that reads the list fails before then.
    If DoInitialize Then Initialize()
  End Sub
#End Region 'Constructors

#Region "Constants & Enums"
  Private Const s_ClassVersion As Integer = 1
#End Region 'Constants & Enums

#Region "Properties and method to implement IBaseCollection"
  Private Function IBaseCollection_Clone() As cModelBase Implements IBaseCollection.Clone
    Return Clone()
  End Function

  Private Sub IBaseCollection_Initialize() Implements IBaseCollection.Initialize
    Initialize()
  End Sub

  Private Sub IBaseCollection_InitializeFrom(ByVal value As cModelBase) Implements IBaseCollection.InitializeFrom
    InitializeFrom(value)
  End Sub 'InitializeFrom
#End Region

#Region "Member objects"
  Private m_Data As List(Of T) = Nothing
  Protected m_IncrementCapacity As Integer
  Private m_FormCaption As String
#End Region 'Member objects

#Region "Initialization and container setting"
  ''' <summary>Copies all data from value to this</summary>
  ''' <param name="value">Object to initialize from</param>
  ''' <remarks>Initializes this object
  ''' We already know from InitializeFrom that this is a pointer
  ''' to an object of the same type or a derived type. So no check
  ''' is required.
  ''' 1/2/2019</remarks>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)
    Dim bInitializetoDefault As Boolean = True
    If value IsNot Nothing Then
      Dim other As cModelBaseCollection(Of T) = TryCast(value, cModelBaseCollection(Of T))
      If other IsNot Nothing Then
        bInitializetoDefault = False
        Me.m_FormCaption = other.m_FormCaption
        Me.m_IncrementCapacity = other.m_IncrementCapacity
        If other.m_Data Is Nothing Then
          Me.m_Data = Nothing
        Else
          'Dispose old, create new, and add copy. Collections are owners
          'of other objects and so might be stored in a different file format
          'rather than skipping over items
          If Me.m_Data IsNot Nothing Then
            ' Old items are detached before the list is replaced so they no longer point at this
            ' collection. The copies below become the only members.
            For Each x In Me.m_Data
              'This prevents x from being disposed in the next line
              x.Container = Nothing
            Next
          End If
          Me.m_Data = New List(Of T)
          Me.m_Data.Capacity = other.m_Data.Capacity
          For Each item As T In other.m_Data
            ' Each item is cloned rather than shared, so the two collections never hold the same
            ' object. The copy is then re-parented to this collection.
            Dim newItem As T = DirectCast(item.Clone(), T)
            newItem.Container = Me
            Me.m_Data.Add(newItem)
            newItem.SetChangeCollection(Me)
          Next
        End If
      End If
    End If
    ' This runs when value is Nothing or is not a collection of T. It gives an empty list with
    ' capacity 10 that grows by 10 at a time.
    If bInitializetoDefault Then
      Me.m_FormCaption = ""
      Me.m_IncrementCapacity = 10
      Me.m_Data = New List(Of T)
      Me.m_Data.Capacity = Me.m_IncrementCapacity
    End If
  End Sub

  ''' <summary>Set containers of any child objects</summary>
  ''' <remarks>Note: this sets the associations not the bottom-up container sets
  ''' Also: This code can set the associations even if an object is not alive
  ''' Ths allows other code to make a dead object active again and associations
  ''' are retained. This preserves object ids even if an object has been removed</remarks>
  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
    ' Dead items are re-attached too, so a removed object keeps its container and id if it is
    ' made alive again.
    For Each obj As cModelBase In Me
      obj.Container = Me
      obj.SetChangeCollection(Me)
    Next
  End Sub

  ''' <summary>Make sure collection have all required default items</summary>
  ''' <remarks>Most collections do nothing.
  ''' Pass 1: Add all default append items
  ''' Pass 2: Add any other items based on other model data
  ''' This does nothing in a collection
  ''' Items generally should not be removed.
  ''' Disable for objects that should be deleted when adopted</remarks>
  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
    'If collection is empty, make sure it is populated
    If Me.Count = 0 Then Me.FillInitialData()
  End Sub

  ''' <summary>Fill collection with default data items</summary>
  Public Overridable Sub FillInitialData()
  End Sub
#End Region 'Initialization

#Region "Properties and Methods"
  Public Overrides ReadOnly Property Model As cModel Implements IBaseCollection.Model
    <DebuggerStepThrough>
    Get
      Return MyBase.Model
    End Get
  End Property

  ''' <summary>Return data type name in collection</summary>
  <System.ComponentModel.Browsable(False)>
  Public ReadOnly Property ItemType() As String Implements IBaseCollection.ItemType
    Get
      Return GetType(T).FullName
    End Get
  End Property

  ''' <summary>Returns type of items stored in collection</summary>
  ''' <remarks></remarks>
  <System.ComponentModel.Browsable(False)>
  Public ReadOnly Property ItemTypeType() As System.Type
    Get
      Return GetType(T)
    End Get
  End Property

  ''' <summary>Return data type name in collection</summary>
  <System.ComponentModel.Browsable(False)>
  Public ReadOnly Property ItemAssembly() As String
    Get
      Return System.Reflection.Assembly.GetAssembly(GetType(T)).GetName.Name
    End Get
  End Property

  ''' <summary>Index property. The only public way to access the contents of the collection</summary>
  ''' <param name="n">Index of data item, zero-based</param>
  ''' <remarks>No checking is done. You will get an exception if index is not in range</remarks>
  <System.ComponentModel.Browsable(False)>
Public Overridable Property Item(ByVal n As Integer) As T
    Get
    Return m_Data(n)
  End Get
  Set(ByVal Value As T)
    If Object.ReferenceEquals(Value, m_Data(n)) = False Then
      If (m_Data(n)) IsNot Nothing Then
        ' An alive item being replaced is first told to remove its common-to data. A dead one is
        ' swapped out silently.
        If CType(m_Data(n), cModelBase).Alive Then CType(m_Data(n), cModelBase).CommonToUpdateRemoveOnly()
      End If
      ' Nothing is accepted here, unlike Add. The slot then holds Nothing, and loops that read
      ' Alive on every item would fail on it.
      m_Data(n) = Value
      If m_Data(n) IsNot Nothing Then CType(m_Data(n), cModelBase).Container = Me
      If Value IsNot Nothing Then Value.SetChangeCollection(Me)
    End If
  End Set
End Property

#Region "Access to base model functions via IBaseCollection"
  ''' <summary>Index property to access object in collection </summary>
  ''' <param name="obj">Object to find index of</param>
  ''' <remarks>Returns -1 if not in collection</remarks>
  Public ReadOnly Property Index(ByVal obj As cModelBase) As Integer Implements IBaseCollection.Index, IBaseCollection.Item
    Get
      If obj Is Nothing Then
        Return -1
      Else
        ' An object that is not a T is looked up as Nothing. The result is its list position,
        ' counting dead items.
        Return m_Data.IndexOf(TryCast(obj, T))
      End If
    End Get
  End Property

  Private Property IBaseCollection_Item(n As Integer) As cModelBase Implements IBaseCollection.Item
    Get
      Return Me.Item(n)
    End Get
    Set(value As cModelBase)
      ' A value that is not a T throws an InvalidCastException, and the slot keeps its item.
      Me.Item(n) = DirectCast(value, T)
    End Set
  End Property
#End Region 'Access to base functions via IBaseCollection

  ''' <summary>Returns the current number of data items</summary>
  <System.ComponentModel.Browsable(False)>
Public ReadOnly Property Count() As Integer Implements IBaseCollection.Count
  Get
    Return m_Data.Count
  End Get
End Property

  ''' <summary>Returns the current number of living data objects</summary>
  <System.ComponentModel.Browsable(False)>
  Public ReadOnly Property CountAlive As Integer Implements IBaseCollection.CountAlive
    Get
      ' Dead items stay in the list until Clean, so this can be less than Count.
      Dim i As Integer = 0
      For Each c As T In m_Data
        If c.Alive Then i += 1
      Next
      Return i
    End Get
  End Property

  ''' <summary>Returns the current capacity of the array (number of potential items)</summary>
  <System.ComponentModel.Browsable(False)>
Public Property Capacity() As Integer
  Get
    Return m_Data.Capacity
  End Get
  Set(ByVal value As Integer)
    ' The list throws if the value is below the current Count.
    m_Data.Capacity = value
  End Set
End Property

  ''' <summary>Caption displayed on Form manager.
  ''' If empty, no control is displayed.</summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <System.ComponentModel.Browsable(False)>
  Public Property FormCaption() As String
    Get
      FormCaption = m_FormCaption
    End Get
    Set(ByVal value As String)
      m_FormCaption = value
    End Set
  End Property

  ''' <summary>Adds cModelBase to collection</summary>
  ''' <remarks>value cannot be a nothing</remarks>
  Overridable Overloads Function Add(ByVal value As T) As Integer
    Dim n As Integer = -1
    Add(value, True, n)
    Return n
  End Function

  Protected Overloads Sub Add(ByVal value As T, ByVal setContainer As Boolean, ByRef n As Integer)
    If value Is Nothing Then Throw New cException(cException.eType.NullPointer)
    ' Capacity grows by the fixed increment only when the list is full. Example: 10 of 10 used
    ' with increment 10 gives capacity 20 before the add.
    If Me.m_Data.Count = Me.m_Data.Capacity Then
      Me.m_Data.Capacity = Me.m_Data.Capacity + Me.m_IncrementCapacity
    End If
    ' This also revives an item that was marked dead before it was added.
    value.Alive = True
    Me.m_Data.Add(value)
    n = Me.m_Data.Count - 1
    If setContainer Then
      value.Container = Me
    End If
    value.SetChangeCollection(Me)
    ' The event reports value.Container. That is this collection only when setContainer is True;
    ' otherwise it is whatever container the item already had.
    Me.RaiseEvent_Addition(value)

  CommonToNotify(New cCommonToChangeArgsCollectionAdd)
  End Sub
  ''' <summary></summary>
  Private Function IBaseCollection_Add(ByVal value As cModelBase) As Integer Implements IBaseCollection.Add
    If value Is Nothing Then Throw New cException(cException.eType.NullPointer)
    Return Me.Add(DirectCast(value, T))
  End Function

  ''' <summary>Add each member of collection items to collection starting at nstart</summary>
  ''' <returns>Index added item in collection</returns>
  ''' <remarks></remarks>
  Overloads Function Add(value As IBaseCollection) As Integer
    ' The result is the index of the last item added. It stays 0 when the source is empty.
    If value Is Nothing Then Throw New cException(cException.eType.NullPointer)
    Dim n As Integer
    For Each obj As cModelBase In value
      n = IBaseCollection_Add(obj)
    Next
    Return n
  End Function

  ''' <summary>Remove object from collection</summary>
  Overridable Overloads Sub Remove(ByVal value As T)
    ' Removal here sends no change notice and leaves the item's container set. Clean and the
    ' Item setter are the paths that handle state.
    m_Data.Remove(value)
  End Sub

  ''' <summary>Remove object from collection</summary>
  Overridable Overloads Sub RemoveAt(ByVal n As Integer)
    m_Data.RemoveAt(n)
  End Sub

  ''' <summary>Returns the nth item if in range. Does not throw. Use for user input</summary>
  Overridable Overloads Function TryGet(ByVal n As Integer) As T
    ' Negative or past-the-end indexes give Nothing. A dead item is still returned.
    If InRange(n) Then Return Me.Item(n) Else Return Nothing
  End Function

  Private Function IBaseCollection_TryGet(ByVal n As Integer) As cModelBase Implements IBaseCollection.TryGet
    Return Me.TryGet(n)
  End Function

  ''' <summary>Returns the nth item if in range and alive. Does not throw. Use for user input</summary>
  Overridable Overloads Function TryGetAlive(ByVal n As Integer) As T
    Dim myObj As T = Me.TryGet(n)
    If myObj IsNot Nothing Then
      ' A Nothing or dead item both give Nothing, so callers cannot tell them apart.
      If myObj.Alive Then Return myObj
    End If
    Return Nothing
  End Function

  Private Function IBaseCollection_TryGetAlive(ByVal n As Integer) As cModelBase Implements IBaseCollection.TryGetAlive
    Return Me.TryGetAlive(n)
  End Function

  ''' <summary>Flip two items in a collection. Used when sorting a list item on key criteria</summary>
  Overridable Overloads Sub Flip(index1 As Integer, index2 As Integer) Implements IBaseCollection.Flip
    ' Both indexes are checked before any swap, so a failure leaves the list unchanged.
    If InRange(index1) = False Then Throw New cException(cException.eType.ArgumentOutofRange, "Index1 is not in collection")
    If InRange(index2) = False Then Throw New cException(cException.eType.ArgumentOutofRange, "Index2 is not in collection")
    ' Only positions change. Containers stay set and no notice is sent, so index-based
    ' references to either item now point at the other.
    Dim temp As T = m_Data(index1)
    m_Data(index1) = m_Data(index2)
    m_Data(index2) = temp
  End Sub
#End Region 'Properties and Methods

#Region "Persistence functions"
  ''' <summary>Read model data from file</summary>
  ''' <param name="stream"></param>
  ''' <remarks></remarks>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
    With stream
      .ReadStart()
      Dim s_ClassVersion As Integer
      'read class version to guide reading the file
      .Read("s_ClassVersion", s_ClassVersion)
      ' A file written by a newer class version is refused rather than partly read. Only version
      ' 1 is understood.
      If s_ClassVersion > cModelBaseCollection(Of T).s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)
      If s_ClassVersion = 1 Then
        MyBase.ReadSelf(stream)
        m_Data = New List(Of T)
        Dim iCount As Integer
        ' The read order must match WriteSelf exactly: version, base data, count, increment,
        ' caption, then the items.
        .Read("m_Data.Count", iCount)
        .Read("m_IncrementCapacity", m_IncrementCapacity)
        .Read("m_FormCaption", m_FormCaption)
        ' Sizing to the stored count lets the loop add every item without the growth step in
        ' Add. A count of 0 leaves capacity 0, and the first later Add grows it by
        ' m_IncrementCapacity.
        m_Data.Capacity = iCount
        For i = 0 To iCount - 1
          Dim item As T = Nothing
          .Read(Of T)("item", item)
          ' Items go through Add, so every loaded item is set alive, attached to this collection
          ' and announced by event and notice, whatever its state when it was written.
          Me.Add(item)
        Next
      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If
      .ReadEnd()
    End With
  End Sub

  ''' <summary>Write this object to the disk file</summary>
  ''' <param name="stream"></param>
  ''' <remarks></remarks>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
    With stream
      Dim s_ClassName As String = Me.GetType.ToString()
      .WriteStart(s_ClassName)
      .Write("s_ClassVersion", cModelBaseCollection(Of T).s_ClassVersion)
      MyBase.WriteSelf(stream)
      'count objects to be stored
      .Write("m_Data.Count", m_Data.Count)
      .Write("m_IncrementCapacity", Me.m_IncrementCapacity)
      .Write("m_FormCaption", Me.m_FormCaption)
      For Each item As T In m_Data
        .Write("item", item)
      Next
      .WriteEnd()
    End With
  End Sub

  ''' <summary>Check data before writing to file</summary>
  ''' <remarks>This code does not need to change for collections
  ''' Override CheckSelf to add code for this object</remarks>
  Public Overrides Sub CheckSelf()
    For Each obj As cModelBase In Me
      ' Dead items are skipped because they are not expected to pass checks.
      If obj.Alive Then obj.CheckSelf()
    Next
  End Sub

  ''' <summary>Notify all members of collection they will be updated during the next command</summary>
  ''' <remarks>This code does not need to change for derved collection classes
  ''' Override CommonToUpdateSelfBefore and CommonToUpdateSelfAfter to add code for this object
  ''' Collections should not have common to update code in the code foe the collecton.
  ''' This is will skip deleted objects</remarks>
  Public Overrides Sub CommonToUpdate()
    ' Every item is visited here, dead ones included, and no check on the model is made.
    For Each obj As cModelBase In Me
      obj.CommonToUpdate()
    Next
  End Sub

  Public Overrides Sub CommonToUpdateRemoveAndAdd()
    If Me.Model IsNot Nothing Then
      ' When the model is missing or common-to updates are inactive, no item is touched.
      If Me.Model.IsCommonToActive = False Then Exit Sub
      For Each obj As cModelBase In Me
        ' The item's own update type is overridden for this one call and then restored, so the
        ' item's setting is unchanged afterward.
        Dim oldCommonToType As cModelBase.eCommonToUpdateType = obj.CommonToUpdateType
        obj.CommonToUpdateType = cModelBase.eCommonToUpdateType.RemoveAndAdd
        obj.CommonToUpdate()
        obj.CommonToUpdateType = oldCommonToType
      Next
    End If
  End Sub

  Public Overrides Sub CommonToUpdateRemoveOnly()
    If Me.Model IsNot Nothing Then
      If Me.Model.IsCommonToActive = False Then Exit Sub
      For Each obj As cModelBase In Me
        Dim oldCommonToType As cModelBase.eCommonToUpdateType = obj.CommonToUpdateType
        obj.CommonToUpdateType = cModelBase.eCommonToUpdateType.RemoveOnly
        obj.CommonToUpdate()
        obj.CommonToUpdateType = oldCommonToType
      Next
    End If
  End Sub

  Public Overrides Sub CommonToUpdateAddOnly()
    If Me.Model IsNot Nothing Then
      If Me.Model.IsCommonToActive = False Then Exit Sub
      For Each obj As cModelBase In Me
        Dim oldCommonToType As cModelBase.eCommonToUpdateType = obj.CommonToUpdateType
        obj.CommonToUpdateType = cModelBase.eCommonToUpdateType.AddOnly
        obj.CommonToUpdate()
        obj.CommonToUpdateType = oldCommonToType
      Next
    End If
  End Sub

  Private Sub IBaseCollection_CommonToNotify(args As cCommonToChangeArgs) Implements IBaseCollection.CommonToNotify
    CommonToNotify(args)
  End Sub
#End Region 'Persistence functions

#Region "Reporting functions"
  ''' <summary>Write Table record from each object in collection. Override for base collections</summary>
  Public Overrides Sub WriteTableRecord(ByVal myTable As cTable, Optional ByVal ConvertUnits As Boolean = True, Optional ByVal ShowFormatted As Boolean = True, Optional ByVal CollectionIndex As Integer = -1, Optional ByVal SubCollectionIndex As Integer = -1)
    Dim bWroteRecord As Boolean = False
    For Each obj As cModelBase In Me
      If obj.Alive Then
        bWroteRecord = True
        ' Three cases are handled. A top-level collection with no sub-collection property writes
        ' each item with its own index. A call with CollectionIndex set means this collection is
        ' itself a sub-collection and passes the parent index plus the item index. Otherwise the
        ' named property of each item is written as a sub-collection.
        If myTable.DataObjectSubCollectionPropertyName = "" Or CollectionIndex > -1 Then
          If CollectionIndex = -1 Then
            ' Indexes are list positions, so dead items leave gaps in the numbering of written
            ' records.
            obj.WriteTableRecord(myTable, ConvertUnits, ShowFormatted, Me.Index(obj), -1)
          Else
            'we are dealing with subcollection. Now this object is the collection
            obj.WriteTableRecord(myTable, ConvertUnits, ShowFormatted, CollectionIndex, Me.Index(obj))
          End If
        Else
          'Write the sub-collection held by this object
          Dim subProperty As System.Reflection.PropertyInfo = obj.GetType.GetProperty(myTable.DataObjectSubCollectionPropertyName)
          ' The property is found by name on the item's runtime type. A value that is not a
          ' cModelBase writes nothing.
          Dim subCollection As cModelBase = TryCast(subProperty.GetValue(obj, New Object() {}), cModelBase)
          If subCollection IsNot Nothing Then
            subCollection.WriteTableRecord(myTable, ConvertUnits, ShowFormatted, Me.Index(obj), -1)
          End If
        End If
      End If
    Next
    'Just in case this does not write to a table, we need to add the header information
    If bWroteRecord = False Then
      ' With no alive items the table still gets its columns, so an empty report keeps its
      ' header.
      If myTable.DataObjectSubCollectionPropertyName = "" Or CollectionIndex > -1 Then
        'We expect a results collection for each object in this collection
        'But there no object in the collection
        If myTable.DataTable.Columns.Count = 0 Then myTable.CreateTable(myTable.NewObjectType)
      End If
    End If
    ' Only the top-level call records the source collection. Sub-collection calls leave it
    ' unchanged.
    If CollectionIndex = -1 Then myTable.TableSourceCollection = Me
  End Sub
#End Region 'Reporting functions

  ''' <summary>Clear collection of all data WITHOUT disposing the items in the collection</summary>
  ''' <remarks>Collection may be the owner of the object in the collection</remarks>
  Overridable Overloads Sub Clear() Implements IBaseCollection.Clear
    ' Items keep their container and alive state. The collection only forgets them, and no
    ' notice or event is sent.
    m_Data.Clear()
  End Sub

  ''' <summary>Remove all dead objects from the collection</summary>
  ''' <remarks>Clean is executed in one of two cases:
  ''' 1. The collection is active and some objects have been removed
  ''' 2. The collection is inactive and all objects have been removed.
  ''' Each object is tested.</remarks>
  Public Overrides Sub Clean()
    'The idea is to move all removed items to the end of the list
    'Then remove all objects from m_Data.
    If m_Data.Count = 0 Then Exit Sub
    ' Alive items are compacted toward the front in their original order, and ikeep is the last
    ' slot filled. Dead items are dropped from the list without being cleaned or having their
    ' container cleared.
    Dim ikeep As Integer = -1
    For i As Integer = 0 To m_Data.Count - 1
      Dim obj As T = m_Data(i)
      'Clean all object - allows them to check for removed sub-objects
      If obj.Alive Then
        ikeep += 1
        'Move newly removed object to high end
        If i <> ikeep Then m_Data(ikeep) = obj
        'we do not need o keep the CB listings. This avids bring flipped incorrectly
        obj.Clean()
      End If
    Next
    'Remove all items at end of list
    m_Data.RemoveRange(ikeep + 1, (m_Data.Count - 1) - ikeep)
    m_Data.TrimExcess()
  End Sub

#Region "GetEnumerator"
  '''<summary>Returns the IEnumerator for the data collection</summary>
  Public Function GetEnumeratorGeneric() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
    Return m_Data.GetEnumerator
  End Function

  ''' <summary>Returns the IEnumerator for the data collection</summary>
  Public Overloads Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return m_Data.GetEnumerator
  End Function
#End Region 'GetEnumerator

  ''' <summary>Text to be displayed in a string</summary>
  Public Overrides Function ToString() As String
    Dim i As Integer = 0
    For Each c As T In m_Data
      If c.Alive Then i += 1
    Next
    ' Only alive items are counted. Example: 3 alive of 5 gives "3 Defined".
    If i = 0 Then Return xApplication.ZenleLixTextNone
    Return CStr(i) + Space(1) + "Defined"
  End Function

  ''' <summary>Get first alive item of a particular type in the list. Add default item if none exists</summary>
  ''' <typeparam name="K">Type of item to find in collection</typeparam>
  ''' <param name="objectToSkip">First alive item of a particular type not matching objectToSkip. 
  ''' If none exists, a new default object will be created and added to the list. If object to skip
  ''' is the only object in the list, it will not be skipped
  ''' If a default object does not exist in the list, use GetFirstAlive instead</param>
  ''' <returns>Index of desired objects. -1 means no object was found</returns>
  ''' <remarks></remarks>
  Public Overloads Function GetAddFirstAlive(Of K As T)(Optional ByVal objectToSkip As Integer = -1) As Integer
    ' The check throws for a type that cannot be stored rather than returning -1.
    If GetType(T).IsAssignableFrom(GetType(K)) = False Then Throw New cException(cException.eType.ArgumentOutofRange, "Type cannot be stored in collection")
    Return GetAddFirstAlive(GetType(K), objectToSkip)
  End Function

  ''' <summary>Get first alive item of a particular type in the list. Add default item if none exists</summary>
  ''' <param name="mytype">Type of item to find in collection (Optional)
  ''' If type is nothing, any type of item in the collection is accepted</param>
  ''' <param name="objectToSkip">First alive item of a particular type not matching objectToSkip. 
  ''' If none exists, a new default object will be created and added to the list. If object to skip
  ''' is the only object in the list, it will not be skipped
  ''' If a default object does not exist in the list, use GetFirstAlive instead</param>
  ''' <returns>Index of desired objects. -1 means no object was found</returns>
  ''' <remarks></remarks>
  Public Overloads Function GetAddFirstAlive(Optional ByVal mytype As Type = Nothing, Optional ByVal objectToSkip As Integer = -1) As Integer Implements IBaseCollection.GetAddFirstAlive
    Dim desiredtype As Type = mytype
    If desiredtype Is Nothing Then desiredtype = GetType(T)
    ' Falling back to T accepts any alive item. objectToSkip excludes one index from the match.
    Dim n As Integer = GetFirstAlive(desiredtype, objectToSkip)
    If n < 0 Then
      'We got here. There is no object in the collection.
      'We need to add one.
      If m_Data.Count = 0 Then
        FillInitialData()
        n = GetFirstAlive(desiredtype, objectToSkip)
      End If
      'No object existed. So add one.
      If n < 0 Then n = Add(DirectCast(cObjectFactory.NewModelObjectDefault(desiredtype), T))
    End If
    Return n
  End Function

  ''' <summary>Get first alive item of a particular type in the list</summary>
  ''' <typeparam name="DesiredType">Type of object to fet item to skip in a collection</typeparam>
  ''' <param name="objectToSkip">First alive item of a particular type not matching objectToSkip</param>
  ''' <returns>Index of desired object. -1 if no object is found</returns>
  ''' <remarks></remarks>
  Public Overloads Function GetFirstAlive(Of DesiredType As T)(Optional ByVal objectToSkip As Integer = -1) As Integer
    For Each c As T In m_Data
      Dim ReturnMe As Boolean = False
      If c.Alive Then
        If TypeOf c Is DesiredType Then
          ' The index is found by IndexOf, which gives the first position of this object in the
          ' list.
          Dim cIndex As Integer = Me.Index(c)
          If cIndex <> objectToSkip Then Return cIndex
        End If
      End If
    Next
    'No item of correct type was found
    Return -1
  End Function

  ''' <summary>Get first alive object that is of type myType or a derived class from the collection.</summary>
  ''' <param name="mytype">Type of item to find in collection (Optional)
  ''' If type is nothing, any type of item in the collection is accepted</param>
  ''' <param name="objectToSkip">First alive item of a particular type not matching objectToSkip. 
  ''' If none exists, a new default object will be created and added to the list. If object to skip
  ''' is the only object in the list, it will not be skipped
  ''' If a default object does not exist in the list, use GetFirstAlive instead</param>
  ''' <returns>Index of desired objects. -1 if no object is found</returns>
  ''' <remarks>This returns the first item in the list that is alive and that can be cast to the
  ''' type mytype. For example:  MyShapeTypes.GetFirstAlive (GetType(intPolygonShape)
  ''' could return any shape derived from intpolygonshape</remarks>
  Public Overloads Function GetFirstAlive(Optional ByVal mytype As Type = Nothing, Optional ByVal objectToSkip As Integer = -1) As Integer Implements IBaseCollection.GetFirstAlive
    If mytype IsNot Nothing Then
      ' A type unrelated to T throws. A type that merely matches nothing returns -1.
      If GetType(T).IsAssignableFrom(mytype) = False Then Throw New cException(cException.eType.ArgumentOutofRange, "Type cannot be stored in collection")
    End If
    For Each c As T In m_Data
      Dim ReturnMe As Boolean = False
      If c.Alive Then
        If mytype Is Nothing Then
          ReturnMe = True
        ElseIf mytype.IsAssignableFrom(c.GetType) Then
          ReturnMe = True
        End If
      End If
      If ReturnMe Then
        Dim cIndex As Integer = Me.Index(c)
        If cIndex <> objectToSkip Then Return cIndex
      End If
    Next
    'No item of correct type was found
    Return -1
  End Function

  ''' <summary>Check to see if index is in collection and its object is alive</summary>
  ''' <param name="index">Zero based index in collection</param>
  ''' <remarks></remarks>
  Public Function InRangeAndAlive(ByVal index As Integer) As Boolean Implements IBaseCollection.InRangeAndAlive
    If InRange(index) Then
      Dim obj As T = Me.Item(index)
      ' Reading Alive assumes the slot is not Nothing.
      If obj.Alive Then Return True
    End If
    Return False
  End Function

  ''' <summary>Is index in collection?</summary>
  ''' <param name="index">Zero based index in collection</param>
  ''' <remarks>Does not check alive status</remarks>
  Public Function InRange(ByVal index As Integer) As Boolean Implements IBaseCollection.InRange

    If index >= 0 Then
      ' Example: with Count 3, only 0, 1 and 2 are in range. With Count 0, nothing is.
      If index <= Me.Count - 1 Then
        Return True
      End If
    End If
    Return False
  End Function

  ''' <summary>How objects in collection are alive?</summary>
  ''' <remarks>Return true if and one is alive</remarks>
  Public Function HasAnyAlive() As Boolean
    For Each obj As T In m_Data
      If obj.Alive Then Return True
    Next
    Return False
  End Function

  ''' <summary>How objects in collection are alive?</summary>
  ''' <remarks>Return true if and one is alive</remarks>
  Public Function HasAnyAlive(Of K)() As Boolean
    For Each obj As T In m_Data
      If obj.Alive Then
        If TypeOf obj Is K Then
          Return True
        End If
      End If
    Next
    Return False
  End Function

  ''' <summary>Checks if collection contains any objects of desired type</summary>
  ''' <param name="mytype">type to check for </param>
  ''' <returns></returns>
  ''' <remarks>Returns true if any object id found</remarks>
  Public Function HasAnyAlive(ByVal myType As System.Type) As Boolean
    For Each obj As T In m_Data
      If obj.Alive Then
        ' Subclasses of myType also count as a match.
        If myType.IsAssignableFrom(obj.GetType) Then
          Return True
        End If
      End If
    Next
    Return False
  End Function

  ''' <summary>Checks if collection contains any objects of desired type</summary>
  ''' <param name="mytype">type to check for </param>
  ''' <returns></returns>
  ''' <remarks>Returns true if any object id found
  ''' 7/7/</remarks>
  Public Function HasAny(ByVal myType As System.Type) As Boolean
    For Each obj As T In m_Data
      ' Dead items are included, unlike HasAnyAlive.
      If myType.IsAssignableFrom(obj.GetType) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>Checks if collection contains any objects of desired type</summary>
  ''' <typeparam name="K">Generic type to check for</typeparam>
  ''' <returns></returns>
  ''' <remarks>Returns true if any object id found
  ''' 2/4/2019</remarks>
  Public Function HasAny(Of K)() As Boolean
    For Each obj As T In m_Data
      If TypeOf obj Is K Then
        Return True
      End If
    Next
    Return False
  End Function

  Overridable Function CollectionItemType() As String
    Return ""
  End Function

  Overridable Function UserCanChangeItemWhenModelIsLocked() As Boolean Implements IBaseCollection.UserCanChangeItemWhenModelIsLocked
    Return False
  End Function

  ''' <summary>Find desired object in parent models</summary>
  ''' <returns>Found or nothing</returns>
  ''' <remarks></remarks>
  Private Function IBaseCollection_ContainerOfType(Of K As cModelBase)() As K Implements IBaseCollection.ContainerOfType
    Return ContainerOfType(Of K)()
  End Function

  Private Function IBaseCollection_IsModelObject() As Boolean Implements IBaseCollection.IsModelObject
    Return IsModelObject
  End Function

#Region "Events"
  ' Creation of an event
  Public Event OnAddition_Event(ByVal p0 As cModelBase, ByVal Collection As cModelBase)
  Public Event OnDeletion_Event(ByVal p0 As cModelBase, ByVal Collection As cModelBase)

  ' Function to raise the event when item is added
  Public Sub RaiseEvent_Addition(ByVal a As cModelBase)
    RaiseEvent OnAddition_Event(a, a.Container)
  End Sub

  ' This event is raised when collection is cleared
  Public Sub RaiseEvent_DeleteCollection(ByVal a As cModelBase) Implements IBaseCollection.RaiseEvent_DeleteCollection
    RaiseEvent OnDeletion_Event(a, a.Container)
  End Sub
#End Region 'Events

#Region "Set Attributes, Update Values and Read Only"
  ' This method is used to call the SetAttributes for each item of the collection
  Public Overrides Sub SetAttributes(Optional PropertyName As String = "", Optional setAttributesFor As cModelBase.eSetAttributesFor = cModelBase.eSetAttributesFor.PropertyGrid)
    ' Dead items receive attribute, value and read-only calls as well.
    For Each c As cModelBase In m_Data
      c.SetAttributes(PropertyName, setAttributesFor)
    Next
  End Sub

  ' This method is used to update the values of each property
  Public Overrides Sub UpdateValues(Optional PropertyName As String = "", Optional oldValue As Object = Nothing)
    For Each c As cModelBase In m_Data
      c.UpdateValues(PropertyName, oldValue)
    Next
  End Sub

  ' This method is used to set the read only property to true for each
  ' of the items stored in this collection
  Public Overrides Sub SetObjectReadOnly()
    For Each c As cModelBase In m_Data
      c.SetObjectReadOnly()
    Next
  End Sub

  ' This method is used to set the read only property to false for each
  ' of the items stored in this collection
  Public Overrides Sub UnsetObjectReadOnly()
    For Each c As cModelBase In m_Data
      c.UnsetObjectReadOnly()
    Next
  End Sub

  ' This method is used to check if any one of the item in the collection is Read Only or not.
  ' Returns true if any item is in Read Only state.
  Public Overrides Function IsObjectReadOnly() As Boolean
    For Each c As cModelBase In m_Data
      ' One read-only item is enough to report the whole collection as read-only.
      If c.IsObjectReadOnly() Then
        Return True
      End If
    Next
    Return False
  End Function
#End Region 'Get, Set and Update data for each item in the collection

End Class 'cModelBaseCollection
