' Keeps a typed collection of detail views that can save itself to an XML node, load itself back,
' find or replace views by ID, and pass one shared detailed object to each live view. ReadFromXML
' builds one view for each DetBaseView child and hands it to Add. WriteToXML writes only views
' whose Alive flag is set, so dead views are left out of the saved file. Lookup and replacement by
' ID skip dead views unless the caller says otherwise. Option Compare Text makes every string
' comparison here case-insensitive, including ID matches and tag names.
Option Compare Text

Public Class cDetBaseViews
    Inherits cBaseCollection

#Region "  Variables   "
#End Region

#Region "  Constructor "
    Public Sub New()
        ' XMLTag names the node that WriteToXML opens and closes, and it gives the "/DetBaseViews"
        ' marker that ReadFromXML stops on.
        XMLTag = "DetBaseViews"
    End Sub

#End Region

#Region "  Get & Set's "

    Public Overloads ReadOnly Property Captions(ByVal inType As MemberDetViewTypes) As String()
        Get
            Dim reply() As String
            Dim lcount As Integer
            Dim x As Integer

            lcount = 0
            For x = 0 To Me.Count - 1
                If Me.Item(x).ViewType = inType Then
                    lcount += 1
                    ReDim Preserve reply(lcount)
                    reply(lcount) = Me.Item(x).Caption
                End If
            Next x

            Return reply
        End Get
    End Property


    Public Overloads Function Add(ByVal inObj As cDetBaseView, Optional ByVal inKey As String = "") As cDetBaseView
        If inKey = "" Then inKey = inObj.IDName
        List.Add(inObj)

        ' A view with no ID gets its 1-based position in the list, so adding a fourth unnamed view
        ' gives it IDName "4".
        If inObj.IDName = "" Then inObj.IDName = List.Count

        Return inObj
    End Function

    Public Overloads Sub Remove(ByVal Index As Integer)

        ' An index outside the list is ignored instead of raising an error.
        If Index > Me.Count - 1 Or Index < 0 Then Exit Sub

        List.RemoveAt(Index)

    End Sub


    Public Overloads Sub SetDetObject(inObj As cDetailedObject)
        Dim X As Integer
        For X = 0 To Me.Count - 1
            ' Only live views receive the object; dead ones keep whatever they held before.
            If Me.Item(X).Alive Then
                Me.Item(X).DetailedObject = inObj
            End If
        Next
    End Sub


    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As cDetBaseView
        Get
            Return List.Item(Index)
        End Get
    End Property

    Public Function GetBaseView(inID As String, Optional inCheckAlive As Boolean = True) As cDetBaseView
        Dim X As Integer
        For X = 0 To Me.Count - 1
            If inCheckAlive Then
                If Me.Item(X).Alive Then
                    ' The first match wins; when nothing matches, the function returns its default
                    ' value, Nothing.
                    If Me.Item(X).IDName = inID Then
                        GetBaseView = List.Item(X)
                        Exit For
                    End If
                End If
            Else
                If Me.Item(X).IDName = inID Then
                    GetBaseView = List.Item(X)
                    Exit For
                End If
            End If
        Next
    End Function


    Public Sub SetBaseView(inID As String, inView As cDetBaseView, Optional inCheckAlive As Boolean = True)
        Dim X As Integer
        For X = 0 To Me.Count - 1
            If inCheckAlive Then
                If Me.Item(X).Alive Then
                    If Me.Item(X).IDName = inID Then
                        ' There is no Exit For here, unlike in GetBaseView, so every live view
                        ' with this ID is replaced.
                        List.Item(X) = inView
                    End If
                End If
            Else
                If Me.Item(X).IDName = inID Then
                    List.Item(X) = inView
                End If
            End If
        Next
    End Sub

    Public Sub SetBaseView(inID As Integer, inView As cDetBaseView)
        ' The index form replaces by position and does not check Alive.
        If inID < 0 Or inID > Me.Count - 1 Then Exit Sub
        List.Item(inID) = inView
    End Sub

    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) As Boolean
        inFile.WriteNodeStart(XMLTag, inTabs)
        If Me.Caption <> "" Then inFile.WriteValueLine("Caption", Me.Caption, inTabs)

        Dim X As Integer
        For X = 0 To Me.Count - 1
            If Me.Item(X).Alive Then Me.Item(X).WriteToXML(inFile, inTabs + 1)
        Next
        inFile.WriteNodeEnd(XMLTag, inTabs)
    End Function

    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim tempView As cDetBaseView
        Dim txtStr As String
        Do Until inFile.EOF
            inFile.ReadNextLine()
            txtStr = inFile.TagText
            Select Case txtStr
                Case "IDName"
                    Me.IDName = inFile.ValString
                Case "Caption"
                    Me.Caption = inFile.ValString
                Case "DetBaseView"
                    tempView = New cDetBaseView
                    ' The child reads its own lines up to its end tag, so this loop picks up after
                    ' that child.
                    tempView.ReadFromXML(inFile, inFile.TagTextEnd)
                    Me.Add(tempView, "")
                ' Reading stops at either the caller's end tag or this collection's own closing
                ' tag.
                Case inEndTag, "/" & XMLTag
                    Exit Do
            End Select
        Loop
    End Function

#End Region

#Region "  Public Methods      "
#End Region

#Region "  Private Methods     "
#End Region

End Class
