' Abstract model object holding a message text, a linked model object and an item number, built on
' cModelBase. Derived classes must supply the Message property, which can use the protected
' m_Message field. The copy constructor runs InitializeMeFrom, SetContainers and CommonToUpdate in
' that order. ReadSelf and WriteSelf handle a class version, then the base class data, then the
' three fields, always in the same order. Most of the other overrides pass their arguments
' straight to cModelBase, and the nested attribute classes tie their base attribute types to
' cMessage.
Imports System.ComponentModel
Partial Public MustInherit Class cMessage
#Region " Class Description and Version "
    Inherits cModelBase
    ''' <summary>
    ''' Written as the first value by WriteSelf; ReadSelf rejects any stored version that is zero,
    ''' negative or above this, so raising it needs a matching read branch.
    ''' </summary>
    Const s_ClassVersion As Int32 = 1
#End Region

#Region " Class Backer Objects "
    Protected m_Message As String
    Private m_ItemObject As cModelBase
    Private m_ItemNumber As Integer
#End Region

    Const CategoryGeneral As String = "General\5"

    Public MustOverride Property Message() As String

#Region " Constructor and Friends "
    Public Sub New()
        Me.New(True)
    End Sub
    ''' <summary>
    ''' Initialize runs only when DoInitialize is True, which is what the public parameterless
    ''' constructor passes.
    ''' </summary>
    Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then Me.Initialize()
    End Sub
    ''' <summary>
    ''' Copies the field values of another message; m_ItemObject ends up pointing to the same object
    ''' as in the source, not to a copy of it.
    ''' </summary>
    Sub New(ByVal value As cMessage)
        MyBase.New(False)
        Me.InitializeMeFrom(value)
        Me.SetContainers()
        Me.CommonToUpdate()
    End Sub

    ''' <summary>
    ''' If value is Nothing or is not a cMessage, the fields are reset to an empty message, no item
    ''' object and item number 0 instead of being copied.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim bInitializeInternals As Boolean = True
        If value IsNot Nothing Then
            Dim cvalue As cMessage = TryCast(value, cMessage)
            If cvalue IsNot Nothing Then
                bInitializeInternals = False
                m_Message = cvalue.m_Message
                m_ItemObject = cvalue.m_ItemObject
                m_ItemNumber = cvalue.m_ItemNumber
            End If
        End If

        If bInitializeInternals Then
            m_Message = ""
            m_ItemObject = Nothing
            m_ItemNumber = 0
        End If

    End Sub

    Protected Overrides Sub SetContainers()
        MyBase.SetContainers()
    End Sub
    Protected Overrides Sub FillRequiredItems()
        MyBase.FillRequiredItems()
    End Sub
#End Region

#Region " Core Data "

    '''<summary>Item Object</summary>
    <Browsable(False), cOutsideReference, [ReadOnly](False)> _
    Public Property ItemObject() As cModelBase
        Get
            Return m_ItemObject
        End Get
        Set(ByVal Value As cModelBase)
            m_ItemObject = Value
        End Set
    End Property

    Public Property ItemNumber() As Integer
        Get
            Return m_ItemNumber
        End Get
        Set(ByVal value As Integer)
            m_ItemNumber = value
        End Set
    End Property
#End Region

#Region " IStream "
    ''' <summary>
    ''' The read order must match WriteSelf exactly: version, then base data, then message, item
    ''' object and item number. After the range check, version 1 is the only value left, so the
    ''' ElseIf branch handles every stream that is accepted.
    ''' </summary>
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        If (stream Is Nothing) Then
            Throw New cException(cException.eType.NullPointer)
        End If

        Dim version As Int32
        With stream
            .ReadStart()
            .Read("s_ClassVersion", version)
            If (version <= 0) OrElse (version > s_ClassVersion) Then
                Throw New cException(cException.eType.UnknownVersion)
            ElseIf (version <= 1) Then

                MyBase.ReadSelf(stream)

                .Read("m_Message", m_Message)
                ' The key m_ModelObject is used for m_ItemObject in both reading and writing;
                ' changing it on one side alone would make stored data unreadable.
                .Read("m_ModelObject", m_ItemObject)
                .Read("m_ItemNumber", m_ItemNumber)

            Else
                Throw New cException(cException.eType.UnknownVersion)
            End If
            .ReadEnd()
        End With

    End Sub

    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        If (stream Is Nothing) Then
            Throw New cException(cException.eType.NullPointer)
        End If

        'Write the Data
        With stream
            ' Starts the record with the runtime type name, so a derived class writes its own
            ' name, not cMessage.
            .WriteStart(Me.GetType.ToString)

            .Write("s_ClassVersion", s_ClassVersion)

            MyBase.WriteSelf(stream)

            .Write("m_Message", m_Message)
            .Write("m_ModelObject", m_ItemObject)
            .Write("m_ItemNumber", m_ItemNumber)
            .WriteEnd()
        End With

    End Sub

#End Region

#Region " Set Attributes "
    Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
        MyBase.SetAttributes(PropertyName, setAttributesFor)
    End Sub
#End Region

#Region " Update Values "
    Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
        ' Whatever oldValue the caller passes, the base class always receives Nothing for it.
        MyBase.UpdateValues(PropertyName, Nothing)
    End Sub
#End Region

#Region " Conversion to and From string "
    Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = CType(0, cDisplayUnit.eType)) As Object
        Dim result As Object = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
        Return (result)
    End Function

    Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = CType(0, cDisplayUnit.eType), Optional ByVal MyEnumType As System.Type = Nothing) As Object
        Dim result As Object = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
        Return (result)
    End Function

#End Region

#Region " GetDescriptionList "
    Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
        MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
    End Sub
#End Region

#Region "Attributes"
    ''' <summary>
    ''' MyType returns cMessage, so a description given with this attribute belongs to this class;
    ''' the three attribute classes below do the same for categories, display names and user tables.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cMessage)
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
                Return GetType(cMessage)
            End Get
        End Property
    End Class
    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cMessage)
            End Get
        End Property
    End Class
    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cMessage)
            End Get
        End Property
    End Class
#End Region

End Class
