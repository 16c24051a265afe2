' Concrete model whose Model property returns itself and whose structure-bound and oct-region
' hooks do nothing. Constructors pass DoInitialize False to cModel, so cModel runs only
' InitializeMinimum and full initialization runs once here, after the base constructor has
' finished. Copying and Clone follow cModel's sequence: InitializeMeFrom, then SetContainers, then
' CommonToUpdate. Persistence wraps cModel's record inside a version record of its own.
Imports ZENLELIX.ZENLELIXGlobal

Public Class cObjectModel
    Inherits cModel

    ''' <summary>
    ''' Checked separately from cModel's version, since each class writes and reads its own record.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

#Region "Constructors/Destructors etc."
    ''' <summary>
    ''' Constructs a new cObjectModel
    ''' </summary>
    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean)
        Me.New(DoInitialize, Nothing)
    End Sub

    Public Sub New(ByVal desiredDatabaseUnits As cUnits)
        Me.New(True, desiredDatabaseUnits)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean, ByVal desiredDatabaseUnits As cUnits)
        ' False makes cModel do only the minimal undo setup; the units are still stored before
        ' Initialize runs below.
        MyBase.New(False, desiredDatabaseUnits)
        If DoInitialize Then
            Me.Initialize()
        End If
    End Sub

    ''' <summary>
    ''' Constructs a copy of the original cObjectModel
    ''' </summary>
    Public Sub New(ByVal value As cObjectModel)
        ' The base constructor does only minimal setup; InitializeMeFrom then replaces the fields
        ' with copies from value.
        MyBase.New(False)
        Me.InitializeMeFrom(value)
        Me.SetContainers()
        Me.CommonToUpdate()
    End Sub

    Public Overrides Function Clone() As cModelBase
        ' Goes through the copy constructor, so the clone gets copied data but an empty undo
        ' history.
        Return New cObjectModel(Me)
    End Function


    'Copy Constructors
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        ' Adds no fields of its own; all copying happens in cModel.
        MyBase.InitializeMeFrom(value)

        Dim NeedsDefaultValues As Boolean = True

        If value IsNot Nothing Then
            Dim ObjectModel As cObjectModel = TryCast(value, cObjectModel)

            If ObjectModel IsNot Nothing Then
                NeedsDefaultValues = False
            End If
        End If

    End Sub

#End Region 'Constructors/Destructors etc.

#Region " Containers "

    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()

    End Sub

    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub
#End Region 'Containers

#Region "Organization"
    ''' <summary>
    ''' Points to the cModel that owns this particular object, which for the model itself is the model.
    ''' </summary>
    <System.ComponentModel.ReadOnly(False)> _
    <cOutsideReference()> _
    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property Model() As cModel
        Get
            ' Returning Me makes checks through Me.Model, such as the one in
            ' CommonToExternalUpdateAddOnly, read this instance's own flags.
            Return Me
        End Get
    End Property

#End Region 'Organization

#Region " Read and Write Data "
    Protected Overrides Sub ReadSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamRead)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If
        With stream
            Dim version As Integer
            .ReadStart()
            .Read("s_ClassVersion", version)

            ' Only a version equal to s_ClassVersion is accepted; the nested cModel record is then
            ' read with its own version check.
            If version > s_ClassVersion Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf version = s_ClassVersion Then
                Call MyBase.ReadSelf(stream)
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With

    End Sub

    Protected Overrides Sub WriteSelf(ByVal stream As ZENLELIX.ZenvoTia.IStreamWrite)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If
        With stream
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)
            ' cModel's record is nested between this class's start and end markers, matching
            ' ReadSelf.
            MyBase.WriteSelf(stream)
            .WriteEnd()
        End With
    End Sub
#End Region 'Read and Write Data


#Region " Calculations "

    ''' <summary>
    ''' Does nothing, so ipw is returned unchanged.
    ''' </summary>
    Public Overrides Sub CalculateStructureBounds(ByRef ipw As Integer)
        '6/16/2010 - no additional code required here since sapmodels have no bounds 
    End Sub

    Public Overrides Sub ClearOctRegions()
        'SapModels have no octregions
    End Sub

    Public Overrides Sub KillOctRegions()
        'SapModels have no octregions 
    End Sub


#End Region 'Calculations



End Class
