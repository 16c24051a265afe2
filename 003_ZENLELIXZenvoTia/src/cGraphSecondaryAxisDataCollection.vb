' Holds the secondary axis entries owned by a cGraphSecondaryAxis, while storage and item handling
' come from cModelBaseCollection. It adds its own version header around the base stream data. It
' also provides a copy constructor that the axis calls when it copies its data.
Imports System.ComponentModel


<TypeConverter(GetType(ExpandableObjectConverter))> _
Public Class cGraphSecondaryAxisDataCollection
    Inherits cModelBaseCollection(Of cGraphSecondaryAxisData)


#Region " Class Variables and Constants "

    ''' <summary>
    ''' Version written before the base collection data; ReadSelf accepts only this number.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

#End Region ' Class Variables and Constants

#Region " Class Constructor "

    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>
    ''' Copy constructor called by cGraphSecondaryAxis when it copies its data; copying the items is
    ''' left to the base InitializeMeFrom.
    ''' </summary>
    Public Sub New(ByVal value As cGraphSecondaryAxisDataCollection)
        MyBase.New(False)
        Me.InitializeMeFrom(value)
        Me.SetContainers()
        Me.CommonToUpdate()
    End Sub

    Public Overrides Function Clone() As cModelBase
        Return New cGraphSecondaryAxisDataCollection(Me)
    End Function

#End Region ' Class Constructor

#Region " Class Initialize "


    ''' <summary>
    ''' All copying is done by the base InitializeMeFrom; this type has no fields of its own to copy
    ''' or default.
    ''' </summary>
    Protected Overloads Overrides Sub InitializeMeFrom(ByVal Value As cModelBase)

        Dim bDefault As Boolean = True

        MyBase.InitializeMeFrom(Value)
        If Value IsNot Nothing Then
            Dim LocalValue As cGraphSecondaryAxisDataCollection = TryCast(Value, cGraphSecondaryAxisDataCollection)
            If LocalValue IsNot Nothing Then
                bDefault = False
            End If
        End If

    End Sub

#End Region

#Region " Class Set Containers "

    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()

    End Sub

#End Region

#Region " Class Required Items "
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub
#End Region


#Region " Stream Functions "
    ''' <summary>
    ''' Reads the version and then hands the rest to the base collection. Any version other than
    ''' s_ClassVersion throws UnknownVersion, and a Nothing stream throws NullPointer.
    ''' </summary>
    Protected Overrides Sub ReadSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamRead)
        Dim localClassVersion As Integer
        Dim pStream As ZENLELIX.ZenvoTia.IStreamRead
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
        pStream = stream

        With pStream
            .ReadStart()
            .Read("s_ClassVersion", localClassVersion)
            If localClassVersion > cGraphSecondaryAxisDataCollection.s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)
            If localClassVersion = cGraphSecondaryAxisDataCollection.s_ClassVersion Then
                MyBase.ReadSelf(stream)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Wraps the base collection data in a record that starts with the type name and the version,
    ''' in the order ReadSelf expects.
    ''' </summary>
    Protected Overrides Sub WriteSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamWrite)
        Dim pStream As ZENLELIX.ZenvoTia.IStreamWrite
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        pStream = stream

        With pStream
            Call .WriteStart(Me.GetType.ToString())
            Call .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)
            .WriteEnd()
        End With
    End Sub

#End Region ' Stream Functions


End Class
