Option Compare Text

''' <summary>
''' Base of the named objects of the program (views, preference sets, operations, graphic
''' objects): an ID, a caption, a free tag, the XML tag it is saved under and an alive flag.
''' </summary>
Public Class cBaseObject

    Public Sub New()
    End Sub

    Public Property IDName As String = ""
    Public Property Caption As String = ""
    Public Property Description As String = ""
    Public Property XMLTag As String = ""
    Public Property ClassName As String = ""
    Public Property Alive As Boolean = True
    Public Property Tag As Object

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
