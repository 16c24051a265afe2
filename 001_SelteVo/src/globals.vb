Option Compare Text
Option Strict Off
Option Explicit On
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows
Imports Microsoft.Win32
Imports CSIETABSNA
Imports Microsoft.VisualBasic.Compatibility
Imports ZenlelixDetFileioDLL


''' <summary>
''' The three InInch sizes are referenced to 100% zoom.
''' </summary>
Public Structure sViewSettings          ' For one view in Normal viewing mode
    Dim IDName As String                ' Unique code number
    Dim ProjType As ProjectionTypes     ' 0= Parallel on 1= Perspective
    Dim ViewPlane As ViewPlanes         ' The standart view that is asked for display: Up, Left, Front etc or none when it is Plane based
    Dim UserPlane As sPlane             ' If the View type = Plane then these data is filled up with values
    Dim ViewBounds As sBounds2D         ' The limiting rectangle ins nodal coordinates as it the whole View is getting to the screen.

    Dim TextSizeInInch As Double        ' The size of the texts in inch, referenced to the Zoom 100% value
    Dim ArrowSizeInInch As Double       ' The size of the arrows
    Dim LineThicknessInInch As Double   ' The minimal thickness of the linesd
    Dim Tag As String
    ''' <summary>
    ''' Fields not set here, such as ViewPlane and the sizes, keep their zero defaults.
    ''' </summary>
    Sub New(inID As String)
        IDName = inID
        ProjType = ProjectionTypes.Perspective
    End Sub
    Sub New(inID As String, inProjType As ProjectionTypes)
        IDName = inID
        ProjType = inProjType
    End Sub
    Sub New(inID As String, inProjType As ProjectionTypes, inViewPlane As ViewPlanes)
        IDName = inID
        ProjType = inProjType
        ViewPlane = inViewPlane
    End Sub
    Sub SetBasicSizes(inTextSize As Double, inArrowSize As Double, inLineWidth As Double)
        TextSizeInInch = inTextSize
        ArrowSizeInInch = inArrowSize
        LineThicknessInInch = inLineWidth
    End Sub
End Structure

Public Structure sViewOption
    Dim Alive As Boolean
    Dim DispTag As String
    Dim Caption As String
    Dim Category As ObjViewCategories
    Dim ItemType As ObjViewTypes
    Dim SubType As String   'The fine choice for example one type of a rectangle type of a circle ect.

    Dim HasText As Boolean
    Dim HasLine As Boolean
    Dim HasFill As Boolean

    Dim HasArrows As Boolean
    Dim Visible As Boolean

    Dim DrawProps As sDrawProperties
    Dim PrintProps As sDrawProperties
    Dim TextDraw As sTextProperties
    Dim TextPrint As sTextProperties

    Dim Arrow1 As sArrowHead
    Dim Arrow2 As sArrowHead

    Dim LayerName As String             ' Name of the Layer where visibility depends
    Dim Desc As String                  ' Usage description of the option
    Dim Edited As Boolean                ' This is true when the item was Edited in the GUI. So if the type contains Text or Arrow then it could take place.
    Dim Tag As String

    Sub New(inDispTag As String, inCap As String, inCat As ObjViewCategories, inType As ObjViewTypes,
            Optional inHasLine As Boolean = True, Optional inHasFill As Boolean = False, Optional inHasText As Boolean = False)
        DispTag = inDispTag
        Caption = inCap : Category = inCat
        ItemType = inType : HasText = inHasText : HasLine = inHasLine : HasFill = inHasFill
        HasArrows = False
        Visible = True
        Edited = False
    End Sub

    ''' <summary>
    ''' Reads lines until inEndTag, "/ViewOption" or end of file. With Option Compare Text the tag
    ''' matching is case-insensitive. An ItemType line is consumed but ItemType is left unchanged.
    ''' Unknown tags are skipped.
    ''' </summary>
    Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim strT As String, e As Exception

        Do Until inFile.EOF

            inFile.ReadNextLine()
            strT = inFile.TagText
            Select Case strT

                Case "Caption" : Caption = inFile.ValString
                Case "Category"
                    ' A category name that does not parse falls back to General.
                    Try : Category = [Enum].Parse(GetType(ObjViewCategories), inFile.ValString)
                    Catch e : Category = ObjViewCategories.General
                    End Try
                Case "DispTag" : DispTag = inFile.ValString
                Case "LayerName" : LayerName = inFile.ValString
                Case "ItemType"

                Case "HasText" : HasText = inFile.ValBool
                Case "HasFill" : HasFill = inFile.ValBool
                Case "HasLine" : HasLine = inFile.ValBool

                Case "Edited" : Edited = inFile.ValBool
                Case "HasArrows" : HasArrows = inFile.ValBool

                ' Each property set is a single attribute line, parsed in place without reading
                ' further lines.
                Case "ScreenDrawProps" : DrawProps.FromAttrPairList(inFile.AttributesPairString(","))
                Case "ScreenTextProps" : TextDraw.FromAttrPairList(inFile.AttributesPairString(","))
                Case "PrintDrawProps" : PrintProps.FromAttrPairList(inFile.AttributesPairString(","))
                Case "PrintTextProps" : TextPrint.FromAttrPairList(inFile.AttributesPairString(","))
                Case "Arrow1" : Arrow1.FromAttrPairList(inFile.AttributesPairString(","))
                Case "Arrow2" : Arrow2.FromAttrPairList(inFile.AttributesPairString(","))

                ' Stops at this option's end so the following option's lines are left for the
                ' caller. Visible is set only when an end tag is reached.
                Case inEndTag, "/ViewOption" : Visible = True : Exit Do 'The new tag is identified and the stack is valid again.
                Case Else
            End Select
        Loop

    End Function
    Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) As Boolean

        ' These tags must match the Case labels in ReadFromXML. They are stored on this instance.
        DrawProps.XMLTag = "ScreenDrawProps"
        PrintProps.XMLTag = "PrintDrawProps"
        TextDraw.XMLTag = "ScreenTextProps"
        TextPrint.XMLTag = "PrintTextProps"

        'Start the format

        inFile.WriteNodeStart("ViewOption", inTabs)
        inFile.WriteValueLine("Caption", Caption, inTabs + 1)
        inFile.WriteValueLine("DispTag", DispTag, inTabs + 1)
        ' Written by name so ReadFromXML can use Enum.Parse on it.
        inFile.WriteValueLine("Category", Category.ToString, inTabs + 1)
        inFile.WriteValueLine("LayerName", LayerName, inTabs + 1)

        ' Flags are written only when True. ReadFromXML leaves an absent flag unchanged, so a
        ' fresh instance reads it as False.
        If HasText = True Then inFile.WriteValueLine("HasText", "True", inTabs + 1)
        If HasFill = True Then inFile.WriteValueLine("HasFill", "True", inTabs + 1)
        If HasLine = True Then inFile.WriteValueLine("HasLine", "True", inTabs + 1)

        If Edited = True Then inFile.WriteValueLine("Edited", "True", inTabs + 1)

        ' Arrow heads are written only when HasArrows is True. Otherwise they are not saved.
        If HasArrows = True Then
            inFile.WriteValueLine("HasArrows", "True", inTabs + 1)
            Arrow1.WriteToXML("Arrow1", inFile, inTabs + 1)
            Arrow2.WriteToXML("Arrow2", inFile, inTabs + 1)
        End If

        ' Write the selected pens
        DrawProps.WriteToXML(inFile, inTabs + 1)
        PrintProps.WriteToXML(inFile, inTabs + 1)
        TextDraw.WriteToXML(inFile, inTabs + 1)
        TextPrint.WriteToXML(inFile, inTabs + 1)

        inFile.WriteNodeEnd("ViewOption", inTabs)

    End Function

End Structure
