' Defines cModelProp, an abstract named model item that adds notes, a color and an
' automatic-creation flag to cModelNamed, and cModelPropCollection, its typed collection. Both
' types copy state through InitializeMeFrom. Both serialize through paired ReadSelf and WriteSelf
' calls, which write a class version, then the base data, then their own fields in a fixed order
' that reading must repeat. cModelProp also gives derived classes helpers for unit conversion,
' table filtering, error messages and undo arguments. A shared property-name sorter orders its
' properties in the property grid.
Imports System.ComponentModel
Imports System.Drawing


''' <summary>
''' The TypeConverter points the property grid at the nested sorter, so browsable properties follow
''' the order from GetSortOrder.
''' </summary>
<TypeConverter(GetType(cModelProp.cPropertyNameSorter))> _
Public MustInherit Class cModelProp
  Inherits cModelNamed

  ''' <summary>
  ''' Written into every stream and checked on read; raising it requires a matching branch in
  ''' ReadSelf, or older files can no longer be read.
  ''' </summary>
  Const s_ClassVersion As Int32 = 1

  Public Sub New()
    ' Defaults to running Initialize, so a plain New gives a fully defaulted object.
    Me.New(True)
  End Sub 'New

  Public Sub New(ByVal DoInitialize As Boolean)

    ' The base is always built uninitialized so that Initialize runs once, here, after this
    ' class's fields exist.
    MyBase.New(False)

    If DoInitialize Then
      Me.Initialize()
    End If 'DoInitialize

  End Sub 'New

  ''' <summary>
  ''' Copy constructor: copies the fields from value, then rebuilds containers and common-to links
  ''' for the new instance.
  ''' </summary>
  Public Sub New(ByVal value As cModelProp)
    MyBase.New(False)
    Me.InitializeMeFrom(value)
    Me.SetContainers()
    Me.CommonToUpdate()
  End Sub 'New

  ''' <summary>
  ''' Copies notes, color and IsAuto when value is a cModelProp; for Nothing or any other type it
  ''' falls back to defaults. The base copy runs first so base state is ready before this class's
  ''' fields.
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)
    Dim DoDefaultInitialize As Boolean = True
    If value IsNot Nothing Then
      Dim ObjectToCopy As cModelProp = TryCast(value, cModelProp)
      If ObjectToCopy IsNot Nothing Then
        DoDefaultInitialize = False
        m_Notes = ObjectToCopy.m_Notes
        m_Color = ObjectToCopy.m_Color
        m_IsAuto = ObjectToCopy.m_IsAuto
      End If 'ObjectToCopy IsNot Nothing
    End If 'value IsNot Nothing.

    'Do default initialization
    If DoDefaultInitialize Then

      'Set defaults
      m_Notes = ""
      ' The default color comes from the OLE color value returned by xGlobal.GetQBColor, converted
      ' by ColorTranslator.FromOle.
      m_Color = ColorTranslator.FromOle(xGlobal.GetQBColor())
      m_IsAuto = False
    End If 'DoDefaultInitialize
  End Sub 'InitializeMeFrom

  Protected Overrides Sub SetContainers()

    MyBase.SetContainers()

  End Sub 'SetContainers

  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub 'FillRequiredItems

#Region " --- Other Props --- "


  ''' <summary>
  ''' Always False here; hidden from the grid and left for derived classes to override.
  ''' </summary>
  <Browsable(False)> _
  Public Overridable ReadOnly Property IsNone() As Boolean

    Get
      Return False
    End Get

  End Property 'IsNone

  <Browsable(True)> _
  <cUserTable("", True)> _
  <[ReadOnly](False)> _
  <cCategory(CategoryGeneral)> _
  <cUnit(cDisplayUnit.eType.Text)> _
  <cDisplayName("")> _
  <cDescription("")> _
  Public Overridable Property Notes() As String
    Get
      Return m_Notes
    End Get

    Set(ByVal value As String)
      m_Notes = value

    End Set
  End Property 'Notes
  ''' <summary>
  ''' By the System.ComponentModel ShouldSerialize naming convention, returning False makes the
  ''' designer and property grid treat Notes as never differing from its default, so it is never
  ''' shown as modified.
  ''' </summary>
  Private Function ShouldSerializeNotes() As Boolean
    Return False
  End Function 'ShouldSerializeNotes
  ''' <summary>
  ''' Category text used by the cCategory attributes on this class and on derived classes.
  ''' </summary>
  Protected Const CategoryGeneral As String = "Miscellaneous\1"
  Private m_Notes As String

  <Browsable(False)> _
  Public Overridable Property Color() As System.Drawing.Color
    Get
      Return m_Color
    End Get

    Set(ByVal value As System.Drawing.Color)
      m_Color = value
    End Set
  End Property 'Color
  Private Function ShouldSerializeColor() As Boolean
    Return False
  End Function 'ShouldSerializeColor
  Protected m_Color As System.Drawing.Color

  ''' <summary>
  ''' Shown as read-only yes/no text through cYesNoTypeConverter, but Browsable(False) keeps it out
  ''' of the property grid.
  ''' </summary>
  <[ReadOnly](True)> _
  <cUnit(cDisplayUnit.eType.TextYesNo)> _
  <cCategory(CategoryGeneral)> _
  <cUserTable("IsAuto", True)> _
  <cDisplayName("Is Auto")> _
  <cDescription("Indicates if the item was automatically created by the program and thus is not editable.")> _
  <TypeConverter(GetType(cYesNoTypeConverter))> _
  <Browsable(False)> _
  Public Overridable Property IsAuto() As Boolean
    Get
      Return m_IsAuto
    End Get

    Set(ByVal value As Boolean)
      m_IsAuto = value
    End Set
  End Property 'IsAuto
  Private Function ShouldSerializeIsAuto() As Boolean
    Return False
  End Function 'ShouldSerializeIsAuto
  Private m_IsAuto As Boolean


  ''' <summary>
  ''' Each nested attribute class reports cModelProp through MyType, which ties its text to this
  ''' type rather than to another model class.
  ''' </summary>
  Public Class cDescriptionAttribute
    Inherits cDescriptionAttributeBase

    Public Sub New(ByVal Description As String)
      MyBase.New(Description)
    End Sub 'New

    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cModelProp)
      End Get
    End Property 'MyType

  End Class 'cDescriptionAttribute


  Public Class cCategoryAttribute
    Inherits cCategoryAttributeBase

    Public Sub New(ByVal CategoryData As String)
      MyBase.New(CategoryData)
    End Sub 'New

    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cModelProp)
      End Get
    End Property 'MyType

  End Class 'cCategoryAttribute


  Public Class cDisplayNameAttribute
    Inherits cDisplayNameAttributeBase

    Public Sub New(ByVal DisplayText As String)
      MyBase.New(DisplayText)
    End Sub 'New

    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cModelProp)
      End Get
    End Property 'MyType

  End Class 'cDisplayNameAttribute


  Public Class cUserTableAttribute
    Inherits cUserTableAttributeBase

    Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
      MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
    End Sub 'New

    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cModelProp)
      End Get
    End Property 'MyType

  End Class 'cUserTableAttribute


  Public Overrides Sub CheckSelf()
    MyBase.CheckSelf()
  End Sub 'CheckSelf


#End Region 'Other Props

#Region "ToDiskFileHelper"

  ''' <summary>
  ''' Accepts only version 1: zero, negative or future versions throw UnknownVersion. For example, a
  ''' stream written with version 2 fails before any field is read. Fields are read in the exact
  ''' order WriteSelf writes them, with the base data before notes, color and IsAuto. Reordering
  ''' either method corrupts every later value.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)

    If stream Is Nothing Then
      ' A null stream is rejected before ReadStart, so no partial read starts.
      Throw New cException(cException.eType.NullPointer)
    End If 'IsNothing(stream) 
    Dim ClassVersion As Int32
    With stream
      .ReadStart()

      .Read("s_ClassVersion", ClassVersion)

      If (ClassVersion <= 0) OrElse (ClassVersion > s_ClassVersion) Then
        Throw New cException(cException.eType.UnknownVersion)
      End If 'ClassVersion <= 0 OrElse ClassVersion > Version

      If ClassVersion <= 1 Then

        MyBase.ReadSelf(stream)
        .Read("m_Notes", m_Notes)
        .Read("m_Color", m_Color)
        .Read("m_IsAuto", m_IsAuto)

      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If 'ClassVersion <= 1

      .ReadEnd()
    End With 'stream

  End Sub 'ReadSelf

  ''' <summary>
  ''' Writes the concrete runtime type name as the start marker, then the version, then the base
  ''' data and the three fields, which is the sequence ReadSelf consumes.
  ''' </summary>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)

    If stream Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If 'stream Is Nothing

    With stream
      .WriteStart(Me.GetType.ToString)

      .Write("s_ClassVersion", s_ClassVersion)

      MyBase.WriteSelf(stream)
      .Write("m_Notes", m_Notes)
      .Write("m_Color", m_Color)
      .Write("m_IsAuto", m_IsAuto)

      .WriteEnd()
    End With 'stream

  End Sub 'WriteSelf

#End Region 'ToDiskFileHelper

#Region "Used by Derived"

  ''' <summary>
  ''' Converts length from lengthUnit into the model's database length unit by multiplying by the
  ''' database factor and dividing by the source factor. With a database factor of 2 and a source
  ''' factor of 4, a length of 10 becomes 10*2/4 = 5. A model must be attached, and NotApplicable is
  ''' rejected because it has no factor.
  ''' </summary>
  Protected Function InitializeLength(ByVal length As Double, ByVal lengthUnit As cUnits.eLength) As Double
    CheckIfHasModelWithException()
    If lengthUnit = cUnits.eLength.NotApplicable Then
      Throw New cException(cException.eType.Custom, "lengthUnit is not specified")
    End If 'lengthUnit = cUnits.eLength.NotApplicable
    Return length * cUnits.Factor.Length(Model.DatabaseUnits.Length) / cUnits.Factor.Length(lengthUnit)
  End Function 'InitializeLength

  ''' <summary>
  ''' True only when myObject is non-null, is of type T and is still Alive. Any other object, or one
  ''' that has been removed, is excluded.
  ''' </summary>
  Protected Shared Function TableCanBeFilledFrom(Of T As cModelProp)(ByVal myObject As cModelBase) As Boolean
    If myObject Is Nothing Then Return False
    Dim theObject As T = TryCast(myObject, T)
    If theObject Is Nothing OrElse Not theObject.Alive Then Return False
    Return True
  End Function 'TableCanBeFilledFrom

  ''' <summary>
  ''' Extends msg with indented lines for the object type, name and property description, each
  ''' starting with a line feed and four spaces. It then adds the result as an error to the model's
  ''' messages. The index returned by Add is used to set ItemObject, so the message refers back to
  ''' this object. A model must be attached.
  ''' </summary>
  Protected Sub AppendCheckSelfMessage(ByVal msg As String)
    Dim begin As String = vbLf & Space(4)
    msg += begin + cI18N.GT("Object Type:", GetType(cModelProp).Name) + Space(2)
    msg += Me.ToString
    msg += begin + cI18N.GT("Object Name:", GetType(cModelProp).Name) + Space(2)
    msg += Me.Name
    msg += begin + cI18N.GT("Property Type:", GetType(cModelProp).Name) + Space(2)
    msg += Me.ClassDescription
    Dim m As Int32 = Me.Model.Messages.Add(New cMessageError(msg))
    Me.Model.Messages(m).ItemObject = Me
  End Sub 'AppendCheckSelfMessage


#End Region 'Used by Derived

#Region "Undo"

  ''' <summary>
  ''' Returns Nothing when the model is forgetting undo or when this object sits in no
  ''' INamedCollection. Otherwise it packs the collection, this object's index in it and the object
  ''' itself for undo recording.
  ''' </summary>
  Protected Overridable Function GetUndoArgs() As cUndo.cArgs

    Dim theCollection As INamedCollection = Nothing
    Dim theElement As cModelNamed = Nothing
    theCollection = Nothing

    Dim myUndoArgs As cUndo.cArgs = Nothing
    If Model.ForgetUndo Then Return myUndoArgs

    theCollection = Me.ContainerOfTypeCollection(Of INamedCollection)()
    If theCollection Is Nothing Then Return myUndoArgs

    myUndoArgs = New cUndo.cArgs(theCollection, theCollection(Me), Me, Nothing)

    Return myUndoArgs
  End Function 'GetUndoArgs


#End Region 'Undo

#Region "Display Functions"

  Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As eSetAttributesFor = eSetAttributesFor.PropertyGrid)
    MyBase.SetAttributes(PropertyName, setAttributesFor)
  End Sub 'SetAttributes

  Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
    ' Passes Nothing on to the base instead of the caller's oldValue.
    MyBase.UpdateValues(PropertyName, Nothing)

  End Sub 'UpdateValues

  Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = 0) As Object

    Return MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)

  End Function 'ConvertTo

  Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = 0, Optional ByVal MyEnumType As Type = Nothing) As Object

    Return MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)

  End Function 'ConvertFrom

  Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)

    MyBase.GetDescriptionList( _
      PropertyName, _
      DescriptionList, _
      SortType)

  End Sub 'GetDescriptionList

#End Region 'Display Functions

#Region "Collection for Showing Order of Properties"

  ''' <summary>
  ''' Property grid order: Name, then Color, then Notes.
  ''' </summary>
  Public Overrides Function GetSortOrder() As String()

    Dim sortOrder As New List(Of String)

    With Me
      sortOrder.Add(.GetPropertyName(Function(obj As cModelProp) obj.Name))
      sortOrder.Add(.GetPropertyName(Function(obj As cModelProp) obj.Color))
      sortOrder.Add(.GetPropertyName(Function(obj As cModelProp) obj.Notes))
    End With

    Return sortOrder.ToArray

  End Function 'GetSortOrder

#Region "Variables"

  ''' <summary>
  ''' One sorter shared by all cModelProp instances; the nested sorter's constructor hands it to the
  ''' generic base sorter.
  ''' </summary>
  Private Shared m_PropertyNameSorter As cModelProp.cPropertyNameSorter

  Public Class cPropertyNameSorter

    Inherits cModelBase.cPropertyNameSorter(Of cModelProp)

    Public Sub New()

      MyBase.New(m_PropertyNameSorter)

    End Sub 'New

  End Class 'cPropertyNameSorter

#End Region 'Variables

  ''' <summary>
  ''' Updates the shared sorter's order from modelBase only after a sorter exists; before that, the
  ''' call does nothing.
  ''' </summary>
  Protected Overrides Sub SetPropertyNameSortOrder(ByVal modelBase As cModelBase)

    If m_PropertyNameSorter IsNot Nothing Then
      m_PropertyNameSorter.SortOrder = modelBase.GetSortOrder
    End If 'm_PropertyNameSorter IsNot Nothing.

  End Sub 'SetPropertyNameSortOrder

#End Region 'Collection for Showing Order of Properties

End Class 'cModelProp


''' <summary>
''' Typed collection of cModelProp items that adds versioning on top of cModelNamedCollection.
''' </summary>
Public MustInherit Class cModelPropCollection(Of T As cModelProp)
  Inherits cModelNamedCollection(Of T)

  Public Sub New(ByVal oKToDeleteLastItem As Boolean, ByVal oKToDeleteWithCommonTos As Boolean)
    Me.New(True, oKToDeleteLastItem, oKToDeleteWithCommonTos)
  End Sub 'New

  Const s_ClassVersion As Int32 = 1

  Public Sub New(ByVal DoInitialize As Boolean, ByVal oKToDeleteLastItem As Boolean, ByVal oKToDeleteWithCommonTos As Boolean)

    ' As in cModelProp, the base is built uninitialized so that Initialize runs only once, from
    ' here.
    MyBase.New(False, oKToDeleteLastItem, oKToDeleteWithCommonTos)

    If DoInitialize Then Me.Initialize()

  End Sub 'New

#Region "Public Functions"

  ''' <summary>
  ''' Only the base copy does any work; this class has no fields of its own to copy or default.
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)
    Dim DoDefaultInitialize As Boolean = True
    If value IsNot Nothing Then
      Dim CollectionToCopy As cModelPropCollection(Of T) = TryCast(value, cModelPropCollection(Of T))
      If CollectionToCopy IsNot Nothing Then
        DoDefaultInitialize = False
      End If 'CollectionToCopy IsNot Nothing 
    End If 'value IsNot Nothing.
  End Sub 'InitializeMeFrom

  Protected Overrides Sub SetContainers()

    MyBase.SetContainers()

  End Sub 'SetContainers

  Protected Overrides Sub FillRequiredItems()

    MyBase.FillRequiredItems()

  End Sub 'FillRequiredItems

#End Region 'Public Functions

  ''' <summary>
  ''' Version 1 is the only accepted value: greater versions and versions of zero or less both throw
  ''' UnknownVersion.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)

    If stream Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If 'stream Is Nothing

    Dim ClassVersion As Int32

    With stream
      .ReadStart()

      .Read("s_ClassVersion", ClassVersion)

      'Read objects
      If ClassVersion > s_ClassVersion Then
        Throw New cException(cException.eType.UnknownVersion)
      ElseIf ClassVersion = 1 Then
        MyBase.ReadSelf(stream)
      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If

      .ReadEnd()
    End With 'stream

  End Sub 'ReadSelf

  ''' <summary>
  ''' Mirrors ReadSelf: type marker, version, then the base collection data.
  ''' </summary>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)

    If stream Is Nothing Then
      Throw New cException(cException.eType.NullPointer)
    End If 'stream Is Nothing

    With stream
      .WriteStart(Me.GetType.ToString)

      .Write("s_ClassVersion", s_ClassVersion)

      MyBase.WriteSelf(stream)
      .WriteEnd()
    End With 'stream

  End Sub 'WriteSelf

End Class 'cModelPropCollection
