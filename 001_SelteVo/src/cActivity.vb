Option Compare Text

''' <summary>
''' One entry of the activity (progress) log: a caption, an optional value shown beside it, a
''' status and the entries nested under it.
''' </summary>
Public Class cActivity
    Public Caption As String
    Public Value As String = ""
    Public Status As FunctionResponse = FunctionResponse.None
    Public Parent As cActivity
    Public ReadOnly Items As New List(Of cActivity)

    Public Sub New(ByVal inCaption As String)
        Caption = inCaption
    End Sub

    ''' <summary>
    ''' Adds a nested entry under this one, e.g. ("Stories", "12").
    ''' </summary>
    Public Function AddNew(ByVal inCaption As String, Optional ByVal inValue As String = "") As cActivity
        Dim act As New cActivity(inCaption)
        act.Value = inValue
        act.Parent = Me
        Items.Add(act)
        Return act
    End Function

    ''' <summary>
    ''' None marks the entry as running; any other status ends it.
    ''' </summary>
    Public Sub ChangeStatus(ByVal inStatus As FunctionResponse)
        Status = inStatus
    End Sub

End Class

''' <summary>
''' The application's activity log (cApp.ActivityLog): top-level activities, each with nested
''' entries, and the entry new ones are added under.
''' </summary>
Public Class cActivityLog
    Public ReadOnly Items As New List(Of cActivity)
    Public Property CurrentActivity As cActivity

    ''' <summary>
    ''' Starts a new top-level activity; the caller makes it current when entries should nest
    ''' under it.
    ''' </summary>
    Public Function ActivityStart(ByVal inCaption As String) As cActivity
        Dim act As New cActivity(inCaption)
        Items.Add(act)
        Return act
    End Function

    ''' <summary>
    ''' Adds an entry under the current activity, or at the top when there is none.
    ''' </summary>
    Public Function AddToCurrent(ByVal inCaption As String, Optional ByVal inValue As String = "") As cActivity
        Dim act As cActivity
        If CurrentActivity Is Nothing Then
            act = ActivityStart(inCaption)
            act.Value = inValue
            Return act
        End If
        Return CurrentActivity.AddNew(inCaption, inValue)
    End Function
End Class
