' Records operations as data. Each cOperation stores an ID, an optional type string, its own
' collection of target objects and a free-form parameter array, and cOperations keeps them in the
' order they were added. Nothing here carries an operation out; callers read its type, targets and
' parameters back.
Option Compare Text

Public Class cOperation
    Inherits cBaseObject
    Private myOpType As String
    Private myObjects As New cBaseCollection
    Private myParams() As Object

    ''' <summary>
    ''' The targets are added one by one to this operation's own collection, so later changes to the
    ''' membership of the caller's collection do not affect it.
    ''' </summary>
    Public Sub New(ByVal inID As String, ByVal inObjs As cBaseCollection, ByVal ParamArray inParam() As Object)
        MyBase.new()
        Me.IDName = inID
        For I As Integer = 0 To inObjs.Count - 1
            myObjects.Add(inObjs.Item(I), "")
        Next
        ' With no extra arguments, the ParamArray gives an empty array rather than Nothing.
        myParams = inParam
    End Sub

    Public Sub New(ByVal inID As String, ByVal inType As String, ByVal inObjs As cBaseCollection, ByVal ParamArray inParam() As Object)
        MyBase.new()
        Me.IDName = inID
        myOpType = inType
        For I As Integer = 0 To inObjs.Count - 1
            myObjects.Add(inObjs.Item(I), "")
        Next
        myParams = inParam
    End Sub

    Public Property OperationType As String
        Get
            Return myOpType
        End Get
        Set(value As String)
            myOpType = value
        End Set
    End Property

    ''' <summary>
    ''' The setter appends the given items to the existing targets rather than replacing them. For
    ''' example, setting a two-item collection on an operation with three targets leaves five.
    ''' </summary>
    Public Property TargetObjets As cBaseCollection
        Get
            Return myObjects
        End Get
        Set(value As cBaseCollection)
            For I As Integer = 0 To value.Count - 1
                myObjects.Add(value.Item(I), "")
            Next
        End Set
    End Property

    Public Property Parameters As Object()
        Get
            Return myParams
        End Get
        Set(value As Object())
            myParams = value
        End Set
    End Property
End Class

Public Class cOperations
    Inherits cBaseCollection

    Public Sub New()
        MyBase.new()
    End Sub

    Public Function AddNew(ByVal inID As String, ByVal inObjs As cBaseCollection, ByVal ParamArray inParam() As Object) As cOperation
        ' Passing the array on to the constructor's ParamArray hands over that same array without
        ' wrapping it, so the parameters arrive as the caller listed them.
        Dim newOp As New cOperation(inID, inObjs, inParam)
        List.Add(newOp)
        Return newOp
    End Function

    Public Function AddNew(ByVal inID As String, ByVal inType As String, ByVal inObjs As cBaseCollection, ByVal ParamArray inParam() As Object) As cOperation
        Dim newOp As New cOperation(inID, inType, inObjs, inParam)
        List.Add(newOp)
        Return newOp
    End Function

    ''' <summary>
    ''' An operation with an empty IDName is named with the list count after adding.
    ''' </summary>
    Public Overloads Function Add(ByVal inObj As cOperation, Optional ByVal inKey As String = "") As cOperation
        If inKey = "" Then inKey = inObj.IDName
        List.Add(inObj)
        If inObj.IDName = "" Then inObj.IDName = List.Count
        Return inObj
    End Function

    ''' <summary>
    ''' An index that is negative or past the end is ignored rather than throwing.
    ''' </summary>
    Public Overloads Sub Remove(ByVal Index As Integer)
        If (Index > Count - 1 Or Index < 0) Then Exit Sub
        List.RemoveAt(Index)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As cOperation
        Get
            Return List.Item(Index)
        End Get
    End Property

End Class
