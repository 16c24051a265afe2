Option Strict On
Option Explicit On
Option Infer Off
Imports System.ComponentModel

''' <summary>
''' A reference typed to T. Subclasses supply the list through Collection.
''' </summary>
Public MustInherit Class cIndexedReference(Of T As cModelNamed)
    Inherits cIndexedReference
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths


#Region "Common Class Implementation"
    Private Const s_ClassVersion As Integer = 1 'Class version

    Public Sub New()
        Me.New(True)
    End Sub
    Public Sub New(DoInitialize As Boolean)
        ' The base is built with False so Initialize runs once, from this constructor, after
        ' both levels exist.
        MyBase.New(False)
        If DoInitialize Then
            Me.Initialize()
        End If
    End Sub

    Protected Overrides Sub InitializeMeFrom(value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim NeedsDefaultInitialization As Boolean = True
        Dim NewValue As cIndexedReference(Of T) = TryCast(value, cIndexedReference(Of T))
        If value IsNot Nothing AndAlso NewValue IsNot Nothing Then
            NeedsDefaultInitialization = False
        End If
    End Sub
#End Region 'Common Class Implementation

#Region "Properties"
    <cOutsideReference(), Browsable(False)> Public Shadows Property Item As T
        Get
            ' The base Item is read as cModelNamed and then cast to T.
            Return CType(MyBase.Item, T)

        End Get
        Set(value As T)
            MyBase.Item = value
        End Set
    End Property

    ''' <summary>
    ''' Ties the untyped list used by the base class to the typed Collection.
    ''' </summary>
    <cOutsideReference(), Browsable(False)> Public Overrides ReadOnly Property ICollection As INamedCollection
        Get
            Return Me.Collection
        End Get
    End Property

    <cOutsideReference(), Browsable(False)> Public MustOverride ReadOnly Property Collection As cModelNamedCollection(Of T)

    ''' <summary>
    ''' The default type can only be T or a type derived from it.
    ''' </summary>
    Public Sub SetDefaultTypeAs(Of K As T)()
        Me.DefaultType = GetType(K)
    End Sub

#End Region 'Properties


#Region "Stream Functionality"
    ''' <summary>
    ''' This version block wraps the base block. Reading must mirror WriteSelf: version first,
    ''' then the base data.
    ''' </summary>
    Protected Overrides Sub ReadSelf(stream As IStreamRead)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        Dim ClassVersion As Integer
        With stream
            .ReadStart()
            .Read("s_ClassVersion", ClassVersion)
            If ClassVersion <= 0 OrElse ClassVersion > 1 Then Throw New cException(cException.eType.UnknownVersion)

            If ClassVersion <= 1 Then
                MyBase.ReadSelf(stream)

            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If

            .ReadEnd()
        End With
    End Sub
    Protected Overrides Sub WriteSelf(stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        With stream
            .WriteStart(Me.GetType.ToString())
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)

            .WriteEnd()
        End With
    End Sub
#End Region 'Stream Functions

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
End Class

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
