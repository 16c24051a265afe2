' Holds one detailing project (model, preference sets, main preferences, drawings, current drawing
' and zoom window, view options and activation data) and writes it to an XML file. SaveToXML opens
' the file, writes a header line, then WriteToXML emits one node under XMLTag with each part
' nested one tab level deeper in a fixed order, and finally closes the file. Option Compare Text
' makes the string comparisons in this file case-insensitive.
Option Compare Text

Public Class cDetailedProject
    Inherits cBaseObject

    Public DetModel As cDetailedModel
    Public PrefSets As cDetailingPrefSets
    Public PrefMain As sDetailingPrefMain

    Public Drawings As cDrawings
    Public CurrDrawingID As Integer
    Public CurrZoomWindow As sBounds2D

    Public ViewOptions As sViewOptions
    Public AppActivation As sDetAppActivation

    '=========================================================================
    '==== Constructor
    '=========================================================================

    Public Sub New()
        ' This tag is the default; SaveToXML replaces it whenever it is given a non-empty tag.
        XMLTag = "DetailedProject"
    End Sub

    Public Function LoadFromXML(ByVal inFile As String, ByVal inTag As String) As FunctionResponse

    End Function

    ''' <summary>
    ''' OK when the file was written, NotOK when it could not be opened.
    ''' </summary>
    Public Function SaveToXML(ByVal inFile As String, ByVal inTag As String) As FunctionResponse
        Dim myXML As cXMLFile = New cXMLFile(inFile, OpenMode.Output)
        ' The replacement stays in XMLTag, so later calls to WriteToXML also use this tag.
        If inTag <> "" Then XMLTag = inTag

        ' If the file did not open, nothing is written and NotOK is returned.
        If myXML.IsFileOpen Then
            ' The header carries the application's product version and company name, taken from
            ' the Application object.
            myXML.WriteHeaderLine("SAFEDetailer-" & Application.ProductVersion & " (" & Application.CompanyName & ")")
            WriteToXML(myXML, 0)
            ' The file is closed only on this path, after the whole project node has been written.
            myXML.CloseFile()
            Return FunctionResponse.OK
        End If
        Return FunctionResponse.NotOK
    End Function

    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

    End Function

    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart(XMLTag, inTabs)
        AppActivation.WriteToXML(inFile, inTabs + 1)
        PrefSets.WriteValuesToXML(inFile, inTabs + 1)
        ViewOptions.WriteToXML(inFile, inTabs + 1, True)
        ' The default drawing setup from the main preferences is written under its own tag,
        ' "DefDrawingSetup", so it stays separate from the drawings written below.
        PrefMain.Drg.Setup.WriteToXML(inFile, inTabs + 1, "DefDrawingSetup")
        DetModel.WriteToXML(inFile, inTabs + 1)
        ' The drawings come last, after the model they draw on, and the project node is closed
        ' right after them.
        Drawings.WriteToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd(XMLTag, inTabs)
        Return True
    End Function

End Class
