Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Base for all model objects. It holds identity, container and model links, and subject-list
''' registration, and it changes property attributes seen by property grids and tables.
''' </summary>
Public MustInherit Class cModelBase
    Inherits System.ComponentModel.ExpandableObjectConverter
    Implements IObserver
    Implements ICloneable

#Region "Class Data"
    ''' <summary>
    ''' Written by WriteSelf and checked by ReadSelf. When the stored layout changes, raise this
    ''' and add a matching branch in ReadSelf.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1
#End Region

#Region "Stored Data"
    Private m_Guid As String
    Private m_Alive As Boolean
    Private m_Container As cModelBase 'object may be in stateTrackingCollection, cbaCollection, or any other class
    ''' <summary>
    ''' Set only by the Container setter, always to the container's model.
    ''' </summary>
    Private m_Model As cModel
#End Region
    ''' <summary>
    ''' Per instance, so each new object hides its non-program properties again on its first
    ''' SetAttributes.
    ''' </summary>
    Private m_BrowsableAttributesHaveBeenSetToFalseForPropertiesNotInProgram As Boolean = False
    Private m_InitializeModelDependentItems As Boolean
    Private m_BoundPropertyGrid As PropertyGrid
    Private m_ForceInitializeModelDependentItems As Boolean
    ''' <summary>
    ''' True only during ResetToDefaults.
    ''' </summary>
    Protected m_InitalizeIsForResetToDefault As Boolean

    'for the below vars, see SetSubjectToChange and the next few properites
    Private m_OnCommonToChangeActionForKill As cModelBase.eOnCommonToChangeActionForKill
    Private m_CommonToUpdateType As eCommonToUpdateType
    ''' <summary>
    ''' True only while ContainerTemp assigns the container.
    ''' </summary>
    Private m_commonToUpdateSkip As Boolean
    Private m_commonToDoNotObserve As Boolean

    ''' <summary>
    ''' Set only inside ContainerTemp, and suppresses CheckSelf in the Container setter.
    ''' </summary>
    Private m_IsTempContainer As Boolean = False

    Protected Const CategoryMisc As String = "Miscellaneous\0"

    Public MustOverride Function Clone() As cModelBase

    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' VB runs this base constructor before the derived class's field initializers and
    ''' constructor body. With DoInitialize True, overrides of InitializeMeFrom and
    ''' SetContainers therefore run before the derived fields are set.
    ''' </summary>
    Public Sub New(DoInitialize As Boolean)
        Me.m_Container = Nothing
        Me.m_Model = Nothing
        Me.m_CommonToUpdateType = eCommonToUpdateType.None
        Me.m_commonToUpdateSkip = False
        Me.m_commonToDoNotObserve = False
        If DoInitialize Then
            Me.Initialize()
        End If
    End Sub

    ''' <summary>
    ''' Explicit and constant implementation of the clone method of
    ''' System.ICloneable.
    ''' </summary>
    ''' <remarks>
    ''' Test - File New, select group w/ beam, copy/paste, clone/name changed
    ''' </remarks>
    Private Function CloneObject() As Object Implements ICloneable.Clone
        ' The explicit ICloneable member forwards to the typed Clone, which every derived
        ' class must supply.
        Return Clone()
    End Function

    ''' <summary>
    ''' Entries are removed from the subject lists before the state is reset, and added back
    ''' after SetContainers, so the lists hold only current values. Called from the constructor,
    ''' Model is still Nothing and the remove and add calls return at once.
    ''' </summary>
    Public Sub Initialize()
        Me.CommonToUpdateRemoveOnly()
        Me.InitializeMeFrom(Nothing)
        If Not Me.HasModel Then
        Else
            ' The force flag makes InitializeModelDependentItems act even after its own flag
            ' was cleared. It is switched off again so that later container assignments only
            ' act while the flag is set.
            Me.m_ForceInitializeModelDependentItems = True
            Me.InitializeModelDependentItems()
            Me.m_ForceInitializeModelDependentItems = False
        End If
        Me.SetContainers()
        Me.CommonToUpdateAddOnly()
    End Sub

    'Comment Date: 5/2/07
    'All initialize methods (such as this) perform the following:
    '   1. Calls Initialize() for each of the properties of the class (with no commonto removal/add)
    '   2. Calls SetContainers()
    '   3. CommonToAdd 
    Public Sub InitializeFrom(ByVal value As cModelBase)
        Me.CommonToUpdateRemoveOnly()
        Me.InitializeMeFrom(value)
        Me.SetContainers()
        Me.CommonToUpdateAddOnly()
        ' Unlike Initialize, a copy is checked with CheckSelf once its containers are set.
        Me.CheckSelf()
    End Sub

    ''' <summary>
    ''' Given a source, the Guid, Alive state, kill action, observe flag and bound grid are
    ''' copied, but not Container or Model. The copy shares the source's Guid until UpdateGuid
    ''' is called.
    ''' </summary>
    Protected Overridable Sub InitializeMeFrom(value As cModelBase)
        Dim initializeDefaults As Boolean = True
        Me.m_InitializeModelDependentItems = True
        If value IsNot Nothing Then
            initializeDefaults = False
            Me.m_InitializeModelDependentItems = value.m_InitializeModelDependentItems
            Me.m_Guid = value.m_Guid
            Me.m_Alive = value.m_Alive
            Me.m_OnCommonToChangeActionForKill = value.m_OnCommonToChangeActionForKill
            Me.m_commonToDoNotObserve = value.m_commonToDoNotObserve
            Me.m_BoundPropertyGrid = value.m_BoundPropertyGrid
        End If
        ' During ResetToDefaults this block is skipped, so the Guid, Alive, kill action,
        ' observe flag and grid binding survive and existing references stay valid.
        If initializeDefaults AndAlso Not Me.m_InitalizeIsForResetToDefault Then
            ' An existing Guid is kept, and only Nothing or an empty string gets a new one.
            If Me.m_Guid Is Nothing Then
                Me.m_Guid = System.Guid.NewGuid().ToString
            ElseIf Me.m_Guid = "" Then
                Me.m_Guid = System.Guid.NewGuid().ToString
            End If
            ' A new object starts not Alive. Alive must be set True before it registers in any
            ' subject list.
            Me.m_Alive = False
            Me.m_OnCommonToChangeActionForKill = eOnCommonToChangeActionForKill.Kill
            Me.m_commonToDoNotObserve = False
            Me.m_BoundPropertyGrid = Nothing
        End If
    End Sub

    Public Overridable Function IsDefault() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The flag is consumed here. Derived overrides must test it or
    ''' ForceInitializeModelDependentItems before calling this base.
    ''' </summary>
    Protected Overridable Sub InitializeModelDependentItems()
        If Me.m_InitializeModelDependentItems OrElse Me.ForceInitializeModelDependentItems Then
            Me.m_InitializeModelDependentItems = False
        End If
    End Sub

    Public Sub ResetToDefaults()
        'Resets the current state to a single clean state (ie calls Initialize()); 
        ' differs from initialize in that existing references to the item are maintained.

        'Performs the Following:
        '   remove common to references 
        '   sets to default state via initializer
        '   Add common to references
        '   refresh property grid if it exists

        Me.CommonToUpdateRemoveOnly()

        ' This flag makes InitializeMeFrom keep identity and bindings, as noted there.
        Me.m_InitalizeIsForResetToDefault = True
        Me.InitializeMeFrom(Nothing)
        Me.m_InitalizeIsForResetToDefault = False
        If Not Me.HasModel Then
        Else
            Me.m_ForceInitializeModelDependentItems = True
            Me.InitializeModelDependentItems()
            Me.m_ForceInitializeModelDependentItems = False
        End If

        Me.CommonToUpdateAddOnly()

        ' Only a bound grid is refreshed.
        If Me.m_BoundPropertyGrid IsNot Nothing Then
            Me.m_BoundPropertyGrid.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Derived classes set the Container of their child objects to Me here. It runs after every
    ''' initialize, container change and Read.
    ''' </summary>
    Protected Overridable Sub SetContainers()
    End Sub

    Protected Overridable Sub FillRequiredItems()
    End Sub
#Region "Wrapper for Inherited Container Properties; with added model pointing"

#Region "Public Interface"

    ''' <summary>
    ''' Unique identifier for the item.
    ''' </summary>
    ''' <remarks></remarks>
    <[ReadOnly](False)>
    <cDisplayName("GUID")>
    <cCategory(cModelBase.CategoryMisc)>
    <cDescription("Unique identifier for the item.")>
    <cUnit(cDisplayUnit.eType.Text)>
    <Browsable(False)> 'This gets serialized via WriteSelf of the Base.  Not unique properties should not display in the property grid.
    Public Property Guid As String
        Get
            Return Me.m_Guid
        End Get
        Set(value As String)
            Me.m_Guid = value
        End Set
    End Property

    ''' <summary>
    ''' Alive property, used in conjunction with Clean().  Also some variables set in subjects that are deleting the item or parts of the 
    ''' item will be reset to 0 or some other default if a pointer to a dead item is found.
    ''' </summary>
    ''' <remarks>
    ''' Primarily used for removing elements in lists.  Each list is filled as the items of the subject item are filled.
    ''' </remarks>

    <[ReadOnly](False)>
    <Browsable(False)>
    Public Overridable Property Alive() As Boolean
        Get
            Return Me.m_Alive
        End Get
        Set(ByVal value As Boolean)
            Dim myCollection As IBaseCollection
            Dim e As cCommonToChangeArgs

            ' Setting the same value returns at once, so the collection never gets a duplicate
            ' add or kill message.
            If Me.m_Alive = value Then Exit Property

            ' The order of flag and call differs on purpose. On True the flag is set before
            ' the add, and on False the remove runs before the flag clears. CommonToUpdate
            ' therefore always runs while Alive is True, which AssignPropertyWithCommonTo
            ' requires before it touches a collection.
            If value = True Then
                Me.m_Alive = value
                Me.CommonToUpdateAddOnly() 'receive the subject of this alive change
            Else
                Me.CommonToUpdateRemoveOnly() 'don't receive the subject
                Me.m_Alive = value
            End If

            'Give the collection that holds this item the message about the alive toggle
            myCollection = ContainerOfTypeCollection(Of IBaseCollection)()
            ' Only the nearest IBaseCollection above this object is told about the change.
            ' Collections further up are not.
            If myCollection IsNot Nothing Then
                If value Then
                    e = New cCommonToChangeArgsCollectionAdd
                Else
                    e = New cCommonToChangeArgsCollectionKill
                End If

                myCollection.CommonToNotify(e)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The observer's liveness is the Alive property, so an object that is not Alive is
    ''' reported dead to its subjects.
    ''' </summary>
    <Browsable(False)>
    Private ReadOnly Property IsAliveObserver() As Boolean Implements IObserver.IsAlive
        Get
            Return Me.Alive
        End Get
    End Property

    ''' <summary>
    ''' See OnCommonToChange: Meaning that if the item is part of a .CommonTo collection, the item will not return a message via ObserverInfo
    ''' And furthermore, it will not count toward the total number of observers (returned by CommonToCount) because it will not observe the subject.
    ''' 
    ''' In this way, the item will not be included in the cInfo message ("Used by 1 item")
    ''' Currently used for DPEs that are used for parametric definitions.
    ''' </summary>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public Overridable Property CommonToDoNotObserve() As Boolean
        Get
            Return Me.m_commonToDoNotObserve
        End Get
        Set(ByVal value As Boolean)
            Me.m_commonToDoNotObserve = value
        End Set
    End Property

    <Browsable(False)>
    Protected ReadOnly Property CommonToIsUpdateAdd() As Boolean
        Get
            Return (Me.m_CommonToUpdateType = eCommonToUpdateType.RemoveAndAdd) Or
            (Me.m_CommonToUpdateType = eCommonToUpdateType.AddOnly)
        End Get
    End Property

    <[ReadOnly](True)>
    <Browsable(False)>
    Protected ReadOnly Property CommonToIsUpdateRemove() As Boolean
        Get
            Return (Me.m_CommonToUpdateType = eCommonToUpdateType.RemoveAndAdd) Or
            (Me.m_CommonToUpdateType = eCommonToUpdateType.RemoveOnly)
        End Get
    End Property

    <[ReadOnly](True)>
    <Browsable(False)>
    Protected ReadOnly Property CommonToIsUpdateRemoveOrAdd() As Boolean
        Get
            Return Not (Me.m_CommonToUpdateType = eCommonToUpdateType.None)
        End Get
    End Property

    <[ReadOnly](True)>
    <Browsable(False)>
    Protected ReadOnly Property CommonToIsUpdateRemoveAndAdd() As Boolean
        Get
            Return (Me.m_CommonToUpdateType = eCommonToUpdateType.RemoveAndAdd)
        End Get
    End Property

#Region "New Container of Type"
#Region "cModelBase"
    <Browsable(False)>
    <cOutsideReference()>
    <[ReadOnly](False)>
    Public Overridable Property Container() As cModelBase
        Get
            Return Me.m_Container
        End Get
        Set(ByVal value As cModelBase)

            Dim UpdateCommonTo As Boolean = True

            'Setting to nothing
            If value Is Nothing OrElse value.Model Is Nothing Then

                ' The test reads the update type of the old container, not of this object.
                ' When the object had no container, no removal is attempted.
                UpdateCommonTo = Not Me.m_commonToUpdateSkip AndAlso (Me.m_Container IsNot Nothing) AndAlso (Me.m_Container.CommonToIsUpdateRemoveOrAdd)

                If (UpdateCommonTo) Then
                    CommonToUpdateRemoveOnly()
                End If

                ' The container is stored even when it has no model, so Container can be set
                ' while Model and HasModel report Nothing.
                Me.m_Container = value
                Me.m_Model = Nothing

                If UpdateCommonTo Then
                    Me.m_CommonToUpdateType = eCommonToUpdateType.None
                End If

                Me.SetContainers()


            Else 'Setting a new container

                'Check that the new container model is the same as the existing container
                'If they change the model yet keep the pointer to the object in a collection pointing to 
                ' the previous model, then the program will crash when a command is issued on that collection to update the 
                ' coll list (.CommonToRemoveItem after altering the .CommonTo reference in this item).
                Debug.Assert((Me.m_Container Is Nothing) OrElse (Me.m_Container.Model Is Nothing) OrElse _
                                (value Is Me.m_Container) OrElse ((value.Model Is Me.m_Container.Model)))

                ' Removal runs before m_Container and m_Model change, because
                ' CommonToUpdateRemoveOnly exits at once when Model is Nothing. It must see
                ' the old model to drop this object from the old subject lists.
                UpdateCommonTo = Not Me.m_commonToUpdateSkip AndAlso (Me.m_Container IsNot Nothing) AndAlso (Me.m_Container.CommonToIsUpdateRemoveOrAdd)

                If (UpdateCommonTo) Then
                    CommonToUpdateRemoveOnly()
                End If

                Me.m_Container = value
                ' Model is always taken from the container and never set any other way, so
                ' every object in a tree shares its container's model.
                Me.m_Model = value.Model

                UpdateCommonTo = Not Me.m_commonToUpdateSkip AndAlso (Me.m_Container IsNot Nothing) AndAlso (Me.m_Container.CommonToIsUpdateRemoveOrAdd)


                ' RemoveAndAdd stays set after the call, so later property changes on this
                ' object keep updating the subject lists through the CommonToIsUpdate flags.
                If (UpdateCommonTo) AndAlso (Not Me.Model Is Nothing) Then
                    Me.m_CommonToUpdateType = eCommonToUpdateType.RemoveAndAdd
                End If

                ' SetContainers runs before this object's add, so child objects already carry
                ' the model when CommonToUpdateAddOnly runs.
                Me.SetContainers()

                If UpdateCommonTo Then
                    Me.CommonToUpdateAddOnly()
                End If

                If Not Me.Model Is Nothing Then
                    ' This runs on every container assignment that has a model. It only does
                    ' work while m_InitializeModelDependentItems is still set, or while it is
                    ' forced.
                    Me.InitializeModelDependentItems()
                End If

                ' CheckSelf is skipped when the assignment comes from ContainerTemp.
                If Me.m_IsTempContainer = False Then
                    Me.CheckSelf()
                End If


            End If

        End Set

    End Property

    ''' <summary>
    ''' See property container(ByVal value as cModelBase)
    ''' Performs the same action as property container(ByVal value as cModelBase) withO
    ''' out commonto related actions
    ''' </summary>
    ''' <remarks>
    ''' Used when DPE is made pointing to another DPE in a change report set DPE.Value. When a temp DPE is
    ''' created for use in a change report, it does not need to be a part of commonto.
    ''' </remarks>
    <Browsable(False)>
    <cOutsideReference()>
    Public WriteOnly Property ContainerTemp() As cModelBase
        Set(value As cModelBase)
            ' With the type set to None and the skip flag set, every UpdateCommonTo test in
            ' the Container setter is False. The object is placed without any remove or add,
            ' and its type stays None afterwards.
            Me.m_CommonToUpdateType = eCommonToUpdateType.None
            Me.m_commonToUpdateSkip = True
            Me.m_IsTempContainer = True
            Me.Container = value
            Me.m_IsTempContainer = False
            Me.m_commonToUpdateSkip = False
        End Set
    End Property

    <Browsable(False)>
    <cOutsideReference()>
    <[ReadOnly](False)>
    Public Overridable ReadOnly Property Model() As cModel
        <DebuggerStepThrough()>
        Get
            Return Me.m_Model
        End Get
    End Property

    <[ReadOnly](False)>
    <Browsable(False)>
    Public ReadOnly Property HasModel() As Boolean
        <DebuggerStepThrough()>
        Get
            Return Not (Me.Model Is Nothing)
        End Get

    End Property

    ''' <summary>
    ''' Throws a NullPointer cException when there is no model, unless
    ''' xApplication.SkipModelCheck is set.
    ''' </summary>
    Public Sub CheckIfHasModelWithException()
        If Not xApplication.SkipModelCheck AndAlso Not Me.HasModel Then
            Throw New cException(cException.eType.NullPointer, "Model is currently Nothing")
        End If
    End Sub

#End Region

#Region "cModelNamed"
    <cOutsideReference()>
    <[ReadOnly](False)>
    <Browsable(False)>
    Public ReadOnly Property NamedContainer() As cModelNamed
        Get
            Return Me.ContainerOfType(Of cModelNamed)()
        End Get
    End Property
#End Region

#Region "cModelBase (Model Object)"
    <Browsable(False)>
    <[ReadOnly](False)>
    <cOutsideReference()>
    Public ReadOnly Property ModelObject() As cModelBase
        Get

            ' Walks up to the first INamedCollection. If that collection sits directly under a
            ' cModel, it returns the object just below the collection, which must be a
            ' cModelNamed or CType throws. Example: Model > collection > item > part gives
            ' item for both item and part.
            Dim current As cModelBase = Me
            Dim test As cModelBase = Me.Container

            If test IsNot Nothing Then
                Do Until TypeOf test Is INamedCollection
                    current = test
                    test = test.Container
                    If test Is Nothing Then
                        test = Nothing
                        Exit Do
                    End If
                Loop

                If test IsNot Nothing Then
                    If Not test.Container Is Nothing AndAlso TypeOf test.Container Is cModel Then
                        Return CType(current, cModelNamed)
                    End If
                Else
                    ' Used only when no INamedCollection is found above. It then returns the
                    ' ancestor directly under the cModel, or Nothing when no cModel is
                    ' reached.
                    current = Me
                    test = Me.Container
                    Do Until TypeOf test Is cModel
                        current = test
                        test = test.Container
                        If test Is Nothing Then
                            test = Nothing
                            Exit Do
                        End If
                    Loop

                    If test IsNot Nothing Then
                        Return current
                    End If
                End If
            End If

            ' Also returned when the INamedCollection found is not held directly by a cModel.
            ' The cModel walk is not tried in that case.
            Return Nothing
        End Get
    End Property
#End Region

#End Region 'new container of type

#Region "Named Collection Interface"
    ''' <summary>
    ''' Property for objects within an INamedCollection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Necessary for neumeric and cycleDPEs.  If a cycleDPE is created using the context stripe and there are more cycleDPEs
    ''' 
    ''' </remarks>
    <[ReadOnly](False)>
    <Browsable(False)>
    <cOutsideReference()>
    Public ReadOnly Property ModelCollection() As INamedCollection
        Get
            Dim test As cModelBase = Me.Container

            If test IsNot Nothing Then
                Do Until TypeOf test Is INamedCollection
                    test = test.Container
                    If test Is Nothing Then
                        test = Nothing
                        Exit Do
                    End If
                Loop

                ' Nothing is returned unless the first INamedCollection above this object is
                ' held directly by a cModel.
                If test IsNot Nothing AndAlso Not test.Container Is Nothing AndAlso TypeOf test.Container Is cModel Then
                    Return CType(test, INamedCollection)
                End If
            End If

            Return Nothing
        End Get
    End Property

#End Region


#End Region

    <Browsable(False)>
    Public Property OnCommonToChangeActionForKill() As eOnCommonToChangeActionForKill
        Get
            Return Me.m_OnCommonToChangeActionForKill
        End Get
        Set(ByVal Value As eOnCommonToChangeActionForKill)
            Me.m_OnCommonToChangeActionForKill = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property BoundPropertyGrid() As PropertyGrid
        Get
            Return Me.m_BoundPropertyGrid
        End Get
        Set(ByVal Value As PropertyGrid)
            Me.m_BoundPropertyGrid = Value
        End Set
    End Property

    <Browsable(False)>
    Protected ReadOnly Property ClassTypeText() As String
        Get
            ' Only attributes declared on the object's own class count, since inherited ones
            ' are not searched. The first one with non-blank text wins, translated with the
            ' full type name as context, and an empty string is returned when there is none.
            For Each attr As Attribute In Me.GetType().GetCustomAttributes(False)
                Dim typeTextAttribute As cClassTypeTextAttributeBase = TryCast(attr, cClassTypeTextAttributeBase)
                If typeTextAttribute IsNot Nothing AndAlso typeTextAttribute.TypeText IsNot Nothing AndAlso Trim(typeTextAttribute.TypeText) <> "" Then
                    Return cI18N.GT(typeTextAttribute.TypeText, Me.GetType().FullName)
                End If
            Next
            Return ""
        End Get
    End Property

    <Browsable(False)>
    Protected ReadOnly Property MyIndex() As Integer
        Get
            Dim myCollection As IBaseCollection = Me.ContainerOfTypeCollection(Of IBaseCollection)()
            ' -1 when no IBaseCollection holds this object at any level.
            Return If(myCollection IsNot Nothing, myCollection(Me), -1)
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsModelObject() As Boolean
        Get
            ' True for the model itself, for direct children of the model, and for items of an
            ' INamedCollection held directly by the model. Deeper objects give False.
            If TypeOf Me Is cModel Then
                Return True
            End If
            If Me.Container IsNot Nothing Then
                If TypeOf Me.Container Is cModel Then
                    Return True
                End If
                If Me.Container.Container IsNot Nothing AndAlso TypeOf Me.Container Is INamedCollection AndAlso TypeOf Me.Container.Container Is cModel Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    <Browsable(False)>
    Protected ReadOnly Property ForceInitializeModelDependentItems() As Boolean
        Get
            Return Me.m_ForceInitializeModelDependentItems
        End Get
    End Property

    ''' <summary>
    ''' The search starts at Container, never at Me, and returns the nearest match or Nothing.
    ''' </summary>
    Public Function ContainerOfType(Of T As cModelBase)() As T
        Dim current As cModelBase = Me.Container
        If current IsNot Nothing Then
            Do While TryCast(current, T) Is Nothing
                current = current.Container
                If current Is Nothing Then
                    Return Nothing
                End If
            Loop
        End If
        Return DirectCast(current, T)
    End Function

    ''' <summary>
    ''' Like ContainerOfType, but matches interfaces. The nearest ancestor of type T wins.
    ''' </summary>
    Public Function ContainerOfTypeCollection(Of T As IBaseCollection)() As T
        Dim current As cModelBase = Me.Container
        Do
            If current Is Nothing Then
                Return Nothing
            End If
            If TypeOf current Is T Then
                Return cCastHelper.Cast(Of T)(current)
            End If
            current = current.Container
        Loop
    End Function

    Protected Function ContainerImplementingInterface(Of T)() As T
        Dim current As cModelBase = Me.Container
        Do
            If current Is Nothing Then
                Return Nothing
            End If
            If TypeOf current Is T Then
                Return cCastHelper.Cast(Of T)(current)
            End If
            current = current.Container
        Loop
    End Function

    Protected Sub SetContainerToMe(Of T As cModelBase)(currentValue As T)
        If currentValue IsNot Nothing Then
            currentValue.Container = Me
        End If
    End Sub

    ''' <summary>
    ''' Assigns the given value to currentValue and sets the container of the new value to this object.
    ''' </summary>
    ''' <typeparam name="T">The type of the two variables</typeparam>
    ''' <param name="currentValue">the actual value to change</param>
    ''' <param name="newValue">given value</param>
    Protected Sub AssignProperty(Of T As cModelBase)(ByRef currentValue As T, ByVal newValue As T)

        ' The old value is dropped from the subject lists only when its container takes part
        ' in updates. Its Container pointer is left as it was.
        If currentValue IsNot Nothing Then
            Dim updateContainer As Boolean = (currentValue.Container IsNot Nothing) AndAlso (currentValue.Container.CommonToIsUpdateRemoveOrAdd)

            If updateContainer Then

                currentValue.CommonToUpdateRemoveOnly()

            End If
        End If

        currentValue = newValue

        If currentValue IsNot Nothing Then
            ' The Container setter sets the model and adds the new value to the subject lists.
            currentValue.Container = Me
        End If

    End Sub

    Protected Sub AssignProperty(Of T As cModelBase)(ByRef currentValue As T, ByVal newValue As T, ByVal changePropertyName As String)
        Call AssignProperty(Of T)(currentValue, newValue)

        'set the changeProperty
        If newValue IsNot Nothing Then
            ' The change property is set after the container, so the value already has its
            ' model when SetChangeProperty runs.
            newValue.SetChangeProperty(changePropertyName) 'intended for options tree but may apply for other properties where 2+ stripes store a deais
        End If
    End Sub

    Protected Sub AssignProperty(Of T As cModelBase)(ByRef currentValue As T, ByVal newValue As T, ByVal collection As IBaseCollection)
        Call AssignProperty(Of T)(currentValue, newValue)
        'set the collection
        If newValue IsNot Nothing Then
            newValue.SetChangeCollection(collection)
        End If
    End Sub

    Protected Function ContainsProperty(Of TObject, T)(ByVal PropertyName As String, _
        ByVal p As System.Linq.Expressions.Expression( _
            Of System.Func(Of TObject, T))) As Boolean

        ' Property names are compared case-insensitively.
        Return StrComp(PropertyName, Me.GetPropertyName(p), CompareMethod.Text) = 0
    End Function

    Protected Function GetPropertyName(Of TObject, T)(ByVal p As System.Linq.Expressions.Expression( _
            Of System.Func(Of TObject, T))) As String
        Return cReflectionHelper.GetPropertyName(p)
    End Function
    ''' <summary>
    ''' The grid is refreshed only when the attribute was changed.
    ''' </summary>
    Public Function ModifyAttributeBrowsable(Of TObject, T)(ByVal p As System.Linq.Expressions.Expression( _
            Of System.Func(Of TObject, T)), _
        ByVal value As Boolean) As Boolean
        If ModifyAttributeBrowsable(Me.GetPropertyName(p), value) Then
            If m_BoundPropertyGrid IsNot Nothing Then m_BoundPropertyGrid.Refresh()
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' The same with the property's type left as Object.
    ''' </summary>
    Public Function ModifyAttributeBrowsable(Of TObject)(ByVal p As System.Linq.Expressions.Expression( _
            Of System.Func(Of TObject, Object)), _
        ByVal value As Boolean) As Boolean
        Return ModifyAttributeBrowsable(Of TObject, Object)(p, value)
    End Function
    ''' <summary>
    ''' Overside of the other function
    ''' </summary>
    ''' <param name="propertyName">name of property</param>
    ''' <param name="value">bvalue to set property</param>
    ''' <returns></returns>
    Protected Function ModifyAttributeBrowsable(ByVal propertyName As String, _
        ByVal value As Boolean) As Boolean
        Dim myType As Type = Me.GetType()

        'check that you do not think that this property exits unless its 
        'not browsable with the value of false
        If value Then
            ' Hiding is always allowed. Showing is refused for properties not exposed in the
            ' program.
            If Not cReflectionHelper.PropertyIsExposedInProgram(myType, propertyName) Then Return False
        End If

        'get property info
        Dim pInfo As Reflection.PropertyInfo = myType.GetProperty(propertyName)
        If pInfo Is Nothing Then Return False
        ' The descriptor comes from TypeDescriptor for the type, not the instance. The changed
        ' attribute object is therefore the one other instances of the type read as well.
        Dim pDescriptor As System.ComponentModel.PropertyDescriptor = _
            System.ComponentModel.TypeDescriptor.GetProperties( _
            myType)(pInfo.Name)
        If pDescriptor Is Nothing Then Return False

        'convert to browsable attribute and set
        Dim browsableAttr As BrowsableAttribute = Nothing
        For Each attr As Attribute In pDescriptor.Attributes
            browsableAttr = TryCast(attr, BrowsableAttribute)
            If browsableAttr IsNot Nothing Then Exit For
        Next
        If browsableAttr Is Nothing Then Return False

        'get field info to change in the class
        Dim attrField As Reflection.FieldInfo = browsableAttr.GetType().GetField(
            "Browsable", _
            Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.NonPublic)
        If attrField Is Nothing Then Return False

        'Set the value
        attrField.SetValue(browsableAttr, value)
        Return True
    End Function

    ''' <summary>
    ''' Function that changes a PRojperty by the given name to being read only. If the property is an 
    ''' IBase then we will also set the object according to the value
    ''' </summary>
    ''' <param name="PropertyName">property of the POjct in this class to set</param>
    ''' <param name="Value">True: set to ReadOnly, False: set to NotReadOnly</param>
    ''' <returns>Success flag, True on write success else false</returns>
    Protected Function ModifyAttributeReadOnly(PropertyName As String, Value As Boolean) As Boolean
        'Check parms
        Dim myType As Type = Me.[GetType]()
        Dim pInfo As Reflection.PropertyInfo = myType.GetProperty(PropertyName)
        If pInfo Is Nothing Then
            Return False
        End If
        Dim pDescriptor As PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(myType)(pInfo.Name)
        If pDescriptor Is Nothing Then
            Return False
        End If

        'Find the ReadOnlyAttribute linked with the property
        Dim readOnlyAttr As ReadOnlyAttribute = Nothing
        For Each attr As System.Attribute In pDescriptor.Attributes
            readOnlyAttr = TryCast(attr, ReadOnlyAttribute)
            If readOnlyAttr IsNot Nothing Then
                Exit For
            End If
        Next
        If readOnlyAttr Is Nothing Then
            Return False
        End If

        'Get the class attribute IsReadOnly info()
        Dim attrField As Reflection.FieldInfo = readOnlyAttr.GetType().GetField("IsReadOnly", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.NonPublic)
        If attrField Is Nothing Then
            Return False
        End If

        'Set the field value.
        attrField.SetValue(readOnlyAttr, Value)

        ' Now perform the same operation on our property if it is a composite object
        ' DR-93809 - Ignore indexed properties like MODEL AND NamedCollections.
        Dim bModObject As Boolean = pInfo.CanRead AndAlso Not cReflectionHelper.IsIndexedProperty(pInfo) AndAlso Not cReflectionHelper.IsOutsideReferenceProperty(Me, pInfo)

        If bModObject Then
            Dim mObject As cModelBase = TryCast(pDescriptor.GetValue(Me), cModelBase)
            If mObject IsNot Nothing Then
                If Value Then
                    mObject.SetObjectReadOnly()
                Else
                    mObject.UnsetObjectReadOnly()
                End If
            End If
        End If
        Return True
    End Function

    Protected Function ModifyAttributeReadOnly(Of TObject, T)(p As Expressions.Expression(Of Func(Of TObject, T)), _
        Value As Boolean) As Boolean
        Return Me.ModifyAttributeReadOnly(Me.GetPropertyName(p), Value)
    End Function

    Protected Function ResetAttributeReadOnly(Of TObject, T)(ByVal p As System.Linq.Expressions.Expression( _
            Of System.Func(Of TObject, T))) As Boolean
        Return Me.ResetAttributeReadOnly(Me.GetPropertyName(p))
    End Function

    Protected Function ResetAttributeReadOnly(ByVal propertyName As String) As Boolean
        ' Restores the read-only state that cReflectionHelper.IsReadOnly reports for the
        ' property.
        Return Me.ModifyAttributeReadOnly(propertyName, _
                cReflectionHelper.IsReadOnly(Me, propertyName))
    End Function

    Protected Function ModifyAttributeDescription(Of TObject, T)(ByVal p As System.Linq.Expressions.Expression( _
            Of System.Func(Of TObject, T)), _
        ByVal Value As String) As Boolean

        'check parms
        Dim myType As Type = Me.GetType
        Dim myPropertyName As String = Me.GetPropertyName(p)

        'get property info
        Dim pInfo As Reflection.PropertyInfo = myType.GetProperty(myPropertyName)
        If pInfo Is Nothing Then Return False
        Dim pDescriptor As PropertyDescriptor = _
            System.ComponentModel.TypeDescriptor.GetProperties( _
            myType)(pInfo.Name)
        If pDescriptor Is Nothing Then Return False

        'get attribute
        Dim descriptionAttr As DescriptionAttribute = Nothing
        For Each attr As Attribute In pDescriptor.Attributes
            descriptionAttr = TryCast(attr, DescriptionAttribute)
            If descriptionAttr IsNot Nothing Then Exit For
        Next
        If descriptionAttr Is Nothing Then Return False

        'get field info to change in the class
        Dim attrField As Reflection.FieldInfo = descriptionAttr.GetType().GetField(
            "Description", _
            Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.NonPublic)
        If attrField Is Nothing Then Return False

        'Set the value
        attrField.SetValue(descriptionAttr, Value)
        Return True
    End Function

    ''' <summary>
    ''' Zero, None and Nothing all mean "leave unchanged". A limit cannot be set to 0, a check
    ''' cannot be set back to None, and the units type cannot be set to the enum's zero value.
    ''' Check values not defined in their enum are ignored.
    ''' </summary>
    Protected Function ModifyAttributeUnits(Of TObject, T)(ByVal p As System.Linq.Expressions.Expression( _
            Of System.Func(Of TObject, T)), _
            Optional ByVal UnitsType As cDisplayUnit.eType = Nothing, _
            Optional ByVal MinimumValueCheck As cUnitAttribute.eCheckMin = cUnitAttribute.eCheckMin.None, _
            Optional ByVal MinimumValue As Double = 0, _
            Optional ByVal MaximumValueCheck As cUnitAttribute.eCheckMax = cUnitAttribute.eCheckMax.None, _
            Optional ByVal MaximumValue As Double = 0, _
            Optional ByVal SpecialCase As Integer = 0) As Boolean
        'check parms
        Dim myType As Type = Me.GetType
        Dim myPropertyname As String = Me.GetPropertyName(p)
        Dim pInfo As Reflection.PropertyInfo = myType.GetProperty(myPropertyname)
        If pInfo Is Nothing Then Return False
        Dim pDescriptor As PropertyDescriptor = _
            System.ComponentModel.TypeDescriptor.GetProperties( _
            myType)(pInfo.Name)
        If pDescriptor Is Nothing Then Return False

        'get cUnitAttribute
        Dim unitAttribute As cUnitAttribute = Nothing
        For Each attr As Attribute In pDescriptor.Attributes
            unitAttribute = TryCast(attr, cUnitAttribute)
            If unitAttribute IsNot Nothing Then Exit For
        Next
        If unitAttribute Is Nothing Then Return False

        'Set updated properties
        If UnitsType <> Nothing Then
            unitAttribute.CurrentUnitsType = UnitsType
        End If
        If MinimumValueCheck <> cUnitAttribute.eCheckMin.None Then
            If [Enum].IsDefined(GetType(cUnitAttribute.eCheckMin), MinimumValueCheck) Then
                unitAttribute.MinimumValueCheck = MinimumValueCheck
            End If
        End If
        If MinimumValue <> 0 Then
            unitAttribute.MinimumValue = MinimumValue
        End If
        If MaximumValueCheck <> cUnitAttribute.eCheckMax.None Then
            If [Enum].IsDefined(GetType(cUnitAttribute.eCheckMax), MaximumValueCheck) Then
                unitAttribute.MaximumValueCheck = MaximumValueCheck
            End If
        End If
        If MaximumValue <> 0 Then
            unitAttribute.MaximumValue = MaximumValue
        End If
        If SpecialCase <> 0 Then
            unitAttribute.SpecialCase = SpecialCase
        End If

        Return True
    End Function

    Protected Function GetTranslation(ByVal textToTranslate As String) As String
        ' Frame 1 is the caller, so the translation context is the caller's class name. It
        ' must be called directly from the class whose text is meant.
        Dim stack As StackTrace = New StackTrace()
        Dim translate As String = cI18N.GT(textToTranslate, stack.GetFrame(1).GetMethod.ReflectedType.FullName)
        Return translate
    End Function

#Region "Read Write Functionality"

    'A) Serialization
    Public Overridable Sub Read(
        ByVal stream As IStreamRead)

        ' Containers are set after the stream is read, so child objects loaded by ReadSelf
        ' point back to this object before FillRequiredItems runs.
        Call ReadSelf(stream)

        Call SetContainers()
        Call FillRequiredItems()

    End Sub

    Public Sub Write(
        ByVal stream As IStreamWrite)

        Call WriteSelf(stream)

    End Sub


    Protected Overridable Sub ReadSelf(
        ByVal stream As IStreamRead)

        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If

        Dim version As Integer

        With stream
            Call .ReadStart()

            'Version

            Call .Read("s_ClassVersion", version)
            ' Streams newer than s_ClassVersion are rejected. Version 1 is the only layout
            ' read, and any other number also throws.
            If version > s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)

            If version = 1 Then
                Call .Read("m_Guid", Me.m_Guid)
                ' Only the Guid is stored. A loaded object comes back Alive with RemoveAndAdd
                ' and Kill, and gets no container or model here.
                Me.m_Alive = True
                Me.m_CommonToUpdateType = eCommonToUpdateType.RemoveAndAdd
                Me.m_OnCommonToChangeActionForKill = eOnCommonToChangeActionForKill.Kill
                Me.m_commonToDoNotObserve = False
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If

            Call .ReadEnd()

        End With

    End Sub

    Protected Overridable Sub WriteSelf(
        ByVal stream As IStreamWrite)

        If stream Is Nothing Then
            Throw New cException(cException.eType.NullPointer)
        End If

        With stream
            ' The runtime type name opens the record, and ReadSelf must read the same fields
            ' in the same order.
            Call .WriteStart(Me.GetType().ToString())

            Call .Write("s_ClassVersion", s_ClassVersion)
            Call .Write("m_Guid", Me.m_Guid)

            Call .WriteEnd()

        End With

    End Sub

#End Region

    Public Sub UpdateGuid()
        Me.m_Guid = System.Guid.NewGuid.ToString
    End Sub

    Public Overridable Sub CheckSelf()

    End Sub

    Public Overridable Function ClassDescription() As String
        Return ""
    End Function

    Public Overridable Sub CommonToClear()
        ''(in initialize) CommonToClear is called for the create EdgeCentroid DPE
    End Sub

    Public Overridable Sub OnCommonToChange(
        ByVal changedObj As cModelBase,
        ByVal args As cCommonToChangeArgs) Implements IObserver.OnCommonToChange
        If changedObj Is Nothing Then Return
        If args Is Nothing Then Return

        'Base Class returns for default behavior which is ignore all 

    End Sub

    Public Overridable Sub OnContainedObjectChange(
        changedObj As cModelBase,
        args As cCommonToChangeArgs)

        If changedObj Is Nothing Then Return
        If args Is Nothing Then Return

    End Sub

    Public Overridable Sub CommonToUpdate()
    End Sub

    Public Overridable Sub CommonToSuspendNotify()
    End Sub

    Public Overridable Sub CommonToResumeNotify()

    End Sub

    Public Overridable Sub CommonToUpdateRemoveAndAdd() Implements IObserver.CommonToUpdateRemoveAndAdd

        If Me.Model Is Nothing Then Exit Sub
        If Me.Model.IsCommonToActive = False Then Exit Sub

        ' The previous update type is saved and restored around CommonToUpdate, so the
        ' temporary type is seen only by CommonToUpdate overrides. Nothing at all happens
        ' without a model or while the model has CommonTo inactive.
        Dim myCommonToUpdateType As eCommonToUpdateType = Me.m_CommonToUpdateType

        Me.m_CommonToUpdateType = eCommonToUpdateType.RemoveAndAdd

        Me.CommonToUpdate()

        Me.m_CommonToUpdateType = myCommonToUpdateType

    End Sub

    Public Overridable Sub CommonToUpdateRemoveOnly() Implements IObserver.CommonToUpdateRemoveOnly

        If Me.Model Is Nothing Then Exit Sub
        If Me.Model.IsCommonToActive = False Then Exit Sub

        Dim myCommonToUpdateType As eCommonToUpdateType = Me.m_CommonToUpdateType

        Me.m_CommonToUpdateType = eCommonToUpdateType.RemoveOnly

        Me.CommonToUpdate()

        Me.m_CommonToUpdateType = myCommonToUpdateType

    End Sub

    Public Overridable Sub CommonToUpdateAddOnly() Implements IObserver.CommonToUpdateAddOnly

        If Me.Model Is Nothing Then Exit Sub
        If Me.Model.IsCommonToActive = False Then Exit Sub

        Dim myCommonToUpdateType As eCommonToUpdateType = Me.m_CommonToUpdateType
        Me.m_CommonToUpdateType = eCommonToUpdateType.AddOnly

        Me.CommonToUpdate()

        Me.m_CommonToUpdateType = myCommonToUpdateType

    End Sub

    <Browsable(False)>
    <[ReadOnly](False)>
    Public Property CommonToUpdateType() As eCommonToUpdateType
        Get
            Return Me.m_CommonToUpdateType
        End Get
        Set(value As eCommonToUpdateType)
            Me.m_CommonToUpdateType = value
        End Set
    End Property

    ''' <summary>
    ''' Updates the value and associated commonTo based on the given
    ''' collection that determines if this object is a part of any subject
    ''' </summary>
    ''' <param name="currentValue">current value held by this object</param>
    ''' <param name="newValue">value to change to</param>
    ''' <param name="commonTo">collection in which this object may be a part of</param>
    ''' <remarks></remarks>
    Public Sub AssignPropertyWithCommonTo(ByRef currentValue As Integer, ByVal newValue As Integer, commonTo As INamedCollection)
        ' When the object does not observe, the value is only stored and the object is never
        ' registered in any subject list.
        If Me.m_commonToDoNotObserve Then
            currentValue = newValue
        ElseIf currentValue <> newValue Then
            ' Negative values mean no reference and are never added or removed. Example: going
            ' from 3 to 5 removes Me from entry 3 and adds it to entry 5. Going from 3 to -1
            ' only removes it.
            If commonTo IsNot Nothing AndAlso Me.Alive Then

                If Me.CommonToIsUpdateRemove AndAlso currentValue >= 0 Then commonTo.CommonToRemoveItem(currentValue, Me)

                currentValue = newValue

                If Me.CommonToIsUpdateAdd AndAlso currentValue >= 0 Then commonTo.CommonToAddItem(currentValue, Me)
            Else
                ' Without a collection, or while the object is not Alive, the value changes
                ' with no list update. Reviving through Alive is what registers it later.
                currentValue = newValue
            End If
        Else
            'add or remove the existing (Currently happens in cDMO, where combo and ought are alway meaning "this object is part of ANY subject and as such, it's commonto CANNOT be updated
            If currentValue >= 0 AndAlso commonTo IsNot Nothing Then
                ' For an unchanged value, RemoveAndAdd adds only when the entry is missing,
                ' which keeps duplicates out. RemoveOnly and AddOnly do just their one step,
                ' and None does nothing.
                If Me.CommonToIsUpdateRemoveAndAdd Then
                    If Not commonTo.CommonToExistsItem(currentValue, Me) Then
                        commonTo.CommonToAddItem(currentValue, Me)
                    End If
                Else
                    If Me.CommonToIsUpdateRemove Then commonTo.CommonToRemoveItem(currentValue, Me)
                    If Me.CommonToIsUpdateAdd Then commonTo.CommonToAddItem(currentValue, Me)
                End If

            End If
        End If
    End Sub

    Private Function OkToObserveSubject() As Boolean Implements IObserver.OkToObserveSubject
        ' Objects that do not observe answer False, so they are not counted among the
        ' subject's observers.
        Return Not Me.m_commonToDoNotObserve
    End Function

    ''' <summary>
    ''' Returns Nothing unless this is a cModelNamed with a non-blank ClassDescription. Example:
    ''' "Beam" and name "B1" give "Beam:  B1" with two spaces.
    ''' </summary>
    Public Function ObserverInfo() As cMessageInfo Implements IObserver.ObserverInfo
        Dim myText As String = Me.ClassDescription
        Dim myNamed As cModelNamed = TryCast(Me, cModelNamed)

        If Trim(myText) <> "" And myNamed IsNot Nothing Then
            Dim myInfo As New cMessageInfo

            myInfo.Message = myText & ":" & Space(2) & myNamed.Name
            Return myInfo


        End If
        Return Nothing
    End Function

    Public Overridable Function OKToDelete() As Boolean
        Return True
    End Function

    Protected Overridable Function OkToDeleteSubject() As Boolean
        ' By default an observer never allows its subject to be deleted.
        Return False
    End Function

    Private Function OkToDeleteSubjectInterface() As Boolean Implements IObserver.OkToDeleteSubject
        Return Me.OkToDeleteSubject
    End Function

    Public Overridable Sub Clean()
        Dim obj As cModelBase

        ' Recurses into every property value of cModelBase type.
        For Each obj In cReflectionHelper.GetPropertiesOfType(Of cModelBase)(Me, True)
            obj.Clean()
        Next

    End Sub

    Public Overridable Sub PropertyValueChanged(ByVal sender As Object, e As PropertyValueChangedEventArgs)

        'UpdateValues expects the property name and the old value, but
        'property value changed does not give the old value, so we must pass it.
        If e IsNot Nothing Then Me.UpdateValues(e.ChangedItem.PropertyDescriptor.Name, e.OldValue)

    End Sub

    'This belongs here not aCAeDBFileTablesArgsBase (visible only in CalSAP), as it is used in the commands frmROPImport and THE FUTURE frmCompositBeam in the property grid.
    Public Enum eSetAttributesFor
        PropertyGrid = 1
        Table = 2
    End Enum

    Public Overridable Sub SetAttributes(
            Optional ByVal PropertyName As String = "",
            Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        ' Throws before any attribute changes when there is no model, unless the model check
        ' is skipped.
        CheckIfHasModelWithException()
        'set the attributes for properties that are not exposed in the
        'visible in the property grid
        If Not Me.m_BrowsableAttributesHaveBeenSetToFalseForPropertiesNotInProgram Then
            Dim myType As Type = Me.GetType()
            Dim myPropertyInfo As Reflection.PropertyInfo
            Dim myAllProps() As Reflection.PropertyInfo = myType.GetProperties
            For Each myPropertyInfo In myAllProps
                If Not myPropertyInfo Is Nothing Then
                    If Not cReflectionHelper.PropertyIsExposedInProgram(myType, myPropertyInfo.Name) Then
                        ModifyAttributeBrowsable(myPropertyInfo.Name, False)
                    End If
                End If
            Next
            Me.m_BrowsableAttributesHaveBeenSetToFalseForPropertiesNotInProgram = True
        End If

        'reset readonly attributes
        Dim myPInfo As System.Reflection.PropertyInfo

        For Each myPInfo In cReflectionHelper.GetPropertyInfosOfType(Of cModelBase)(Me, True)
            ResetAttributeReadOnly(myPInfo.Name)
        Next

    End Sub

    Protected Sub SetAttributeBrowsable(Of TObject, T, K)( _
            ByVal changedPropertyName As String, _
            ByVal checkProperty As Expressions.Expression(Of Func(Of TObject, T)), _
            ByVal modifyProperty As Expressions.Expression(Of Func(Of TObject, K)), _
            ByVal isBrowsable As Boolean, _
        ByRef isFound As Boolean)
        ' An empty name applies the rule unconditionally, as for a full refresh, and leaves
        ' isFound alone. A name sets isFound only when it matches checkProperty. isFound is
        ' never reset to False, so the caller must clear it.
        If (changedPropertyName = "") OrElse (Me.ContainsProperty(Of TObject, T)(changedPropertyName, checkProperty)) Then
            If changedPropertyName <> "" Then isFound = True
            Me.ModifyAttributeBrowsable(Of TObject, K)(modifyProperty, isBrowsable)
        End If
    End Sub

    Protected Sub SetAttributeReadOnly(Of TObject, T, K)( _
            ByVal changedPropertyName As String, _
            ByVal checkProperty As Expressions.Expression(Of Func(Of TObject, T)), _
            ByVal modifyProperty As Expressions.Expression(Of Func(Of TObject, K)), _
            ByVal isReadOnly As Boolean, _
            ByRef isFound As Boolean)
        ' The same rule as SetAttributeBrowsable, applied to read-only.
        If (changedPropertyName = "") OrElse (Me.ContainsProperty(Of TObject, T)(changedPropertyName, checkProperty)) Then
            If changedPropertyName <> "" Then isFound = True
            Me.ModifyAttributeReadOnly(Of TObject, K)(modifyProperty, isReadOnly)
        End If
    End Sub

    Public Overridable Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        ' Overrides that call this base need a model or SkipModelCheck.
        CheckIfHasModelWithException()
    End Sub

    ''' <summary>
    ''' Takes the property value and returns the value in it's proper 
    ''' formated form AFTER conversion to the user units implied
    ''' by MyUnitsType
    ''' </summary>
    ''' <param name="PropertyName">Name of the property to convert</param>
    ''' <param name="PropertyValue">Value to convert</param>
    ''' <param name="ConvertUnits">Convert the number to the screen i/o units</param>
    ''' <param name="ShowFormatted">Returns the number in formated string using 'g' to preserve the string </param>
    ''' <param name="MyUnitsType">optional override for passing in the units type from PropertyName</param>
    ''' <returns>object</returns>
    ''' <remarks>called presently only from PropertyGrid Msg; best put class level vars into this function rather
    ''' than having Property Grid calling two or more gets then using the results to call the command and it 
    ''' parse thems</remarks>
    Public Overridable Function ConvertTo(PropertyName As String, _
                                          PropertyValue As Object, _
                                          ConvertUnits As Boolean, _
                                          ShowFormatted As Boolean, _
                                          Optional MyUnitsType As cDisplayUnit.eType = Nothing) As Object
        CheckIfHasModelWithException()
        'Get Units Type
        If MyUnitsType = Nothing Then
            Dim MyEnumType As Type = Nothing
            GetUnitsType(PropertyName, MyUnitsType, MyEnumType)
        End If
        'cal the conversion
        If MyUnitsType = cDisplayUnit.eType.TextYesNo Then
            Return fFormBaseZero.DBYesNo(PropertyValue)
        ElseIf TypeOf PropertyValue Is [Enum] Then
            Return cEnumTypeConverter.GetEnumDescription(PropertyValue, False)
        ElseIf cDisplayUnit.UnitsTypeIsText(MyUnitsType) Then
            Return PropertyValue
        ElseIf MyUnitsType = cDisplayUnit.eType.UnitlessInteger Then
            Return PropertyValue
        ElseIf ConvertUnits And ShowFormatted Then
            Return cDisplayUnit.GetDisplayValue(CDbl(PropertyValue), MyUnitsType)
        ElseIf ConvertUnits Then
            Return cDisplayUnit.GetDisplayValueWithNoFormatting(CDbl(PropertyValue), MyUnitsType)
        ElseIf ShowFormatted Then
            Return cDisplayUnit.GetDisplayValueWithNoConversion(CDbl(PropertyValue), MyUnitsType)
        Else
            Return PropertyValue
        End If
    End Function

    ''' <summary>
    ''' For cell that uses [Value.aDB]
    ''' </summary>
    Public Overridable Function ConvertFrom(PropertyName As String, _
                                            Value As Object, _
                                            ConvertUnits As Boolean, _
                                            Optional MyUnitsType As cDisplayUnit.eType = Nothing, _
                                            Optional MyEnumType As Type = Nothing) As Object
        CheckIfHasModelWithException()
        ' Or evaluates both sides, and the lookup overwrites both ByRef values. A units type
        ' passed in is replaced whenever MyEnumType is Nothing and the property is found.
        If MyUnitsType = Nothing Or MyEnumType Is Nothing Then
            GetUnitsType(PropertyName, MyUnitsType, MyEnumType)
        End If
        If MyUnitsType = cDisplayUnit.eType.TextYesNo Then
            ' Compared case-insensitively with the yes text, and any other text gives False.
            If StrComp(CStr(Value), fFormBaseZero.DBYesNo(True), CompareMethod.Text) = 0 Then Return True Else Return False
        ElseIf Not MyEnumType Is Nothing Then
            Return cEnumTypeConverter.GetEnumIntegerValueFromDescription(MyEnumType, CStr(Value), False)
        ElseIf cDisplayUnit.UnitsTypeIsText(MyUnitsType) Then
            ' Empty text is returned for Nothing and DBNull, so text cells never carry a null.
            If Value Is Nothing Then Return ""
            If TypeOf Value Is DBNull Then Return ""
            Return Value
        ElseIf MyUnitsType = cDisplayUnit.eType.UnitlessInteger Then
            Return Value
        ElseIf ConvertUnits Then
            Return cDisplayUnit.SetDisplayValue(CStr(Value), MyUnitsType)
        Else
            Return Value
        End If

    End Function

    Public Overridable Sub GetDescriptionList(
            ByVal PropertyName As String,
            ByRef DescriptionList() As String,
            Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)

        CheckIfHasModelWithException()

    End Sub

    Public Overridable Function GetSeparatorAboveList(
            propertyName As String) As List(Of String)

        'Return an empty list   Deriving classes will fill the list with separator locations
        Return New List(Of String)

    End Function

    Protected Sub SetAttributes(sender As Object, e As PropertyValueChangedEventArgs)
        If e Is Nothing Then
            ' With no event args, sender is taken as the property name.
            SetAttributes(CStr(sender), eSetAttributesFor.PropertyGrid)
        Else
            SetAttributes(e.ChangedItem.PropertyDescriptor.Name, eSetAttributesFor.PropertyGrid)
        End If
    End Sub

    Public Sub SetAttributesForPropertyGrid(
            Optional ByVal PropertyName As String = "")
        SetAttributes(PropertyName, eSetAttributesFor.PropertyGrid)
    End Sub

    Public Sub SetAttributesForTable(
            Optional ByVal PropertyName As String = "")
        SetAttributes(PropertyName, eSetAttributesFor.Table)
    End Sub

    ''' <summary>
    ''' Set the units type and enumeration type for the given property
    ''' </summary>
    ''' <param name="PropertyName">Name of the property to analyze</param>
    ''' <param name="MyUnitsType">cDisplayUnits.uType for the property</param>
    ''' <param name="MyEnumType">Returns the type of the enum or null if not enum</param>
    ''' <remarks>Function should be called when changeing units say on context menu. </remarks>
    Private Sub GetUnitsType(PropertyName As String, _
                             ByRef MyUnitsType As cDisplayUnit.eType, _
                             ByRef MyEnumType As Type)
        ' An unknown property name leaves both ByRef values unchanged. A property without
        ' cUnitAttribute is treated as Text.
        Dim descriptor As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(Me.GetType)(PropertyName)
        If descriptor IsNot Nothing Then
            'TEST:  Open file with Define Sect views or load file with losses that follow ASCE 41 and view the column information
            Dim cUnitAttributeAppdef As cUnitAttribute = TryCast(descriptor.Attributes(GetType(cUnitAttribute)), cUnitAttribute)
            If cUnitAttributeAppdef IsNot Nothing Then
                MyUnitsType = cUnitAttributeAppdef.CurrentUnitsType
            Else
                MyUnitsType = cDisplayUnit.eType.Text
            End If

            ' Check if the property is an enumerated type
            If descriptor.PropertyType.IsEnum Then
                ' Retrieve info for the enumerated type
                MyEnumType = descriptor.PropertyType
            Else
                MyEnumType = Nothing
            End If
        End If
    End Sub


    Public Overridable Sub SetChangeProperty(changePropertyName As String)

    End Sub

    Public Overridable Sub SetChangeProperty(changePropertyName As String, parentObj As Object)

    End Sub

    Public Overridable Sub SetChangeCollection(collection As IBaseCollection)

    End Sub

    ''' <summary>
    ''' Holds each browsable property's read-only state from before SetObjectReadOnly. It is
    ''' non-empty exactly while the object is locked.
    ''' </summary>
    Private m_StateAttributeReadOnly As New Generic.Dictionary(Of String, Boolean)

    Public Overridable Sub SetObjectReadOnly()
        ' If already Set, then Unset it before proceeding...
        If m_StateAttributeReadOnly.Count > 0 Then Me.UnsetObjectReadOnly()

        ' We only support changing properties that are visible in the PropertyGrid
        Dim mainObjectPropertyInfos = Me.[GetType]().GetProperties()
        For Each mainObjectPInfo As Reflection.PropertyInfo In mainObjectPropertyInfos
            If mainObjectPInfo IsNot Nothing AndAlso cReflectionHelper.IsBrowsable(mainObjectPInfo) Then
                Dim propertyName As String = mainObjectPInfo.Name
                m_StateAttributeReadOnly.Add(propertyName, cReflectionHelper.IsReadOnly(mainObjectPInfo))
                Me.ModifyAttributeReadOnly(propertyName, True)
            End If
        Next
    End Sub

    Public Overridable Sub UnsetObjectReadOnly()
        ' Puts every property back to its saved state, then empties the dictionary, which
        ' marks the object unlocked.
        For Each keyvalue In m_StateAttributeReadOnly
            Me.ModifyAttributeReadOnly(keyvalue.Key, keyvalue.Value)
        Next
        m_StateAttributeReadOnly.Clear()
    End Sub

    Public Overridable Function IsObjectReadOnly() As Boolean
        Return m_StateAttributeReadOnly.Count > 0
    End Function

    ''' <summary>
    ''' Get the sort order for this object
    ''' </summary>
    ''' <returns>return one blank string by default</returns>
    ''' <remarks>defined in cModelBase, but overridden in cDefaultFEnode and cDefaultDoubleFEnode</remarks>
    Public Overridable Function GetSortOrder() As String()
        Return New String() {""}
    End Function


    Protected Overridable Sub SetPropertyNameSortOrder(modelBase As cModelBase)
        'base class does not need to do anything; derived class will
    End Sub

    Private Shared Sub SetPropertyNameSorter(Of K As cPropertyNameSorterBase)(ByRef dest As K, value As K, myType As Type)
        ' The sort order comes from a default instance of myType made by cObjectFactory, not
        ' from the object being sorted.
        dest = value
        dest.SortOrder = cObjectFactory.NewModelObjectDefault(myType).GetSortOrder()
    End Sub

    ''' <summary>
    ''' Write the value of this object to the database
    ''' </summary>
    ''' <param name="myTable"></param>
    ''' <remarks></remarks>
    Public Overridable Sub WriteTableRecord(
            myTable As cTable,
            Optional ConvertUnits As Boolean = True,
            Optional ShowFormatted As Boolean = True,
            Optional CollectionIndex As Integer = -1,
            Optional SubCollectionIndex As Integer = -1)

        ' Nothing is written when the table cannot be filled from this object.
        If myTable.CanBeFilledFrom(Me) Then 'Route also does this check. Maybe we should do it here.

            myTable.WriteDatabaseTableRecord(Me, ConvertUnits, ShowFormatted, CollectionIndex, SubCollectionIndex)
        End If


    End Sub


    Public Overridable Function ChangeObjectType() As cModelBase
        Return Me
    End Function

    'used for the deletion of losses (in xill loss calculation)
    Public Event OnDeletion_Event(T As cModelBase)
    Public Event OnChildrenDeletion_Event(T As cModelBase)

    Public Overloads Sub RaiseEvent_Delete(T As cModelBase)
        ' Raises the deletion event for the object passed in, which need not be Me.
        RaiseEvent OnDeletion_Event(T)
    End Sub

    ''' <summary>
    ''' Used to delete these object and the parent object that stores it in the collectionModelnamed
    ''' </summary>
    ''' <param name="undoArgs">undo argument to keep track of last command, optional because this is only used by the model collection object</param>
    Public Overridable Sub Delete(Optional ByVal undoArgs As cUndo.cArgs = Nothing)
        RaiseEvent OnDeletion_Event(Me)
    End Sub

    ''' <summary>
    ''' Used to call deleteChildren in the DefaultF_group Node from the row deletion in the tablebase
    ''' </summary>
    ''' <param name="undoArgs">undo argument to keep track of last command, optional because this is only used by the defaultF_Group object</param>
    Public Overridable Sub DeleteChildren(Optional ByVal undoArgs As cUndo.cArgs = Nothing)
        RaiseEvent OnChildrenDeletion_Event(Me)
    End Sub

#End Region
    Public Class cPropertyNameSorter(Of T As cModelBase)
        Inherits cPropertyNameSorterBase
        Sub New(propertyNameSorter As cPropertyNameSorterBase)
            SetPropertyNameSorter(Of cPropertyNameSorterBase)(propertyNameSorter, Me, GetType(T)) 'TEST Populate grid in cFEA
        End Sub
    End Class

    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        ' For use in cModelBase inherited classes
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cModelBase)
            End Get
        End Property

    End Class

    Public Class cCategoryAttribute
        ' For use in cModelBase inherited classes
        Inherits cCategoryAttributeBase

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cModelBase)
            End Get
        End Property

    End Class

    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cModelBase)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Creates a cUserTableAttribute for cModelBase types 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase

        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        Protected Overrides ReadOnly Property MyType() As Type
            Get
                Return GetType(cModelBase)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Tells CommonToUpdate overrides which subject-list steps to perform.
    ''' </summary>
    Public Enum eCommonToUpdateType As Integer
        None = 0
        RemoveAndAdd = 1
        RemoveOnly = 2
        AddOnly = 3
    End Enum

    ''' <summary>
    ''' Initialize and Read both default this to Kill.
    ''' </summary>
    Public Enum eOnCommonToChangeActionForKill As Integer
        NoAction = 0
        Kill = 1
        Fix = 2
    End Enum

End Class
