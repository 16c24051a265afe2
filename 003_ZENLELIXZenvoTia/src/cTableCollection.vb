''' <summary>
''' Keeps a set of cTable model objects and mirrors their DataTables into one cDataSet, together
''' with six Boolean display options. Tables come in through Add, which appends each table's
''' DataTable to the data set. They can also come in bulk, from a reflection scan of the assemblies
''' in cObjectFactory.AssemblyList or from matching user table data. DisplayTables gathers tables
''' that way, has Model fill them and shows the data set in a modal fTableDisplay. Copying, cleaning
''' and reading rebuild the data set from the collection's items, and serialization writes a class
''' version that ReadSelf checks first.
''' </summary>
Public Class cTableCollection
  Inherits cModelBaseCollection(Of cTable)

#Region " Constants / Variables "

  Private Const s_ClassVersion As Integer = 1

#End Region

#Region " cModelBase Methods "

  Public Sub New()
    Me.New(True)
  End Sub

  ''' <summary>
  ''' Passes False to the base constructor and runs Initialize itself only when DoInitialize is
  ''' True; the parameterless constructor passes True.
  ''' </summary>
  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New(False)
    If DoInitialize Then
      Initialize()
    End If
  End Sub

  ''' <summary>
  ''' Copy constructor: copies state from value, then runs SetContainers and CommonToUpdate in that
  ''' order.
  ''' </summary>
  Public Sub New(value As cTableCollection)
    MyBase.New(False)
    InitializeMeFrom(value)
    SetContainers()
    CommonToUpdate()
  End Sub

  Public Overrides Function Clone() As cModelBase
    Clone = New cTableCollection(Me)
  End Function

  ''' <summary>
  ''' FillDataSet runs after the base copy, so the new data set is built from the items now in this
  ''' collection rather than shared with value. Any other input, including Nothing or a different
  ''' type, gets an empty data set with auto-size and alternate row colors on and the other four
  ''' flags off.
  ''' </summary>
  Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
    Dim DefaultInitialize As Boolean = True
    MyBase.InitializeMeFrom(value)
    If value IsNot Nothing Then
      Dim MyValue As cTableCollection = TryCast(value, cTableCollection)
      If MyValue IsNot Nothing Then
        DefaultInitialize = False
        FillDataSet()
        m_AutoSizeColumns = MyValue.m_AutoSizeColumns
        m_RowHeadersVisible = MyValue.m_RowHeadersVisible
        m_AlternateRowBackColors = MyValue.m_AlternateRowBackColors
        m_ShowSelectedOnly = MyValue.m_ShowSelectedOnly
        m_ConvertUnits = MyValue.m_ConvertUnits
        m_ShowFormatted = MyValue.m_ShowFormatted
      End If
    End If
    If DefaultInitialize Then
      m_DataSet = New cDataSet()
      m_AutoSizeColumns = True
      m_RowHeadersVisible = False
      m_AlternateRowBackColors = True
      m_ShowSelectedOnly = False
      m_ConvertUnits = False
      m_ShowFormatted = False
    End If
  End Sub

  Protected Overrides Sub SetContainers()
    MyBase.SetContainers()
  End Sub

  Protected Overrides Sub FillRequiredItems()
    MyBase.FillRequiredItems()
  End Sub

#End Region

#Region " Properties "

  ''' <summary>
  ''' Clear and FillDataSet replace this object instead of reusing it, so a reference read earlier
  ''' can go stale.
  ''' </summary>
  Public ReadOnly Property DataSet() As cDataSet
    Get
      Return m_DataSet
    End Get
  End Property
  Private m_DataSet As cDataSet

  Public Property AutoSizeColumns() As Boolean
    Get
      Return m_AutoSizeColumns
    End Get
    Set(ByVal Value As Boolean)
      m_AutoSizeColumns = Value
    End Set
  End Property
  Private m_AutoSizeColumns As Boolean

  Public Property RowHeadersVisible() As Boolean
    Get
      Return m_RowHeadersVisible
    End Get
    Set(ByVal Value As Boolean)
      m_RowHeadersVisible = Value
    End Set
  End Property
  Private m_RowHeadersVisible As Boolean

  Public Property AlternateRowBackColors() As Boolean
    Get
      Return m_AlternateRowBackColors
    End Get
    Set(ByVal Value As Boolean)
      m_AlternateRowBackColors = Value
    End Set
  End Property
  Private m_AlternateRowBackColors As Boolean

  Public Property ShowSelectedOnly() As Boolean
    Get
      Return m_ShowSelectedOnly
    End Get
    Set(ByVal Value As Boolean)
      m_ShowSelectedOnly = Value
    End Set
  End Property
  Private m_ShowSelectedOnly As Boolean

  Public Property ConvertUnits() As Boolean
    Get
      Return m_ConvertUnits
    End Get
    Set(ByVal Value As Boolean)
      m_ConvertUnits = Value
    End Set
  End Property
  Private m_ConvertUnits As Boolean

  Public Property ShowFormatted() As Boolean
    Get
      Return m_ShowFormatted
    End Get
    Set(ByVal Value As Boolean)
      m_ShowFormatted = Value
    End Set
  End Property
  Private m_ShowFormatted As Boolean

#End Region 'Properties

#Region " Methods "

  ''' <summary>
  ''' Version 1 is the only layout accepted: a stored version of 2 fails the first check, and 0
  ''' falls to the Else. The base data is read first, and the data set is rebuilt from the loaded
  ''' tables before the flags. The fields are read in the same order WriteSelf writes them.
  ''' </summary>
  Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

    Dim ClassVersion As Integer
    With stream
      .ReadStart()
      .Read("s_ClassVersion", ClassVersion)
      If ClassVersion > s_ClassVersion Then Throw New cException(cException.eType.UnknownVersion)
      If ClassVersion = 1 Then
        MyBase.ReadSelf(stream)
        FillDataSet()
        .Read("m_AutoSizeColumns", m_AutoSizeColumns)
        .Read("m_RowHeadersVisible", m_RowHeadersVisible)
        .Read("m_AlternateRowBackColors", m_AlternateRowBackColors)
        .Read("m_ShowSelectedOnly", m_ShowSelectedOnly)
        .Read("m_ConvertUnits", m_ConvertUnits)
        .Read("m_ShowFormatted", m_ShowFormatted)
      Else
        Throw New cException(cException.eType.UnknownVersion)
      End If
      .ReadEnd()
    End With
  End Sub

  ''' <summary>
  ''' Writes the type name, the version, the base data and then the six flags; ReadSelf expects
  ''' exactly this order.
  ''' </summary>
  Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
    If stream Is Nothing Then Throw New cException(cException.eType.NullPointer)

    With stream
      .WriteStart(Me.GetType.ToString())
      .Write("s_ClassVersion", s_ClassVersion)
      MyBase.WriteSelf(stream)
      .Write("m_AutoSizeColumns", m_AutoSizeColumns)
      .Write("m_RowHeadersVisible", m_RowHeadersVisible)
      .Write("m_AlternateRowBackColors", m_AlternateRowBackColors)
      .Write("m_ShowSelectedOnly", m_ShowSelectedOnly)
      .Write("m_ConvertUnits", m_ConvertUnits)
      .Write("m_ShowFormatted", m_ShowFormatted)
      .WriteEnd()
    End With
  End Sub

#End Region 'Methods

#Region "Collection methods"

  ''' <summary>
  ''' Returns the index from the base Add. The DataTable is appended whether or not the table is
  ''' Alive, unlike FillDataSet.
  ''' </summary>
  Public Overrides Function Add(ByVal value As cTable) As Integer
    Add = MyBase.Add(value)
    m_DataSet.Tables.Add(value.DataTable)
  End Function

  Public Overloads Sub Add(ByVal tableType As Type)
    Add(tableType, False)
  End Sub

  ''' <summary>
  ''' Accepts only cTable or a subclass of it. Each listed type's assembly is scanned, and a table
  ''' is built for every non-abstract type equal to or derived from tableType.
  ''' </summary>
  Public Overloads Sub Add(ByVal tableType As Type, ByVal createTableEvenIfBlank As Boolean)
    Dim AllowedTableType As Boolean = False
    If tableType.IsSubclassOf(GetType(cTable)) Then AllowedTableType = True
    If Equals(tableType, GetType(cTable)) Then AllowedTableType = True
    If AllowedTableType = False Then Throw New cException(cException.eType.BadArgument, "Illegal table type specified:" & Space(2) & tableType.ToString())
    For Each MyAssembly As Type In cObjectFactory.AssemblyList
      Dim AllTypes() As Type = System.Reflection.Assembly.GetAssembly(MyAssembly).GetTypes()
      For Each MyType As Type In AllTypes
        If Not MyType.IsAbstract Then
          If MyType.IsSubclassOf(tableType) Or MyType.Equals(tableType) Then
            Dim MyTable As cTable = DirectCast(cObjectFactory.NewModelObject(MyType.FullName), cTable)
            If MyTable.TableName <> "---UserTable---" Then 'This is a blank defined user table
              MyTable.Container = Me
              ' Container is set before CanBeFilled is asked. An empty table is kept only when
              ' createTableEvenIfBlank is True.
              If MyTable.CanBeFilled() Or createTableEvenIfBlank Then
                Add(MyTable)
              End If
            End If
          End If
        End If
      Next
    Next

  End Sub

  ''' <summary>
  ''' The data set is replaced before the base clears the items.
  ''' </summary>
  Public Overrides Sub Clear()
    m_DataSet = New cDataSet()
    MyBase.Clear()
  End Sub

  Public Overrides Sub Clean()
    MyBase.Clean()
    ' Rebuilds after the base clean so the data set matches the items that remain.
    FillDataSet()
  End Sub

  Private Sub FillDataSet()
    ' The old set's Tables are emptied before a new set is built. Only tables whose Alive is True
    ' get their DataTable included.
    If m_DataSet IsNot Nothing Then m_DataSet.Tables.Clear()
    m_DataSet = New cDataSet()
    For Each MyTable As cTable In Me
      If MyTable.Alive Then m_DataSet.Tables.Add(MyTable.DataTable)
    Next
  End Sub

  Public Sub DisplayTables(ByVal ProgramDefinedTableType As Type, ByVal UserDefinedTableType As cUserTableItemCollection.eTableType, ByVal UndoGroupDelegate As Func(Of cUndoGroup))
    DisplayTables(ProgramDefinedTableType, UserDefinedTableType, UndoGroupDelegate, False)
  End Sub
  ''' <summary>
  ''' Program-defined tables are added first, then user-defined ones, then every table is filled and
  ''' shown.
  ''' </summary>
  Public Sub DisplayTables(ByVal ProgramDefinedTableType As Type, ByVal UserDefinedTableType As cUserTableItemCollection.eTableType, ByVal UndoGroupDelegate As Func(Of cUndoGroup), ByVal createTableEvenIfBlank As Boolean)

    ' Passing Nothing skips the program-defined tables; eTableType.none skips the user-defined
    ' ones.
    If ProgramDefinedTableType Is Nothing = False Then Add(ProgramDefinedTableType, createTableEvenIfBlank)
    If UserDefinedTableType <> cUserTableItemCollection.eTableType.none Then
      If xApplication.ObjectModel.UserTableData Is Nothing = False Then
        For Each MyUserTableItemCollection As cUserTableItemCollection In xApplication.ObjectModel.UserTableData
          If MyUserTableItemCollection.TableType = UserDefinedTableType Then
            ' Each user table collection of the requested type yields its own class. The table
            ' takes that collection's name and items, and its columns are set before it is added.
            Dim MyTableType As Type = MyUserTableItemCollection.GetUserTableClassTypeForTableDisplay()
            Dim MyTable As cTable = DirectCast(cObjectFactory.NewModelObject(MyTableType.ToString()), cTable)
            MyTable.Container = Me
            If MyTable.CanBeFilled() Or createTableEvenIfBlank Then
              MyTable.TableName = MyUserTableItemCollection.TableName
              MyTable.UserTableItemCollection = MyUserTableItemCollection
              MyTable.SetColumns()
              Me.Add(MyTable)
            End If
          End If
        Next
      End If
    End If

    ' Filling happens after all tables are in the collection, so the display form receives
    ' populated DataTables.
    Model.FillTables(Me, createTableEvenIfBlank)

    Dim MyTableDisplayForm As New fTableDisplay(Model)
    MyTableDisplayForm.SetDataSet(DataSet, UndoGroupDelegate)
    ' ShowDialog blocks until the form closes; the form is disposed right afterwards.
    MyTableDisplayForm.ShowDialog()
    MyTableDisplayForm.Dispose()

  End Sub

#End Region 'Collection methods

End Class
