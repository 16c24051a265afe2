''' <summary>
''' Holds cColumn items and saves them in a versioned stream layout. Writing emits a start marker
''' with the runtime type name, then the class version, then the base collection content. Reading
''' accepts only version 1 and hands the rest to the base class. The copy constructor copies from
''' another collection, then sets containers, then calls CommonToUpdate. Copying from Nothing, or
''' from anything that is not a cColumnCollection, sets the root name to "COL".
''' </summary>
Public Class cColumnCollection
  Inherits cModelNamedCollection(Of cColumn)

#Region "Serialization "
  Private Const s_ClassVersion As Integer = 1

  Private Const s_OKToDeleteLastItem As Boolean = True

  Private Const s_OKToDeleteWithCommonTos As Boolean = False

  Public Sub New()
    Me.New(True)
  End Sub

  Public Sub New(DoInitialize As Boolean)
    MyBase.New(False, True, s_OKToDeleteWithCommonTos)
    ' The parameterless constructor passes True, so Initialize runs; passing False skips it.
    If DoInitialize Then Initialize()
  End Sub


  Public Sub New(value As cColumnCollection)
    MyBase.New(False, True, s_OKToDeleteWithCommonTos)
    InitializeMeFrom(value)
    SetContainers()
		CommonToUpdate()
  End Sub

  Public Overrides Function Clone() As cModelBase
    Return New cColumnCollection(Me)
  End Function

  Protected Overrides Sub InitializeMeFrom(value As cModelBase)
    MyBase.InitializeMeFrom(value)
    Dim DoBase = True
    If (value IsNot Nothing) Then
      Dim valueAs = TryCast(value, cColumnCollection)
      If (valueAs IsNot Nothing) Then
        DoBase = False
      End If
    End If
    If DoBase Then
      m_RootName = "COL"
    End If
  End Sub

  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
  End Sub
  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub

  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    '-----------------------------------------------------------------------
    ' Override inherited procedure to read specific information.
    '-----------------------------------------------------------------------
    If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)

    Dim classVersion As Integer
    With stream
      .ReadStart()
      .Read("s_ClassVersion", classVersion)
      ' Only version 1 is read: a stream whose version is 2, or 0, throws UnknownVersion before
      ' any base content is read.
      If (classVersion > s_ClassVersion) Then
        Throw New cException(cException.eType.UnknownVersion)
      ElseIf (classVersion = s_ClassVersion) Then
        MyBase.ReadSelf(stream)
      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If
      .ReadEnd()

    End With
  End Sub

  Protected Overrides Sub WriteSelf(stream As IStreamWrite)
    '-----------------------------------------------------------------------
    ' Override inherited procedure to write specific information.
    '-----------------------------------------------------------------------
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

    With stream
      .WriteStart(Me.GetType.ToString)
      ' The version goes before the base content because ReadSelf reads it first to decide how to
      ' continue.
      .Write("s_ClassVersion", s_ClassVersion)
      MyBase.WriteSelf(stream)
      .WriteEnd()
    End With

  End Sub
#End Region

End Class
