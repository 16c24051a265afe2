Imports ZENLELIX.ZenvoTia.cDisplayUnit

Public Class cDisplayUnitSet
  Inherits cModelNamed

  ''' <summary>
  ''' Unique class version (1 to 65535)
  ''' </summary>
  Const s_ClassVersion As Integer = 3

  'members
  Private m_UseArchitecturalDimensioning As Boolean
  ''' <summary>
  ''' Ordered from coarsest to finest. Each member's position is its saved integer value, and
  ''' SixteenthInch is the default when nothing else is set.
  ''' </summary>
  Public Enum eArchitecturalDimensionPrecision
    <cDescription("1""")> Inch
    <cDescription("1/2""")> HalfInch
    <cDescription("1/4""")> QuarterInch
    <cDescription("1/8""")> EighthInch
    <cDescription("1/16""")> SixteenthInch
    <cDescription("1/32""")> ThirtySecondInch
    <cDescription("1/64""")> SixtyForthInch
    <cDescription("1/128""")> OneTwentyEighthInch
    <cDescription("1/256""")> TwoFiftySixthInch
  End Enum

  Private m_ArchitecturalDimensioningPrecision As eArchitecturalDimensionPrecision

  ''' <summary>
  ''' Dictionary of units for display
  ''' </summary>
  Private m_DisplayUnits As SortedDictionary(Of eType, cDisplayUnit)

  ''' <summary>
  ''' Specifies if the units have been initialized
  ''' </summary>
  Private m_IsInitialized As Boolean = False

  Public Sub New()
    Me.New(True)
  End Sub

  ''' <summary>
  ''' With DoInitialize False, Initialize is skipped and the caller is responsible for setting the
  ''' set up.
  ''' </summary>
  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New(False)

    ' this code is to be manually added to all constructors
    If DoInitialize Then
      Initialize()
    End If
  End Sub

  ''' <summary>
  ''' Copy constructor used by Clone. Containers are set only after all members have been copied.
  ''' </summary>
  Public Sub New(ByVal value As cDisplayUnitSet)
    MyBase.New(False)

    ' this code is to be manually added to all constructors
    InitializeMeFrom(value)

    'initialize any containers required
    'base class do this when any container class is created
    SetContainers()

    ' base class should do this once to update its members from their own members
    CommonToUpdate()
  End Sub

  Public Overrides Function Clone() As cModelBase
    'you never need to edit this code, all you must make sure is that you have 
    ' a copy constructor for this type in its class
    Return New cDisplayUnitSet(Me)
  End Function

  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    Dim NeedToInitialize As Boolean = True

    'initialize base class members
    MyBase.InitializeMeFrom(value)

    If Not value Is Nothing Then
      '(copy from) value is passed as a model base, if this is of our type e.g. another instance then
      ' our code will download from it
      Dim src As cDisplayUnitSet = TryCast(value, cDisplayUnitSet)
      If Not src Is Nothing Then
        NeedToInitialize = False
        m_UseArchitecturalDimensioning = src.m_UseArchitecturalDimensioning
        m_ArchitecturalDimensioningPrecision = src.m_ArchitecturalDimensioningPrecision

        ' Each unit is copied through its own copy constructor, so later edits to this set do
        ' not reach the source's units.
        If (Not src.m_DisplayUnits Is Nothing) Then
          m_DisplayUnits = New SortedDictionary(Of eType, cDisplayUnit)
          For Each du As KeyValuePair(Of eType, cDisplayUnit) In src.m_DisplayUnits
            m_DisplayUnits.Add(du.Key, New cDisplayUnit(du.Value))
          Next
        End If
        ' Copying the flag stops InitializeDisplayUnitSet from discarding the copied dictionary.
        m_IsInitialized = src.m_IsInitialized
      End If
    End If

    ' Reached when value is Nothing or not a cDisplayUnitSet. The dictionary is left Nothing, so
    ' indexing fails until InitializeDisplayUnitSet runs.
    If NeedToInitialize Then

      m_UseArchitecturalDimensioning = False
      m_ArchitecturalDimensioningPrecision = cDisplayUnitSet.eArchitecturalDimensionPrecision.SixteenthInch
      m_DisplayUnits = Nothing
      m_IsInitialized = False

    End If


    'ensure all members are set
    ' anything not initialized here will be default Nothing or whatever default .Net assigns to that type
  End Sub

  Protected Overrides Sub SetContainers()
    'if you have any container(s) then you must call here for each of them
    'even if you did not create any containers in the constructor,
    'the sub Containers may have created this model and
    ' have not yet set this as their parent container, so calling here ensures any containers
    ' are set.

    MyBase.SetContainers()

  End Sub

  Protected Overrides Sub FillRequiredItems()
    'you must add code here to ensure all required items exist
    'typically used if you need list items

    'call base class to add its own required items
    MyBase.FillRequiredItems()


  End Sub

  Public Property UseArchitecturalDimensioning As Boolean
    Get
      Return m_UseArchitecturalDimensioning
    End Get
    Set(value As Boolean)
      m_UseArchitecturalDimensioning = value
    End Set
  End Property

  Public Property ArchitecturalDimensioningPrecision As cDisplayUnitSet.eArchitecturalDimensionPrecision
    Get
      Return m_ArchitecturalDimensioningPrecision
    End Get
    Set(value As cDisplayUnitSet.eArchitecturalDimensionPrecision)
      m_ArchitecturalDimensioningPrecision = value
    End Set
  End Property

  ''' <summary>
  ''' If the key is missing, this shows a message and returns Nothing, so a chained member access
  ''' then throws. If the dictionary is Nothing, as after a reset from a foreign source,
  ''' TryGetValue itself throws.
  ''' </summary>
  Default Public Property DisplayUnits(Index As eType) As cDisplayUnit
    Get
      Dim myDisplayUnit As cDisplayUnit = Nothing
      If m_DisplayUnits.TryGetValue(Index, myDisplayUnit) Then
        Return myDisplayUnit
      End If
      cPgmMsgBox.Display("Error occurred getting display units data!", MsgBoxStyle.Exclamation, "", False)
      'bad programming error, unit type does not exist
      Return Nothing
    End Get
    Set(value As cDisplayUnit)
      ' The key comes from value.UnitsType and Index is ignored, so the setter can never store a
      ' unit under a key other than its own type. The set becomes the unit's container, so the
      ' unit reaches the model (a unit's setters need it).
      m_DisplayUnits(value.UnitsType) = value
      value.Container = Me
    End Set
  End Property

  ''' <summary>Same as DisplayUnits.</summary>
  Public Property Item(Index As eType) As cDisplayUnit
    Get
      Return DisplayUnits(Index)
    End Get
    Set(value As cDisplayUnit)
      DisplayUnits(Index) = value
    End Set
  End Property

  ''' <summary>Same as DisplayUnits.</summary>
  Public Property Units(Index As eType) As cDisplayUnit
    Get
      Return DisplayUnits(Index)
    End Get
    Set(value As cDisplayUnit)
      DisplayUnits(Index) = value
    End Set
  End Property

  ''' <summary>
  ''' Flat saved form of a set. UnitType is one-based: entries 1 to NumberUnitTypes hold units,
  ''' and entry 0 is only a placeholder.
  ''' </summary>
  Public Structure sDisplayUnitSet
    Public Name As String
    Public UnitSetType As Integer
    Public NumberUnitTypes As Integer
    Public UnitType() As sDisplayUnit
    Public UseArchitecturalDimensioning As Boolean
    Public ArchitecturalDimensioningPrecision As Integer

    Public Function Initialize() As Boolean
      Name = ""
      UnitSetType = cDisplayUnit.eDefaultUnitsSetType.Consistent
      NumberUnitTypes = 0
      ReDim UnitType(0)
      UnitType(0).Initialize()
      UseArchitecturalDimensioning = False
      ArchitecturalDimensioningPrecision = cDisplayUnitSet.eArchitecturalDimensionPrecision.SixteenthInch
      Return True
    End Function

    ''' <summary>
    ''' The copy's array has NumberUnitTypes + 1 slots, matching the one-based layout.
    ''' </summary>
    Public Function Clone() As cDisplayUnitSet.sDisplayUnitSet
      Clone.Name = Name
      Clone.UnitSetType = UnitSetType
      Clone.NumberUnitTypes = NumberUnitTypes
      ReDim Clone.UnitType(NumberUnitTypes)
      Clone.UnitType(0).Initialize()
      For i As Integer = 1 To NumberUnitTypes
        Clone.UnitType(i) = UnitType(i).Clone
      Next
      Clone.UseArchitecturalDimensioning = UseArchitecturalDimensioning
      Clone.ArchitecturalDimensioningPrecision = ArchitecturalDimensioningPrecision
    End Function

    ''' <summary>
    ''' For a recognised preset, only the preset tag is kept and NumberUnitTypes stays 0.
    ''' Individual units are stored only for a custom (Consistent) set.
    ''' </summary>
    Public Sub SaveUnitSet(ByRef myDisplayUnitSet As cDisplayUnitSet)
      Dim unit As cDisplayUnit.eType

      Initialize()
      Name = myDisplayUnitSet.Name
      UnitSetType = cDisplayUnit.eDefaultUnitsSetType.Consistent

      If myDisplayUnitSet.IsUSCustomaryDefault Then
        UnitSetType = cDisplayUnit.eDefaultUnitsSetType.USCustomary
      ElseIf myDisplayUnitSet.IsMetricSIDefault Then
        UnitSetType = cDisplayUnit.eDefaultUnitsSetType.MetricSI
      ElseIf myDisplayUnitSet.IsMetricMKSDefault Then
        UnitSetType = cDisplayUnit.eDefaultUnitsSetType.MetricMKS
      ElseIf myDisplayUnitSet.IsMetricMicroDefault Then
        UnitSetType = cDisplayUnit.eDefaultUnitsSetType.MetricMicro
      End If

      If UnitSetType = cDisplayUnit.eDefaultUnitsSetType.Consistent Then
        NumberUnitTypes = myDisplayUnitSet.NumberUnitTypes
        ReDim UnitType(NumberUnitTypes)
        UnitType(0).Initialize()
        ' Keys are taken in the dictionary's sorted eType order and stored at index j = i + 1.
        ' For example, 40 unit types fill UnitType(1) to UnitType(40).
        For i As Integer = 0 To NumberUnitTypes - 1
          Dim j As Integer = i + 1
          unit = myDisplayUnitSet.m_DisplayUnits.Keys(i)
          UnitType(j).UnitType = unit
          UnitType(j).Length = myDisplayUnitSet.DisplayUnits(unit).Length
          UnitType(j).Force = myDisplayUnitSet.DisplayUnits(unit).Force
          UnitType(j).Temperature = myDisplayUnitSet.DisplayUnits(unit).Temperature
          UnitType(j).LengthSpecial = myDisplayUnitSet.DisplayUnits(unit).LengthUnitSpecial
          UnitType(j).SpecialUnitName = myDisplayUnitSet.DisplayUnits(unit).SpecialUnitName
          UnitType(j).NumberDecimalPlaces = myDisplayUnitSet.DisplayUnits(unit).NumberDecimalPlaces
          UnitType(j).NumberSignificantFigures = myDisplayUnitSet.DisplayUnits(unit).NumberSignificantFigures
          UnitType(j).ZeroTolerance = myDisplayUnitSet.DisplayUnits(unit).ZeroTolerance
        Next
      End If
      UseArchitecturalDimensioning = myDisplayUnitSet.UseArchitecturalDimensioning
      ArchitecturalDimensioningPrecision = myDisplayUnitSet.ArchitecturalDimensioningPrecision
      Name = myDisplayUnitSet.Name
    End Sub ' end saveUnitSet

    ''' <summary>
    ''' A preset tag is applied through UpdateCurrentUnitsToDefaults using the database length,
    ''' force and temperature units. A custom set replays each stored unit onto the matching entry
    ''' of myDisplayUnitSet, which must already contain every stored type.
    ''' </summary>
    Public Sub ExpandUnitSet(ByRef myDisplayUnitSet As cDisplayUnitSet)
      Dim defUnitsSetType As cDisplayUnit.eDefaultUnitsSetType = cDisplayUnit.eDefaultUnitsSetType.Consistent
      Dim consistentLength As cUnits.eLength = xApplication.ObjectModel.DatabaseUnits.Length
      Dim consistentForce As cUnits.eForce = xApplication.ObjectModel.DatabaseUnits.Force
      Dim consistentTemperature As cUnits.eTemperature = xApplication.ObjectModel.DatabaseUnits.Temperature
      ' Integer values that match no preset fall through as Consistent.
      Select Case UnitSetType
        Case cDisplayUnit.eDefaultUnitsSetType.Consistent
          defUnitsSetType = cDisplayUnit.eDefaultUnitsSetType.Consistent
        Case cDisplayUnit.eDefaultUnitsSetType.USCustomary
          defUnitsSetType = cDisplayUnit.eDefaultUnitsSetType.USCustomary
        Case cDisplayUnit.eDefaultUnitsSetType.MetricSI
          defUnitsSetType = cDisplayUnit.eDefaultUnitsSetType.MetricSI
        Case cDisplayUnit.eDefaultUnitsSetType.MetricMKS
          defUnitsSetType = cDisplayUnit.eDefaultUnitsSetType.MetricMKS
        Case cDisplayUnit.eDefaultUnitsSetType.MetricMicro
          defUnitsSetType = cDisplayUnit.eDefaultUnitsSetType.MetricMicro
      End Select
      If defUnitsSetType <> cDisplayUnit.eDefaultUnitsSetType.Consistent Then
        cDisplayUnit.UpdateCurrentUnitsToDefaults(defUnitsSetType, consistentLength, consistentForce, consistentTemperature)
      End If
      If defUnitsSetType = cDisplayUnit.eDefaultUnitsSetType.Consistent Then
        Dim myDisplayUnit As cDisplayUnit.eType
        For i As Integer = 1 To NumberUnitTypes
          myDisplayUnit = UnitType(i).UnitType
          Dim myLength As cUnits.eLength = UnitType(i).Length
          Dim myForce As cUnits.eForce = UnitType(i).Force
          Dim myTemperature As cUnits.eTemperature = UnitType(i).Temperature
          Dim myLengthSpecial As cDisplayUnit.eLengthSpecial = UnitType(i).LengthSpecial
          Dim mySpecialUnitName As Integer = UnitType(i).SpecialUnitName
          myDisplayUnitSet.DisplayUnits(myDisplayUnit).FillUnitsType(myLength, myForce, myTemperature, myLengthSpecial, mySpecialUnitName)
          myDisplayUnitSet.DisplayUnits(myDisplayUnit).SetConversionFactor(cUnits.eLength.NotApplicable, cUnits.eForce.NotApplicable, cUnits.eTemperature.NotApplicable)
          myDisplayUnitSet.DisplayUnits(myDisplayUnit).NumberDecimalPlaces = UnitType(i).NumberDecimalPlaces
          myDisplayUnitSet.DisplayUnits(myDisplayUnit).NumberSignificantFigures = UnitType(i).NumberSignificantFigures
          myDisplayUnitSet.DisplayUnits(myDisplayUnit).ZeroTolerance = UnitType(i).ZeroTolerance
        Next
      End If

      myDisplayUnitSet.UseArchitecturalDimensioning = UseArchitecturalDimensioning
      myDisplayUnitSet.ArchitecturalDimensioningPrecision = ArchitecturalDimensioningPrecision
      myDisplayUnitSet.Name = Name
    End Sub ' end ExpandUnitSet
  End Structure

  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    ' this must match the WriteSelf code

    '(stream is never null)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

    Dim m_CreatedByClass As String

    Dim myClassVersion As Integer

    With stream

      .ReadStart()

      'get class version
      .Read("s_ClassVersion", myClassVersion)

      'here we switch on class version, this allows us to clearly mark any different file versions
      ' and handle any file versions we can. we can also provide open code from older formats, 
      ' which will not convert on a save
      ' you cannot change the class version number here as it is not passed in, so you must 
      ' hard code any changes here, you can do this in custom sections of code conversions
      Select Case myClassVersion

        ' Versions 1 through s_ClassVersion share one reader; the version checks below gate the
        ' fields that differ between them.
        Case 1 To s_ClassVersion
          'this code handles all the known versions

          'read base class
          MyBase.ReadSelf(stream)

          ' note the m_IsInitialized flag is NOT read as it is of no consequence on reading in

          'this is what we call "custom code" as you may need to add code to set defaults for
          ' new data fields etc. do this within this region
          'region custom code version =================================================
          'end custom code version region ==============================================


          m_IsInitialized = False
          ' The dictionary is rebuilt with every known unit type before reading, so the file
          ' only replaces entries that already exist. Types in the file that no longer exist are
          ' dropped, and types added since the file was written keep their defaults.
          InitializeDisplayUnitSet()

          'read member classes as nested classes, remember that each class
          ' begins with its own header with the class name and version
          m_CreatedByClass = ""
          .Read("m_DisplayUnits", m_CreatedByClass)
          If m_CreatedByClass = .NothingObject Then
            m_DisplayUnits = Nothing
          Else
            Dim NumEntries As Integer
            .Read("count", NumEntries)
            For i As Integer = 1 To NumEntries
              Dim unit As cDisplayUnit = Nothing
              .Read(Of cDisplayUnit)(.Item(Nothing), unit)
              If m_DisplayUnits.ContainsKey(unit.UnitsType) Then
                m_DisplayUnits(unit.UnitsType) = unit
              End If
            Next
          End If
          ' Version 1 files have no architectural fields, so both keep the values this instance
          ' already had.
          If myClassVersion > 1 Then
            .Read("m_UseArchitecturalDimensioning", Me.UseArchitecturalDimensioning)
            Dim prec As Integer
            .Read("m_ArchitecturalDimensioningPrecision", prec)
            ArchitecturalDimensioningPrecision = prec
          End If
          ' In files older than version 3, ModParTrans is overwritten with a copy of ModParRot,
          ' whatever the file held for it.
          If myClassVersion < 3 Then
            m_DisplayUnits(cDisplayUnit.eType.ModParTrans) = m_DisplayUnits(cDisplayUnit.eType.ModParRot).Clone
          End If
        Case Else
          'this is only thrown if the user tries to read from a file version newer 
          ' than this program supports
          Throw New cException(cException.eType.UnknownVersion)

      End Select

      .ReadEnd()


    End With 'stream


  End Sub


  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    ' this must match the ReadSelf code

    '(stream is never null)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

    With stream

      'create a new class and write the new class version number
      .WriteStart(Me.GetType().ToString)
      .Write("s_ClassVersion", s_ClassVersion)

      MyBase.WriteSelf(stream)

      'write member classes as nested classes, each class inserts its own
      ' class header with name and version number

      If m_DisplayUnits Is Nothing Then
        .Write("m_DisplayUnits", .NothingObject)
      Else
        ' Units are written in key order, after a count that ReadSelf uses to know how many
        ' items follow.
        .Write("m_DisplayUnits", m_DisplayUnits.GetType().ToString)
        .Write("count", m_DisplayUnits.Count)
        For Each du As KeyValuePair(Of eType, cDisplayUnit) In m_DisplayUnits
          'To ensure this object's items are put in a unique index group we use
          .Write(.Item(Nothing), du.Value)
        Next
      End If
      .Write("m_UseArchitecturalDimensioning", m_UseArchitecturalDimensioning)
      ' The precision is stored as its integer value, so reordering or inserting members in
      ' eArchitecturalDimensionPrecision changes the meaning of saved files.
      .Write("m_ArchitecturalDimensioningPrecision", CInt(m_ArchitecturalDimensioningPrecision))

      .WriteEnd()

    End With

  End Sub ' end write stream

  ''' <summary>
  ''' Idempotent: once the flag is set, later calls keep the existing dictionary. ReadSelf clears
  ''' the flag first to force a rebuild.
  ''' </summary>
  Public Sub InitializeDisplayUnitSet()
    If m_IsInitialized Then Exit Sub
    m_DisplayUnits = New SortedDictionary(Of eType, cDisplayUnit)
    InitializeUnitSet(m_DisplayUnits, Me)
    m_IsInitialized = True
  End Sub

  ''' <summary>
  ''' Builds a throwaway full set, sets it to US customary defaults (inch, lb, F) and compares.
  ''' Each call rescans the assembly through InitializeDisplayUnitSet.
  ''' </summary>
  Public Function IsUSCustomaryDefault() As Boolean
    Dim TestDisplayUnitsSet As New cDisplayUnitSet
    TestDisplayUnitsSet.Container = Me.Model
    TestDisplayUnitsSet.InitializeDisplayUnitSet()
    ' Looking up each enum value requires a dictionary entry for every eType, which means one
    ' cUnitTypeBase subclass per type. A missing type shows the error message, then fails on the
    ' Nothing that comes back.
    For Each unit As eType In [Enum].GetValues(GetType(eType))
      With TestDisplayUnitsSet.DisplayUnits(unit)
        .UpdateToDefaults(eDefaultUnitsSetType.USCustomary, cUnits.eLength.inch, cUnits.eForce.lb, cUnits.eTemperature.F)
      End With
    Next
    Return UnitsSetIsTheSame(TestDisplayUnitsSet)
  End Function

  Public Function IsMetricSIDefault() As Boolean
    Dim TestDisplayUnitsSet As New cDisplayUnitSet
    TestDisplayUnitsSet.Container = Me.Model
    TestDisplayUnitsSet.InitializeDisplayUnitSet()
    For Each unit As eType In [Enum].GetValues(GetType(eType))
      With TestDisplayUnitsSet.DisplayUnits(unit)
        .UpdateToDefaults(eDefaultUnitsSetType.MetricSI, cUnits.eLength.mm, cUnits.eForce.N, cUnits.eTemperature.C)
      End With
    Next
    Return UnitsSetIsTheSame(TestDisplayUnitsSet)
  End Function

  Public Function IsMetricMKSDefault() As Boolean
    Dim TestDisplayUnitsSet As New cDisplayUnitSet
    TestDisplayUnitsSet.Container = Me.Model
    TestDisplayUnitsSet.InitializeDisplayUnitSet()
    For Each unit As eType In [Enum].GetValues(GetType(eType))
      With TestDisplayUnitsSet.DisplayUnits(unit)
        .UpdateToDefaults(eDefaultUnitsSetType.MetricMKS, cUnits.eLength.mm, cUnits.eForce.kgf, cUnits.eTemperature.C)
      End With
    Next
    Return UnitsSetIsTheSame(TestDisplayUnitsSet)
  End Function

  Public Function IsMetricMicroDefault() As Boolean
    Dim TestDisplayUnitsSet As New cDisplayUnitSet
    TestDisplayUnitsSet.Container = Me.Model
    TestDisplayUnitsSet.InitializeDisplayUnitSet()
    For Each unit As eType In [Enum].GetValues(GetType(eType))
      With TestDisplayUnitsSet.DisplayUnits(unit)
        .UpdateToDefaults(eDefaultUnitsSetType.MetricMicro, cUnits.eLength.micron, cUnits.eForce.N, cUnits.eTemperature.C)
      End With
    Next
    Return UnitsSetIsTheSame(TestDisplayUnitsSet)
  End Function

  ''' <summary>
  ''' Only units alive in this set are compared, and only on length, force and temperature.
  ''' Decimal places, significant figures and zero tolerance are ignored, so a set differing only
  ''' in those still matches a preset.
  ''' </summary>
  Private Function UnitsSetIsTheSame(myUnitsSet As cDisplayUnitSet) As Boolean
    UnitsSetIsTheSame = True
    For Each unitType As eType In [Enum].GetValues(GetType(eType))
      If DisplayUnits(unitType).Alive Then
        Dim found As Boolean = False
        If myUnitsSet.DisplayUnits(unitType).Length = DisplayUnits(unitType).Length AndAlso
           myUnitsSet.DisplayUnits(unitType).Force = DisplayUnits(unitType).Force AndAlso
           myUnitsSet.DisplayUnits(unitType).Temperature = DisplayUnits(unitType).Temperature Then
          found = True
        End If
        If found = False Then
          UnitsSetIsTheSame = False
          Exit For
        End If
      End If
    Next
    Return UnitsSetIsTheSame
  End Function

  ''' <summary>
  ''' The first pass takes, in enum order, the first alive unit that uses each dimension as the
  ''' reference. For example, if the first length-bearing unit is inch, any later alive unit in mm
  ''' makes the result False. A dimension no alive unit uses leaves its ByRef argument unchanged.
  ''' </summary>
  Public Function IsConsistent(ByRef length As cUnits.eLength, ByRef force As cUnits.eForce, ByRef temperature As cUnits.eTemperature) As Boolean
    IsConsistent = True
    Dim FirstLengthFound As Boolean = False
    Dim FirstForceFound As Boolean = False
    Dim FirstTemperatureFound As Boolean = False
    For Each unitType As eType In [Enum].GetValues(GetType(eType))
      If DisplayUnits(unitType).Alive Then
        If FirstLengthFound = False AndAlso DisplayUnits(unitType).Length <> cUnits.eLength.NotApplicable Then
          FirstLengthFound = True
          length = DisplayUnits(unitType).Length
        End If
        If FirstForceFound = False AndAlso DisplayUnits(unitType).Force <> cUnits.eForce.NotApplicable Then
          FirstForceFound = True
          force = DisplayUnits(unitType).Force
        End If
        If FirstTemperatureFound = False AndAlso DisplayUnits(unitType).Temperature <> cUnits.eTemperature.NotApplicable Then
          FirstTemperatureFound = True
          temperature = DisplayUnits(unitType).Temperature
        End If
        ' Stops scanning once all three references are found.
        If FirstLengthFound AndAlso FirstForceFound AndAlso FirstTemperatureFound Then Exit For
      End If
    Next

    For Each unitType As eType In [Enum].GetValues(GetType(eType))
      If DisplayUnits(unitType).Alive Then
        Dim found As Boolean = True
        If DisplayUnits(unitType).Length <> cUnits.eLength.NotApplicable AndAlso DisplayUnits(unitType).Length <> length Then found = False
        If DisplayUnits(unitType).Force <> cUnits.eForce.NotApplicable AndAlso DisplayUnits(unitType).Force <> force Then found = False
        If DisplayUnits(unitType).Temperature <> cUnits.eTemperature.NotApplicable AndAlso DisplayUnits(unitType).Temperature <> temperature Then found = False
        If found = False Then
          IsConsistent = False
          Exit For
        End If
      End If
    Next
    Return IsConsistent
  End Function

  ''' <summary>
  ''' Only units that are not alive are replaced. Alive units keep their settings even when they
  ''' differ from the chosen defaults.
  ''' </summary>
  Public Sub FixDisplayUnitsSet()
    If Not DisplayUnitsSetNeedsToBeFixed() Then Exit Sub
    Dim DefaultUnitsSetType As cDisplayUnit.eDefaultUnitsSetType
    Dim myLengthUnit As cUnits.eLength
    Dim myForceUnit As cUnits.eForce
    Dim myTemperatureUnit As cUnits.eTemperature
    ' Order matters: the first preset that matches wins, and a consistent custom set is tried
    ' only after all presets.
    If IsUSCustomaryDefault() Then
      DefaultUnitsSetType = eDefaultUnitsSetType.USCustomary
      myLengthUnit = cUnits.eLength.inch
      myForceUnit = cUnits.eForce.lb
      myTemperatureUnit = cUnits.eTemperature.F
    ElseIf IsMetricSIDefault() Then
      DefaultUnitsSetType = eDefaultUnitsSetType.MetricSI
      myLengthUnit = cUnits.eLength.mm
      myForceUnit = cUnits.eForce.N
      myTemperatureUnit = cUnits.eTemperature.C
    ElseIf IsMetricMKSDefault() Then
      DefaultUnitsSetType = eDefaultUnitsSetType.MetricMKS
      myLengthUnit = cUnits.eLength.mm
      myForceUnit = cUnits.eForce.kgf
      myTemperatureUnit = cUnits.eTemperature.C
    ElseIf IsMetricMicroDefault() Then
      DefaultUnitsSetType = eDefaultUnitsSetType.MetricMicro
      myLengthUnit = cUnits.eLength.micron
      myForceUnit = cUnits.eForce.N
      myTemperatureUnit = cUnits.eTemperature.C
    ElseIf IsConsistent(myLengthUnit, myForceUnit, myTemperatureUnit) Then
      DefaultUnitsSetType = eDefaultUnitsSetType.Consistent
    Else
      DefaultUnitsSetType = eDefaultUnitsSetType.MetricSI
      myLengthUnit = cUnits.eLength.mm
      myForceUnit = cUnits.eForce.N
      myTemperatureUnit = cUnits.eTemperature.C
    End If
    Dim TestDisplayUnitsSet As New cDisplayUnitSet
    TestDisplayUnitsSet.Container = Me.Model
    TestDisplayUnitsSet.InitializeDisplayUnitSet()
    For Each unit As eType In [Enum].GetValues(GetType(eType))
      With TestDisplayUnitsSet.DisplayUnits(unit)
        .UpdateToDefaults(DefaultUnitsSetType, myLengthUnit, myForceUnit, myTemperatureUnit)
      End With
    Next
    For Each unit As eType In [Enum].GetValues(GetType(eType))
      If Not Me.DisplayUnits(unit).Alive Then
        Me.DisplayUnits(unit) = TestDisplayUnitsSet.DisplayUnits(unit).Clone
      End If
    Next
  End Sub

  Private Function DisplayUnitsSetNeedsToBeFixed() As Boolean
    DisplayUnitsSetNeedsToBeFixed = False
    For Each unit As eType In [Enum].GetValues(GetType(eType))
      If Not DisplayUnits(unit).Alive Then
        DisplayUnitsSetNeedsToBeFixed = True
        Exit For
      End If
    Next
    Return DisplayUnitsSetNeedsToBeFixed
  End Function

  ''' <summary>
  ''' Adds one entry for every subclass of cUnitTypeBase in this assembly. Two subclasses
  ''' reporting the same DisplayUnitType make Add throw.
  ''' </summary>
  Private Function InitializeUnitSet(ByRef DisplayUnits As SortedDictionary(Of cDisplayUnit.eType, cDisplayUnit), container As cModelBase) As Boolean
    Dim myBaseType As Type = GetType(cUnitTypeBase)

    For Each subclass As Type In System.Reflection.Assembly.GetExecutingAssembly().GetTypes()
      If subclass.IsSubclassOf(myBaseType) Then
        Dim newUnitType As cUnitTypeBase = cObjectFactory.NewObjectAny(subclass)
        ' The second argument is False for internal unit types.
        DisplayUnits.Add(newUnitType.DisplayUnitType(), New cDisplayUnit(newUnitType.DisplayUnitType(), Not newUnitType.IsInternalUnitType(), container))
      End If
    Next

    ' Runs only after the dictionary holds every type.
    xApplication.ProgramControl.SetUnitTypesThatAreHiddenInForm(DisplayUnits)

    Return True
  End Function

  ''' <summary>
  ''' Throws if the dictionary has not been created.
  ''' </summary>
  Public Function NumberUnitTypes() As Integer
    NumberUnitTypes = m_DisplayUnits.Count
  End Function

  ''' <summary>
  ''' Makes this set the container of every unit it holds.
  ''' </summary>
  Public Sub SetListContainers()
    For Each unit As cDisplayUnit In m_DisplayUnits.Values
      unit.Container = Me
    Next
  End Sub

End Class
