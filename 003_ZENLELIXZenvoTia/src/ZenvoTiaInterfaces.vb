' Contracts implemented across ZenvoTia (streams, collections, observers, presenters, design
' values). Their members follow the Implements clauses and the calls made through them.

''' <summary>Tags and sentinels shared by stream readers and writers.</summary>
Public Interface IStreamBase
    ReadOnly Property ClassID As String
    ReadOnly Property KeyText As String
    ReadOnly Property ValueText As String
    ReadOnly Property NothingInt As Integer
    ReadOnly Property SomethingInt As Integer
    ReadOnly Property CountText As String
    ''' <summary>
    ''' The binary streams in this document return the wrapped stream's position, or 0 when that
    ''' stream cannot seek. A 0 therefore does not always mean the start.
    ''' </summary>
    ReadOnly Property Position As Long
    ReadOnly Property BaseStream() As IO.Stream
    ''' <summary>
    ''' The binary implementations close their BinaryReader or BinaryWriter, which by default also
    ''' closes the wrapped stream.
    ''' </summary>
    Sub Close()
    ReadOnly Property NothingObject As String
    ReadOnly Property Item(Optional ByVal indices() As Integer = Nothing) As String
End Interface

''' <summary>Reads model data in the order it was written.</summary>
Public Interface IStreamRead
    Inherits IStreamBase
    ''' <summary>
    ''' In the binary reader, ReadStart and ReadEnd only clear the cached empty-element flag. Each
    ''' element must begin with ReadStart so that ReadIsEmptyElement reads a fresh flag.
    ''' </summary>
    Sub ReadStart()
    Sub ReadEnd()
    ''' <summary>
    ''' Answers the flag stored by WriteEmptyElement (True) or WriteFullElement (False) on the
    ''' writing side.
    ''' </summary>
    Function ReadIsEmptyElement() As Boolean
    ''' <summary>
    ''' itemTag names the value, but the binary form ignores it. Reads must use the same order and
    ''' the same overload types as the writes, or every later value comes out shifted.
    ''' </summary>
    Sub Read(ByVal itemTag As String, ByRef value As Boolean)
    Sub Read(ByVal itemTag As String, ByRef value As Double)
    Sub Read(ByVal itemTag As String, ByRef value As Single)
    Sub Read(ByVal itemTag As String, ByRef value As Short)
    Sub Read(ByVal itemTag As String, ByRef value As Integer)
    ''' <summary>
    ''' The binary reader turns the NothingString marker back into Nothing.
    ''' </summary>
    Sub Read(ByVal itemTag As String, ByRef value As String)
    Sub Read(ByVal itemTag As String, ByRef value As Char)
    Sub Read(ByVal itemTag As String, ByRef value As Byte)
    Sub Read(ByVal itemTag As String, ByRef value As Long)
    ''' <summary>
    ''' The only settable member of the reader interface; it is read and written while a read is
    ''' under way.
    ''' </summary>
    Property Model As cModel
    Sub Read(ByVal itemTag As String, ByRef value As Dictionary(Of Integer, Double))
    Sub Read(ByVal itemTag As String, ByRef value As Dictionary(Of Double, Double))
    Sub Read(ByVal itemTag As String, ByRef value() As Boolean)
    Sub Read(ByVal itemTag As String, ByRef value As List(Of Boolean))
    Sub Read(ByVal itemTag As String, ByRef value As Nullable(Of Boolean))
    Sub Read(ByVal itemTag As String, ByRef value() As Double)
    Sub Read(ByVal itemTag As String, ByRef value As Nullable(Of Double))
    Sub Read(ByVal itemTag As String, ByRef value As List(Of Double))
    Sub Read(ByVal itemTag As String, ByRef value() As Integer)
    Sub Read(ByVal itemTag As String, ByRef value As Nullable(Of Integer))
    Sub Read(ByVal itemTag As String, ByRef value() As String)
    Sub Read(ByVal itemTag As String, ByRef value As List(Of String))
    Sub Read(ByVal itemTag As String, ByRef value As List(Of Integer))
    ''' <summary>
    ''' Constrained to cModelBase-derived types, so one generic method serves every model class and
    ''' hands back the caller's own type by reference.
    ''' </summary>
    Sub Read(Of T As cModelBase)(ByVal itemTag As String, ByRef value As T)
    Sub Read(Of T As cModelBase)(ByVal itemTag As String, ByRef value As List(Of T))
    ''' <summary>
    ''' The Structure constraint limits these to value types implementing IFileIO. The overload with
    ''' count also hands back how many elements were read.
    ''' </summary>
    Sub ReadStr(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByRef value As T)
    Sub ReadStr(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByRef value() As T)
    Sub ReadStr(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByRef value() As T, ByRef count As Integer)
    ''' <summary>
    ''' Two-dimensional form; the longer overload hands back both dimension counts.
    ''' </summary>
    Sub ReadStr2(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByRef value(,) As T)
    Sub ReadStr2(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByRef value(,) As T, ByRef counti As Integer, ByRef countj As Integer)
    ''' <summary>
    ''' The two overloads differ only in the third parameter. An argument typed cModelBase binds to
    ''' the tempContainer overload, since it is the more specific match.
    ''' </summary>
    Sub Read(Of T As cModelBase)(ByVal itemTag As String, ByRef value As T, ByVal service As Object)
    Sub Read(Of T As cModelBase)(ByVal itemTag As String, ByRef value As T, ByVal tempContainer As cModelBase)
    Sub ReadUtilityObject(Of T As cUtilityBase)(ByVal itemTag As String, ByRef value As T)
    Sub Read(ByVal itemTag As String, ByRef value As Type)
    Sub Read(ByVal itemTag As String, ByRef value As Font)
    Sub Read(ByVal itemTag As String, ByRef value As Color)
    Sub Read(ByVal itemTag As String, ByRef value() As Byte)
    Sub Read(ByVal itemTag As String, ByRef value As Nullable(Of Byte))
    Sub Read(ByVal itemTag As String, ByRef value() As Single)
    Sub Read(ByVal itemTag As String, ByRef value() As Short)
End Interface

''' <summary>Writes model data; every WriteStart needs its WriteEnd.</summary>
Public Interface IStreamWrite
    Inherits IStreamBase
    ''' <summary>
    ''' The binary writer ignores value and writes nothing here, so in that form nothing in the
    ''' output marks where an element begins or ends.
    ''' </summary>
    Sub WriteStart(ByVal value As String)
    Sub WriteEnd()
    ''' <summary>
    ''' Exactly one of these two is written per element in the binary form. The reading side
    ''' consumes it once, through ReadIsEmptyElement after ReadStart.
    ''' </summary>
    Sub WriteEmptyElement()
    Sub WriteFullElement()
    Sub Write(ByVal itemTag As String, ByVal value As Boolean)
    Sub Write(ByVal itemTag As String, ByVal value As Double)
    Sub Write(ByVal itemTag As String, ByVal value As Single)
    Sub Write(ByVal itemTag As String, ByVal value As Short)
    Sub Write(ByVal itemTag As String, ByVal value As Integer)
    ''' <summary>
    ''' The binary writer stores a Nothing string as NothingString.
    ''' </summary>
    Sub Write(ByVal itemTag As String, ByVal value As String)
    Sub Write(ByVal itemTag As String, ByVal value As Char)
    Sub Write(ByVal itemTag As String, ByVal value As Byte)
    Sub Write(ByVal itemTag As String, ByVal value As Long)
    Sub Write(ByVal itemTag As String, ByVal value As Dictionary(Of Integer, Double))
    Sub Write(ByVal itemTag As String, ByVal value As Dictionary(Of Double, Double))
    Sub Write(ByVal itemTag As String, ByVal value() As Integer)
    Sub Write(ByVal itemTag As String, ByVal value As Nullable(Of Integer))
    Sub Write(ByVal itemTag As String, ByVal value() As Double)
    Sub Write(ByVal itemTag As String, ByVal value As Nullable(Of Double))
    Sub Write(ByVal itemTag As String, ByVal value As List(Of Double))
    Sub Write(ByVal itemTag As String, ByVal value() As Boolean)
    Sub Write(ByVal itemTag As String, ByVal value As List(Of Boolean))
    Sub Write(ByVal itemTag As String, ByVal value As Nullable(Of Boolean))
    Sub Write(ByVal itemTag As String, ByVal value() As String)
    Sub Write(ByVal itemTag As String, ByVal value As List(Of String))
    Sub Write(ByVal itemTag As String, ByVal value As List(Of Integer))
    ''' <summary>
    ''' Unlike the generic Read(Of T), writing a model object needs no type argument.
    ''' </summary>
    Sub Write(ByVal itemTag As String, ByVal value As cModelBase)
    Sub Write(Of T As cModelBase)(ByVal itemTag As String, ByVal value As List(Of T))
    ''' <summary>
    ''' value is typed as the interface, so a structure passed here is boxed.
    ''' </summary>
    Sub WriteStr(ByVal itemTag As String, ByVal value As IFileIO)
    Sub WriteStr(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByVal value() As T)
    ''' <summary>
    ''' count limits how many elements are written; the reading overload hands the count back.
    ''' </summary>
    Sub WriteStr(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByVal value() As T, ByVal count As Integer)
    Sub WriteStr2(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByVal value(,) As T)
    Sub WriteStr2(Of T As {Structure, IFileIO})(ByVal itemTag As String, ByVal value(,) As T, ByVal counti As Integer, ByVal countj As Integer)
    Sub WriteUtilityObject(ByVal itemTag As String, ByVal value As cUtilityBase)
    Sub Write(ByVal itemTag As String, ByVal value As Type)
    Sub Write(ByVal itemTag As String, ByVal value As Font)
    Sub Write(ByVal itemTag As String, ByVal value As Color)
    Sub Write(ByVal itemTag As String, ByVal value() As Byte)
    Sub Write(ByVal itemTag As String, ByVal value As Nullable(Of Byte))
    Sub Write(ByVal itemTag As String, ByVal value() As Single)
    Sub Write(ByVal itemTag As String, ByVal value() As Short)
End Interface

''' <summary>A record (structure) that writes and reads itself through the streams.</summary>
Public Interface IFileIO
    ReadOnly Property ClassID As String
    ReadOnly Property CanSkip As Boolean
    ''' <summary>
    ''' WriteSelf and ReadSelf must handle the same fields in the same order, because the binary
    ''' stream keeps no tags to match them up.
    ''' </summary>
    Sub WriteSelf(ByVal stream As IStreamWrite)
    Sub ReadSelf(ByVal stream As IStreamRead)
    Sub Initialize()
End Interface

''' <summary>Untyped view of cModelBaseCollection(Of T).</summary>
Public Interface IBaseCollection
    Inherits IEnumerable
    Function Clone() As cModelBase
    Sub Initialize()
    Sub InitializeFrom(ByVal value As cModelBase)
    ''' <summary>
    ''' The two default Item overloads differ by parameter type: an Integer argument gets the
    ''' object, a cModelBase argument gets its index.
    ''' </summary>
    Default Property Item(ByVal n As Integer) As cModelBase
    ''' <summary>Index of obj in the collection, -1 when absent.</summary>
    Default ReadOnly Property Item(ByVal obj As cModelBase) As Integer
    Function Add(ByVal value As cModelBase) As Integer
    ''' <summary>
    ''' TryGet and TryGetAlive are paired with Count and CountAlive. The Alive forms tell live items
    ''' apart from all stored items.
    ''' </summary>
    Function TryGet(ByVal n As Integer) As cModelBase
    Function TryGetAlive(ByVal n As Integer) As cModelBase
    Sub CommonToNotify(ByVal args As cCommonToChangeArgs)
    Function ContainerOfType(Of K As cModelBase)() As K
    Function IsModelObject() As Boolean
    ReadOnly Property Count() As Integer
    ReadOnly Property CountAlive As Integer
    ReadOnly Property Model As cModel
    ReadOnly Property ItemType() As String
    ReadOnly Property Index(ByVal obj As cModelBase) As Integer
    Sub Clear()
    Sub Flip(ByVal index1 As Integer, ByVal index2 As Integer)
    ''' <summary>
    ''' The defaults Nothing and -1 leave the type filter and the skipped index unset.
    ''' </summary>
    Function GetAddFirstAlive(Optional ByVal mytype As Type = Nothing, Optional ByVal objectToSkip As Integer = -1) As Integer
    Function GetFirstAlive(Optional ByVal mytype As Type = Nothing, Optional ByVal objectToSkip As Integer = -1) As Integer
    Function InRangeAndAlive(ByVal index As Integer) As Boolean
    Function InRange(ByVal index As Integer) As Boolean
    Sub RaiseEvent_DeleteCollection(ByVal a As cModelBase)
    Function UserCanChangeItemWhenModelIsLocked() As Boolean
End Interface

''' <summary>Untyped view of cModelNamedCollection(Of T).</summary>
Public Interface INamedCollection
    Inherits IBaseCollection
    ''' <summary>
    ''' Shadows narrows the element type to cModelNamed. Code holding the IBaseCollection view still
    ''' gets cModelBase.
    ''' </summary>
    Default Shadows Property Item(ByVal n As Integer) As cModelNamed
    Default Shadows ReadOnly Property Item(ByVal obj As cModelBase) As Integer
    Overloads Function Add(ByVal value As cModelNamed, ByVal rootName As String) As Integer
    Function GetDefaultName() As String
    Function GetDefaultName(ByVal rootName As String) As String
    Sub CommonToAdd(ByVal commonTo As IObserver)
    Sub CommonToRemove(ByVal commonTo As IObserver)
    Function GetNameList() As String()
    Function GetIndex(ByVal name As String) As Integer
    ''' <summary>
    ''' Of the two-argument overloads, one takes an Integer and one a Boolean. A literal True or
    ''' False picks SkipMessage, and an index picks CurrentIndex.
    ''' </summary>
    Function IsDuplicateName(ByVal NewName As String) As Boolean
    Function IsDuplicateName(ByVal NewName As String, ByVal CurrentIndex As Integer) As Boolean
    Function IsDuplicateName(ByVal NewName As String, ByVal SkipMessage As Boolean) As Boolean
    Function IsDuplicateName(ByVal newName As String, ByVal currentIndex As Integer, ByVal skipMessage As Boolean) As Boolean
    ReadOnly Property IsImmutable(ByVal index As Integer) As Boolean
    ''' <summary>
    ''' The per-item forms take the item's index n together with the observer.
    ''' </summary>
    Sub CommonToAddItem(ByVal n As Integer, ByVal commonTo As IObserver)
    Sub CommonToRemoveItem(ByVal n As Integer, ByVal commonTo As IObserver)
    Function CommonToExistsItem(ByVal n As Integer, ByVal commonTo As IObserver) As Boolean
    Sub CommonToClear()
    Function OKToDelete(ByVal namedObject As cModelNamed) As Boolean
End Interface

''' <summary>An object told about changes of the model objects it observes (CommonTo lists).</summary>
Public Interface IObserver
    ReadOnly Property IsAlive As Boolean
    Function OkToObserveSubject() As Boolean
    Function ObserverInfo() As cMessageInfo
    Function OkToDeleteSubject() As Boolean
    ''' <summary>
    ''' changedObj is the observed object that changed; args carries the change description from
    ''' CommonToNotify.
    ''' </summary>
    Sub OnCommonToChange(ByVal changedObj As cModelBase, ByVal args As cCommonToChangeArgs)
    Sub CommonToUpdateRemoveAndAdd()
    Sub CommonToUpdateRemoveOnly()
    Sub CommonToUpdateAddOnly()
End Interface

''' <summary>
''' Mirrors part of IBaseCollection for cUtilityBase, but it is not enumerable and its Item is not
''' Default, so callers must write Item(n) explicitly.
''' </summary>
Public Interface IUtilityBaseCollection
    Function Clone() As cUtilityBase
    Sub Initialize()
    Sub InitializeFrom(ByVal value As cUtilityBase)
    Property Item(ByVal n As Integer) As cUtilityBase
    Function Add(ByVal value As cUtilityBase) As Integer
End Interface

''' <summary>
''' Does not inherit IUtilityBaseCollection, so an object typed this way exposes only Item.
''' </summary>
Public Interface IUtilityNamedCollection
    Property Item(ByVal n As Integer) As cUtilityNamed
End Interface

Public Interface IGeometricObjectCollection
    ReadOnly Property NumberOctRegions As Integer
    ''' <summary>
    ''' All four parameters are ByRef; the implementation fills the neighbour array, its count and
    ''' the two bound arrays.
    ''' </summary>
    Sub FindNeighbors(ByRef neighbor() As Integer, ByRef nneighbors As Integer, ByRef Emax() As Double, ByRef Emin() As Double)
End Interface

Public Interface IDesignValue
    ''' <summary>
    ''' Every value property is Object, so callers must convert to the concrete type themselves.
    ''' </summary>
    Property SpecifiedValue As Object
    Property OriginalValue As Object
    Property ProgramDeterminedValue As Object
    Property Varies As Boolean
    Property AllowVaries As Boolean
    Property ProgramDeterminedValueVaries As Boolean
    Function IsValueChanged() As Boolean
    Sub SetOriginalFromSpecified()
End Interface

''' <summary>
''' Has no members and only marks a type as a view.
''' </summary>
Public Interface IView
End Interface

Public Interface IViewCollection
    Inherits IView
End Interface

Public Interface IPresenter
    Property Model As cObjectModel
    Function GetModel() As cObjectModel
    ''' <summary>
    ''' doPartial defaults to False when callers pass nothing.
    ''' </summary>
    Sub Display(Optional ByVal doPartial As Boolean = False)
    ''' <summary>
    ''' The sender and EventArgs signature lets it be attached with AddHandler to any standard
    ''' EventHandler event.
    ''' </summary>
    Sub ActionHandler(ByVal sender As Object, ByVal e As EventArgs)
End Interface

Public Interface IPresenterCollection
    Inherits IPresenter
    ''' <summary>
    ''' Read-only; the presenter exposes its collection through the named, untyped view.
    ''' </summary>
    ReadOnly Property Collection As INamedCollection
    Function IsMainCategory(ByVal category As String) As Boolean
End Interface

Public Interface IActionContainer
    Property Action As cAction
End Interface

Public Interface IPropGrid
    ''' <summary>
    ''' Matches PropertyGrid.PropertyValueChanged, so it can be attached to that event directly.
    ''' </summary>
    Sub PropertyValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
End Interface
