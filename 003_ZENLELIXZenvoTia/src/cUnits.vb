Partial Public Class cUnits
  Inherits cModelBase

  ''' <summary>
  ''' WriteSelf writes this to every stream. ReadSelf refuses any stored version above it, so raise
  ''' it whenever the written fields change.
  ''' </summary>
  Private Const s_ClassVersion As Integer = 1

#Region "Constructors"
  ''' <summary>
  ''' Default constructor initializes all member fields to default values.
  ''' </summary>
  Public Sub New()
    'Two-step constructor connection
    Me.New(True)
  End Sub
  ''' <summary>
  ''' Passing False leaves the fields unset so the caller can fill them. The parameterless
  ''' constructor passes True.
  ''' </summary>
  Public Sub New(DoInitialize As Boolean)
    'Two-step constructor connection
    MyBase.New(False)
    If DoInitialize = True Then
      Me.Initialize()
    End If
  End Sub
  ''' <summary>
  ''' Copy constructor initializes all member fields to the value of the input object.
  ''' </summary>
  Public Sub New(value As cUnits)
    'Two-step constructor connection
    MyBase.New(False)
    ' The base is built with False, so Initialize does not run before the fields are copied from
    ' value.
    Me.InitializeMeFrom(value)
    'Set Containers
    Me.SetContainers()
    Me.CommonToUpdate()
  End Sub
  ''' <summary>
  ''' Clone an object without knowing what type it is.
  ''' </summary>
  Public Overrides Function Clone() As cModelBase
    Return New cUnits(Me)
  End Function
  ''' <summary>
  ''' This method/function initializes the object to the input value.
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(value As cModelBase)
    'Initialize the BaseClass fields
    MyBase.InitializeMeFrom(value)

    'Initialize the object specific fields
    Dim DoInitialize As Boolean = True
    ' If value is Nothing or is not a cUnits, the fields fall back to inch, lb and F.
    If value IsNot Nothing Then
      Dim valueData As cUnits = TryCast(value, cUnits)
      If valueData IsNot Nothing Then
        DoInitialize = False
        m_Length = valueData.m_Length
        m_Force = valueData.m_Force
        m_Temperature = valueData.m_Temperature
      End If
    End If
    If DoInitialize Then
      m_Length = eLength.inch
      m_Force = eForce.lb
      m_Temperature = eTemperature.F
    End If
  End Sub
  ''' <summary>
  ''' This method appropriately sets all of the containers of the children belonging to
  ''' this object.  This includes not only the current object, but all children of the
  ''' current object.
  ''' </summary>
  Protected Overrides Sub SetContainers()
    'Set the container of this object to this
    MyBase.SetContainers()
  End Sub
  ''' <summary>
  ''' This method/function is needed to "fill out" the base class for all derived 
  ''' classes that don't have their own fill items.
  ''' </summary>
  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub
#End Region

#Region "Fields"
  Private m_Length As eLength
  Public Property Length As eLength
    Get
      Return m_Length
    End Get
    Set(value As eLength)
      m_Length = value
    End Set
  End Property
  Private m_Force As eForce
  Public Property Force As eForce
    Get
      Return m_Force
    End Get
    Set(value As eForce)
      m_Force = value
    End Set
  End Property
  Private m_Temperature As eTemperature
  Public Property Temperature As eTemperature
    Get
      Return m_Temperature
    End Get
    Set(value As eTemperature)
      m_Temperature = value
    End Set
  End Property

#End Region

#Region "IStream Implementation"
  ''' <summary>
  ''' This method/function reads the object data from the input stream object that was 
  ''' previously written to the stream using the WriteSelf method.  The ReadSelf
  ''' method is called automatically when using the readstream method/function of the
  ''' IStream interface passing this object as the input parameter.
  ''' </summary>
  Protected Overrides Sub ReadSelf(stream As IStreamRead)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

    Dim version As Integer
    Dim value As Integer

    With stream
      .ReadStart()
      .Read("s_ClassVersion", version)
      ' A file written by a newer class version is refused rather than partly read.
      If version > s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)
      If version = 1 Then
        ' Reads must follow the order WriteSelf used: version, base fields, then length, force and
        ' temperature.
        MyBase.ReadSelf(stream)
        .Read("m_Length", value)
        ' Enums are stored as their integer values, so reordering or inserting enum members
        ' changes the meaning of saved files.
        m_Length = CType(value, eLength)
        .Read("m_Force", value)
        m_Force = CType(value, eForce)
        .Read("m_Temperature", value)
        m_Temperature = CType(value, eTemperature)
      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If
      .ReadEnd()
    End With
  End Sub
  ''' <summary>
  ''' This method/function writes the object data to the input stream.  The WriteSelf
  ''' method is called automatically when using the WriteStream method/function of the
  ''' IStream interface passing this object as the input parameter.
  ''' </summary>
  Protected Overrides Sub WriteSelf(stream As IStreamWrite)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)
    With stream
      .WriteStart(Me.GetType.ToString)
      .Write("s_ClassVersion", s_ClassVersion)
      MyBase.WriteSelf(stream)

      ' Keep this order in step with ReadSelf.
      .Write("m_Length", CInt(m_Length))
      .Write("m_Force", CInt(m_Force))
      .Write("m_Temperature", CInt(m_Temperature))
      .WriteEnd()
    End With
  End Sub
#End Region

#Region "Methods"
  ''' <summary>
  ''' Sets all of the fields in the object to 0.
  ''' </summary>
  Public Function Clear() As Boolean
    ' NotApplicable is the first enum member, value 0. The Factor functions throw CaseNotFound for
    ' it.
    m_Length = eLength.NotApplicable
    m_Force = eForce.NotApplicable
    m_Temperature = eTemperature.NotApplicable
    Return True
  End Function

  ''' <summary>
  ''' Joins the unit descriptions with force first. For example, the default units give "lb, in, F".
  ''' </summary>
  Public Function Name() As String
    Dim unitsName As String = cEnumTypeConverter.GetEnumDescription(m_Force, False)
    unitsName += "," & Space(1) & cEnumTypeConverter.GetEnumDescription(m_Length, False)
    unitsName += "," & Space(1) & cEnumTypeConverter.GetEnumDescription(m_Temperature, False)
    Return unitsName
  End Function

  ''' <summary>
  ''' The result multiplies a value in unitsIn to give database units. Model must be set, because
  ''' its DatabaseUnits are read. Example: database mm and unitsIn inch give 25.4 / 1 = 25.4, so 2
  ''' in becomes 50.8 mm.
  ''' </summary>
  Public Function GetFactor(unitsIn As cUnits.eLength) As Double
    CheckIfHasModelWithException()
    Return Factor.Length(Model.DatabaseUnits.Length) / Factor.Length(unitsIn)
  End Function
  Public Function GetFactor(unitsIn As cUnits.eForce) As Double
    CheckIfHasModelWithException()
    Return Factor.Force(Model.DatabaseUnits.Force) / Factor.Force(unitsIn)
  End Function
  Public Function GetFactor(unitsIn As cUnits.eTemperature) As Double
    CheckIfHasModelWithException()
    Return Factor.Temperature(Model.DatabaseUnits.Temperature) / Factor.Temperature(unitsIn)
  End Function

#End Region

#Region "Support Functions"
  ''' <summary>
  ''' Each factor is how many of the given unit make one base unit (inch, lb, F degree). The ratio
  ''' of two factors therefore converts between those two units.
  ''' </summary>
  Public Class Factor
    Public Shared Function Length(UnitType As eLength) As Double
      Select Case UnitType
        Case eLength.inch
          Return 1.0#
        Case eLength.ft
          Return 1 / 12.0#
        Case eLength.micron
          ' 1 in = 25.4 mm = 25400 micron.
          Return 25400.0#
        Case eLength.mm
          Return 25.4
        Case eLength.cm
          Return 2.54
        Case eLength.m
          Return 0.0254
        Case Else
          Throw New cException(cException.eType.CaseNotFound, "Specified length unitType not found")
      End Select
    End Function

    Public Shared Function Force(UnitType As eForce) As Double
      Select Case UnitType
        Case eForce.lb
          Return 1.0
        Case eForce.kip
          Return 1 / 1000.0
        Case eForce.N
          ' 1 lb = 4.448222 N. Each of kip, kN and tonf is 1000 of lb, N and kgf, so its factor is
          ' a thousandth.
          Return 4.448222
        Case eForce.kN
          Return 0.004448222
        Case eForce.kgf
          Return 0.4535924
        Case eForce.tonf
          Return 0.0004535924
        Case Else
          Throw New cException(cException.eType.CaseNotFound, "Specified force unitType not found")
      End Select
    End Function

    Public Shared Function Temperature(UnitType As eTemperature) As Double
      Select Case UnitType
        Case eTemperature.F
          Return 1.0
        Case eTemperature.C
          ' This is a scale only; no offset is applied.
          Return 5.0 / 9.0
        Case Else
          Throw New cException(cException.eType.CaseNotFound, "Specified temperature unitType not found")
      End Select
    End Function

    ''' <summary>
    ''' Inch and ft give 4 ft, and the metric units give 1 m, each expressed in that unit. Micron
    ''' and NotApplicable have no case and throw CaseNotFound.
    ''' </summary>
    Public Shared Function TemplateLengths(UnitType As eLength) As Double
      Select Case UnitType
        Case eLength.inch
          Return 4.0 * 12.0
        Case eLength.ft
          Return 4.0
        Case eLength.mm
          Return 1000.0
        Case eLength.cm
          Return 100.0
        Case eLength.m
          Return 1.0
        Case Else
          Throw New cException(cException.eType.CaseNotFound, "Specified length unitType not found")
      End Select
    End Function

  End Class

#End Region

#Region "Enumerations"
  ''' <summary>
  ''' WriteSelf persists the integer values of these enums, so add new members only at the end.
  ''' </summary>
  Public Enum eForce
    <cDescriptionAttribute("Not Applicable")> NotApplicable
    <cDescriptionAttribute("lb")> lb
    <cDescriptionAttribute("kip")> kip
    <cDescriptionAttribute("N")> N
    <cDescriptionAttribute("kN")> kN
    <cDescriptionAttribute("kgf")> kgf
    <cDescriptionAttribute("tonf")> tonf
  End Enum
  Public Enum eLength
    <cDescriptionAttribute("Not Applicable")> NotApplicable
    <cDescriptionAttribute("in")> inch
    <cDescriptionAttribute("ft")> ft
    <cDescriptionAttribute("micron")> micron
    <cDescriptionAttribute("mm")> mm
    <cDescriptionAttribute("cm")> cm
    <cDescriptionAttribute("m")> m
  End Enum
  Public Enum eTemperature
    <cDescriptionAttribute("Not Applicable")> NotApplicable
    <cDescriptionAttribute("F")> F
    <cDescriptionAttribute("C")> C
  End Enum
#End Region

#Region "Overridable Attribute Classes"
  ''' <summary>
  ''' These attribute classes are tied to cUnits through MyType.
  ''' </summary>
  Public Class cDescriptionAttribute
    Inherits cDescriptionAttributeBase
    Public Sub New(Description As String)
      MyBase.New(Description)
    End Sub
    Protected Overrides ReadOnly Property MyType As Type
      Get
        Return GetType(cUnits)
      End Get
    End Property
  End Class
  Public Class cCategoryAttribute
    Inherits cCategoryAttributeBase
    Public Sub New(CategoryData As String)
      MyBase.New(CategoryData)
    End Sub
    Protected Overrides ReadOnly Property MyType As Type
      Get
        Return GetType(cUnits)
      End Get
    End Property
  End Class
  Public Class cDisplayNameAttribute
    Inherits cDisplayNameAttributeBase
    Public Sub New(DisplayText As String)
      MyBase.New(DisplayText)
    End Sub
    Protected Overrides ReadOnly Property MyType As Type
      Get
        Return GetType(cUnits)
      End Get
    End Property
  End Class
  Public Class cUserTableAttribute
    Inherits cUserTableAttributeBase
    Public Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
      MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
    End Sub
    Protected Overrides ReadOnly Property MyType As Type
      Get
        Return GetType(cUnits)
      End Get
    End Property
  End Class
#End Region

End Class
