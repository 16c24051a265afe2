' Abstract base for model items that carry a name, a report sequence number and selection flags,
' and that keep a list of observers ("common to" objects) that are told about changes to the item.
' Changes reach the observers through CommonToNotify, then go on to the container. While
' notification is suspended they are queued in order and replayed on resume. Setting Container
' caches the nearest IUpdate ancestor, which is consulted on every rename. Clearing Alive, through
' Delete or directly, first asks the owning INamedCollection through OKToDelete. ReadSelf and
' WriteSelf persist only the version, base data, name and n; observer and selection state is
' rebuilt fresh on read.
Option Compare Text

Public MustInherit Class cModelNamed
    Inherits cModelBase


#Region "Methods_New"
    Public Sub New()
        ' Runs Initialize at once; a derived class that must set its own fields first can call the
        ' Boolean overload with False and call Initialize itself.
        MyClass.New(True)
    End Sub
    Public Sub New(DoInitialize As Boolean)
        MyBase.New(False)
        If (DoInitialize) Then
            Call Initialize()
        End If
    End Sub

    ''' <summary>
    ''' The lists are taken through Clone while the notify flag is copied as a value. Any value that
    ''' is Nothing or not a cModelNamed falls through to the defaults.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)

        Dim MakeDefaults As Boolean = True

        If (value IsNot Nothing) Then
            Dim castValue As cModelNamed = TryCast(value, cModelNamed)
            If (castValue IsNot Nothing) Then
                MakeDefaults = False
                With castValue
                    m_Name = .m_Name
                    m_n = .m_n
                    m_Selected = .m_Selected
                    m_PreviousSelection = .m_PreviousSelection
                    m_CommonToList = .m_CommonToList.Clone()
                    m_CommonToNotify = .m_CommonToNotify
                    m_CommonToDirtyList = .m_CommonToDirtyList.Clone()
                End With
            End If
        End If

        If (MakeDefaults) Then
            ' A reset to default keeps the name, the observer list, the notify flag and the queued
            ' changes, and only clears n and the selection flags.
            If Not m_InitalizeIsForResetToDefault Then m_Name = ""
            ' -1 marks an item with no sequence number assigned yet.
            m_n = -1
            m_Selected = False
            m_PreviousSelection = False
            If Not m_InitalizeIsForResetToDefault Then
                m_CommonToList = New cCommonToList()
                m_CommonToNotify = True
                m_CommonToDirtyList = New cCommonToChangeArgsList()
            End If
        End If
    End Sub

    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub
#End Region


#Region "Methods"


    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(False)> _
    Public Overrides Property Alive As Boolean
        Get
            Return MyBase.Alive
        End Get
        Set(ByVal value As Boolean)
            ' Setting True always goes through. Setting False goes through only when OKToDelete
            ' agrees, and observers and the container get a kill notice before the flag changes. A
            ' refused kill is silently ignored, so callers must read Alive back.
            If value Then
                MyBase.Alive = value
            ElseIf (OKToDelete()) Then
                CommonToNotify(New cCommonToChangeArgsKill())
                MyBase.Alive = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each nested attribute class reports cModelNamed as its MyType, tying the attribute to this
    ''' class rather than to the base.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.new(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cModelNamed)
            End Get
        End Property
    End Class

    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cModelNamed)
            End Get
        End Property
    End Class


    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Public Sub New(ByVal DisplayText As String)
            MyBase.new(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cModelNamed)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The Name property uses this with RepeatFieldAtTableBreaks True, so the name is repeated when
    ''' a user table breaks.
    ''' </summary>
    Public Class cUserTableAttribute : Inherits cUserTableAttributeBase

        Public Sub New(ByVal DefaultUserFieldName As String, _
                       ByVal ShowField As Boolean, _
                       Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.new(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cModelNamed)
            End Get
        End Property
    End Class

    ''' <summary>Prevent unit conversions on the name (it is text, not length/number/etc)</summary>
    <cDisplayName("Name")> _
    <cDescription("Item name")> _
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0.0)> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <cDisplay("Name", eDisplay.Text, eDisplayGeometry.None, 0, eDisplaySymbolLocation.Points)> _
    <cUserTable("Name", True, True)> _
    <cCategory(cModelNamed.CategoryName)>
    Public Overridable Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            ' The nearest IUpdate ancestor is told before the field changes and gets the name
            ' ByRef, so it may alter the value that is then stored. With no such ancestor the
            ' value is stored as given.
            If (m_IUpdate IsNot Nothing) Then
                Call m_IUpdate.UpdateName(Me, value)
            End If
            m_Name = value
        End Set
    End Property
    ''' <summary>
    ''' Follows the System.ComponentModel ShouldSerialize pattern, so designer serialization never
    ''' persists Name; WriteSelf stores it instead.
    ''' </summary>
    Private Function ShouldSerializeName() As Boolean
        Return False
    End Function

    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property Selected() As Boolean
        Get
            ' Both read and write are masked by Alive, so a dead item always reports unselected. A
            ' flag set before the kill reads False afterwards without being cleared.
            Return m_Selected And Alive
        End Get
        Set(ByVal value As Boolean)
            m_Selected = value And Alive
        End Set
    End Property

    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property PreviousSelection() As Boolean
        Get
            ' Unlike Selected, this flag is not masked by Alive.
            Return m_PreviousSelection
        End Get
            Set(ByVal value As Boolean)
                m_PreviousSelection = value
            End Set
    End Property


    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property n() As Integer
        Get
            Return m_n
        End Get
        Set(ByVal value As Integer)
            m_n = value
        End Set
    End Property

    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property RootName() As String
        Get
            ' Returns an empty string here; derived classes may override it.
            Return ""
        End Get
    End Property

    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(False)> _
    <cOutsideReference()> _
    Public Overrides Property Container As cModelBase
        Get
            Return MyBase.Container
        End Get
        Set(ByVal value As cModelBase)
            ' Walks up from the new container and keeps the first one implementing IUpdate, so the
            ' nearest ancestor wins. For example, if an item's collection does not implement
            ' IUpdate but the collection's container does, that outer container is used. A Nothing
            ' container leaves m_IUpdate as Nothing.
            MyBase.Container = value
            Dim currentContainer As cModelBase = value
            m_IUpdate = Nothing
            While (currentContainer IsNot Nothing)
                If (TypeOf currentContainer Is IUpdate) Then
                    m_IUpdate = CType(currentContainer, IUpdate)
                    Exit While
                End If
                currentContainer = currentContainer.Container
            End While
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Protected ReadOnly Property CommonToList() As cCommonToList
        Get
            Return m_CommonToList
        End Get
    End Property


    Public Overrides Sub Delete(Optional ByVal undoArgs As cUndo.cArgs = Nothing)
        MyBase.Delete(undoArgs)

        ' After the base delete, the nearest IBaseCollection container raises its delete event for
        ' this item.
        Dim cOrder As IBaseCollection = ContainerOfTypeCollection(Of IBaseCollection)()
        If (cOrder IsNot Nothing) Then
            cOrder.RaiseEvent_DeleteCollection(Me)
        End If

        ' With undo arguments, a cUndoKill for that collection and index goes into the current
        ' undo, and Alive is not cleared here. Without them, setting Alive False runs the
        ' OKToDelete check and the kill notice.
        If (undoArgs IsNot Nothing) Then
            Call Model.CurrentNewUndo.Add(New cUndoKill(undoArgs.Collection, undoArgs.Index))
        Else
            Alive = False
        End If
    End Sub

    Public Overrides Sub DeleteChildren(Optional ByVal undoArgs As cUndo.cArgs = Nothing)
        'that is handled in the collection
        MyBase.DeleteChildren(Nothing)
    End Sub

    Public Overrides Sub CommonToClear()
        m_CommonToList.Clear()
    End Sub
    ''' <summary>
    ''' Add, Remove and Exists all depend on the observer's OkToObserveSubject. An observer that
    ''' refuses is never added or removed, and Exists reports False for it.
    ''' </summary>
    Public Sub CommonToAdd(ByVal commonTo As IObserver)
        If (commonTo.OkToObserveSubject()) Then
            m_CommonToList.Add(commonTo)
        End If
    End Sub
    Public Sub CommonToRemove(ByVal commonTo As IObserver)
        If (commonTo.OkToObserveSubject()) Then
            m_CommonToList.Remove(commonTo)
        End If
    End Sub
    Public Function CommonToExists(ByVal commonTo As IObserver) As Boolean
        If (commonTo.OkToObserveSubject()) Then
            Return m_CommonToList.Exists(commonTo)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Find if I am common to a specific container type (real models are derived from it)
    ''' </summary>
    Protected Function CommonToTypeExists(Of T As cModelBase)() As Boolean
        Return m_CommonToList.TypeExists(Of T)()
    End Function


    Public Sub CommonToNotify(ByVal args As cCommonToChangeArgs)
        If (m_CommonToNotify) Then
            'find common to observers
            If (m_CommonToList.Count > 0) Then
                ' Observers are called over a copy of the list, so one that adds or removes itself
                ' during OnCommonToChange does not change the sequence being enumerated.
                Dim workList As New cCommonToList(m_CommonToList)
                For Each item As IObserver In workList
                    item.OnCommonToChange(Me, args)
                Next
                workList = Nothing
            End If
            ''''''''''situations where we need my parents too 
            ''''''''''panels send update requests to their containers
            If (Container IsNot Nothing) Then
                Container.OnContainedObjectChange(Me, args)
            End If
        Else 'keep track of the changes until notification is resumed
            ' While suspended, nothing reaches observers or the container; each args object is
            ' queued in order, duplicates included.
            If (m_CommonToDirtyList IsNot Nothing) Then
                m_CommonToDirtyList.Add(args)
            End If
        End If
    End Sub
    Public Overrides Sub CommonToSuspendNotify()
        ' Suspend does not nest: one resume undoes any number of suspends.
        m_CommonToNotify = False
    End Sub
    Public Overrides Sub CommonToResumeNotify()
        ' The flag is set before the replay so the replayed calls go out instead of being queued
        ' again into the list being enumerated. The list is cleared only after every queued args
        ' has been sent.
        m_CommonToNotify = True
        For Each dirty As cCommonToChangeArgs In m_CommonToDirtyList
            CommonToNotify(dirty)
        Next
        m_CommonToDirtyList.Clear()
    End Sub


    ''' <summary>
    ''' used for performance - we don't want to monitor if a lot of common tos are being removed
    ''' </summary>
    Public Function CommonToCount() As Integer
        Return m_CommonToList.Count
    End Function
    ''' <summary>
    ''' Counts only the observers whose OkToDeleteSubject is False, that is, those that would block
    ''' a delete; zero means none object.
    ''' </summary>
    Public Function CommonToCountForOkToDelete() As Integer
        Dim Count As Integer = 0
        For Each item As IObserver In m_CommonToList
            If (Not item.OkToDeleteSubject()) Then
                Count += 1
            End If
        Next
        Return Count
    End Function

    Public Function GetObserverInfo() As cMessageCollection
        ' Observers whose ObserverInfo is Nothing are skipped, so the result can hold fewer
        ' messages than there are observers, or none.
        Dim workList As cMessageCollection = New cMessageCollection()
        For Each item As IObserver In m_CommonToList
            Dim message As cMessageInfo = item.ObserverInfo()
            'some controls don't define info - they are expected to handle these situations
            If (message IsNot Nothing) Then
                workList.Add(CType(message, cMessage))
            End If
        Next
        Return workList
    End Function

    Public Overrides Function OKToDelete() As Boolean
        Dim ok As Boolean = True
        If ok Then
            ' With no INamedCollection container the answer is always True; otherwise the
            ' collection decides for this item.
            Dim collection As INamedCollection = ContainerOfTypeCollection(Of INamedCollection)()

            If collection IsNot Nothing Then
                ok = collection.OKToDelete(Me)
            End If
        End If
        Return ok
    End Function

    Protected Overrides Sub ReadSelf(stream As IStreamRead)
        If (stream Is Nothing) Then
            Throw New cException(cException.eType.NullPointer)
        End If
        Dim ClassVersion As Integer
        With stream
            .ReadStart()
            ' The version is read first. A version above s_ClassVersion, or any version without
            ' its own branch (only 1 has one), throws UnknownVersion before anything else is read.
            .Read("s_ClassVersion", ClassVersion)
            If ClassVersion > s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf ClassVersion = 1 Then
                ' The read order (base, m_Name, m_n) must match the write order in WriteSelf.
                MyBase.ReadSelf(stream)
                .Read("m_Name", m_Name)
                .Read("m_n", m_n)
                ' Selection, observers, notify flag and queued changes are not in the stream. They
                ' are rebuilt empty, so reading replaces any observer list the item already had.
                m_Selected = False
                m_PreviousSelection = False
                m_CommonToList = New cCommonToList()
                m_CommonToNotify = True
                m_CommonToDirtyList = New cCommonToChangeArgsList()
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    Protected Overrides Sub WriteSelf(stream As IStreamWrite)
        If (stream Is Nothing) Then
            Throw New cException(cException.eType.NullPointer)
        End If
        With stream
            ' The runtime type name is passed in, so a derived class writes its own name here. The
            ' version goes first so that ReadSelf can check it before the fields.
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)
            .Write("m_Name", m_Name)
            .Write("m_n", m_n)
            .WriteEnd()
        End With
    End Sub

    ''' <summary>
    ''' For a collection that owns objects which own objects
    '''  c.SWC container owns Panel objects
    ''' returns true if the item being renamed is in name conflict and an item has already been cloned
    ''' </summary>
    ''' <param name="UndoGroupDelegate">supplies the undo group that receives the modification</param>
    ''' <param name="destObjectName">the newname of the child to be checked</param>
    ''' <param name="myDataObjectSubCollectionPropertyName">c.pCollectionList.PanelCollection</param>
    ''' <param name="oldSubObject">the object to be renamed that is in myDataObjectSubCollectionPropertyName</param>
    Public Function CheckIfSubCollectionItemToBeSwapped(ByVal destObjectName As String, _
                                                        ByVal UndoGroupDelegate As Func(Of cUndoGroup), _
                                                        ByVal myDataObjectSubCollectionPropertyName As String, _
                                                        ByVal oldSubObject As cModelBase, _
                                                        ByRef newSubObject As cModelBase) As Boolean
        ' StrComp follows Option Compare Text, so the check ignores case. Renaming "Pump" to
        ' "PUMP" returns False with nothing cloned or moved.
        If (StrComp(destObjectName, Name) <> 0) Then
            ' newSubObject is set whenever the names differ, even when no destination is found and
            ' False is returned, so callers must rely on the return value.
            newSubObject = oldSubObject.Clone()
            If (newSubObject Is Nothing) Then
                Return False
            End If
            Dim myCollection As INamedCollection = ContainerOfTypeCollection(Of INamedCollection)()
            If (myCollection IsNot Nothing) Then
                ' destObjectName is looked up among this item's siblings. -1 means no sibling has
                ' that name, and the sub-object stays where it is.
                Dim entryIndex As Integer = myCollection.GetIndex(destObjectName)
                If (entryIndex > -1) Then
                    Dim myDataObject As cModelNamed = myCollection(entryIndex)
                    If (myDataObject IsNot Nothing) Then
                        If (UndoGroupDelegate IsNot Nothing) Then
                            ' The undo snapshot of the destination is taken before its
                            ' sub-collection changes, so undo restores the destination as it was.
                            UndoGroupDelegate.Invoke.Add(New cUndoModified(myCollection, entryIndex, myDataObject.Clone()))
                        End If
                        Dim subCollection As IBaseCollection
                        ' The sub-collection is looked up by reflection on the destination's
                        ' runtime type. The named property must be public and return an
                        ' IBaseCollection.
                        Dim pi As System.Reflection.PropertyInfo = myDataObject.GetType().GetProperty(myDataObjectSubCollectionPropertyName)
                        subCollection = TryCast(pi.GetValue(myDataObject, New Object() {}), IBaseCollection)
                        ' The old child is killed only once its clone has a destination, so a rename
                        ' to no destination leaves it alive where it is.
                        oldSubObject.Alive = False
                        subCollection.Add(newSubObject)
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function


#Region "Override_Methods"
    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional setAttributesFor As cModelBase.eSetAttributesFor = cModelBase.eSetAttributesFor.PropertyGrid)
        MyBase.SetAttributes(PropertyName, setAttributesFor)
    End Sub
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        ' oldValue is not forwarded; the base always receives Nothing.
        MyBase.UpdateValues(PropertyName, Nothing)
    End Sub
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
        Dim result As Object = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
        Return result
    End Function
    Public Overrides Function ConvertFrom(PropertyName As String, Value As Object, ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As Type = Nothing) As Object
        Return MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
    End Function
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
    End Sub
#End Region

#End Region

#Region "Members"
    ''' <summary>
    ''' ReadSelf rejects any stream version above this, and also any version without a branch of its
    ''' own.
    ''' </summary>
    Const s_ClassVersion As Integer = 1
    Dim m_Name As String
    ''' <summary>
    ''' Written and read by WriteSelf and ReadSelf, and reset to -1 by a default initialization.
    ''' </summary>
    Dim m_n As Integer 'id for reports - sequence number as listed in the program (not stored) - not the array element

    Dim m_Selected As Boolean
    Dim m_PreviousSelection As Boolean
    Dim m_CommonToList As cCommonToList
    ''' <summary>
    ''' False between CommonToSuspendNotify and CommonToResumeNotify; CommonToNotify queues instead
    ''' of sending while it is False.
    ''' </summary>
    Dim m_CommonToNotify As Boolean
    ''' <summary>
    ''' Holds the args queued while suspended, replayed in order and cleared on resume.
    ''' </summary>
    Dim m_CommonToDirtyList As cCommonToChangeArgsList
    ''' <summary>
    ''' Set only by the Container setter, which clears it before searching; Name consults it on each
    ''' rename.
    ''' </summary>
    Dim m_IUpdate As IUpdate = Nothing
    Protected Const CategoryName As String = "Name\20"

    Public Interface IUpdate
        ''' <summary>
        ''' name is ByRef so that the implementer can change the name before the Name setter stores
        ''' it.
        ''' </summary>
        Sub UpdateName(item As cModelNamed, ByRef name As String)
    End Interface

#End Region


End Class
