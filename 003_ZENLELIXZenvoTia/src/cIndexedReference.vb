' Holds a reference to one entry of a named collection by its integer position, where -1 means
' nothing is referenced, and keeps a committed index (m_Index) beside a pending one (m_IndexTemp).
' The nested cTypeConverter lets a property grid list the collection's names and writes a picked
' name's position only into the pending index. When the grid reports the property change,
' CommitIndex moves it through Index, which routes through the container's
' AssignPropertyWithCommonTo when a container exists. Streaming stores the class version, base
' data and committed index, and CheckSelf reports an error for an out-of-range index.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.ComponentModel

<TypeConverter(GetType(cIndexedReference.cTypeConverter))> Public Class cIndexedReference
    Inherits cModelBase

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths

#Region "Common Class Implementation"
    Private Const s_ClassVersion As Integer = 1 'Class version
    ''' <summary>
    ''' Committed position in ICollection; default initialization sets it to -1.
    ''' </summary>
    Private m_Index As Integer
    ''' <summary>
    ''' Pending position chosen in the grid; it is reset to m_Index after copying, reading, model
    ''' initialization and every Index assignment.
    ''' </summary>
    Private m_IndexTemp As Integer
    ''' <summary>
    ''' Type passed to cUndoGetAddFirstAlive when the reference is invalid; subclasses set it
    ''' through DefaultType or SetDefaultTypeAs.
    ''' </summary>
    Private m_DefaultType As Type
    ''' <summary>
    ''' One-shot flag: InitializeModelDependentItems clears it on first use, and copies inherit the
    ''' source's value.
    ''' </summary>
    Private m_InitializeModelDependentItems As Boolean

    Public Sub New()
        Me.New(True)
    End Sub
    ''' <summary>
    ''' Subclasses pass False so that Initialize runs only from the most derived constructor.
    ''' </summary>
    Public Sub New(DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then
            Me.Initialize()
        End If
    End Sub
    ''' <summary>
    ''' Copy constructor: InitializeMeFrom copies the index, flag and a clone of the default type
    ''' before containers are set up.
    ''' </summary>
    Public Sub New(value As cIndexedReference)
        MyBase.New(False)

        Me.InitializeMeFrom(value)
        SetContainers()
        CommonToUpdate()
    End Sub
    Public Overrides Function Clone() As cModelBase
        Return New cIndexedReference(Me)
    End Function

    ''' <summary>
    ''' Copies from another cIndexedReference, or else resets to index -1 with no default type; the
    ''' pending index always ends equal to the committed one, so a source's uncommitted grid choice
    ''' is not carried over.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(value As cModelBase)
        MyBase.InitializeMeFrom(value)

        Dim NeedsDefaultInitialization As Boolean = True
        Me.m_InitializeModelDependentItems = True
        Dim NewValue As cIndexedReference = TryCast(value, cIndexedReference)
        If value IsNot Nothing AndAlso NewValue IsNot Nothing Then
            NeedsDefaultInitialization = False
            Me.m_InitializeModelDependentItems = NewValue.m_InitializeModelDependentItems
            Me.m_Index = NewValue.m_Index
            Me.m_DefaultType = cObjectFactory.Clone(NewValue.m_DefaultType)
        End If


        If NeedsDefaultInitialization Then
            Me.m_Index = -1
            Me.m_DefaultType = Nothing
        End If
        Me.m_IndexTemp = Me.m_Index
    End Sub

    Protected Overrides Sub InitializeModelDependentItems()
        MyBase.InitializeModelDependentItems()
        ' Runs at most once per flag unless ForceInitializeModelDependentItems is set; when the
        ' index does not hit a valid entry, a cUndoGetAddFirstAlive entry receiving the
        ' collection, default type and m_Index is queued on the model's current undo.
        If Me.m_InitializeModelDependentItems OrElse Me.ForceInitializeModelDependentItems Then
            Me.m_InitializeModelDependentItems = False
            If Not Me.IsValidReference Then
                Me.Model.CurrentNewUndo.Add(New cUndoGetAddFirstAlive(Me.ICollection, Me.m_DefaultType, Me.m_Index, -1))
                Me.m_IndexTemp = Me.m_Index
            End If
        End If
    End Sub
#End Region


    <cOutsideReference(), Browsable(False)> Public Property Item As cModelNamed
        Get
            ' TryCast yields Nothing when the stored entry is not a cModelNamed.
            Return TryCast(Me.ICollection.TryGet(Me.m_Index), cModelNamed)
        End Get
        Set(value As cModelNamed)
            ' Replaces the collection entry at the current position rather than changing the
            ' index; ignored while the index is negative, such as -1.
            If Me.m_Index >= 0 Then
                Me.ICollection(Me.m_Index) = value
            End If
        End Set
    End Property

    <Browsable(False)> Public Property Index As Integer
        Get
            Return Me.m_Index
        End Get
        Set(value As Integer)
            ' With a container, the change goes through AssignPropertyWithCommonTo, given the
            ' collection only when the container has a model; without one the field is set
            ' directly.
            If Me.Container IsNot Nothing Then
                Me.Container.AssignPropertyWithCommonTo(Me.m_Index, value, If(Me.Container.HasModel, Me.ICollection, Nothing))
            Else
                Me.m_Index = value
            End If
            ' Any pending grid choice is discarded once an index is assigned.
            Me.m_IndexTemp = Me.m_Index
        End Set
    End Property

    <Browsable(False)> Protected Property IndexTemp As Integer
        Get
            Return Me.m_IndexTemp
        End Get
        Set(value As Integer)
            Me.m_IndexTemp = value
        End Set
    End Property

    <Browsable(False)> Public ReadOnly Property IsValidReference As Boolean
        Get
            ' False without a container; relies on a subclass overriding ICollection, since the
            ' base version returns Nothing.
            Return Me.Container IsNot Nothing AndAlso Me.ICollection.InRange(Me.m_Index)
        End Get
    End Property

    <cOutsideReference(), Browsable(False)> Overridable Public ReadOnly Property ICollection As INamedCollection
        Get
            Return Nothing
        End Get
    End Property

    <Browsable(False)> Protected Property DefaultType As Type
        Get
            Return Me.m_DefaultType
        End Get
        Set(value As Type)
            Me.m_DefaultType = value
        End Set
    End Property


    ''' <summary>
    ''' Pushes the pending grid choice through Index only when it differs, so an unchanged selection
    ''' triggers no container assignment.
    ''' </summary>
    Protected Sub CommitIndex()
        If Me.m_Index <> Me.m_IndexTemp Then
            Me.Index = Me.m_IndexTemp
        End If
    End Sub


#Region "Stream Functionality"
    ''' <summary>
    ''' Accepts only class version 1; fields are read in the same order WriteSelf writes them, and
    ''' the pending index is resynced to the loaded one.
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
                .Read("m_Index", Me.m_Index)
                Me.m_IndexTemp = Me.m_Index
            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If

            .ReadEnd()
        End With
    End Sub
    Protected Overrides Sub WriteSelf(stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

        With stream
            ' The runtime type name is written first, followed by version, base data and the
            ' committed index; the pending index is never stored.
            .WriteStart(Me.GetType.ToString())
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)
            .Write("m_Index", Me.m_Index)
            .WriteEnd()
        End With
    End Sub
#End Region 'Stream Functions

#Region "CheckSelf"
    Public Overrides Sub CheckSelf()
        MyBase.CheckSelf()
        ' Without a model there is no collection to check against.
        If Not Me.HasModel Then Return
        Dim Tab As String = vbLf & Space(4)
        ' An index of -1 also fails this test, so an empty reference is reported as an error
        ' attached to the container.
        If Not Me.ICollection.InRange(Me.m_Index) Then
            Dim MesageStr As String = cI18N.GT("Object not found.", "cIndexedReference")
            MesageStr = MesageStr & Tab & cI18N.GT("Object Type:", "cIndexedReference") & Space(2)
            MesageStr = MesageStr + Me.ICollection.ItemType
            Dim MessageNum As Integer = Me.Model.Messages.Add(New cMessageError(MesageStr))
            Me.Model.Messages(MessageNum).ItemObject = Me.Container
        End If
    End Sub
#End Region ' CheckSelf
    ''' <summary>
    ''' Each converter instance remembers the grid it last subscribed to and the property name it
    ''' last served.
    ''' </summary>
    Public Class cTypeConverter
        Inherits TypeConverter
        Private m_OwnerGrid As PropertyGrid
        Private m_PropertyName As String
        Public Sub New()
            MyBase.New()
            m_OwnerGrid = Nothing
        End Sub
        Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
            If context IsNot Nothing Then
                ' The edited value is read from the context's Value property by reflection.
                Dim NewValue As cIndexedReference = TryCast(context.GetType().GetProperty("Value").GetValue(context, Nothing), cIndexedReference)
                If NewValue IsNot Nothing Then
                    Dim Lists As String() = NewValue.ICollection.GetNameList
                    Dim Grid As PropertyGrid = cReflectionHelper.GetOwnerGrid(context)
                    ' Moves the PropertyValueChanged handler when a different grid asks, so this
                    ' converter listens to one grid at a time.
                    If Not Object.ReferenceEquals(Grid, m_OwnerGrid) Then
                        If m_OwnerGrid IsNot Nothing Then
                            RemoveHandler m_OwnerGrid.PropertyValueChanged, AddressOf Me.PropertyGrid_PropertyValueChanged
                        End If
                        m_OwnerGrid = Grid
                        AddHandler m_OwnerGrid.PropertyValueChanged, AddressOf Me.PropertyGrid_PropertyValueChanged
                    End If
                    m_PropertyName = context.PropertyDescriptor.Name
                    Return New StandardValuesCollection(Lists)
                End If
            End If

            Return Nothing
        End Function
        Private Sub PropertyGrid_PropertyValueChanged(s As Object, e As System.Windows.Forms.PropertyValueChangedEventArgs)
            ' Property names are compared case-insensitively; the old value is committed because
            ' ConvertFrom returns the same instance it changed.
            If StrComp(m_PropertyName, e.ChangedItem.PropertyDescriptor.Name, CompareMethod.Text) = 0 Then
                Dim Item As cIndexedReference = TryCast(e.OldValue, cIndexedReference)
                If Item IsNot Nothing Then
                    Item.CommitIndex()
                End If
            End If
        End Sub
        Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
            If sourceType Is GetType(String) Then Return True
            Return MyBase.CanConvertFrom(context, sourceType)
        End Function

        ''' <summary>
        ''' Maps a picked name to its position and stores it only as pending; for example, picking
        ''' the name at position 2 while Index is 0 leaves Index at 0 until PropertyValueChanged
        ''' calls CommitIndex, which then sets it to 2.
        ''' </summary>
        Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
            If context IsNot Nothing Then
                Dim NewValue As cIndexedReference = TryCast(context.GetType().GetProperty("Value").GetValue(context, Nothing), cIndexedReference)
                Dim Str As String = TryCast(value, String)
                If NewValue IsNot Nothing AndAlso Str IsNot Nothing Then
                    Dim Index As Integer = NewValue.ICollection.GetIndex(Str)
                    If NewValue.IndexTemp <> Index Then
                        NewValue.IndexTemp = Index
                    End If
                    Return NewValue
                End If
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function
        Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
            Dim str As String = TryCast(value, String)
            If str IsNot Nothing Then Return value

            Dim retVal As cIndexedReference = TryCast(value, cIndexedReference)
            If retVal IsNot Nothing Then
                ' Shows the pending choice so the grid displays the picked name before it is
                ' committed; a negative pending index shows as an empty string.
                If retVal.IndexTemp < 0 Then Return String.Empty
                Return retVal.ICollection(retVal.IndexTemp).Name
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

        Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
            If destinationType Is GetType(String) Then Return True
            Return MyBase.CanConvertTo(context, destinationType)
        End Function

    End Class


#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
End Class
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
