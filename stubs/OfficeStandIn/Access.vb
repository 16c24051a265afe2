' Stand-in for the Access side of Microsoft Office that 003_ZENLELIXZenvoTia's table export (TableLateBinding,
' Data/Utilities) starts with CreateObject: the ADOX catalog ("ADOX.Catalog") that creates the database file, the
' DAO 3.6 engine ("DAO.DBEngine.36") that sets field captions, and Access itself ("Access.Application") that opens
' the database on a table. There is no COM, Jet or Office here: CreateObject finds these classes by their ProgId,
' and only the members the callers use exist. A database is kept in a plain form, a DataSet XML file with its
' schema (one DataTable per Access table; field properties such as Caption as column extended properties).
' The tables themselves are written through Jet's OleDb provider, which Mono does not have.
Imports System.Data
Imports System.IO
Imports System.Runtime.InteropServices

Namespace ADOX

    <ProgId("ADOX.Catalog")>
    Public Class Catalog
        ''' <summary>Creates an empty database at the connection string's Data Source; fails if the file exists.</summary>
        Public Sub Create(ConnectString As String)
            Dim fileName As String = Nothing
            For Each part As String In ConnectString.Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso String.Equals(pair(0).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then fileName = pair(1).Trim()
            Next
            If String.IsNullOrEmpty(fileName) Then Throw New COMException("No Data Source in the connection string.")
            If File.Exists(fileName) Then Throw New COMException("Database already exists: " & fileName)
            Access.DatabaseFile.Save(New DataSet("Database"), fileName)
        End Sub

        ''' <summary>The file is written whole by Create, so no connection stays open.</summary>
        Public ReadOnly Property ActiveConnection As New Connection
    End Class

    Public Class Connection
        Public Sub Close()
        End Sub
    End Class

End Namespace

Namespace DAO

    <ProgId("DAO.DBEngine.36")>
    Public Class DBEngine
        Private ReadOnly m_Workspace As New Workspace()

        Public ReadOnly Property Workspaces(Item As Integer) As Workspace
            Get
                If Item <> 0 Then Throw New COMException("Item not found in this collection.")
                Return m_Workspace
            End Get
        End Property
    End Class

    Public Class Workspace
        Public Function OpenDatabase(Name As String) As Database
            Return New Database(Name)
        End Function
    End Class

    Public Class Database
        Private ReadOnly m_FileName As String
        Private ReadOnly m_Data As DataSet

        Friend Sub New(fileName As String)
            m_FileName = fileName
            m_Data = Access.DatabaseFile.Load(fileName)
        End Sub

        Public ReadOnly Property TableDefs(Item As String) As TableDef
            Get
                If Not m_Data.Tables.Contains(Item) Then Throw New COMException("Item not found in this collection: " & Item)
                Return New TableDef(m_Data.Tables(Item))
            End Get
        End Property

        ''' <summary>Writes the changes back to the database file.</summary>
        Public Sub Close()
            Access.DatabaseFile.Save(m_Data, m_FileName)
        End Sub
    End Class

    Public Class TableDef
        Private ReadOnly m_Table As DataTable

        Friend Sub New(table As DataTable)
            m_Table = table
        End Sub

        Public ReadOnly Property Fields(Item As String) As Field
            Get
                If Not m_Table.Columns.Contains(Item) Then Throw New COMException("Item not found in this collection: " & Item)
                Return New Field(m_Table.Columns(Item))
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly m_Column As DataColumn

        Friend Sub New(column As DataColumn)
            m_Column = column
        End Sub

        Public ReadOnly Property Properties As Properties
            Get
                Return New Properties(m_Column)
            End Get
        End Property

        Public Function CreateProperty(Name As String, Type As Integer, Value As Object) As [Property]
            Return New [Property](Name, Value)
        End Function
    End Class

    ''' <summary>The user-defined properties of a field, kept as extended properties of its column.</summary>
    Public Class Properties
        Private ReadOnly m_Column As DataColumn

        Friend Sub New(column As DataColumn)
            m_Column = column
        End Sub

        ''' <summary>Gets the property (an error if it does not exist); setting assigns its value.</summary>
        Default Public Property Item(Name As String) As Object
            Get
                If Not m_Column.ExtendedProperties.ContainsKey(Name) Then Throw New COMException("Property not found: " & Name)
                Return New [Property](Name, m_Column.ExtendedProperties(Name))
            End Get
            Set(value As Object)
                If Not m_Column.ExtendedProperties.ContainsKey(Name) Then Throw New COMException("Property not found: " & Name)
                m_Column.ExtendedProperties(Name) = value
            End Set
        End Property

        Public Sub Append([Object] As [Property])
            If m_Column.ExtendedProperties.ContainsKey([Object].Name) Then Throw New COMException("Property already exists: " & [Object].Name)
            m_Column.ExtendedProperties([Object].Name) = [Object].Value
        End Sub
    End Class

    Public Class [Property]
        Friend Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
        End Sub

        Public ReadOnly Property Name As String
        Public Property Value As Object
    End Class

End Namespace

Namespace Access

    <ProgId("Access.Application")>
    Public Class Application
        Private m_Data As DataSet
        Private ReadOnly m_DoCmd As New DoCmd(Me)

        Public ReadOnly Property Version As String
            Get
                Return "16.0"
            End Get
        End Property

        Public Property Visible As Boolean

        Public Sub OpenCurrentDatabase(filepath As String)
            m_Data = DatabaseFile.Load(filepath)
        End Sub

        Public ReadOnly Property DoCmd As DoCmd
            Get
                Return m_DoCmd
            End Get
        End Property

        Friend ReadOnly Property Data As DataSet
            Get
                Return m_Data
            End Get
        End Property

        Public Sub Quit()
            m_Data = Nothing
        End Sub
    End Class

    Public Class DoCmd
        Private ReadOnly m_Application As Application

        Friend Sub New(application As Application)
            m_Application = application
        End Sub

        ''' <summary>Opens a table of the current database; an error if there is none of that name.</summary>
        Public Sub OpenTable(TableName As String)
            If m_Application.Data Is Nothing OrElse Not m_Application.Data.Tables.Contains(TableName) Then
                Throw New COMException("The table '" & TableName & "' does not exist.")
            End If
        End Sub

        Public Sub Maximize()
        End Sub
    End Class

    ''' <summary>The plain form of a database file: a DataSet written as XML with its schema.</summary>
    Friend NotInheritable Class DatabaseFile
        Public Shared Function Load(fileName As String) As DataSet
            If Not File.Exists(fileName) Then Throw New COMException("Could not find file '" & fileName & "'.")
            Dim data As New DataSet()
            data.ReadXml(fileName, XmlReadMode.ReadSchema)
            Return data
        End Function

        Public Shared Sub Save(data As DataSet, fileName As String)
            data.WriteXml(fileName, XmlWriteMode.WriteSchema)
        End Sub
    End Class

End Namespace
