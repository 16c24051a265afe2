''' <summary>
''' Records enough state to restore a model change later, in one of three modes picked by the
''' constructor: an element of a collection at an index, an object changed in place, or one property
''' read by reflection. Collection mode clones the element up front. On Undo it keeps the current
''' element before putting the clone back, and Redo writes that kept element back again. The other
''' two modes swap state through FlipObject, so their Undo and Redo are the same step and must
''' alternate. CompareTo and GetHashCode key each record on its target, so a cUndoList keeps only
''' the first record for a given target.
''' </summary>
Public Class cUndoAboutToModify : Inherits cUndo
  Protected m_Original As cModelBase
  Protected m_Modified As cModelBase
  Private m_PropertyValue As Object
  Private m_PropertyName As String
  Protected Enum eAboutToModifyType
    ObjectInACollection = 1
    ObjectFromProperty
    ValueTypeFromProperty
  End Enum
  ''' <summary>
  ''' Set by every public constructor and by cUndoModified; it decides which branch IsModelObject,
  ''' Redo, Undo, CompareTo and GetHashCode take.
  ''' </summary>
  Protected m_AboutToModifyType As eAboutToModifyType

  Public Sub New(ByVal receiver As IBaseCollection, ByVal original As cModelBase)
    If receiver Is Nothing OrElse original Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If
    m_AboutToModifyType = eAboutToModifyType.ObjectInACollection
    m_PropertyValue = Nothing
    m_PropertyName = ""
    m_Receiver = receiver
    ' Looks up where original sits in the receiver; Undo later writes the snapshot back to that
    ' index.
    m_Index = receiver(original)
    ' A clone is held because the live element is what gets edited after this point.
    m_Original = original.Clone
  End Sub

  Public Sub New(ByVal receiver As IBaseCollection, ByVal index As Integer)
    If receiver Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If
    m_AboutToModifyType = eAboutToModifyType.ObjectInACollection
    m_PropertyValue = Nothing
    m_PropertyName = ""
    m_Receiver = receiver
    m_Index = index
    ' The index must already hold an element, since it is read and cloned here.
    m_Original = m_Receiver(m_Index).Clone
  End Sub

  Public Sub New(ByVal original As cModelBase)
    If original Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If
    m_AboutToModifyType = eAboutToModifyType.ObjectFromProperty
    m_PropertyValue = Nothing
    m_PropertyName = ""
    m_Receiver = Nothing
    m_Index = -1
    ' The live reference is kept so FlipObject can copy state into the same instance, and anyone
    ' holding it sees the restore.
    m_Original = original
    ' Snapshot taken before the change; the first FlipObject copies it into m_Original.
    m_Modified = original.Clone
  End Sub

  Public Sub New(ByVal myObject As cModelBase, ByVal propertyName As String)
    If myObject Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If

    If propertyName Is Nothing OrElse propertyName = "" Then
      Throw New cException(cException.eType.IllegalArgument)
    End If
    m_AboutToModifyType = eAboutToModifyType.ValueTypeFromProperty
    m_Receiver = Nothing
    m_Index = -1
    m_Modified = Nothing
    m_Original = myObject
    Dim objectType As Type = myObject.GetType
    ' The lookup uses the default binding, so the name must match a public property exactly in
    ' case.
    Dim theProperty As System.Reflection.PropertyInfo = objectType.GetProperty(propertyName)
    If theProperty Is Nothing Then
      Throw New cException(cException.eType.IllegalArgument)
    Else
      ' Only the value is stored; for a reference-typed property this is the reference, not a
      ' copy.
      m_PropertyValue = theProperty.GetValue(myObject, Nothing)
      m_PropertyName = propertyName
    End If
  End Sub


  Protected Sub New()
    MyBase.New()
  End Sub

  Public Overrides ReadOnly Property IsModelObject As Boolean
    Get
      If m_AboutToModifyType = eAboutToModifyType.ObjectInACollection Then
        Return m_Receiver(m_Index).IsModelObject
      ElseIf m_AboutToModifyType = eAboutToModifyType.ObjectFromProperty Then
        Return m_Original.IsModelObject
      End If
      ' Property-value records report False, so cUndoGroupModel.Add rejects them.
      Return False
    End Get
  End Property

  Public Overrides Sub Redo()
    If m_AboutToModifyType = eAboutToModifyType.ObjectInACollection Then
      ' m_Modified is the element that the preceding Undo took from the collection.
      m_Receiver(m_Index) = m_Modified
    Else
      FlipObject()
    End If
  End Sub

  Public Overrides Sub Undo()
    If m_AboutToModifyType = eAboutToModifyType.ObjectInACollection Then
      'Sometimes the original is never put back into the form
      'when doing a Undo->Reshape. Don't really understand the flow
      'of how this could happen but this should randomly fix the 
      'problem
      m_Modified = m_Receiver(m_Index)
      ' Reading the current element first gives Redo something to restore.
      m_Receiver(m_Index) = m_Original
    Else
      FlipObject()
    End If
  End Sub

  ''' <summary>
  ''' Used by cUndoList as an equality test, not an ordering: 0 means the same target, 1 means
  ''' different. For example, two property records on the same instance for "Width" and "width"
  ''' return 0.
  ''' </summary>
  Public Overrides Function CompareTo(obj As Object) As Integer
    If m_AboutToModifyType = eAboutToModifyType.ObjectInACollection Then
      Return MyBase.CompareTo(obj)
    ElseIf m_AboutToModifyType = eAboutToModifyType.ObjectFromProperty Then
      Dim undo As cUndoAboutToModify = TryCast(obj, cUndoAboutToModify)
      If undo IsNot Nothing AndAlso ReferenceEquals(m_Original, undo.m_Original) Then
        Return 0
      End If
    Else
      Dim undo As cUndoAboutToModify = TryCast(obj, cUndoAboutToModify)
      If undo IsNot Nothing AndAlso ReferenceEquals(m_Original, undo.m_Original) AndAlso StrComp(Me.m_PropertyName, undo.m_PropertyName, CompareMethod.Text) = 0 Then
        Return 0
      End If
    End If
    Return 1
  End Function

  Public Overrides Function GetHashCode() As Integer
    If m_AboutToModifyType = eAboutToModifyType.ObjectInACollection Then
      Return MyBase.GetHashCode()
    Else
      ' Identity hash of m_Original, which matches the ReferenceEquals test in CompareTo.
      Return System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(m_Original)
    End If
  End Function

  ''' <summary>
  ''' Swaps stored and live state. For example, with a stored value of 5 and a live value of 8, the
  ''' property is set to 5 and 8 is stored, so the next call sets 8 back.
  ''' </summary>
  Private Sub FlipObject()
    If m_AboutToModifyType = eAboutToModifyType.ObjectFromProperty Then
      Dim original As cModelBase = m_Original.Clone
      m_Original.InitializeFrom(m_Modified)
      m_Modified = original
    ElseIf m_AboutToModifyType = eAboutToModifyType.ValueTypeFromProperty Then
      Dim objectType As Type = m_Original.GetType
      Dim theProperty As System.Reflection.PropertyInfo = objectType.GetProperty(m_PropertyName)
      Dim tempPropertyValue = theProperty.GetValue(m_Original, Nothing)
      theProperty.SetValue(m_Original, m_PropertyValue, Nothing)
      m_PropertyValue = tempPropertyValue
    End If
  End Sub
End Class
