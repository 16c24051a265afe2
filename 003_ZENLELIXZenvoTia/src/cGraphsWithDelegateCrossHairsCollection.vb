' Collection of cGraph items that adds no fields to cModelBaseCollection. Judging by its name, it
' groups graphs that share crosshairs, though nothing shown here links the items. Construction,
' Clone and copying follow the usual sequence: InitializeMeFrom, then SetContainers, then
' CommonToUpdate. ReadSelf and WriteSelf wrap the base item data in a section tagged with version
' 1, and reading throws UnknownVersion for any other stored version. ExpandableObjectConverter
' lets the property grid expand the collection.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms


<TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
Public Class cGraphsWithDelegateCrossHairsCollection
  Inherits cModelBaseCollection(Of cGraph)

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
  ''' Copy constructor used by Clone. Item copying is left to the base InitializeMeFrom, because
  ''' this level has no fields.
  ''' </summary>
  Public Sub New(ByVal value As cGraphsWithDelegateCrossHairsCollection)
    MyBase.New(False)
    InitializeMeFrom(value)
    SetContainers()
    CommonToUpdate()
  End Sub

  Public Overrides Function Clone() As cModelBase
    Return New cGraphsWithDelegateCrossHairsCollection(Me)
  End Function

  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)

    Dim SetDefaults As Boolean = True

    If Not value Is Nothing Then
      Dim CC As cGraphsWithDelegateCrossHairsCollection = TryCast(value, cGraphsWithDelegateCrossHairsCollection)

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
  ''' After the version check, all content comes from the base collection's ReadSelf. A stored
  ''' version other than 1 throws.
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
  ''' Opens the section with the runtime type name, writes the version, then the base data; this
  ''' must stay in step with ReadSelf.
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
