' Defines 2D view types and a list for them. A cell view records the row and column span it
' occupies and its margins, and a clip view pairs a view with clip bounds and the view it belongs
' to. The collection adds, removes and indexes views by position. These types only carry the data
' set on them.
Option Compare Text

Public Class cGrView2DCell
    Inherits cGrView2D

    Private myRow1 As Integer
    Private myRow2 As Integer
    Private myCol1 As Integer
    Private myCol2 As Integer
    Private myMargins As sMargins2D
    Public Sub New()
        MyBase.new()
    End Sub
    ''' <summary>
    ''' The span is stored exactly as passed; the parameterless constructor leaves all four values
    ''' at 0.
    ''' </summary>
    Public Sub New(ByVal inRow1 As Integer, ByVal inRow2 As Integer, ByVal inCol1 As Integer, ByVal inCol2 As Integer)
        MyBase.new()
        myRow1 = inRow1
        myRow2 = inRow2
        myCol1 = inCol1
        myCol2 = inCol2
    End Sub
    Public Property RowStart As Integer
        Get
            Return myRow1
        End Get
        Set(value As Integer)
            myRow1 = value
        End Set
    End Property
    Public Property RowEnd As Integer
        Get
            Return myRow2
        End Get
        Set(value As Integer)
            myRow2 = value
        End Set
    End Property
    Public Property ColStart As Integer
        Get
            Return myCol1
        End Get
        Set(value As Integer)
            myCol1 = value
        End Set
    End Property
    Public Property ColEnd As Integer
        Get
            Return myCol2
        End Get
        Set(value As Integer)
            myCol2 = value
        End Set
    End Property
    Public Property Margins As sMargins2D
        Get
            Return myMargins
        End Get
        Set(value As sMargins2D)
            myMargins = value
        End Set
    End Property

End Class

Public Class cGrViewClip2D
    Inherits cGrView2D
    Private myParent As cGrView2D
    Private myClipBounds As sBounds2D

    ''' <summary>
    ''' The view is set through the inherited View2D property, while the parent and clip bounds are
    ''' kept in this class's own fields.
    ''' </summary>
    Public Sub New(ByVal inView As sView2D, ByVal inBound As sBounds2D, ByVal inParent As cGrView2D)
        MyBase.New()
        Me.View2D = inView
        myParent = inParent
        myClipBounds = inBound
    End Sub
    Public Property ClipBounds As sBounds2D
        Get
            Return myClipBounds
        End Get
        Set(value As sBounds2D)
            myClipBounds = value
        End Set
    End Property
    Public Property Parent As cGrView2D
        Get
            Return myParent
        End Get
        Set(value As cGrView2D)
            myParent = value
        End Set
    End Property
End Class

Public Class cGrViews2D
    Inherits cBaseCollection
    Public Sub New()
        MyBase.new()
    End Sub
    ''' <summary>
    ''' Adds without checking for duplicates. A view with an empty IDName is named with the list
    ''' count after adding, so the third view added becomes "3"; the key does not affect where the
    ''' view is stored.
    ''' </summary>
    Public Overloads Function Add(ByVal inObj As cGrView2D, Optional ByVal inKey As String = "") As cGrView2D
        If inKey = "" Then inKey = inObj.IDName
        List.Add(inObj)
        If inObj.IDName = "" Then inObj.IDName = List.Count
        Return inObj
    End Function

    ''' <summary>
    ''' Creates a blank view whose Caption is the given type; unlike Add, it does not give the view
    ''' an IDName.
    ''' </summary>
    Public Function AddNew(ByVal inViewType As String, ByVal inKey As String) As cGrView2D
        Dim myView As New cGrView2D
        If inKey = "" Then inKey = myView.IDName
        myView.Caption = inViewType
        List.Add(myView)
        Return myView
    End Function
    ''' <summary>
    ''' Indexes are zero-based; an index that is negative or past the end is ignored rather than
    ''' throwing.
    ''' </summary>
    Public Overloads Sub Remove(ByVal Index As Integer)
        If (Index > Count - 1 Or Index < 0) Then Exit Sub
        List.RemoveAt(Index)
    End Sub
    ''' <summary>
    ''' An invalid index is passed on to the underlying list, which throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As cGrView2D
        Get
            Return List.Item(Index)
        End Get
    End Property

End Class
