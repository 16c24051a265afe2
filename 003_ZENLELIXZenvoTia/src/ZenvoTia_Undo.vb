Option Explicit On
Option Strict On

''' <summary>
''' Undo capabilities for SAPFire V15.0
''' </summary>
''' <remarks></remarks>
''' 
Public Class cUndoer
  ''' <summary>
  ''' The undo stack's top holds the most recent group. The redo stack holds groups taken off by
  ''' Undo, with the most recently undone group on top.
  ''' </summary>
  Private m_UndoStack As Stack(Of cUndoGroup)
  Private m_RedoStack As Stack(Of cUndoGroup)
  ''' <summary>
  ''' We must make sure that the current undo has been completed
  ''' before starting a new undo operation. If not the code
  ''' is probaby not properly built ie the undo is started and
  ''' than the forms model changing functions are called.
  ''' 
  ''' That is not right because the undo should start after the actual
  ''' changes are finished
  ''' </summary>
  ''' <remarks></remarks>
  Private m_StartNextUndoCompleted As Boolean
  Public Sub New()
    MyBase.New()
    m_UndoStack = New Stack(Of cUndoGroup)
    m_RedoStack = New Stack(Of cUndoGroup)
    ' Starts True, so CompleteStartNextUndo does nothing until a group has been started.
    m_StartNextUndoCompleted = True
  End Sub

  Public ReadOnly Property UndoStackCount() As Integer
    Get
      Return m_UndoStack.Count
    End Get
  End Property

  ''' <summary>
  ''' This is the group most recently started or redone. It is Nothing when the undo stack is
  ''' empty.
  ''' </summary>
  Public ReadOnly Property CurrentNewUndo() As cUndoGroup
    Get
      If m_UndoStack.Count > 0 Then
        Return m_UndoStack.Peek()
      End If
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' An undo pushed onto the undo stack is actually going to perform
  ''' the undo arguement is now onto the undo stack 
  ''' </summary>
  ''' <param name="oneUndoGroup"></param>
  ''' <remarks></remarks>
  Public Function StartNextUndo(ByVal oneUndoGroup As cUndoGroup) As cUndoGroup
    ' The group is pushed at once, before it holds any entry. The redo stack is kept until the
    ' group receives its first entry (see CompleteStartNextUndo).
    If oneUndoGroup Is Nothing Then
      Dim ex = New cException(cException.eType.NullPointer)
      Throw ex
    End If
    ' Set so that the group's Add and Combine can call back CompleteStartNextUndo.
    oneUndoGroup.Undoer = Me
    m_UndoStack.Push(oneUndoGroup)
    m_StartNextUndoCompleted = False
    Return oneUndoGroup
  End Function

  Public Function StartNextUndo(ByVal name As String) As cUndoGroup
    ' This overload always makes a model group, so only undos of model objects can be added to
    ' it.
    Dim oneUndoGroup As cUndoGroup = New cUndoGroupModel(name)
    Return StartNextUndo(oneUndoGroup)
  End Function

  Public Sub CompleteStartNextUndo()
    ' Redo history is cleared once per started group, the first time that group holds an entry.
    ' A group that is started and left empty never discards the redo history.
    If m_StartNextUndoCompleted = False Then
      m_RedoStack.Clear()
      m_StartNextUndoCompleted = True
    End If
  End Sub

  ''' <summary>
  ''' Reapplies the most recently undone group and puts it back on the undo stack so it can be
  ''' undone again. Does nothing when the redo stack is empty.
  ''' </summary>
  Public Sub Redo()
    If m_RedoStack.Count > 0 Then
      Dim oneUndoGroup As cUndoGroup = m_RedoStack.Pop()
      oneUndoGroup.Redo()
      m_UndoStack.Push(oneUndoGroup)
    End If
  End Sub

  Public Sub Undo()
    ' An empty group on top is discarded instead of undone, and that counts as the whole call.
    ' Example: with stack [A, empty B], the first Undo only removes B and the second undoes A.
    If RemoveCurrentUndoIfEmpty() = False AndAlso m_UndoStack.Count > 0 Then
      Dim oneUndoGroup As cUndoGroup = m_UndoStack.Pop()
      oneUndoGroup.Undo()
      m_RedoStack.Push(oneUndoGroup)
    End If
  End Sub

  ''' <summary>
  ''' Reverses the top group but does not push it onto the redo stack, so it cannot be redone.
  ''' Returns the new top group, or Nothing.
  ''' </summary>
  Public Function UndoForm() As cUndoGroup
    If RemoveCurrentUndoIfEmpty() = False AndAlso m_UndoStack.Count > 0 Then
      Dim oneUndoGroup As cUndoGroup = m_UndoStack.Pop()
      oneUndoGroup.Undo()
    End If
    Return CurrentNewUndo
  End Function


  ''' <summary>
  ''' The started-but-not-completed flag is left as it is.
  ''' </summary>
  Public Sub KillUndo()
    m_UndoStack.Clear()
    m_RedoStack.Clear()
  End Sub

  Public Function CanUndo(ByRef name As String) As Boolean
    ' The & marks the menu access key. Example: a top group named "Move" gives "&Undo Move".
    ' With an empty stack the caption is just "&Undo" and the result is False.
    If m_UndoStack.Count > 0 Then
      name = "&Undo" & Space(1) & LastUndoText()
      Return True
    Else
      name = "&Undo"
      Return False
    End If
  End Function

  Public Function CanUndo(ByRef names As List(Of String)) As Boolean
    names = New List(Of String)()
    ' Stack enumeration runs top to bottom, so names are listed from most recent to oldest.
    For Each undoGroup As cUndoGroup In m_UndoStack
      names.Add(undoGroup.Name)
    Next
    Return names.Count > 0
  End Function


  Public Function CanRedo(ByRef name As String) As Boolean
    ' Same caption rule as CanUndo. Example: "&Redo Move".
    If m_RedoStack.Count > 0 Then
      name = "&Redo" & Space(1) & LastRedoText()
      Return True
    Else
      name = "&Redo"
      Return False
    End If
  End Function

  Public Function CanRedo(ByRef names As List(Of String)) As Boolean
    names = New List(Of String)()
    For Each undoGroup As cUndoGroup In m_RedoStack
      names.Add(undoGroup.Name)
    Next
    Return names.Count > 0
  End Function
  ''' <summary>
  ''' This should only be used for reversing the effects of a failed undo
  ''' into the model. This occurs when a previous undo failed, the undo code
  ''' is reversed, and the problem is not escalated
  ''' </summary>
  ''' <remarks></remarks>
  Public Function RemoveCurrentUndo() As Boolean
    ' Drops the top group without calling its Undo, so its changes stay applied. The redo stack
    ' is not touched.
    If m_UndoStack.Count > 0 Then
      Dim oneUndoGroup As cUndoGroup = m_UndoStack.Pop()
      Return True
    End If
    Return False
  End Function

  Public Function RemoveCurrentUndoIfEmpty() As Boolean
    ' Only the top group is checked. Empty groups further down stay on the stack.
    If m_UndoStack.Count > 0 Then
      Dim oneUndoGroup As cUndoGroup = m_UndoStack.Peek()
      If oneUndoGroup.Count = 0 Then
        m_UndoStack.Pop()
        Return True
      End If
    End If
    Return False
  End Function

  Public Function RemoveUndo(ByVal oneUndoGroup As cUndoGroup) As Boolean
    Dim foundUndoGroup As Boolean = False
    For Each undoGroupItem As cUndoGroup In m_UndoStack
      ' Matched by reference, not by CompareTo.
      If ReferenceEquals(undoGroupItem, oneUndoGroup) = True Then
        foundUndoGroup = True
        Exit For
      End If
    Next


    If foundUndoGroup = True Then
      Dim updatedUndoStack As Stack(Of cUndoGroup) = New Stack(Of cUndoGroup)()
      ' Enumeration yields the top first, so reversing feeds the rebuild from the bottom and the
      ' pushes restore the original order. Example: top-to-bottom C,B,A is reversed to A,B,C;
      ' removing B pushes A then C, leaving C on top.
      For Each undoGroupItem In m_UndoStack.Reverse()
        If ReferenceEquals(undoGroupItem, oneUndoGroup) = False Then
          updatedUndoStack.Push(undoGroupItem)
        End If
      Next
      m_UndoStack = updatedUndoStack
      Return True
    End If

    Return False
  End Function

  Public Function LastUndoText() As String
    If m_UndoStack.Count > 0 Then
      Return m_UndoStack.Peek().Name
    End If
    Return ""
  End Function

  Public Function LastRedoText() As String
    If m_RedoStack.Count > 0 Then
      Return m_RedoStack.Peek().Name
    End If
    Return ""
  End Function
End Class

''' <summary>
''' Undo capabilities for SAPFire V15.0
''' </summary>
''' <remarks></remarks>
Public Class cUndoList : Inherits HashSet(Of cUndo)
  ''' <summary>
  ''' Undo list constructor
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()
    ' This is a set. An entry equal to one already present (under UndoComparerer) is not added,
    ' so the first undo recorded for an item wins and keeps that item's earliest state.
    MyBase.New(New UndoComparerer)
  End Sub

  Public Sub New(ByVal value As cUndoList)
    ' Uses the same comparer. The new set holds references to the same cUndo objects.
    MyBase.New(value, New UndoComparerer)
  End Sub

  ' Clone  
  ' Purpose: Makes a copy of the undo list and returns it
  ''' <summary>
  ''' Undo list clone
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function Clone() As cUndoList
    ' Shallow copy: the entries are shared with this list.
    Dim undos As New cUndoList(Me)
    Return undos
  End Function
  ' Exists
  ' Purpose: True iff the provided item is in the list
  ' Inputs: item
  ' Outputs: boolean
  ''' <summary>
  '''  True iff the provided item is in the list
  ''' </summary>
  ''' <param name="item"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function Exists(ByVal item As cUndo) As Boolean
    Return Contains(item)
  End Function

  ''' <summary>
  ''' Equality is delegated to cUndo.CompareTo and hashing to cUndo.GetHashCode. Both must agree
  ''' for duplicates to be detected.
  ''' </summary>
  Private Class UndoComparerer : Inherits EqualityComparer(Of cUndo)
    Private Shared _defaultComparer As IEqualityComparer(Of cUndo)

    Public Overloads Shared ReadOnly Property [Default] As IEqualityComparer(Of cUndo)
      Get
        If _defaultComparer Is Nothing Then
          _defaultComparer = New UndoComparerer
        End If
        Return _defaultComparer
      End Get
    End Property

    Public Overloads Overrides Function Equals(ByVal x As cUndo, ByVal y As cUndo) As Boolean
      Return x.CompareTo(y) = 0
    End Function

    Public Overloads Overrides Function GetHashCode(ByVal obj As cUndo) As Integer
      Return obj.GetHashCode()
    End Function
  End Class

End Class

''' <summary>
''' Holds at most one pending reset undo per index of the collection being edited, plus a snapshot
''' taken before the edit.
''' </summary>
Public Class cResetChanges

  Private m_BackupObject As cModelBase
  Private m_LocalUndoList As Dictionary(Of Integer, cUndo)
  Private m_CurrentUndoFlipCounter As Integer

  ''' <summary>
  ''' True while the item at index has a pending local undo.
  ''' </summary>
  Default ReadOnly Property IsChanged(ByVal index As Integer) As Boolean
    Get
      Return m_LocalUndoList.ContainsKey(index)
    End Get
  End Property

  Public Sub New()
    MyBase.New()
    m_BackupObject = Nothing
    m_LocalUndoList = New Dictionary(Of Integer, cUndo)
    m_CurrentUndoFlipCounter = 0
  End Sub


  Public Sub AboutToChange(ByVal original As cModelBase)
    ' The snapshot must be taken before the edit. Without it AddUndoModified and
    ' AddUndoAboutToModify return False.
    m_BackupObject = cObjectFactory.Clone(original)
  End Sub

  Public Function AddUndoModified(ByVal receiver As IBaseCollection, ByVal index As Integer) As Boolean
    If m_BackupObject IsNot Nothing And index >= 0 Then
      ' A second call for the same index keeps the first entry, so a reset returns the item to
      ' its state before the first edit.
      If m_LocalUndoList.ContainsKey(index) = False Then
        Dim newUndo As cUndo = New cUndoModified(receiver, index, m_BackupObject)
        m_LocalUndoList.Add(index, newUndo)
        Return True
      End If
      Return False
    Else
      Return False
    End If
  End Function

  Public Function AddUndoAboutToModify(ByVal receiver As IBaseCollection, ByVal index As Integer) As Boolean
    If m_BackupObject IsNot Nothing And index >= 0 Then
      If m_LocalUndoList.ContainsKey(index) = False Then
        ' This entry clones the item's state at call time. The snapshot only has to exist; it is
        ' not used here.
        Dim newUndo As cUndo = New cUndoAboutToModify(receiver, index)
        m_LocalUndoList.Add(index, newUndo)
        Return True
      End If
      Return False
    Else
      Return False
    End If
  End Function


  Public Function ResetChanges(ByVal receiver As IBaseCollection, ByVal index As Integer) As Boolean
    If m_LocalUndoList.ContainsKey(index) Then
      ' The item is restored and its entry forgotten. Then the restored item is snapshotted so
      ' the next AddUndoModified records this state.
      m_LocalUndoList.Item(index).Undo()
      m_LocalUndoList.Remove(index)
      m_BackupObject = cObjectFactory.Clone(CType(receiver.Item(index), cModelBase))
      Return True
    End If
    Return False
  End Function


  Public Sub AddToUndoGroup(ByVal undoGroup As cUndoGroup)
    ' Moves every pending entry into the group and empties the local list. With a Nothing group
    ' the entries stay pending.
    If undoGroup Is Nothing = False Then
      For Each undoItem As KeyValuePair(Of Integer, cUndo) In m_LocalUndoList
        undoGroup.Add(undoItem.Value)
      Next
      m_LocalUndoList.Clear()
    End If
  End Sub

  Public Function IsSameType(ByVal value As cModelBase) As Boolean
    Return m_BackupObject Is Nothing OrElse
           value Is Nothing OrElse
           value.GetType.Equals(m_BackupObject.GetType)
  End Function

End Class

''' <summary>
''' Base class for undo class.
''' 
''' Typical use:
''' 
''' 1) If you are changing a source document variable(typically called anModel in Scripting
'''    and modelBase within a document) and the change instigated by a user action
'''    then this base class is what you need. In addition, it is more efficient over
'''    every other undo  base class in that the source is only deep copied once
'''    and not for every undo function
''' 2) All other cases use the other classes that inherit from cUndo
''' 3) Feel free to look at any classes that inherit this base class. You will see some
'''    some good examples
'''    
''' </summary>
''' <remarks></remarks>
Public MustInherit Class cUndo
  Implements IComparable

  ''' <summary>
  ''' Receiver and index identify the item. Two undos on the same collection and index compare
  ''' equal, so a cUndoList keeps only one of them.
  ''' </summary>
  Protected m_Receiver As IBaseCollection
  Protected m_Index As Integer

  Public MustOverride Sub Redo()
  Public MustOverride Sub Undo()
  Public MustOverride ReadOnly Property IsModelObject() As Boolean

  Private m_CanDiscard As Boolean
  Public Property CanDiscard As Boolean
    Get
      Return m_CanDiscard
    End Get
    Set(value As Boolean)
      m_CanDiscard = value
    End Set
  End Property

  Protected Sub New()
    ' A group's Add drops undos marked discardable.
    m_CanDiscard = False
  End Sub

  Public Overridable Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
    Dim undo As cUndo = TryCast(obj, cUndo)
    If undo IsNot Nothing AndAlso m_Index = undo.m_Index AndAlso ReferenceEquals(m_Receiver, undo.m_Receiver) Then
      Return 0
    End If
    Return 1
  End Function

  ''' <summary>
  ''' Equal undos share receiver and index, so they hash alike as long as the item at that index
  ''' is not replaced while the undo sits in a set.
  ''' </summary>
  Public Overrides Function GetHashCode() As Integer
    Return (m_Receiver.Item(m_Index)).GetHashCode
  End Function

  Public Class cArgs
    Private m_Collection As IBaseCollection
    Private m_Index As Integer
    Private m_Original As cModelBase
    Private m_Current As cModelBase

    Public Sub New()
      ' Index -1 and Nothing references mean no target is set.
      MyClass.New(Nothing, -1, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal myCollection As IBaseCollection, ByVal myIndex As Integer, ByVal myOriginal As cModelBase, ByVal myCurrent As cModelBase)
      Me.m_Collection = myCollection
      Me.m_Index = myIndex
      Me.m_Original = myOriginal
      Me.m_Current = myCurrent
    End Sub

    Public Property Collection As IBaseCollection
      Get
        Return m_Collection
      End Get
      Set(value As IBaseCollection)
        m_Collection = value
      End Set
    End Property

    Public Property Index As Integer
      Get
        Return m_Index
      End Get
      Set(value As Integer)
        m_Index = value
      End Set
    End Property

    Public Property Original As cModelBase
      Get
        Return m_Original
      End Get
      Set(value As cModelBase)
        m_Original = value
      End Set
    End Property

    Public Property Current As cModelBase
      Get
        Return m_Current
      End Get
      Set(value As cModelBase)
        m_Current = value
      End Set
    End Property

  End Class

End Class 'cUndo

Public Class cUndoGroup
  Private m_UndoList As cUndoList
  ''' <summary>
  ''' Prevents undoing twice in a row and redoing without a prior undo.
  ''' </summary>
  Private m_UnDone As Boolean
  Private m_Undoer As cUndoer
  Private m_Name As String

  Public ReadOnly Property UndoList() As cUndoList
    Get
      Return Me.m_UndoList
    End Get
  End Property

  Public Overridable ReadOnly Property Name() As String
    Get
      Return m_Name
    End Get
  End Property

  Public Overridable ReadOnly Property Count() As Integer
    Get
      Return m_UndoList.Count
    End Get
  End Property

  Public Property Undoer() As cUndoer
    Get
      Return m_Undoer
    End Get
    Set(ByVal newUndoer As cUndoer)
      m_Undoer = newUndoer
    End Set

  End Property

  Public Sub New(ByVal name As String)
    MyBase.New()
    m_UndoList = New cUndoList()
    m_UnDone = False
    m_Undoer = Nothing
    m_Name = name
  End Sub

  Public Overridable Sub Redo()
    If Me.m_UnDone = True Then
      For Counter As Integer = 0 To m_UndoList.Count - 1
        ' Entries replay first to last in the set's enumeration order, while Undo walks last to
        ' first, so related changes unwind in reverse.
        m_UndoList.ElementAtOrDefault(Counter).Redo()
      Next Counter
    End If
    ' Cleared even when nothing was replayed.
    Me.m_UnDone = False
  End Sub

  Public Overridable Sub Undo()
    If m_UnDone = False Then
      For Counter As Integer = (m_UndoList.Count - 1) To 0 Step -1
        m_UndoList.ElementAtOrDefault(Counter).Undo()
      Next Counter
      m_UnDone = True
    End If
  End Sub

  Public Overridable Sub Add(ByVal myUndo As cUndo)
    If myUndo Is Nothing Then
      Dim ex As New cException(cException.eType.NullPointer)
      Throw ex
    End If
    ' A discardable undo is dropped silently. If the group is still empty, CompleteStartNextUndo
    ' is not called and the redo history survives.
    If myUndo.CanDiscard = False Then
      Me.m_UndoList.Add(myUndo)
    End If
    If m_UndoList.Count > 0 Then
      If m_Undoer IsNot Nothing Then
        m_Undoer.CompleteStartNextUndo()
      End If
    End If
  End Sub

  Public Overridable Sub Combine(myUndoGroup As cUndoGroup)
    If myUndoGroup Is Nothing Then
      Dim ex As cException = New cException(cException.eType.NullPointer)
      Throw ex
    End If
    If myUndoGroup.Count > 0 Then
      Dim undoitem As cUndo
      ' Entries are copied regardless of CanDiscard. Entries equal to ones already here are not
      ' added, so this group's entry is kept.
      For Each undoitem In myUndoGroup.m_UndoList
        Me.m_UndoList.Add(undoitem)
      Next
      If m_UndoList.Count > 0 Then
        If m_Undoer IsNot Nothing Then
          m_Undoer.CompleteStartNextUndo()
        End If
      End If
    End If

  End Sub

End Class

''' <summary>
''' Accepts and ignores everything, so Count stays 0 and Undo discards this group as empty.
''' </summary>
Public Class cUndoGroupDummy
  Inherits cUndoGroup

  Public Sub New()
    MyBase.New("Dummy")
  End Sub

  Public Overrides Sub Add(myUndo As cUndo)

  End Sub

  Public Overrides Sub Combine(myUndoGroup As cUndoGroup)

  End Sub

  Public Overrides Sub Redo()

  End Sub

  Public Overrides Sub Undo()

  End Sub
End Class

''' <summary>
''' Undo Group for the forms. Always get a change action to add a undo action
''' If changeAction.Count = 0 then an add action won't get triggered so
''' after getting the changeAction do a group to force the undo to the stack to
''' be triggered to be posted into the stack. Not the form has the "(0)" 
''' as opposed to "()' meaning the form changed but had no displayable changes
''' to even see
''' </summary>
''' <remarks>
''' This type of group:
''' - Should only have changeAction group be posted nowhere else in the program and 
'''   only when it changes have been added to the group 
''' - Rejects cUndoGroupModel when tried to combine
''' - At this time always triggers an undo to be posted even if no undo's have
'''   been done
''' </remarks>
Public Class cUndoGroupForm : Inherits cUndoGroup
  ''' <summary>
  ''' Adds no behaviour to cUndoGroup.
  ''' </summary>
  Public Sub New(ByVal name As String)
    MyBase.New(name)
  End Sub

End Class
Public Class cUndoGroupModel : Inherits cUndoGroup
  Public Sub New(ByVal name As String)
    MyBase.New(name)
  End Sub

  ''' <summary>
  ''' Non-model undos are rejected with an exception before anything is added.
  ''' </summary>
  Public Overrides Sub Add(ByVal myUndo As cUndo)
    If myUndo Is Nothing Then
      Dim ex As New cException(cException.eType.NullPointer)
      Throw ex
    End If
    If myUndo.IsModelObject = False Then
      Dim ex As New cException(cException.eType.ProgrammingError, "Model's undo stack should not be used to store undo actions for non-model objects")
      Throw ex
    End If
    MyBase.Add(myUndo)
  End Sub

  Public Overrides Sub Combine(myUndoGroup As cUndoGroup)
    If myUndoGroup Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If

    ' All entries are checked before any are copied, so a rejected group adds nothing.
    For Each undoAction As cUndo In myUndoGroup.UndoList
      If undoAction.IsModelObject = False Then
        Throw New cException(cException.eType.ProgrammingError, "Model's undo stack should not be used to store undo actions for non-model objects")
      End If
    Next
    MyBase.Combine(myUndoGroup)
  End Sub

End Class
