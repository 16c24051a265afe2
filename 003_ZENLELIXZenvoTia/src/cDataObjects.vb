''' <summary>
''' Names are prefixed with nothing since we are overriding
''' </summary>
''' <remarks></remarks>
Public Class cDataRow
  Inherits DataRow

  ''' <summary>
  ''' Important!  Otherwise DataTable is type DataTable (not cDataTable)
  ''' </summary>
  ''' <remarks></remarks>
  Private m_DataTable As cDataTable

  ''' <summary>
  ''' Reference to the associated object in the collection
  ''' </summary>
  ''' <remarks></remarks>
  Private m_Obj As cModelBase

  ''' <summary>
  ''' Identifies the associated object in the collection.
  ''' </summary>
  ''' <remarks></remarks>
  Private m_CollectionIndex As Integer

  ''' <summary>
  ''' In case collection/table is a collection of collections itself 
  ''' </summary>
  ''' <remarks></remarks>
  Private m_SubCollectionIndex As Integer


  Private m_Tag As Object

  Friend Sub New(ByVal myDataRowBuilder As DataRowBuilder)
    MyBase.New(myDataRowBuilder)
    ' Only cDataTable builds these rows, so the cast holds and gives typed access to the table.
    m_DataTable = DirectCast(Table, cDataTable)
  End Sub

#Region "Read / Write"
#Region "Calculated"
  ''' <summary>
  ''' Reference to the associated object in the collection
  ''' </summary>
  ''' <remarks></remarks>
  Public Property Obj() As cModelBase
    Get
      Return m_Obj
    End Get
    Set(ByVal value As cModelBase)
      m_Obj = value
    End Set
  End Property
  ''' <summary>
  ''' Identifies the associated object in the collection.
  ''' </summary>
  ''' <remarks></remarks>
  Public Property CollectionIndex() As Integer
    Get
      Return m_CollectionIndex
    End Get
    Set(ByVal value As Integer)
      m_CollectionIndex = value
    End Set
  End Property
  ''' <summary>
  ''' In case collection/table is a collection of collections itself 
  ''' </summary>
  ''' <remarks></remarks>
  Public Property SubCollectionIndex() As Integer
    Get
      Return m_SubCollectionIndex
    End Get
    Set(ByVal value As Integer)
      m_SubCollectionIndex = value
    End Set
  End Property


  ''' <summary>
  ''' Place to hold random info
  ''' </summary>
  ''' <remarks></remarks>
  Public Property Tag() As Object
    Get
      Return m_Tag
    End Get
    Set(ByVal value As Object)
      m_Tag = value
    End Set
  End Property

#End Region
#End Region

End Class
Public Class cDataSet
  Inherits DataSet

  Public Function CopyExtended() As cDataSet
    ' Copy duplicates the column data only, so Obj, CollectionIndex and Tag are carried over by
    ' hand, matching rows by position.
    Dim ds As cDataSet = CType(MyBase.Copy(), cDataSet)
    For ca As Integer = 0 To Tables.Count - 1
      For rc As Integer = 0 To Tables(ca).Rows.Count - 1
        ds(ca)(rc).Obj = Me(ca)(rc).Obj
        ds(ca)(rc).CollectionIndex = Me(ca)(rc).CollectionIndex
        ds(ca)(rc).Tag = Me(ca)(rc).Tag
      Next rc
    Next ca
    Return ds
  End Function

  Default Public ReadOnly Property GetTableExtended(ByVal tableName As String) As cDataTable
    Get
      Return CType(Tables(tableName), cDataTable)
    End Get
  End Property
  Default Public ReadOnly Property GetTableExtended(ByVal index As Integer) As cDataTable
    Get
      Return CType(Tables(index), cDataTable)
    End Get
  End Property
End Class
Public Class cDataTable
  Inherits DataTable


  ''' <summary>
  ''' Every row this table creates is a cDataRow, which the casts in this file rely on.
  ''' </summary>
  Protected Overrides Function NewRowFromBuilder(ByVal myDataRowBuilder As DataRowBuilder) As DataRow
    Return New cDataRow(myDataRowBuilder)
  End Function

  Protected Overrides Function GetRowType() As Type
    Return GetType(cDataRow)
  End Function


  Public Function CopyExtended() As cDataTable
    Dim dt = CType(MyBase.Copy(), cDataTable)
    For rc As Integer = 0 To Rows.Count - 1
      dt(rc).Obj = Me(rc).Obj
      dt(rc).CollectionIndex = Me(rc).CollectionIndex
      dt(rc).Tag = Me(rc).Tag
    Next rc
    Return dt
  End Function
  Public Function CopyRowExtended(rowIndex As Integer) As cDataRow
    If rowIndex < 0 Then Return Nothing
    If rowIndex > (Rows.Count - 1) Then Return Nothing
    ' The new row is detached and is not added to this table, so the caller must add it.
    Dim drFrom = CType(NewRow(), cDataRow)
    For cc As Integer = 0 To Columns.Count - 1
      drFrom.Item(cc) = Rows(rowIndex).Item(cc)
    Next
    drFrom.Obj = Me(rowIndex).Obj
    drFrom.CollectionIndex = Me(rowIndex).CollectionIndex
    drFrom.Tag = Me(rowIndex).Tag
    Return drFrom
  End Function
  Public Function GetChangesExtended(UndoGroupDelegate As Func(Of cUndoGroup), TableSourceCollection As cModelBase) As cDataTable
    ' The clone has the schema but no rows. Added and Modified rows are copied in, so they all
    ' come out with state Added.
    Dim dt As DataTable = Clone()
    Dim dtExtended As cDataTable = CType(dt.Copy(), cDataTable)
    Dim rowAt As Integer = -1
    For rc As Integer = 0 To Rows.Count - 1
      Select Case Me(rc).RowState
        Case DataRowState.Added, DataRowState.Modified
          Dim drChild As DataRow = dtExtended.NewRow()
          Dim drChildExtended As cDataRow = CType(drChild, cDataRow)
          For cc As Integer = 0 To Columns.Count - 1
            drChildExtended.Item(cc) = Rows(rc).Item(cc)
          Next
          drChildExtended.Obj = Me(rc).Obj
          drChildExtended.CollectionIndex = Me(rc).CollectionIndex
          drChildExtended.Tag = Me(rc).Tag
          dtExtended.Rows.Add(drChildExtended)
        ' A deleted row's column values cannot be read, but CollectionIndex is a field on the row
        ' and stays readable.
        Case DataRowState.Deleted
          'We need to track these for later and recalculate the rowindex
          'since the row has been deleted from the update grid the usual index of an
          'object does not reflect which row they are for this grid.
          'just save the collectionIndex
          If UndoGroupDelegate IsNot Nothing Then
            ' TableSourceCollection must implement IBaseCollection or this cast throws.
            UndoGroupDelegate.Invoke.Add(New cUndoKill(CType(TableSourceCollection, IBaseCollection), Me(rc).CollectionIndex))
          End If
      End Select
    Next
    Return dtExtended
  End Function

  ''' <summary>
  ''' The cast throws if index is out of range. It assumes every row is a cDataRow.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal index As Integer) As cDataRow
    Get
      Return CType(Rows(index), cDataRow)
    End Get
  End Property

End Class
