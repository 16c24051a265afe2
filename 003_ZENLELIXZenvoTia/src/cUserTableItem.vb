Imports System
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports ZENLELIX.Math
Imports ZENLELIX.ZenvoTia.cModelBase
''' <summary>
''' This class allows keeps track of the name of a property and its associated UI Display Name
''' </summary>
''' <remarks></remarks>
Public Class cUserTableItem
    Inherits cModelBase

#Region " Class Version "

    ''' <summary>
    ''' Written by WriteSelf and checked by ReadSelf. A stream with a higher version is
    ''' rejected, so raise this only together with a read branch for it.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <remarks>
    '''  This is the object composition public constructor
    ''' </remarks>
    Public Sub New(ByVal propertyName As String, ByVal displayName As String)

        Me.New(propertyName, displayName, True)


    End Sub

    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <param name="DoInitialize">
    ''' Performs object initialization after construction
    ''' </param>
    ''' <remarks>
    '''  This is an equivalent to the object inheritance constructor
    ''' </remarks>
    Public Sub New(ByVal propertyName As String, ByVal displayName As String, ByVal DoInitialize As Boolean)

        MyBase.New(False)

        ' Both name lists start with exactly one entry, so they are never empty after
        ' construction. PropertyNameFull, PropertyNamePrefix, DisplayNameFull and the Last
        ' properties rely on that.
        m_IterPropertyName = Nothing
        m_PropertyName = New List(Of String)
        m_PropertyName.Add(propertyName)
        m_IterDisplayName = Nothing
        m_DisplayName = New List(Of String)
        m_DisplayName.Add(displayName)
        ' Level equals the number of entries in each name list.
        ' AddSubPropertyAndSubDisplayName keeps the three in step.
        m_Level = 1
        If DoInitialize Then Initialize()


    End Sub

    ''' <summary>
    ''' Copy Constructor: Creates a new instance of this class
    ''' </summary>
    ''' <param name="value">The object to copy from</param>
    ''' <remarks>
    ''' Class are copied using a deep copy constructor implementation
    ''' </remarks>
    Public Sub New(ByVal value As cUserTableItem)

        MyBase.New(False)

        InitializeMeFrom(value)

        SetContainers()

        CommonToUpdate()

    End Sub

    ''' <summary>
    ''' Creates a copy of this object
    ''' </summary>
    ''' <returns> This function always returns a copy of the object </returns>
    ''' <remarks>
    ''' Clone provides a base implementation for cloning without specifing type
    '''   all inherited classes must override this function as such:
    '''  <para>
    '''  Public Overrides Function Clone() as cUserRange
    '''         return new cUserRange(me)
    '''  End Function
    '''  </para>
    ''' </remarks>
    Public Overrides Function Clone() As cModelBase

        Return New cUserTableItem(Me)

    End Function

    ''' <summary>
    ''' Initialize this object (class) from a general object
    ''' </summary>
    ''' <param name="value">The object to copy values from</param>
    ''' <remarks>
    '''  This is the primary deep copy workhorse for the class
    ''' </remarks>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)

        MyBase.InitializeMeFrom(value)

        'get a local reference to myType 
        Dim lMe As cUserTableItem = TryCast(value, cUserTableItem)
        Dim DoInit As Boolean = True

        If (value IsNot Nothing) Then
            lMe = TryCast(value, cUserTableItem)
            If lMe IsNot Nothing Then DoInit = False
        End If

        If lMe IsNot Nothing Then
            m_PropertyName = lMe.m_PropertyName
            ' The lists are copied into new instances, so adding levels to the copy leaves the
            ' source unchanged. Strings are immutable, so copying the list is enough.
            If (m_PropertyName IsNot Nothing) Then m_PropertyName = New List(Of String)(m_PropertyName)
            m_DisplayName = lMe.m_DisplayName
            If (m_DisplayName IsNot Nothing) Then m_DisplayName = New List(Of String)(m_DisplayName)
            ' The cached enumerators are not copied. A copy starts with none and builds its
            ' own over its own lists.
            m_DefaultFieldName = lMe.m_DefaultFieldName

            m_FieldName = lMe.m_FieldName
            m_Description = lMe.m_Description
            m_Ordinal = lMe.m_Ordinal
            m_Selected = lMe.m_Selected
            m_Level = lMe.m_Level
            m_RepeatAtBreaks = lMe.m_RepeatAtBreaks

        End If
        ' When value is not a cUserTableItem, including Nothing, these fields get defaults:
        ' empty names and description, Ordinal -1, flags False. The name lists and Level are
        ' left as they were.
        If DoInit Then
            m_DefaultFieldName = ""

            m_FieldName = ""
            m_Description = ""
            m_Ordinal = -1
            m_Selected = False
            m_RepeatAtBreaks = False
        End If

    End Sub

    ''' <summary>
    ''' Set links to class containers
    ''' </summary>
    ''' <remarks>
    '''  Should call the base method last as most classes that construct class 
    '''  containers need linkages to other containers.
    ''' </remarks>
    Protected Overrides Sub SetContainers()

        MyBase.SetContainers()

    End Sub

    Protected Overrides Sub FillRequiredItems()

        MyBase.FillRequiredItems()

    End Sub


#End Region

#Region " Public Fields "

    ''' <summary>The property names, one for each level</summary>
    Private m_PropertyName As List(Of String)
    Private m_IterPropertyName As IEnumerator(Of String)

    ''' <summary>
    ''' Each read returns the next level's name, starting at level 0. After the last level it
    ''' returns "" and rewinds, so the following read starts over. Example: names {"A","B"} give
    ''' "A", "B", "", "A".
    ''' </summary>
    Public ReadOnly Property PropertyNameNext() As String
        Get
            ' The enumerator is shared with PropertyNameFull and PropertyNamePrefix. Both
            ' rewind it, so reading either of them in the middle of a PropertyNameNext walk
            ' restarts that walk.
            If m_IterPropertyName Is Nothing Then
                m_IterPropertyName = m_PropertyName.GetEnumerator()
                m_IterPropertyName.Reset()
            End If
            Dim MoreItems As Boolean = m_IterPropertyName.MoveNext
            If MoreItems Then
                Return m_IterPropertyName.Current
            Else
                m_IterPropertyName.Reset()
                Return ""
            End If
        End Get
    End Property


    ''' <summary>The property names of all levels joined by dots</summary>
    Public ReadOnly Property PropertyNameFull() As String
        Get
            ' Joins all levels with "." in order. Example: {"A","B","C"} gives "A.B.C", and a
            ' single level gives just that name.
            If m_IterPropertyName Is Nothing Then m_IterPropertyName = m_PropertyName.GetEnumerator()
            m_IterPropertyName.Reset()
            m_IterPropertyName.MoveNext()
            Dim lstr As String = m_IterPropertyName.Current
            Do While m_IterPropertyName.MoveNext()
                lstr &= "." & m_IterPropertyName.Current
            Loop
            Return lstr
        End Get
    End Property

    ''' <summary>
    ''' Returns all levels but the last, joined with ".". Example: {"A","B","C"} gives "A.B",
    ''' and a single level gives "".
    ''' </summary>
    Public ReadOnly Property PropertyNamePrefix() As String
        Get
            If m_IterPropertyName Is Nothing Then m_IterPropertyName = m_PropertyName.GetEnumerator()
            m_IterPropertyName.Reset()
            m_IterPropertyName.MoveNext()

            Dim lastStr As String = ""
            Dim lstr As String = m_IterPropertyName.Current
            Do While m_IterPropertyName.MoveNext()
                lastStr = lstr
                lstr &= "." & m_IterPropertyName.Current
            Loop
            Return lastStr
        End Get
    End Property

    Public ReadOnly Property PropertyNameLast() As String
        Get
            ' Same as the final segment of PropertyNameFull.
            Return m_PropertyName.Last
        End Get
    End Property
    ''' <summary>The property name at the specified level index</summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As String
        Get
            ' Valid range is 0 to PropertyNameCount - 1. Any other index throws a cException
            ' of type NullPointer. As the default property it is also read as item(i).
            If (index < 0) Or (index > m_PropertyName.Count - 1) Then Throw New cException(cException.eType.NullPointer)
            Return m_PropertyName.Item(index)
        End Get
    End Property
    Public ReadOnly Property PropertyNameCount As Integer
        Get
            Return m_PropertyName.Count
        End Get
    End Property
    Private m_IterDisplayName As IEnumerator(Of String)
    Private m_DisplayName As List(Of String)
    Public ReadOnly Property DisplayNameFull() As String
        Get
            ' Joins display names with " > ". Example: {"A","B"} gives "A > B". The enumerator
            ' is rewound on each read.
            If m_IterDisplayName Is Nothing Then m_IterDisplayName = m_DisplayName.GetEnumerator()
            m_IterDisplayName.Reset()
            m_IterDisplayName.MoveNext()
            Dim lstr As String = m_IterDisplayName.Current
            Do While m_IterDisplayName.MoveNext()
                lstr &= Space(1) & ">" & Space(1) & m_IterDisplayName.Current
            Loop
            Return lstr
        End Get
    End Property

    Public ReadOnly Property DisplayNameLast() As String
        Get
            Return m_DisplayName.Last
        End Get
    End Property
    Public ReadOnly Property DisplayNameByIndex(ByVal index As Integer) As String
        Get
            ' Valid range is 0 to DisplayNameCount - 1. Any other index throws a cException of
            ' type NullPointer.
            If (index < 0) Or (index > m_DisplayName.Count - 1) Then Throw New cException(cException.eType.NullPointer)
            Return m_DisplayName.Item(index)
        End Get
    End Property

    Public ReadOnly Property DisplayNameCount As Integer
        Get
            Return m_DisplayName.Count
        End Get
    End Property

    ''' <summary>The default name for the table field</summary>
    Private m_DefaultFieldName As String
    ''' <summary> The default name for the table field </summary>
    Public Property DefaultFieldName As String
        Get
            Return m_DefaultFieldName
        End Get
        Set(ByVal value As String)
            m_DefaultFieldName = value
        End Set
    End Property


    ''' <summary> The table Field Name property </summary>
    Private m_FieldName As String
    ''' <summary> The default table field name </summary>
    Public Property FieldName() As String
        Get
            Return m_FieldName
        End Get
        Set(ByVal value As String)
            m_FieldName = value
        End Set
    End Property

    ''' <summary>The description of the item</summary>
    Private m_Description As String
    ''' <summary>The description of the item</summary>
    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    ''' <summary>The index into the name array </summary>
    ''' <remarks>This is used to index into the name array to provide identification.
    ''' Its value applies the the current name. </remarks>
    Private m_Ordinal As Integer
    ''' <summary>The index into the name array </summary>
    ''' <remarks>This is used to index into the name array to provide identification.
    ''' Its value applies the the current name. </remarks>
    Public Property Ordinal As Integer
        Get
            ' Is -1 when the item was initialized without a source item to copy from.
            Return m_Ordinal
        End Get
        Set(ByVal value As Integer)
            m_Ordinal = value
        End Set
    End Property

    ''' <summary>
    ''' Signals that this item is selected or not
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Selected As Boolean
    ''' <summary>
    ''' Indicates If this item is selected
    ''' </summary>
    ''' <remarks>This is used to indicate that a user item is selected </remarks>
    Public Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal value As Boolean)
            m_Selected = value
        End Set
    End Property

    ''' <summary>The level of this item, 1 = root item, subitems increment root level</summary>
    Private m_Level As Integer
    ''' <summary>
    ''' Read-only. It changes only through AddSubPropertyAndSubDisplayName.
    ''' </summary>
    Public ReadOnly Property Level() As Integer
        Get
            Return m_Level
        End Get
    End Property
    ''' <summary>This item is to be repeated at table breaks</summary>
    Private m_RepeatAtBreaks As Boolean
    Public Property RepeatAtBreaks() As Boolean
        Get
            Return m_RepeatAtBreaks
        End Get
        Set(ByVal value As Boolean)
            m_RepeatAtBreaks = value
        End Set
    End Property

#End Region

#Region " Binary IO "

    ''' <summary>
    ''' Read this object from the specified binary stream
    ''' </summary>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)

        ' Ensure that the passed UIStream object is valid
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)

        ' Begin reading this instance from UIStream
        With stream

            ' Begin reading this instance
            .ReadStart()

            ' Read the version # for this object
            Dim objectVersion As Integer

            ' Read the version # for this object
            .Read("s_ClassVersion", objectVersion)

            ' We can only read this version so fail if this is a later version
            If (objectVersion > s_ClassVersion) Then Throw New cException(cException.eType.UnknownVersion)

            ' Read the object data if this is version 1
            If (objectVersion = 1) Then

                ' Read the base class first
                MyBase.ReadSelf(stream)
            Else

                ' Fail due to invalid version
                Throw New cException(cException.eType.UnknownVersion)

            End If

            ' Done reading
            .ReadEnd()

        End With

    End Sub

    ''' <summary>
    ''' Write this object to the specified binary stream
    ''' </summary>
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)

        ' Ensure that the passed UIStream object is valid
        If (stream Is Nothing) Then Throw New cException(cException.eType.NullPointer)

        ' Write this instance to UIStream
        With stream

            ' Begin writing this instance
            .WriteStart(Me.GetType.ToString)

            ' Write the version # for this object
            .Write("s_ClassVersion", s_ClassVersion)

            ' Write the base class first
            MyBase.WriteSelf(stream)

            ' Done writing
            .WriteEnd()

        End With

    End Sub


#End Region

    ''' <summary>
    ''' Adds one level to both name lists together and raises Level by one. Example: a new item
    ''' has Level 1, and after one call it has Level 2 with two entries in each list.
    ''' </summary>
    Public Sub AddSubPropertyAndSubDisplayName(ByVal subPropertyName As String, ByVal subDisplayName As String)

        m_PropertyName.Add(subPropertyName)
        m_DisplayName.Add(subDisplayName)
        m_Level = m_Level + 1

        ' A List enumerator becomes invalid once its list changes, and its next MoveNext
        ' throws. Clearing the cached enumerators makes the next read create fresh ones.
        m_IterPropertyName = Nothing
        m_IterDisplayName = Nothing


    End Sub
End Class
