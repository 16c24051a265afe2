' Holds the model-wide state (file name, database and display units, dimensions, assign sets,
' messages and user table data) and manages its undo groups, stream persistence and common-to
' links. Constructors either run full initialization or only the minimal undo setup. The copy
' constructor must call InitializeMeFrom, then SetContainers, then CommonToUpdate, in that order.
' Undo, Redo and Clean force ForgetUndo on while they clear and rebuild common-to links, so any
' CurrentNewUndo request made during that work gets the dummy group. Derived classes supply
' structure bounds and oct region handling.
Imports ZENLELIX.ZENLELIXGlobal


Public MustInherit Class cModel
Inherits cModelNamed

    ''' <summary>
    ''' Written by WriteSelf and checked by ReadSelf, which refuses any other value with
    ''' UnknownVersion.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

    'General Data
    Private m_FileName As String                            'Database file name. This should include the full path.

    Private m_DatabaseUnits As cUnits                           'Stores the default units in use.
    Private m_CurrentDisplayUnitSet As cDisplayUnitSet
    Private m_DisplayUnitSets As cDisplayUnitSetCollection
    Private m_Dimensions As cDimensions

   Private m_AssignSets As cAssignSetCollection
    ''' <summary>
    ''' Index into AssignSets, not an identifier; the CurrentAssignSet property only accepts indexes
    ''' that point at a live set.
    ''' </summary>
    Private m_CurrentAssignSet As Integer

    Private m_Messages As cMessageCollection
    Public m_UserTableData As cUserTableDataCollection
    Private m_Undoer As cUndoer

    ''' <summary>
    ''' Receives new undo entries. It is Nothing until StartNextUndo runs with m_ForgetUndo false,
    ''' and Undo, Redo, KillUndo and InitializeMinimum set it back to Nothing.
    ''' </summary>
    Private m_CurrentNewUndoGroup As cUndoGroup
    Private m_StructureSize As cStructureSize
    Private m_OctRegionsNotPossible As Boolean


    Private m_IsLocked As Boolean
    ''' <summary>
    ''' Raw flag; the ForgetUndo getter also reports true whenever no undo group is current. It
    ''' defaults to true for a new model, and Read sets it false once loading ends.
    ''' </summary>
    Private m_ForgetUndo As Boolean
    ''' <summary>
    ''' Gates the reflection-driven passes in CommonToUpdate, CommonToSuspendNotify and child
    ''' resumes; Read turns it off while loading.
    ''' </summary>
    Private m_IsCommonToActive As Boolean

    'Organization and Display
    Public Enum eClearModelCollectionType
        ''' <summary>
        ''' Numbering starts at 1, so AllExceptImmutable is 2, GeometricObjectsOnly is 3 and zero is
        ''' not a member.
        ''' </summary>
        <cModel.cDescription("All")> All = 1
        <cModel.cDescription("All Except Immutable")> AllExceptImmutable
        <cModel.cDescription("Geometric Objects Only")> GeometricObjectsOnly
    End Enum

    '*** Functions that MUST be overridden in derived classes***
    Public MustOverride Sub CalculateStructureBounds(ByRef ipw As Integer)  'Requires GUI specific items. Load display and connectivity links
    ''' <summary>
    ''' cObjectModel implements this and ClearOctRegions as empty methods.
    ''' </summary>
    Public MustOverride Sub KillOctRegions()        'Requires GUI specific items
    Public MustOverride Sub ClearOctRegions()        'Requires GUI specific items

#Region " Constructors/Destructors etc. "
    'Constructors
    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' With DoInitialize false only InitializeMinimum runs, so the data fields stay Nothing until
    ''' something assigns them.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        Me.New(DoInitialize, Nothing)
    End Sub

    Public Sub New(ByVal desiredDatabaseUnits As cUnits)
        Me.New(True, desiredDatabaseUnits)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean, ByVal desiredDatabaseUnits As cUnits)
        MyBase.New(False)
        ' Stored before initialization; InitializeMeFrom's default branch only creates new cUnits
        ' when this is still Nothing, so the caller's units survive that branch.
        m_DatabaseUnits = desiredDatabaseUnits
        If DoInitialize Then
            Me.Initialize()
        Else
            Me.InitializeMinimum()
        End If
    End Sub

    Public Sub New(ByVal value As cModel)
        MyBase.New(False)
        ' Fields are copied first, then SetContainers routes each one through its property setter,
        ' and only then CommonToUpdate rebuilds links against the copied objects.
        Me.InitializeMeFrom(value)
        Me.SetContainers()
        Me.CommonToUpdate()
    End Sub

    'Copy Constructors
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        ' A cModel source has each reference field replaced by a new instance from that type's
        ' copy constructor, so the copy holds its own top-level objects; Nothing stays Nothing.
        ' Any other source, including Nothing, gets default values. Undo state, structure size and
        ' the oct region flag are reset in every case.
        MyBase.InitializeMeFrom(value)

        ' Stays true when value is Nothing or is a cModelBase that is not a cModel.
        Dim NeedsDefaultValues As Boolean = True

        If value IsNot Nothing Then
            Dim model As cModel = TryCast(value, cModel)

            If model IsNot Nothing Then
                NeedsDefaultValues = False
                m_FileName = model.m_FileName

                m_DatabaseUnits = model.m_DatabaseUnits
                If m_DatabaseUnits IsNot Nothing Then
                    m_DatabaseUnits = New cUnits(m_DatabaseUnits)
                End If
                m_CurrentDisplayUnitSet = model.m_CurrentDisplayUnitSet
                If m_CurrentDisplayUnitSet IsNot Nothing Then
                    m_CurrentDisplayUnitSet = New cDisplayUnitSet(m_CurrentDisplayUnitSet)
                End If
                m_DisplayUnitSets = model.m_DisplayUnitSets
                If m_DisplayUnitSets IsNot Nothing Then
                    m_DisplayUnitSets = New cDisplayUnitSetCollection(m_DisplayUnitSets)
                End If

                m_Dimensions = model.m_Dimensions
                If m_Dimensions IsNot Nothing Then
                    m_Dimensions = New cDimensions(m_Dimensions)
                End If


                m_AssignSets = model.m_AssignSets
                If m_AssignSets IsNot Nothing Then
                    m_AssignSets = New cAssignSetCollection(m_AssignSets)
                End If
                ' Copied as a plain index; it keeps pointing at the same position in the copied
                ' collection.
                m_CurrentAssignSet = model.m_CurrentAssignSet


                m_Messages = model.m_Messages
                If m_Messages IsNot Nothing Then
                    m_Messages = New cMessageCollection(m_Messages)
                End If
                m_UserTableData = model.m_UserTableData
                If m_UserTableData IsNot Nothing Then
                    m_UserTableData = New cUserTableDataCollection(m_UserTableData)
                End If


                m_IsLocked = model.m_IsLocked
                m_ForgetUndo = model.m_ForgetUndo
                m_IsCommonToActive = model.m_IsCommonToActive

            End If
        End If

        If NeedsDefaultValues Then
            m_FileName = ""

            ' Keeps any units already assigned by the constructor instead of replacing them.
            If m_DatabaseUnits Is Nothing Then
                m_DatabaseUnits = New cUnits
            End If
            m_CurrentDisplayUnitSet = New cDisplayUnitSet
            m_DisplayUnitSets = New cDisplayUnitSetCollection

            m_Dimensions = New cDimensions


            m_AssignSets = New cAssignSetCollection
            m_CurrentAssignSet = 0

            m_Messages = New cMessageCollection
            m_UserTableData = New cUserTableDataCollection

            m_IsLocked = False
            ' A fresh model starts with undo off; StartNextUndo will not create groups until
            ' ForgetUndo is set false.
            m_ForgetUndo = True
            m_IsCommonToActive = True
        End If

        ' Undo history is never carried over; even a copy starts with an empty undoer and no
        ' current group.
        m_Undoer = New cUndoer
        m_CurrentNewUndoGroup = Nothing

        m_StructureSize = New cStructureSize

        m_OctRegionsNotPossible = False

        Me.CommonToUpdateType = eCommonToUpdateType.RemoveAndAdd

    End Sub


    Protected Overrides Sub SetContainers()
        ' Each field is assigned back through its own property. For DatabaseUnits the value is the
        ' same instance already held, so the setter's change test is false and conversion factors
        ' are not recomputed here.
        MyBase.SetContainers()


        'IMPORTANT: See the UndoStack section of cModel for how this works...
        Me.DatabaseUnits = m_DatabaseUnits
        Me.CurrentDisplayUnitSet = m_CurrentDisplayUnitSet
        Me.DisplayUnitSets = m_DisplayUnitSets
        Me.Dimensions = m_Dimensions

        Me.AssignSets = m_AssignSets

        Me.Messages = m_Messages
        Me.UserTableData = m_UserTableData

        Me.StructureSize = m_StructureSize

    End Sub

    Protected Overrides Sub FillRequiredItems()

        MyBase.FillRequiredItems()

    End Sub

    ''' <summary>
    ''' Sets up only the undoer and clears the current group; the data collections are left
    ''' untouched.
    ''' </summary>
    Private Sub InitializeMinimum()
        m_Undoer = New cUndoer
        Me.ResetCurrentUndo()
    End Sub


#End Region 'Constructors/Destructors etc.

    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal value As String)
            m_FileName = value
        End Set
    End Property

    Public Property DatabaseUnits() As cUnits
        Get
            Return m_DatabaseUnits
        End Get
        Set(ByVal value As cUnits)
            'ideally you would say this in a more clean way
            Dim areDifferent As Boolean = ((value IsNot Nothing) AndAlso (Not ReferenceEquals(m_DatabaseUnits, value)))
            ' The change test is taken before AssignProperty, since afterwards the field may
            ' already hold value. Assigning Nothing or the instance already held skips recomputing
            ' display unit conversion factors; assigning a different instance recomputes them for
            ' the whole model.
            Me.AssignProperty(Of cUnits)(m_DatabaseUnits, value)
            If areDifferent Then
                cDisplayUnit.UpdateAllDisplayUnitConversionFactors(Me)
            End If
        End Set
    End Property

#Region " Display Units "
    Public ReadOnly Property NumberDisplayUnitSets() As Integer
        Get
            Return m_DisplayUnitSets.Count
        End Get
    End Property

#End Region 'Display Units

#Region " Dimensions "
    ''' <summary>
    ''' MyType returns GetType(cModel), binding the base attribute to this class;
    ''' cCategoryAttribute, cDescriptionAttribute and cUserTableAttribute follow the same pattern.
    ''' </summary>
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cModel)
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
                Return GetType(cModel)
            End Get
        End Property

    End Class

    <cModel.cDisplayName("")> _
    <cModel.cDescription("")> _
    <cModel.cCategory("")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0)> _
    Public Property Dimensions() As cDimensions
        Get
            Return m_Dimensions
        End Get
        Set(ByVal value As cDimensions)
            Me.AssignProperty(Of cDimensions)(m_Dimensions, value)
        End Set
    End Property

#End Region 'Dimensions

#Region " AssignSets "
    <cModel.cDisplayName("")> _
    <cModel.cDescription("")> _
    <cModel.cCategory("")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0)> _
    Public Property AssignSets() As cAssignSetCollection
        Get
            Return m_AssignSets
        End Get
        Set(ByVal value As cAssignSetCollection)
            Me.AssignProperty(Of cAssignSetCollection)(m_AssignSets, value)
        End Set
    End Property

    Public Property CurrentAssignSet() As Integer
        Get
            'Make sure that the current assign set is valid
            Dim IsValid As Boolean = False
            ' Both sides of And are evaluated, but AssignSets is only indexed after the range
            ' check passes. With three sets, index 2 is returned if that set is Alive; -1, 3, or
            ' an index whose set is no longer alive throws IllegalArgument.
            If m_CurrentAssignSet >= 0 And _
                m_CurrentAssignSet <= AssignSets.Count - 1 Then
                If AssignSets(m_CurrentAssignSet).Alive Then
                    IsValid = True
                End If
            End If

            If Not IsValid Then
                Throw New cException(cException.eType.IllegalArgument)
            End If

            Return m_CurrentAssignSet
        End Get
        Set(ByVal value As Integer)
            'Make sure that the current assign set is valid
            Dim IsValid As Boolean = False
            ' Same validation as the getter, done before storing; an invalid value throws and
            ' leaves the previous index in place.
            If value >= 0 And _
                value <= AssignSets.Count - 1 Then
                If AssignSets(value).Alive Then
                    IsValid = True
                End If
            End If

            If Not IsValid Then
                Throw New cException(cException.eType.IllegalArgument)
            End If

            m_CurrentAssignSet = value
        End Set
    End Property

#End Region 'AssignSets

#Region " StructureSize "
    <cModel.cDisplayName("")> _
    <cModel.cDescription("")> _
    <cModel.cCategory("")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(False)> _
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0)> _
    Public Property StructureSize() As cStructureSize
        Get
            Return m_StructureSize
        End Get
        Set(ByVal value As cStructureSize)
            Me.AssignProperty(Of cStructureSize)(m_StructureSize, value)
        End Set
    End Property
#End Region 'StructureSize

#Region " OctRegionsNotPossible "
    <cModel.cDisplayName("")> _
    <cModel.cDescription("")> _
    <cModel.cCategory("")> _
    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.ReadOnly(False)> _
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0)> _
    Public Property OctRegionsNotPossible() As Boolean
        Get
            Return m_OctRegionsNotPossible
        End Get
        Set(ByVal value As Boolean)
            m_OctRegionsNotPossible = value
        End Set
    End Property
#End Region 'OctRegionsNotPossible

#Region " Messages/Warnings/Errors "
    <cModel.cDisplayName("")> _
    <cModel.cDescription("")> _
    <cModel.cCategory("")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.ReadOnly(False)> _
    <cUnit(cDisplayUnit.eType.Text, cUnitAttribute.eCheckMin.None, 0)> _
    Public Property Messages() As cMessageCollection
        Get
            Return m_Messages
        End Get
        Set(ByVal value As cMessageCollection)
            Me.AssignProperty(Of cMessageCollection)(m_Messages, value)
        End Set
    End Property
#End Region 'Messages/Warnings/Errors

#Region " Save/Open related variables "
    Public Property IsLocked() As Boolean
        Get
            Return m_IsLocked
        End Get
        Set(ByVal value As Boolean)
            m_IsLocked = value
        End Set
    End Property


    ''' <summary>
    ''' When forget undo is true, then undos are not set
    ''' </summary>
    Public Overridable Property ForgetUndo() As Boolean
        Get
            ' Reports true either when the flag is set or when no undo group has been started. For
            ' example, m_ForgetUndo False with no current group still reads as True; the setter
            ' only writes the flag.
            Return m_ForgetUndo Or m_CurrentNewUndoGroup Is Nothing
        End Get
        Set(ByVal value As Boolean)
            m_ForgetUndo = value
        End Set
    End Property

#End Region

#Region " User Table Data "
    Public Property UserTableData() As cUserTableDataCollection
        Get
            Return m_UserTableData
        End Get
        Set(ByVal value As cUserTableDataCollection)
            Me.AssignProperty(Of cUserTableDataCollection)(m_UserTableData, value)
        End Set
    End Property
#End Region 'User Table Data

#Region " Undo/Redo "

    Public Property CurrentDisplayUnitSet() As cDisplayUnitSet
        Get
            Return m_CurrentDisplayUnitSet
        End Get
        Set(ByVal value As cDisplayUnitSet)
            Me.AssignProperty(Of cDisplayUnitSet)(m_CurrentDisplayUnitSet, value)
        End Set
    End Property

    Public Property DisplayUnitSets() As cDisplayUnitSetCollection
        Get
            Return m_DisplayUnitSets
        End Get
        Set(ByVal value As cDisplayUnitSetCollection)
            Me.AssignProperty(Of cDisplayUnitSetCollection)(m_DisplayUnitSets, value)
        End Set
    End Property


    Public ReadOnly Property CurrentNewUndo() As cUndoGroup
        Get
            ' A Static local in an instance member, so each model keeps one dummy group, handed
            ' out whenever undo is being forgotten.
            Static CurrentNewUndoGroupDummy As New cUndoGroupDummy

            ' Goes through the property, so the dummy is also returned when the flag is off but no
            ' group has been started yet.
            If ForgetUndo Then
                Return CurrentNewUndoGroupDummy
            Else
                If m_CurrentNewUndoGroup Is Nothing Then
                    Throw New cException(cException.eType.IBOPBug, "Trying to use CurrentNewUndo without starting new undo for the first time")
                Else
                    Return m_CurrentNewUndoGroup
                End If
            End If
        End Get
    End Property

    Public Function StartNextUndo(ByVal name As String) As cUndoGroup
        ' Tests the raw flag rather than the property, so a first group can be started even though
        ' the property reports true while no group exists. The undoer is first asked to remove the
        ' current group if it is empty. With the flag on, the dummy group is returned.
        If Not m_ForgetUndo Then
            RemoveCurrentUndoIfEmpty()
            m_CurrentNewUndoGroup = m_Undoer.StartNextUndo(name)
        End If
        Return CurrentNewUndo
    End Function

    Public Function StartNextUndo(ByVal undoGroup As cUndoGroup) As cUndoGroup
        ' Same sequence as the name overload, but hands an existing group to the undoer.
        If Not m_ForgetUndo Then
            RemoveCurrentUndoIfEmpty()
            m_CurrentNewUndoGroup = m_Undoer.StartNextUndo(undoGroup)
        End If
        Return CurrentNewUndo
    End Function


    Public Overridable Sub Redo()
        ' The caller's flag is saved and undo forced on, so anything asking for CurrentNewUndo
        ' during the replay gets the dummy. Links are cleared, external observers get an add-only
        ' update, the undoer redoes, the current group is dropped, links are rebuilt, and the
        ' saved flag is restored.
        Dim OldForgetUndoState As Boolean = m_ForgetUndo
        m_ForgetUndo = True

        CommonToClear()
        CommonToExternalUpdateAddOnly()

        m_Undoer.Redo()
        ' After a redo the next edit must call StartNextUndo again, because the current group is
        ' cleared here.
        Me.ResetCurrentUndo()

        CommonToUpdateAddOnly()

        m_ForgetUndo = OldForgetUndoState
    End Sub

    Public Overridable Sub Undo()
        ' Mirrors Redo step for step, with the undoer stepping backward instead.
        Dim OldForgetUndoState As Boolean = m_ForgetUndo
        m_ForgetUndo = True

        CommonToClear()
        CommonToExternalUpdateAddOnly()

        m_Undoer.Undo()
        Me.ResetCurrentUndo()
        CommonToUpdateAddOnly()

        m_ForgetUndo = OldForgetUndoState
    End Sub

    ''' <summary>
    ''' Unlike Undo, this leaves ForgetUndo alone and takes the new current group from the undoer's
    ''' result instead of clearing it.
    ''' </summary>
    Public Sub UndoForm()
        CommonToClear()
        CommonToExternalUpdateAddOnly()

        m_CurrentNewUndoGroup = m_Undoer.UndoForm()

        CommonToUpdateAddOnly()
    End Sub

    Public Overridable Sub KillUndo()
        ' Empties the undoer's history and clears the current group, so the ForgetUndo getter
        ' reports true until StartNextUndo runs.
        m_Undoer.KillUndo()
        ResetCurrentUndo()
    End Sub

    Public Function CanUndo(ByRef name As String) As Boolean
        Return m_Undoer.CanUndo(name)
    End Function

    Public Function CanUndo(ByRef names As List(Of String)) As Boolean
        Return m_Undoer.CanUndo(names)
    End Function

    Public Function CanRedo(ByRef name As String) As Boolean
        Return m_Undoer.CanRedo(name)
    End Function

    Public Function CanRedo(ByRef names As List(Of String)) As Boolean
        Return m_Undoer.CanRedo(names)
    End Function

    Public Function LastUndoText() As String
        Return m_Undoer.LastUndoText()
    End Function

    Public Function LastRedoText() As String
        Return m_Undoer.LastRedoText()
    End Function

    Public Function UndoList() As List(Of String)
        ' Always returns a list: if the undoer reports nothing to undo, whatever it put into this
        ' list is discarded and an empty list is returned.
        Dim list As New List(Of String)
        If m_Undoer.CanUndo(list) Then
            Return list
        Else
            Return New List(Of String)
        End If
    End Function

    Public Function RedoList() As List(Of String)
        ' Same pattern as UndoList, for redo names.
        Dim list As New List(Of String)
        If m_Undoer.CanRedo(list) Then
            Return list
        Else
            Return New List(Of String)
        End If
    End Function

    Public ReadOnly Property UndoStackCount() As Integer
        Get
            Return m_Undoer.UndoStackCount
        End Get
    End Property

    Public Overridable Sub SetCurrentUndo(ByVal undoGroup As cUndoGroup)
        ' Newer groups are folded down until undoGroup is current. Each pass removes the current
        ' group from the undoer, takes the undoer's new current group and combines the removed one
        ' into it. For groups A, B, C with C current and target A, C is merged into B, then B into
        ' A. The loop also stops if removal fails or no group remains, and undoGroup then becomes
        ' current anyway.
        If m_CurrentNewUndoGroup IsNot Nothing Then
            While Not ReferenceEquals(undoGroup, m_CurrentNewUndoGroup)
                Dim tmpGroup As cUndoGroup = m_CurrentNewUndoGroup
                If Not m_Undoer.RemoveUndo(m_CurrentNewUndoGroup) Then
                    Exit While
                End If
                m_CurrentNewUndoGroup = m_Undoer.CurrentNewUndo
                If m_CurrentNewUndoGroup Is Nothing Then
                    Exit While
                End If
                m_CurrentNewUndoGroup.Combine(tmpGroup)
            End While

            m_CurrentNewUndoGroup = undoGroup
        End If
    End Sub

    Public Overridable Sub RemoveCurrentUndoIfEmpty()
        ' If the undoer drops an empty current group, the field is re-read from the undoer so it
        ' does not keep pointing at the removed group.
        If m_CurrentNewUndoGroup IsNot Nothing Then
            If m_Undoer.RemoveCurrentUndoIfEmpty() Then
                Me.UpdateCurrentUndo()
            End If
        End If
    End Sub

    Private Sub ResetCurrentUndo()
        m_CurrentNewUndoGroup = Nothing
    End Sub

    Protected Sub UpdateCurrentUndo()
        m_CurrentNewUndoGroup = m_Undoer.CurrentNewUndo
    End Sub

#End Region 'Undo

#Region "Read and write data"
    Public Overrides Sub Read(ByVal stream As IStreamRead)
        ' Clear empties only the display unit sets. Undo and common-to passes are switched off so
        ' loading neither records undo entries nor triggers per-object link rebuilding.
        Me.Clear()

        Me.ForgetUndo = True
        Me.IsCommonToActive = False

        Dim saveModel As cModel = stream.Model
        ' While MyBase.Read runs, the stream's Model points at this instance; the caller's model
        ' is put back afterward.
        stream.Model = Me
        MyBase.Read(stream)
        stream.Model = saveModel

        Me.IsCommonToActive = True
        ' One CommonToUpdate after loading rebuilds all links, instead of one pass per object
        ' read.
        Me.CommonToUpdate()

        ' Only the raw flag is cleared; the ForgetUndo property still reports true until
        ' StartNextUndo creates a group.
        Me.ForgetUndo = False

    End Sub

    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If
        With stream
            Dim version As Integer
            .ReadStart()
            .Read("s_ClassVersion", version)

            ' Only version 1 is accepted; a higher or lower number throws UnknownVersion.
            If version > 1 Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf version = 1 Then
                ' Reads must follow WriteSelf's order exactly: base data, file name, database
                ' units, current display unit set, display unit sets, dimensions, assign sets,
                ' current assign set index, user table data.
                Call MyBase.ReadSelf(stream)
                .Read("m_FileName", m_FileName)
                .Read(Of cUnits)("m_DatabaseUnits", m_DatabaseUnits)
                .Read(Of cDisplayUnitSet)("m_CurrentDisplayUnitSet", m_CurrentDisplayUnitSet)
                .Read(Of cDisplayUnitSetCollection)("m_DisplayUnitSets", m_DisplayUnitSets)
                .Read(Of cDimensions)("m_Dimensions", m_Dimensions)

                .Read(Of cAssignSetCollection)("m_AssignSets", m_AssignSets)
                .Read("m_CurrentAssignSet", m_CurrentAssignSet)

                .Read(Of cUserTableDataCollection)("m_UserTableData", m_UserTableData)

                ' These values are not stored in the stream, so every load resets them, including
                ' a new empty message collection and structure size.
                m_IsLocked = False
                m_ForgetUndo = True
                m_IsCommonToActive = True

                m_Messages = New cMessageCollection
                m_StructureSize = New cStructureSize
                m_OctRegionsNotPossible = False

            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If
        With stream
            ' Writes the runtime type name, so a derived model's record carries the derived name.
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)

            ' Base data goes first, then the fields in the order ReadSelf reads them back.
            MyBase.WriteSelf(stream)
            .Write("m_FileName", m_FileName)
            ' Object fields are cast to cModelBase so they go through the stream's cModelBase
            ' overload of Write.
            .Write("m_DatabaseUnits", CType(m_DatabaseUnits, cModelBase))
            .Write("m_CurrentDisplayUnitSet", CType(m_CurrentDisplayUnitSet, cModelBase))
            .Write("m_DisplayUnitSets", CType(m_DisplayUnitSets, cModelBase))
            .Write("m_Dimensions", CType(m_Dimensions, cModelBase))
            .Write("m_AssignSets", CType(m_AssignSets, cModelBase))
            .Write("m_CurrentAssignSet", m_CurrentAssignSet)


            .Write("m_UserTableData", CType(m_UserTableData, cModelBase))

            .WriteEnd()
        End With

    End Sub

#End Region 'Read and write data

#Region "Cleanup/Clear/Delete"

    Public Overridable Sub ClearModelCollections(ByVal clearModelType As eClearModelCollectionType)
        'based on the setting, clears the collections in the model

        'clear common to items that may be live, otherwise, the common to item could go away and leave live items in the model
        ' Dialogs and forms should update thier live status based on a common to item at the update step
        Me.CommonToClear()
        'First make a list of every IBaseCollection in the model (that is, every automatically saved collection)
        For Each collection As IBaseCollection In cReflectionHelper.GetPropertiesOfType(Of IBaseCollection)(Me, True)
            Select Case clearModelType
                Case eClearModelCollectionType.All
                    'Automatically kill all items within each collection
                    collection.Clear()

                Case eClearModelCollectionType.AllExceptImmutable
                    'Loop through each item in the collection, killing it if it is not designated as immutable
                    If TypeOf collection Is INamedCollection Then
                        Dim namedcollection As INamedCollection = CType(collection, INamedCollection)
                        ' Runs from the last index down, so if Delete takes an item out of the
                        ' collection, the lower indexes still to be visited stay valid. With Count
                        ' 3 the loop visits 2, 1, 0.
                        For i As Integer = namedcollection.Count - 1 To 0 Step -1
                            If Not namedcollection.IsImmutable(i) Then
                                namedcollection.Item(i).Delete()
                            End If
                        Next
                    Else
                        ' Collections that are not named collections cannot mark immutable items
                        ' and are cleared in full.
                        collection.Clear()
                    End If

                Case eClearModelCollectionType.GeometricObjectsOnly
                    'automatically kill all items within the geometric object collections
                    If TypeOf collection Is IGeometricObjectCollection Then
                        collection.Clear()
                    End If

            End Select
        Next
        ' Every option ends with Clean, which also discards undo history.
        Me.Clean()
    End Sub

    Public Overrides Sub Clean()
        ' Undo history and oct regions are discarded before the base clean. Because KillUndo has
        ' just cleared the current group, this class's ForgetUndo getter reports true here, so the
        ' restore at the end leaves m_ForgetUndo true and StartNextUndo records nothing until
        ' ForgetUndo is set false again.
        Me.KillUndo()
        ClearOctRegions()
        Dim OldForgetUndoState As Boolean = ForgetUndo
        ForgetUndo = True
        MyBase.Clean()
        CommonToClear()
        CommonToExternalUpdateAddOnly()
        CommonToUpdateAddOnly()
        ForgetUndo = OldForgetUndoState
    End Sub

    Public Sub ClearDisplayUnitSets()
        '6/30/10 - don't clean or clear the model when clearning display unit sets.  This causes issues with if the display 
        ' unit sets are cleared after loading 
        m_DisplayUnitSets.Clear()

    End Sub

    Public Sub Clear()
        ' Read calls this first, so loading empties the display unit sets and nothing else before
        ' the stream is read.
        ClearDisplayUnitSets()
    End Sub


#End Region 'Cleanup/Clear/Delete

#Region " Common To "
    Public Property IsCommonToActive() As Boolean
        Get
            Return m_IsCommonToActive
        End Get
        Set(ByVal value As Boolean)
            m_IsCommonToActive = value
        End Set
    End Property

    Public Overrides Sub CommonToSuspendNotify()
        ' Suspends every cModelBase property found by reflection, then this model's own external
        ' observers; an inactive model does nothing at all.
        If Me.IsCommonToActive Then
            For Each item As cModelBase In cReflectionHelper.GetPropertiesOfType(Of cModelBase)(Me, True)
                item.CommonToSuspendNotify()
            Next

            Me.CommonToExternalSuspendNotify()
        End If

    End Sub

    Public Overrides Sub CommonToResumeNotify()
        If Me.IsCommonToActive Then
            ' Child resumes are gated by IsCommonToActive, but the external resume always runs.
            For Each commonTo As cModelBase In cReflectionHelper.GetPropertiesOfType(Of cModelBase)(Me, True)
                commonTo.CommonToResumeNotify()
            Next
        End If
        Me.CommonToExternalResumeNotify()
    End Sub

    Protected Overridable Sub CommonToExternalUpdateAddOnly()
        ' Tests the flag on Me.Model, which for cObjectModel is this same instance.
        If Me.Model.IsCommonToActive Then
            For Each commonTo As IObserver In Me.CommonToList
                commonTo.CommonToUpdateAddOnly()
            Next
        End If
    End Sub

    Public Overrides Sub CommonToUpdate()
        ' All links are cleared before each child gets an add-only update, so rebuilding starts
        ' from empty links.
        If Me.IsCommonToActive Then
            'check to see if we need to make sure we don't leave big items left around
            Me.CommonToClear()
            For Each commonTo As cModelBase In cReflectionHelper.GetPropertiesOfType(Of cModelBase)(Me, True)
                commonTo.CommonToUpdateAddOnly()
            Next
        End If
    End Sub

    Public Overrides Sub CommonToClear()
        ' Runs whether or not IsCommonToActive is set. It covers named model objects and named
        ' collections but does not call the base clear, which CommonToExternalClear does.
        For Each commonTo As cModelNamed In cReflectionHelper.GetPropertiesOfType(Of cModelNamed)(Me, True)
            commonTo.CommonToClear()
        Next
        For Each commonTo As INamedCollection In cReflectionHelper.GetPropertiesOfType(Of INamedCollection)(Me, True)
            commonTo.CommonToClear()
        Next
    End Sub

    Public Overridable Sub CommonToExternalClear()
        ' Reaches the base class's own clear, which the CommonToClear override skips.
        MyBase.CommonToClear()
    End Sub

    Protected Overridable Sub CommonToExternalSuspendNotify()
        MyBase.CommonToSuspendNotify()
    End Sub

    Protected Overridable Sub CommonToExternalResumeNotify()
        MyBase.CommonToResumeNotify()
    End Sub

#End Region 'Common To

#Region "Misc functions"

    Public Overrides Sub CheckSelf()
        MyBase.CheckSelf()
    End Sub

    Public Sub ClearMessages()
        ' Creates the collection first if it is missing, so the Clear call below always has an
        ' object.
        If Me.Messages Is Nothing Then Me.Messages = New cMessageCollection
        Me.Messages.Clear()
    End Sub


    Public Function DatabaseUnitsAreMetric() As Boolean
        ' Only inch and ft count as non-metric; any other length unit returns True.
        If Me.DatabaseUnits.Length = cUnits.eLength.inch Or Me.DatabaseUnits.Length = cUnits.eLength.ft Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Empty in this class; derived models can override it to seed data.
    ''' </summary>
    Public Overridable Sub FillInitialData()
    End Sub

#End Region 'Misc functions


#Region "Reporting"

    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cModel)
            End Get
        End Property

    End Class

    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        Public Sub New(ByVal DefaultUserFieldName As String, _
                       ByVal ShowField As Boolean, _
                       Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cModel)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Fills any tables that should be generated
    ''' </summary>
    ''' <param name="createTableEvenIfBlank"> If true, then even if the table would have 0 columns, create a table (with no data), 
    ''' the purpose is to make sure that all the requested tables are created</param>
    Public Overridable Sub FillTables(ByVal tables As cTableCollection, ByVal createTableEvenIfBlank As Boolean)
        ' Each table may fill its own data object first, and a False result skips it. Otherwise
        ' the property named by DataObjectPropertyName is read by reflection, and if it holds a
        ' cModelBase, records are written while CurrentAssignSet is switched to the table's assign
        ' set (0 when it has no item collection), then restored.
        If tables Is Nothing Then Throw New cException(cException.eType.NullPointer)

        For Each table As cTable In tables
            Dim generateTable As Boolean = True        'Assume a table should be generated
            If table.TableFillsDataObject Then
                generateTable = table.FillDataObject()
            End If
            If generateTable Then
                Dim modelObject As cModelBase = TryCast(cReflectionHelper.GetPropertyValue(Me, table.DataObjectPropertyName), cModelBase)
                If modelObject IsNot Nothing Then
                    Dim originalAssignSet As Integer = 0
                    If table.UserTableItemCollection IsNot Nothing Then originalAssignSet = table.UserTableItemCollection.AssignSet
                    ' Reading and setting CurrentAssignSet both validate, so an index that is not
                    ' a live set throws IllegalArgument before any record is written.
                    Dim saveAssignSet As Integer = Me.CurrentAssignSet
                    Me.CurrentAssignSet = originalAssignSet
                    ' The two -1 arguments are passed through unchanged to every table written
                    ' here.
                    modelObject.WriteTableRecord(table, tables.ConvertUnits, tables.ShowFormatted, -1, -1)
                    Me.CurrentAssignSet = saveAssignSet
                    ' If writing added no columns and a table was requested regardless, an empty
                    ' table of the table's NewObjectType is created instead.
                    If createTableEvenIfBlank AndAlso table.DataTable.Columns.Count = 0 Then
                        'data was unable to fill the table, but we need to create the table anyways.
                        table.CreateTable(table.NewObjectType)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes data associated with a special field name to the table
    ''' </summary>
    ''' <param name="fieldName">If field's have multiple elements, then the elements are separated with a comma</param>
    ''' <returns>String value of the field name </returns>
    Public Overridable Function GetReportFieldValue(ByVal fieldName As String) As String
        ' This class returns an empty string for every field name; derived models supply actual
        ' values.
        Return ""
    End Function

    Public Function GetReportNamedDisplay(ByVal namedDisplay As String, ByVal width As [Nullable](Of Double), ByVal height As [Nullable](Of Double)) As Image

        ' Returns Nothing for every request here.
        Return Nothing
    End Function

    Public Function GetReportCalculations(ByVal calcType As String, ByVal itemName As String) As List(Of cModelNamed)

        ' Returns Nothing for every request here.
        Return Nothing
    End Function

#End Region 'Reporting

End Class
