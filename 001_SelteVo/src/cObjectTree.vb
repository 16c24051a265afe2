' Holds a class hierarchy read from XML. Each cObjectTree node carries identity text, a category,
' images and a cTreeNodes list of child trees, and ReadFromXML builds the whole hierarchy by
' recursing into each Child element. cObjectTree also has collection members of its own, whose
' items are cTreeNodes lists kept apart from Nodes. cTreeNodes is the plain list of child trees.
Option Compare Text

Public Class cObjectTree
    Inherits cBaseCollection
    Private myNodes As New cTreeNodes
    Private myImages As New cGrEntImages
    Private myClassCat As String
    Private myDesc As String
    Public Sub New()
        MyBase.new()
    End Sub
    Public Property ClassCategory As String
        Get
            Return myClassCat
        End Get
        Set(value As String)
            myClassCat = value
        End Set
    End Property
    Public Property Nodes As cTreeNodes
        Get
            Return myNodes
        End Get
        Set(value As cTreeNodes)
            myNodes = value
        End Set
    End Property
    Public Property Images As cGrEntImages
        Get
            Return myImages
        End Get
        Set(value As cGrEntImages)
            myImages = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same naming rule as the other collections: an item with an empty IDName is named
    ''' with the list count after adding.
    ''' </summary>
    Public Overloads Function Add(ByVal inObj As cTreeNodes, Optional ByVal inKey As String = "") As cTreeNodes
        If inKey = "" Then inKey = inObj.IDName
        List.Add(inObj)
        If inObj.IDName = "" Then inObj.IDName = List.Count
        Return inObj
    End Function
    Public Overloads Sub Remove(ByVal Index As Integer)
        If (Index > Count - 1 Or Index < 0) Then Exit Sub
        List.RemoveAt(Index)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As cTreeNodes
        Get
            Return List.Item(Index)
        End Get
    End Property
    ''' <summary>
    ''' Reads lines until the given end tag or "/Root", matching tags without regard to case. A
    ''' Child element starts a new subtree that reads up to its own "/Child", so nesting in the file
    ''' becomes nesting in Nodes. Each Image line adds one image, and repeated scalar tags overwrite
    ''' earlier values. Returns True, including when the loop ends at end of file.
    ''' </summary>
    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName"
                    Me.IDName = inFile.ValString
                Case "Caption"
                    Me.Caption = inFile.ValString
                Case "Alive"
                    Me.Alive = inFile.ValString
                Case "Discription"
                    Me.Description = inFile.ValString
                Case "ClassCategory"
                    Me.ClassCategory = inFile.ValString
                Case "ClassName"
                    Me.ClassName = inFile.ValString
                Case "Image"
                    ' Only the file name is taken from the line; the image is added without a key.
                    Dim myIm As New cGrEntImage
                    myIm.FileName = inFile.ValString
                    myImages.Add(myIm, "")
                Case "Child"
                    Dim myObj As New cObjectTree
                    myObj.ReadFromXML(inFile, "/Child")
                    myNodes.Add(myObj, "")
                ' Both the end tag passed in and "/Root" stop this loop, so a top-level call given
                ' "/Root" ends at the root's closing tag.
                Case inEndTag, "/Root"
                    Exit Do
                Case Else
            End Select
        Loop
        Return True
    End Function
End Class
Public Class cTreeNodes
    Inherits cBaseCollection
    Private myImages As cGrEntImages
    Public Sub New()
        MyBase.new()
    End Sub
    ''' <summary>
    ''' A child tree with an empty IDName gets the list count after adding, so the first child
    ''' becomes "1".
    ''' </summary>
    Public Overloads Function Add(ByVal inObj As cObjectTree, Optional ByVal inKey As String = "") As cObjectTree
        If inKey = "" Then inKey = inObj.IDName
        List.Add(inObj)
        If inObj.IDName = "" Then inObj.IDName = List.Count
        Return inObj
    End Function

    Public Overloads Sub Remove(ByVal Index As Integer)
        If (Index > Count - 1 Or Index < 0) Then Exit Sub
        List.RemoveAt(Index)
    End Sub
    ''' <summary>
    ''' Zero-based; an invalid index is passed on to the underlying list, which throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As cObjectTree
        Get
            Return List.Item(Index)
        End Get
    End Property

End Class
