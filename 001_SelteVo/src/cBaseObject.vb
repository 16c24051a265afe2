Option Compare Text

''' <summary>
''' Base of the named objects of the program (views, preference sets, operations, graphic
''' objects): an ID, a caption, a free tag, the XML tag it is saved under and an alive flag.
''' </summary>
Public Class cBaseObject

    Private myIDName As String = ""
    Private myCaption As String = ""
    Private myDesc As String = ""
    Private myXMLTag As String = ""
    Private myClassName As String = ""
    Private myAlive As Boolean = True
    Private myTag As Object

    Public Sub New()
    End Sub

    Public Property IDName As String
        Get
            Return myIDName
        End Get
        Set(ByVal value As String)
            myIDName = value
        End Set
    End Property

    Public Property Caption As String
        Get
            Return myCaption
        End Get
        Set(ByVal value As String)
            myCaption = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return myDesc
        End Get
        Set(ByVal value As String)
            myDesc = value
        End Set
    End Property

    Public Property XMLTag As String
        Get
            Return myXMLTag
        End Get
        Set(ByVal value As String)
            myXMLTag = value
        End Set
    End Property

    Public Property ClassName As String
        Get
            Return myClassName
        End Get
        Set(ByVal value As String)
            myClassName = value
        End Set
    End Property

    Public Property Alive As Boolean
        Get
            Return myAlive
        End Get
        Set(ByVal value As Boolean)
            myAlive = value
        End Set
    End Property

    Public Property Tag As Object
        Get
            Return myTag
        End Get
        Set(ByVal value As Object)
            myTag = value
        End Set
    End Property

    ''' <summary>
    ''' A shallow copy: the copy shares every referenced object with the original.
    ''' </summary>
    Public Overridable Function Clone() As cBaseObject
        Return CType(Me.MemberwiseClone(), cBaseObject)
    End Function

    Public Overridable Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart(XMLTag, inTabs)
        inFile.WriteValueLine("IDName", IDName, inTabs + 1)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        If Not Alive Then inFile.WriteValueLine("Alive", Alive.ToString, inTabs + 1)
        If Description <> "" Then inFile.WriteValueLine("Description", Description, inTabs + 1)
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

    Public Overridable Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "IDName" : IDName = inFile.ValString
                Case "Caption" : Caption = inFile.ValString
                Case "Alive" : Alive = inFile.ValBool
                Case "Description" : Description = inFile.ValString
                Case inEndTag, "/" & XMLTag : Exit Do
            End Select
        Loop
        Return True
    End Function


End Class
