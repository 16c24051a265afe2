' Collection of cGraphCrossHairs items with no fields of its own; all of its data is the item list
' handled by cModelBaseCollection. Construction, Clone and copying follow the same pattern as the
' model classes: InitializeMeFrom, then SetContainers, then CommonToUpdate. ReadSelf and WriteSelf
' wrap the base data in a section carrying version 1, and reading throws for any other version.
' ExpandableObjectConverter lets a property grid expand the collection.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Class cGraphCrossHairCollection
  Inherits cModelBaseCollection(Of cGraphCrossHairs)

  Private Const s_ClassVersion As Integer = 1

  Public Sub New()
    Me.New(True)
  End Sub

  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New(False)

    If DoInitialize Then
      Initialize()
    End If
  End Sub

  ''' <summary>
  ''' Copy constructor used by Clone. Any item copying is done by the base InitializeMeFrom, because
  ''' this level adds no fields.
  ''' </summary>
  Public Sub New(ByVal value As cGraphCrossHairCollection)
    MyBase.New(False)
    InitializeMeFrom(value)
    SetContainers()
    CommonToUpdate()
  End Sub

  Public Overrides Function Clone() As cModelBase
    Return New cGraphCrossHairCollection(Me)
  End Function

  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)

    Dim SetDefaults As Boolean = True

    If Not value Is Nothing Then
      Dim CC As cGraphCrossHairCollection = TryCast(value, cGraphCrossHairCollection)

      If Not CC Is Nothing Then
        SetDefaults = False
      End If
    End If

  End Sub

  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
  End Sub

  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub

 
  ''' <summary>
  ''' Apart from the version check, the whole payload is the base collection data. A stored version
  ''' of anything other than 1 throws UnknownVersion.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    If stream Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If

    With stream
      .ReadStart()

      Dim ThisVersion As Integer
      .Read("s_ClassVersion", ThisVersion)

      If ThisVersion > s_ClassVersion Then
        Throw New cException(cException.eType.UnknownVersion)
      ElseIf ThisVersion = s_ClassVersion Then
        ' Read the items from cModelBase level of the class here.
        MyBase.ReadSelf(stream)

      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If

      .ReadEnd()

    End With

  End Sub

  ''' <summary>
  ''' Writes the type name, then the version, then the base data; the order must match ReadSelf.
  ''' </summary>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If stream Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If

    With stream
      .WriteStart(Me.GetType.ToString())

      .Write("s_ClassVersion", s_ClassVersion)
      MyBase.WriteSelf(stream)


      .WriteEnd()

    End With

  End Sub

End Class
