' Keeps an ordered list of integer indices into an INamedCollection, such as a selection of items,
' without duplicates. Each index is kept in step with the collection's common-to links. Add,
' Remove and Clear change the list and register or unregister this object with the collection.
' OnCommonToChange reacts when a referenced item is killed or moves to a new index, recording undo
' first. The NamedCollection link must be set before Add, and only the indices are serialized.
Imports System.ComponentModel

''' <summary>
''' The sorter gives an empty sort order, since no properties are shown.
''' </summary>
<TypeConverter(GetType(cListOfInteger.PropertyNameSorter))> _
Public Class cListOfInteger
  Inherits cModelBase
  Implements IEnumerable

#Region "Public Functions"

  Public Sub New()
    Me.New(True)
  End Sub 'New
  Const s_ClassVersion As Int32 = 1

  Public Sub New(ByVal DoInitialize As Boolean)

    MyBase.New(False)

    If DoInitialize Then
      Me.Initialize()
    End If 'DoInitialize 

  End Sub 'New

  ''' <summary>
  ''' Copy constructor: the new object gets its own list of the same indices but shares the source's
  ''' named collection.
  ''' </summary>
  Public Sub New(ByVal value As cListOfInteger)
    MyBase.New(False)
    Me.InitializeMeFrom(value)
    Me.SetContainers()
    Me.CommonToUpdate()
  End Sub 'New

  Public Overrides Function Clone() As cModelBase
    Return New cListOfInteger(Me)
  End Function 'Clone

  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)
    Dim DoDefaultInitialize As Boolean = True
    If value IsNot Nothing Then
      Dim ObjectToCopy As cListOfInteger = TryCast(value, cListOfInteger)
      If ObjectToCopy IsNot Nothing Then
        DoDefaultInitialize = False
        ' Copies the list so changes to the clone do not reach the source.
        m_Items = New List(Of Integer)(ObjectToCopy.m_Items)
        m_NamedCollection = ObjectToCopy.m_NamedCollection
      End If 'ObjectToCopy IsNot Nothing 
    End If 'value IsNot Nothing.

    'Do default initialization
    If DoDefaultInitialize Then

      'Set defaults
      m_Items = New List(Of Integer)
      ' A reset to defaults keeps the existing collection link, and only a fresh initialization
      ' clears it.
      If Not m_InitalizeIsForResetToDefault Then m_NamedCollection = Nothing
    End If 'DoDefaultInitialize
  End Sub 'InitializeMeFrom

  Protected Overrides Sub SetContainers()

    MyBase.SetContainers()

  End Sub 'SetContainers

  Protected Overrides Sub FillRequiredItems()

    MyBase.FillRequiredItems()

  End Sub 'FillRequiredItems

#End Region 'Public Functions

#Region " --- Class Traits --- "

  <Browsable(False)> _
  Public ReadOnly Property Count() As Int32
    Get
      Return m_Items.Count
    End Get
  End Property 'Count

  <Browsable(False)> _
  Default Public ReadOnly Property Item(ByVal index As Integer) As Integer
    Get
      ' Valid indices run from 0 to Count-1. With Count 3, index 3 or -1 throws the custom
      ' exception.
      If (index < 0) Or (index > m_Items.Count - 1) Then
        Throw New cException(cException.eType.Custom, "Illegal index, it is either negative or it exceeds the upper bound of the list")
      End If 'index is outside of range
      Return m_Items(index)
    End Get
  End Property 'Item

  ''' <summary>
  ''' Can be set only once: assigning while a collection is already present throws, even if it is
  ''' the same collection.
  ''' </summary>
  <Browsable(False)> _
  Public Property NamedCollection() As INamedCollection
    Get
      Return m_NamedCollection
    End Get
    Set(ByVal value As INamedCollection)
      If m_NamedCollection IsNot Nothing Then
        Throw New cException(cException.eType.Custom, "Named collection has already been set")
      End If 'm_NamedCollection IsNot Nothing
      m_NamedCollection = value
    End Set
  End Property 'NamedCollection

  Protected m_NamedCollection As INamedCollection = Nothing

  ''' <summary>
  ''' Returns the internal list itself, so changes made through it skip Add's checks and common-to
  ''' registration.
  ''' </summary>
  <Browsable(False)> _
  Public ReadOnly Property Items() As List(Of Integer)
    Get
      Return m_Items
    End Get
  End Property 'Items

#End Region 'Class Traits

#Region "ToDiskFileHelper"


  ''' <summary>
  ''' Only version 1 is accepted. Base data is read before m_Items, in the order WriteSelf writes
  ''' them. The named collection is not part of the stream.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)

    If stream Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If 'IsNothing(stream)

    Dim ClassVersion As Int32
    With stream
      .ReadStart()

      .Read("s_ClassVersion", ClassVersion)

      If (ClassVersion <= 0) OrElse (ClassVersion > s_ClassVersion) Then
        Throw New cException(cException.eType.UnknownVersion)
      End If 'ClassVersion <= 0 OrElse ClassVersion > Version

      If ClassVersion <= 1 Then

        MyBase.ReadSelf(stream)
        .Read("m_Items", m_Items)

      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If 'ClassVersion <= 1

      .ReadEnd()
    End With 'stream

  End Sub 'ReadSelf

  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)

    If stream Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If 'stream Is Nothing

    With stream
      .WriteStart(Me.GetType.ToString)

      .Write("s_ClassVersion", s_ClassVersion)

      MyBase.WriteSelf(stream)
      .Write("m_Items", m_Items)

      .WriteEnd()
    End With 'stream

  End Sub 'WriteSelf

#End Region 'ToDiskFileHelper

  ''' <summary>
  ''' Requires NamedCollection. The index is ignored when it is already present or when the
  ''' collection reports it out of range or not alive. Only a newly added index is registered as a
  ''' common-to link.
  ''' </summary>
  Public Sub Add(ByVal objectIndex As Integer)

    If m_NamedCollection Is Nothing Then
      Throw New cException(cException.eType.NullPointer, "Named collection has not been initialized")
    End If 'm_NamedCollection Is Nothing
    If Not m_Items.Contains(objectIndex) Then
      If m_NamedCollection.InRangeAndAlive(objectIndex) Then
        m_Items.Add(objectIndex)
        CommonToObjectAdd(objectIndex)
      End If 'm_NamedCollection.InRangeAndAlive
    End If 'Not m_Items.Contains

  End Sub 'Add

  ''' <summary>
  ''' Unregisters the link even when the index was not in the list.
  ''' </summary>
  Public Sub Remove(ByVal objectIndex As Integer)
    m_Items.Remove(objectIndex)
    CommonToObjectRemove(objectIndex)
  End Sub 'Remove

  ''' <summary>
  ''' Unregisters every index while the list is still intact, then empties it. Clearing first would
  ''' leave links behind, and removing inside the loop would break the enumeration.
  ''' </summary>
  Public Sub Clear()

    For Each objectIndex In m_Items
      CommonToObjectRemove(objectIndex)
    Next 'objectIndex 
    m_Items.Clear()

  End Sub 'Clear

  Protected m_Items As List(Of Integer)

  Public Overrides Sub CheckSelf()

    MyBase.CheckSelf()

  End Sub 'CheckSelf

#Region "Common Tos"

  ''' <summary>
  ''' A kill removes the dead item's index through Remove, so its link is dropped too, unless the
  ''' action is NoAction. An index change swaps OldIndex for NewIndex and appends it at the end: {3,
  ''' 7} with 3 moving to 5 becomes {7, 5}. Both cases record an about-to-modify undo entry for the
  ''' owning element before changing the list. Any other args type throws.
  ''' </summary>
  Public Overrides Sub OnCommonToChange(changedObj As cModelBase, args As cCommonToChangeArgs)

    'Notes:
    '1) This is only called for selected items. 
    '2) objects that are added are not called until a commonToUpdate is called

    If Not Me.HasModel Then Return
    If changedObj Is Nothing Then Return
    If args Is Nothing Then Return
    Dim undoArgs As cUndo.cArgs = GetUndoArgs()

    If TypeOf args Is cCommonToChangeArgsKill Then 'the item get permenatly killed
      Select Case Me.OnCommonToChangeActionForKill
        Case eOnCommonToChangeActionForKill.NoAction

        Case eOnCommonToChangeActionForKill.Fix, eOnCommonToChangeActionForKill.Kill
          ' The collection's indexer maps the changed object back to its integer index.
          Dim objectIndex As Integer = Me.m_NamedCollection(changedObj)
          If undoArgs IsNot Nothing Then Model.CurrentNewUndo.Add(New cUndoAboutToModify(undoArgs.Collection, undoArgs.Index))
          Me.Remove(objectIndex)
      End Select

    ElseIf TypeOf args Is cCommonToChangeArgsChangeIndex Then
      Dim theChangeIndexArgs As cCommonToChangeArgsChangeIndex = DirectCast(args, cCommonToChangeArgsChangeIndex)
      If undoArgs IsNot Nothing Then Model.CurrentNewUndo.Add(New cUndoAboutToModify(undoArgs.Collection, undoArgs.Index))
      Me.m_Items.Remove(theChangeIndexArgs.OldIndex)
      ' The new index is appended directly, without Add's range check or common-to registration.
      Me.m_Items.Add(theChangeIndexArgs.NewIndex)
    Else
      Throw New cException(cException.eType.UnknownCommonToChangeArgs)
    End If 'TypeOf args Is cCommonToChangeArgsKill  

  End Sub 'OnCommonToChange


  ''' <summary>
  ''' Does nothing unless CommonToIsUpdateRemoveOrAdd. If CommonToIsUpdateRemoveAndAdd is set, it
  ''' adds only links that do not yet exist. Otherwise it drops and re-adds the link for every
  ''' index.
  ''' </summary>
  Public Overrides Sub CommonToUpdate()

    If Not CommonToIsUpdateRemoveOrAdd Then Return
    For Each objectIndex In m_Items
      If CommonToIsUpdateRemoveAndAdd Then
        If Not Me.CommonToObjectExists(objectIndex) Then
          Me.CommonToObjectAdd(objectIndex)
        End If
      Else
        Me.CommonToObjectRemove(objectIndex)
        Me.CommonToObjectAdd(objectIndex)
      End If
    Next objectIndex

  End Sub 'CommonToUpdate


  ''' <summary>
  ''' The undo target is the nearest cModelNamed container and its index in its own collection, not
  ''' this list. The result is Nothing when undo is off or either container is missing.
  ''' </summary>
  Protected Overridable Function GetUndoArgs() As cUndo.cArgs

    Dim theElement As cModelNamed = Nothing
    Dim theCollection As INamedCollection = Nothing
    theCollection = Nothing

    Dim myUndoArgs As cUndo.cArgs = Nothing
    If Me.Model.ForgetUndo Then Return myUndoArgs

    theElement = Me.ContainerOfType(Of cModelNamed)()
    If theElement Is Nothing Then Return myUndoArgs

    theCollection = Me.ContainerOfTypeCollection(Of INamedCollection)
    If theCollection Is Nothing Then Return myUndoArgs

    myUndoArgs = New cUndo.cArgs(theCollection, theCollection(theElement), theElement, Nothing)

    Return myUndoArgs

  End Function 'GetUndoArgs


  'Take care of handling the commonTos
  Private Sub CommonToObjectAdd(ByVal objectIndex As Integer)

    ' Registration happens only while CommonToIsUpdateAdd is set; the same pattern guards removal
    ' below.
    If Me.CommonToIsUpdateAdd Then
      m_NamedCollection.CommonToAddItem(objectIndex, Me)
    End If 'common to 

  End Sub 'CommonToObjectAdd

  Private Sub CommonToObjectRemove(ByVal objectIndex As Integer)

    If Me.CommonToIsUpdateRemove Then
      m_NamedCollection.CommonToRemoveItem(objectIndex, Me)
    End If 'common to 

  End Sub 'CommonToObjectRemove


  Private Function CommonToObjectExists(ByVal objectIndex As Integer) As Boolean

    Return m_NamedCollection.CommonToExistsItem(objectIndex, Me)

  End Function 'CommonToObjectExists


#End Region 'Common Tos


#Region "IEnumerator"

  ''' <summary>
  ''' Enumerates the internal list directly, so changing the list during a For Each throws, as List
  ''' enumerators do.
  ''' </summary>
  Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return m_Items.GetEnumerator
  End Function 'GetEnumerator


#End Region 'IEnumerator


#Region "Display Functions"


  Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
    MyBase.SetAttributes(PropertyName, setAttributesFor)
  End Sub 'SetAttributes


  Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
    ' Discards the caller's oldValue and passes Nothing to the base.
    MyBase.UpdateValues(PropertyName, Nothing)

  End Sub 'UpdateValues


  Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = 0) As Object

    Return MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)

  End Function 'ConvertTo


  Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = 0, Optional ByVal MyEnumType As Type = Nothing) As Object

    Return MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)

  End Function 'ConvertFrom


  Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)

    MyBase.GetDescriptionList( _
      PropertyName, _
      DescriptionList, _
      SortType)

  End Sub 'GetDescriptionList


  Public Class PropertyNameSorter
    Inherits cPropertyNameSorterBase
    Public Sub New()
      ' An empty order, because this class exposes no properties in the grid.
      Me.SortOrder = New String() {}
    End Sub 'New
  End Class 'PropertyNameSorter

  Public Class cDescriptionAttribute
    Inherits cDescriptionAttributeBase
    Public Sub New(ByVal Description As String)
      MyBase.New(Description)
    End Sub 'New
    Protected Overrides ReadOnly Property MyType As Type
      Get
        Return GetType(cListOfInteger)
      End Get
    End Property 'MyType
  End Class 'cDescriptionAttribute

  Public Class cCategoryAttribute
    Inherits cCategoryAttributeBase
    Public Sub New(ByVal CategoryData As String)
      MyBase.New(CategoryData)
    End Sub 'New
    Protected Overrides ReadOnly Property MyType As Type
      Get
        Return GetType(cListOfInteger)
      End Get
    End Property 'MyType
  End Class ' cCategoryAttribute

  Public Class cDisplayNameAttribute
    Inherits cDisplayNameAttributeBase
    Public Sub New(ByVal DisplayText As String)
      MyBase.New(DisplayText)
    End Sub 'New
    Protected Overrides ReadOnly Property MyType As Type
      Get
        Return GetType(cListOfInteger)
      End Get
    End Property 'MyType
  End Class 'cDisplayNameAttribute

  Public Class cUserTableAttribute
    Inherits cUserTableAttributeBase
    Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
      MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
    End Sub 'New
    Protected Overrides ReadOnly Property MyType As Type
      Get
        Return GetType(cListOfInteger)
      End Get
    End Property 'MyType
  End Class 'cUserTableAttribute

#End Region 'Display Functions

End Class 'cListOfInteger
