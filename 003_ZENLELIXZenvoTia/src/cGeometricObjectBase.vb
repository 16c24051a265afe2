' Abstract base for model objects that carry a tower, story and bay index, element and object
' indices, an object-type code and per-window visibility flags, while subclasses supply the
' geometry-dependent answers through the abstract members. WriteSelf stores a class version, then
' the base class's data, then this class's fields in a fixed order, and ReadSelf must read them
' back in exactly that order. Copying runs through InitializeMeFrom, which either copies another
' instance or resets to defaults; the copy constructor then calls SetContainers and
' CommonToUpdate. Tower, story and bay names are not stored but looked up from the application's
' program control on every read.
Imports ZENLELIX.Tables
''' <summary>
''' Property ordering for the type converter comes from the nested PropertyNameSorter, whose
''' SortOrder array is empty.
''' </summary>
<ComponentModel.TypeConverter(GetType(cGeometricObjectBase.PropertyNameSorter))>
Public MustInherit Class cGeometricObjectBase
  Inherits cModelNamed

  ''' <summary>
  ''' WriteSelf stores these values as integers and ReadSelf casts them back, so renumbering a
  ''' member would change how existing streams load; the sequence skips 4, 5 and 8.
  ''' </summary>
  Public Enum eObjType
    None = 0
    Point = 1
    Line = 2
    Area = 3
    Solid = 6
    Link = 7
    PanelZone = 9
    WallStack = 10
  End Enum

#Region " abstract methods "
  ''' <summary>
  ''' Each member that takes a WindowNumber lets a subclass answer per display window, the same
  ''' index used by the Visible property below.
  ''' </summary>
  Public MustOverride Sub MaxMin(ByRef Emax() As Double, ByRef Emin() As Double)
  Public MustOverride Function ObjectColor(ByVal WindowNumber As Integer) As Integer
  Public MustOverride Function InWindow(ByVal WindowNumber As Integer) As Boolean
  Public MustOverride Function OnPlane(ByVal WindowNumber As Integer) As Boolean
  Public MustOverride Function ItemShow(ByVal WindowNumber As Integer) As Boolean
  Public MustOverride Function IteminLimits(ByVal WindowNumber As Integer) As Boolean
  Public MustOverride Function IteminStoryRange(ByVal WindowNumber As Integer) As Boolean
  Public MustOverride Function DesignOrientationInteger() As Integer
#End Region

#Region "Serialization"
  ''' <summary>
  ''' Written ahead of every field; ReadSelf rejects any stored version below 1 or above this
  ''' constant, so adding a field means raising it and adding a matching Case branch.
  ''' </summary>
  Private Const s_ClassVersion As Integer = 1

  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
    With stream
      Dim ClassVersion As Integer, m_ObjTypeInt As Integer
      .ReadStart()
      .Read("s_ClassVersion", ClassVersion)
      ' The check runs before any field is read; for example, a stream stamped with version 2
      ' fails here with UnknownVersion while this constant is 1.
      If (ClassVersion <= 0) OrElse (ClassVersion > s_ClassVersion) Then Throw New cException(cException.eType.UnknownVersion)
      Select Case ClassVersion
        Case 1
          ' The base data sits between the version and this class's fields, mirroring WriteSelf,
          ' where MyBase.WriteSelf runs right after the version is written.
          MyBase.ReadSelf(stream)
          .Read("m_Nname", m_Nname)
          .Read("m_Tower", m_Tower)
          .Read("m_Story", m_Story)
          .Read("m_Notes", m_Notes)
          .Read("m_Color", m_Color)
          .Read("m_Elm", m_Elm)
          .Read("m_Elm1", m_Elm1)
          .Read("m_nElm", m_nElm)
          .Read("m_Obj", m_Obj)
          ' The type code arrives in a local Integer because WriteSelf stores it with CInt.
          .Read("m_ObjType", m_ObjTypeInt)

          ' CType performs no range check, so a stored integer with no matching member still
          ' becomes an eObjType value.
          m_ObjType = CType(m_ObjTypeInt, eObjType)

        Case Else : Throw New cException(cException.eType.UnknownVersion)
      End Select
      .ReadEnd()
      ' The skip flag is neither written nor read, so it is set to False after every load;
      ' m_Visible is also absent from the stream.
      m_SkipAutomaticCheckObjectGeometry = False
    End With
  End Sub

  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
    With stream
      ' The start marker records the runtime type name, so a subclass instance is tagged with its
      ' concrete type rather than this base.
      .WriteStart(Me.GetType.ToString)
      .Write("s_ClassVersion", s_ClassVersion)
      MyBase.WriteSelf(stream)
      .Write("m_Nname", m_Nname)
      .Write("m_Tower", m_Tower)
      .Write("m_Story", m_Story)
      .Write("m_Notes", m_Notes)
      .Write("m_Color", m_Color)
      .Write("m_Elm", m_Elm)
      .Write("m_Elm1", m_Elm1)
      .Write("m_nElm", m_nElm)
      .Write("m_Obj", m_Obj)
      ' Stored as Integer to match the cast in ReadSelf.
      .Write("m_ObjType", CInt(m_ObjType))
      .WriteEnd()
    End With
  End Sub
#End Region

#Region " constructors "
  Public Sub New()
    ' Delegates with DoInitialize set to True, so a plain New always initializes.
    Me.New(True)
  End Sub

  Public Sub New(ByVal DoInitialize As Boolean)
    ' False is passed upward so the base does not initialize; whether Initialize runs is decided
    ' only by DoInitialize.
    MyBase.New(False)
    If DoInitialize Then Initialize()
  End Sub

  ''' <summary>
  ''' Copy constructor: fields come over in InitializeMeFrom, and only afterward do SetContainers
  ''' and CommonToUpdate run, so both see the copied values.
  ''' </summary>
  Public Sub New(ByVal value As cGeometricObjectBase)
    MyBase.new(False)
    InitializeMeFrom(value)
    SetContainers()
    Me.CommonToUpdate()
  End Sub
#End Region

#Region " InitializeMeFrom "
  ''' <summary>
  ''' When value is Nothing or is some other cModelBase type, every field of this class falls back
  ''' to defaults, while the base call still handles the inherited part.
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    MyBase.InitializeMeFrom(value)
    Dim DefaultValues As Boolean = True
    If value IsNot Nothing Then
      Dim c As cGeometricObjectBase = TryCast(value, cGeometricObjectBase)
      If c IsNot Nothing Then
        DefaultValues = False

        m_Nname = c.m_Nname
        m_Story = c.m_Story
        m_Tower = c.m_Tower
        m_Notes = c.m_Notes
        m_Color = c.m_Color
        m_Elm = c.m_Elm
        m_Elm1 = c.m_Elm1
        m_nElm = c.m_nElm
        m_Obj = c.m_Obj
        m_ObjType = c.m_ObjType
        m_SkipAutomaticCheckObjectGeometry = c.m_SkipAutomaticCheckObjectGeometry
        m_Visible = c.m_Visible
        ' The array is cloned so that changing one window's flag on the copy leaves the source's
        ' flags untouched.
        If m_Visible IsNot Nothing Then m_Visible = CType(c.m_Visible.Clone, Boolean())

      End If
    End If
    If DefaultValues Then
      'fill with defaults
      'this is for if we add more fields to the class...

      m_Nname = 0
      m_Story = 0
      m_Tower = 0
      m_Notes = ""
      m_Color = 0
      m_Elm = -1
      m_Elm1 = -1
      m_nElm = 0
      m_Obj = -1
      m_ObjType = eObjType.None
      m_SkipAutomaticCheckObjectGeometry = False
      ' A Nothing array reads as visible in every window, because CheckVisibleArray fills any new
      ' slot with True on first access.
      m_Visible = Nothing

    End If
  End Sub
#End Region

#Region " SetContainers "
  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
  End Sub
#End Region

#Region " FilledRequired "

  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub
#End Region

#Region " properties "
  Private m_Nname As Integer
  ''' <summary>
  ''' Resolves to the nested cUserTableAttribute; Elm1, nElm, Obj and ObjType further down lack this
  ''' attribute.
  ''' </summary>
  <cGeometricObjectBase.cUserTable("", True)> _
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger)>
  Public Property Nname As Integer
    Get
      Return m_Nname
    End Get
    Set(ByVal Value As Integer)
      m_Nname = Value
    End Set
  End Property

  Private m_Tower As Integer
  <cGeometricObjectBase.cUserTable("", True)> _
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger)> _
  Public Property Tower As Integer
    Get
      Return m_Tower
    End Get
    Set(ByVal Value As Integer)
      m_Tower = Value
    End Set
  End Property

  Private m_Story As Integer
  <cGeometricObjectBase.cUserTable("", True)> _
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger)> _
  Public Property Story As Integer
    Get
      Return m_Story
    End Get
    Set(ByVal Value As Integer)
      m_Story = Value
    End Set
  End Property

  Private m_Notes As String
  <cGeometricObjectBase.cUserTable("", True)> _
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.Text)>
  Public Property Notes As String
    Get
      Return m_Notes
    End Get
    Set(ByVal Value As String)
      m_Notes = Value
    End Set
  End Property

  Private m_Color As Integer
  <cGeometricObjectBase.cUserTable("", True)> _
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger)>
  Public Property Color As Integer
    Get
      Return m_Color
    End Get
    Set(ByVal Value As Integer)
      m_Color = Value
    End Set
  End Property

  Private m_Elm As Integer
  <cGeometricObjectBase.cUserTable("", True)> _
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger)>
  Public Property Elm As Integer
    Get
      Return m_Elm
    End Get
    Set(ByVal Value As Integer)
      m_Elm = Value
    End Set
  End Property

  Private m_Elm1 As Integer
  ''' <summary>
  ''' Unlike the properties above, this unit attribute passes eCheckMin.None with a 0.0 bound.
  ''' </summary>
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.None, 0.0)>
  Public Property Elm1 As Integer
    Get
      Return m_Elm1
    End Get
    Set(ByVal Value As Integer)
      m_Elm1 = Value
    End Set
  End Property

  Private m_nElm As Integer
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.None, 0.0)>
  Public Property nElm As Integer
    Get
      Return m_nElm
    End Get
    Set(ByVal Value As Integer)
      m_nElm = Value
    End Set
  End Property

  Private m_Obj As Integer
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.None, 0.0)>
  Public Property Obj As Integer
    Get
      Return m_Obj
    End Get
    Set(ByVal Value As Integer)
      m_Obj = Value
    End Set
  End Property

  Private m_ObjType As eObjType
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger, cUnitAttribute.eCheckMin.None, 0.0)>
  Public Overridable Property ObjType As eObjType
    Get
      Return m_ObjType
    End Get
    Set(ByVal Value As eObjType)
      m_ObjType = Value
    End Set
  End Property

  ''' <summary>
  ''' Also forced back to False at the end of ReadSelf, regardless of the value before loading.
  ''' </summary>
  Private m_SkipAutomaticCheckObjectGeometry As Boolean = False
  <cGeometricObjectBase.cUserTable("", True)> _
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger)>
  Public Property SkipAutomaticCheckObjectGeometry As Boolean
    Get
      Return m_SkipAutomaticCheckObjectGeometry
    End Get
    Set(ByVal value As Boolean)
      m_SkipAutomaticCheckObjectGeometry = value
    End Set
  End Property

  Private m_Visible() As Boolean
  <cGeometricObjectBase.cUserTable("", True)> _
  <ComponentModel.ReadOnly(False)> <ComponentModel.Browsable(True)>
  <cCategory("")> <cDescription("")> <cDisplayName("")> <cUnit(cDisplayUnit.eType.UnitlessInteger)>
  Default Public Property Visible(ByVal WindowNumber As Integer) As Boolean
    Get
      CheckVisibleArray(WindowNumber)
      Return m_Visible(WindowNumber)
    End Get
    Set(ByVal Value As Boolean)
      CheckVisibleArray(WindowNumber)
      m_Visible(WindowNumber) = Value
    End Set
  End Property

  <ComponentModel.Browsable(True)> Public ReadOnly Property TowerName As String
    Get
      ' Resolved through the program control on each read using Model and m_Tower; nothing is
      ' cached in this object.
      Return xApplication.ProgramControl.TowerName(Model, m_Tower)
    End Get
  End Property
  <ComponentModel.Browsable(True)> Public ReadOnly Property StoryName As String
    Get
      Return xApplication.ProgramControl.StoryName(Model, m_Tower, m_Story)
    End Get
  End Property
  <ComponentModel.Browsable(True)> Public ReadOnly Property StoryNameExpanded As String
    Get
      Return xApplication.ProgramControl.StoryNameExpanded(Model, m_Tower, m_Story)
    End Get
  End Property
  <ComponentModel.Browsable(True)> Public ReadOnly Property BayName As String
    Get
      Return xApplication.ProgramControl.BayName(Model, m_Tower, m_Nname, Me.GetType)
    End Get
  End Property
  <ComponentModel.Browsable(True)> Public ReadOnly Property BayNameExpanded As String
    Get
      ' Joins the expanded story name and the bay name with a hyphen, so a story named S1 and a
      ' bay named B2 give S1-B2.
      Return xApplication.ProgramControl.StoryNameExpanded(Model, m_Tower, m_Story) & "-" & xApplication.ProgramControl.BayName(Model, m_Tower, m_Nname, Me.GetType)
    End Get
  End Property
#End Region

#Region " methods "

  Public Overridable Function HasMaterial(ByVal material As Integer) As Boolean
    ' Convenience overload using the model's current assign set with overwrites-only False; the
    ' base answer is False until a subclass overrides the three-argument form.
    Return HasMaterial(material, Model.CurrentAssignSet, False)
  End Function
  Public Overridable Function HasMaterial(ByVal material As Integer, ByVal assignSet As Integer, ByVal assignSetOverwritesOnly As Boolean) As Boolean
    Return False
  End Function

  Public Overridable Function GetMaterial() As Integer
    Return GetMaterial(Model.CurrentAssignSet, False)
  End Function
  Public Overridable Function GetMaterial(ByVal assignSet As Integer, ByVal assignSetOverwritesOnly As Boolean) As Integer
    ' Base result of -1 unless a subclass overrides this overload; the one-argument form forwards
    ' here with the current assign set.
    Return -1
  End Function

  Public Overrides Sub CheckSelf()
    MyBase.CheckSelf()
  End Sub


  ''' <summary>
  ''' Grows the array so WindowNumber is a valid index and never shrinks it. Example: with indices 0
  ''' to 2 and WindowNumber 5, TopVisibleIndex is 2, ReDim Preserve keeps 0 to 2, and slots 3, 4 and
  ''' 5 are set True. With a Nothing array TopVisibleIndex is -1, so slots 0 to WindowNumber all
  ''' become True.
  ''' </summary>
  Private Sub CheckVisibleArray(ByVal WindowNumber As Integer)
    Dim TopVisibleIndex As Integer = -1
    If m_Visible IsNot Nothing Then TopVisibleIndex = m_Visible.Length - 1
    If TopVisibleIndex < WindowNumber Then
      ReDim Preserve m_Visible(WindowNumber)
      For i As Integer = TopVisibleIndex + 1 To WindowNumber
        m_Visible(i) = True
      Next i
    End If
  End Sub

  ''' <summary>
  ''' Returns Nothing when the model has ForgetUndo set or no INamedCollection container is found;
  ''' otherwise the args carry the container, the container's Item entry for this object, and the
  ''' object itself.
  ''' </summary>
  Protected Overridable Function GetUndoArgs() As cUndo.cArgs
    Dim MyContainer As INamedCollection = Nothing, ret As cUndo.cArgs = Nothing
    If Not Me.Model.ForgetUndo Then
      MyContainer = ContainerOfTypeCollection(Of INamedCollection)()
      If MyContainer IsNot Nothing Then ret = New cUndo.cArgs(MyContainer, MyContainer.Item(Me), Me, Nothing)
    End If
    Return ret
  End Function

#Region "base methods"
  Public Overrides Sub SetAttributes(Optional ByVal PropertyName As String = "", Optional ByVal setAttributesFor As cModelBase.eSetAttributesFor = eSetAttributesFor.PropertyGrid)
    MyBase.SetAttributes(PropertyName, setAttributesFor)
  End Sub

  Public Overrides Sub UpdateValues(Optional ByVal PropertyName As String = "", Optional ByVal oldValue As Object = Nothing)
    MyBase.UpdateValues(PropertyName, Nothing)
  End Sub

#Region " converters "
  Public Overrides Function ConvertTo(ByVal PropertyName As String, ByVal PropertyValue As Object, ByVal ConvertUnits As Boolean, ByVal ShowFormatted As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing) As Object
    ' Pass-through to the base conversion, with no extra handling for this class's properties.
    Dim o As Object = MyBase.ConvertTo(PropertyName, PropertyValue, ConvertUnits, ShowFormatted, MyUnitsType)
    Return o
  End Function

  Public Overrides Function ConvertFrom(ByVal PropertyName As String, ByVal Value As Object, ByVal ConvertUnits As Boolean, Optional ByVal MyUnitsType As cDisplayUnit.eType = Nothing, Optional ByVal MyEnumType As System.Type = Nothing) As Object
    Dim o As Object = MyBase.ConvertFrom(PropertyName, Value, ConvertUnits, MyUnitsType, MyEnumType)
    Return o
  End Function

  Public Overrides Sub GetDescriptionList(ByVal PropertyName As String, ByRef DescriptionList() As String, Optional ByRef SortType As cComboBoxEditor.eSortType = cComboBoxEditor.eSortType.None)
    MyBase.GetDescriptionList(PropertyName, DescriptionList, SortType)
  End Sub
#End Region

#End Region

#End Region

#Region "base classes"

  ''' <summary>
  ''' Sorter used by the TypeConverter attribute on the class; with an empty SortOrder no explicit
  ''' order is given here.
  ''' </summary>
  Public Class PropertyNameSorter
    Inherits cPropertyNameSorterBase
    Public Sub New()
      SortOrder = New String() {}
    End Sub
  End Class

  ''' <summary>
  ''' Each nested attribute class reports cGeometricObjectBase through MyType, binding the base
  ''' attribute to this class; category, display-name and user-table attributes below follow the
  ''' same pattern.
  ''' </summary>
  Public Class cDescriptionAttribute
    Inherits cDescriptionAttributeBase
    Public Sub New(ByVal Description As String)
      MyBase.New(Description)
    End Sub
    Protected Overrides ReadOnly Property MyType As System.Type
      Get
        Return GetType(cGeometricObjectBase)
      End Get
    End Property
  End Class
  Public Class cCategoryAttribute
    Inherits cCategoryAttributeBase
    Public Sub New(ByVal CategoryData As String)
      MyBase.New(CategoryData)
    End Sub
    Protected Overrides ReadOnly Property MyType As System.Type
      Get
        Return GetType(cGeometricObjectBase)
      End Get
    End Property
  End Class
  Public Class cDisplayNameAttribute
    Inherits cDisplayNameAttributeBase
    Public Sub New(ByVal DisplayText As String)
      MyBase.New(DisplayText)
    End Sub
    Protected Overrides ReadOnly Property MyType As System.Type
      Get
        Return GetType(cGeometricObjectBase)
      End Get
    End Property
  End Class
  Public Class cUserTableAttribute
    Inherits cUserTableAttributeBase
    ''' <summary>
    ''' RepeatFieldAtTableBreaks defaults to False, and the properties here use only the
    ''' two-argument form with ShowField True.
    ''' </summary>
    Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
      MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
    End Sub
    Protected Overrides ReadOnly Property MyType As System.Type
      Get
        Return GetType(cGeometricObjectBase)
      End Get
    End Property
  End Class

#End Region

End Class
