Option Compare Text
Imports System.Drawing

''' <summary>
''' One drawing sheet: its views (GrViews, in sheet units with the origin at the sheet's lower
''' left corner), revisions and title block. As a graphic model it draws the sheet border, the
''' title block and then the views.
''' </summary>
Public Class cDrawing
    Inherits cGraphicModel

    ''' <summary>
    ''' Shown as a row of the title block and written to XML, but nothing in this class derives it
    ''' from the views.
    ''' </summary>
    Private myCaption As String = ""
    Private myDrawingNo As String = ""
    Private myDrawingType As DrawingTypes
    ''' <summary>
    ''' Starts empty. ReadFromXML replaces it whenever a Revisions node appears.
    ''' </summary>
    Private myRevisions As New sRevisions(0)
    Private myGrViews As New cGrViews2D
    ''' <summary>
    ''' Supplies the sheet size, margins and title block width that every area and drawing
    ''' calculation below reads. It is set only by the constructor.
    ''' </summary>
    Private mySetup As sDODrawingSetup
    Private myShowTitleBlock As Boolean = True
    ''' <summary>
    ''' Keys compare case-insensitively, so "project" and "Project" address the same entry.
    ''' </summary>
    Private myTitle As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal inCaption As String, ByVal inSetup As sDODrawingSetup)
        MyBase.New()
        myCaption = inCaption
        mySetup = inSetup
    End Sub

    Public Property Caption As String
        Get
            Return myCaption
        End Get
        Set(value As String)
            myCaption = value
        End Set
    End Property
    Public Property DrawingNo As String
        Get
            Return myDrawingNo
        End Get
        Set(value As String)
            myDrawingNo = value
        End Set
    End Property
    Public Property DrawingType As DrawingTypes
        Get
            Return myDrawingType
        End Get
        Set(value As DrawingTypes)
            myDrawingType = value
        End Set
    End Property
    Public Property Revisions As sRevisions
        Get
            Return myRevisions
        End Get
        Set(value As sRevisions)
            myRevisions = value
        End Set
    End Property
    Public Property GrViews As cGrViews2D
        Get
            Return myGrViews
        End Get
        Set(value As cGrViews2D)
            myGrViews = value
        End Set
    End Property
    Public Property ShowTitleBlock As Boolean
        Get
            Return myShowTitleBlock
        End Get
        Set(value As Boolean)
            myShowTitleBlock = value
        End Set
    End Property
    ''' <summary>
    ''' Title block entries by name (Project, JobTitle, Client, ...).
    ''' </summary>
    Public Property TitleText(ByVal inKey As String) As String
        Get
            Dim V As String = ""
            ' A key that was never set reads as an empty string, so the title block shows a blank
            ' row rather than failing.
            If myTitle.TryGetValue(inKey, V) Then Return V
            Return ""
        End Get
        Set(value As String)
            ' Adds the key if it is absent and overwrites it otherwise.
            myTitle(inKey) = value
        End Set
    End Property

    Private Function SheetW() As Double
        Return mySetup.GetWidth()
    End Function
    Private Function SheetH() As Double
        Return mySetup.GetHeight()
    End Function
    ''' <summary>
    ''' The area views may take: inside the sheet margins, left of the title block.
    ''' </summary>
    Public Function GetNetArea() As sRectangle2D
        ' Starts at the left and bottom margins, and takes its width and height from the setup's
        ' net dimensions.
        Return New sRectangle2D(mySetup.MarginLeft, mySetup.MarginBottom, mySetup.GetNetWidth(), mySetup.GetNetHeight())
    End Function
    ''' <summary>
    ''' The title block: a strip TitleBlockWidth wide along the right margin.
    ''' </summary>
    Public Function GetTitleBlockArea() As sRectangle2D
        ' The strip's right edge sits on the right margin, for example sheet width 420, right
        ' margin 10 and strip width 50 give a left edge at 360.
        Return New sRectangle2D(SheetW() - mySetup.MarginRight - mySetup.TitleBlockWidth, mySetup.MarginBottom, mySetup.TitleBlockWidth, mySetup.GetNetHeight())
    End Function
    ''' <summary>
    ''' Moves the view so its bounds are centred in the net area.
    ''' </summary>
    Public Sub CenterView(ByVal inView As cGrView2D)
        Dim B As sBounds2D = inView.ProjectedBounds
        ' A view with no valid projected bounds is left where it is.
        If Not B.IsValid Then Exit Sub
        Dim N As sRectangle2D = GetNetArea()
        ' Shifts by the gap between the two midpoints, for example a net-area mid X of 200 and a
        ' view mid X of 50 move the view 150 to the right.
        inView.Move(N.GetMidX - B.MidX, N.GetMidY - B.MidY)
    End Sub
    ''' <summary>
    ''' Copies the project information preferences into the title block.
    ''' </summary>
    Public Sub UpdateTitleFromProjInfo()
        ' Overwrites only these ten keys from the global project preferences. Any other title
        ' entries are kept.
        With cAppDet.PrefMain.Proj
            TitleText("Project") = .GetProjectName()
            TitleText("ProjectNo") = .GetProjectNo()
            TitleText("JobTitle") = .GetJobTitle()
            TitleText("Client") = .GetClient()
            TitleText("Consultant") = .GetConsultant()
            TitleText("DesignBy") = .GetDesignBy()
            TitleText("DrawnBy") = .GetDrawnBy()
            TitleText("CheckedBy") = .GetCheckedBy()
            TitleText("ApprovedBy") = .GetApprovedBy()
            TitleText("Date") = .GetProjDate()
        End With
    End Sub

    Public Overrides Function GetDisplayObjects() As cGraphicObjects
        Dim L As New cGraphicObjects
        ' Views come first in the list, followed by the graphic objects held by the base model.
        For I As Integer = 0 To myGrViews.Count - 1
            L.Add(myGrViews(I))
        Next
        Dim G As cGraphicObjects = GrObjects
        For I As Integer = 0 To G.Count - 1
            L.Add(G(I))
        Next
        Return L
    End Function
    Public Overrides Function GetBounds() As sBounds2D
        ' The sheet's own extent from the origin, whatever the views contain.
        Return New sBounds2D(0, 0, SheetW(), SheetH())
    End Function
    Public Overrides Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Dim Edge As New sDrawProperties(Color.Gray, 1.0)
        Dim Frame As New sDrawProperties(Color.Black, 2.0)
        ' A thin grey line on the sheet edge, then a heavier black frame set in by the margins.
        inViewer.DrawRectangle(inPaper, Edge, 0, 0, SheetW(), SheetH())
        inViewer.DrawRectangle(inPaper, Frame, mySetup.MarginLeft, mySetup.MarginBottom, SheetW() - mySetup.MarginRight, SheetH() - mySetup.MarginTop)
        If myShowTitleBlock Then DrawTitleBlock(inPaper, inViewer)
        ' The base drawing runs after the border and the title block, and its result becomes this
        ' method's result.
        Return MyBase.Draw2D(inPaper, inViewer)
    End Function
    ''' <summary>
    ''' The right strip: its entries one under the other from the top, each over a rule, with the
    ''' drawing title, number and last revision at the bottom.
    ''' </summary>
    Private Sub DrawTitleBlock(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI)
        Dim T As sRectangle2D = GetTitleBlockArea()
        ' A strip with no width or height, for instance from a zero TitleBlockWidth, draws
        ' nothing.
        If T.Width <= 0 Or T.Height <= 0 Then Exit Sub
        Dim Frame As New sDrawProperties(Color.Black, 1.0)
        ' Only the strip's left edge is drawn here. Its top, right and bottom coincide with the
        ' margin frame.
        inViewer.DrawLine(inPaper, Frame, T.X1, T.Y1, T.X1, T.GetY2)
        Dim Rev As String = ""
        If myRevisions.Count > 0 Then Rev = myRevisions.Items(myRevisions.Count).IDName
        Dim Rows() As String = {TitleText("Project"), TitleText("ProjectNo"), TitleText("JobTitle"), TitleText("Client"),
                                TitleText("Consultant"), "Designed: " & TitleText("DesignBy"), "Drawn: " & TitleText("DrawnBy"),
                                "Checked: " & TitleText("CheckedBy"), "Approved: " & TitleText("ApprovedBy"), "Date: " & TitleText("Date"),
                                myCaption, "Drawing No: " & myDrawingNo, "Revision: " & Rev}
        ' Rows share the strip height but are never taller than 0.5, for example 13 rows in a
        ' height of 8 give 0.5, and in a height of 5 give about 0.385.
        Dim RH As Double = Math.Min(T.Height / Rows.Length, 0.5)
        ' The font is 45% of the row height, converted to device units so it tracks the viewer's
        ' zoom.
        Dim FH As Single = inViewer.ProjectedToDeviceH(RH * 0.45)
        ' The font size is held at no less than 0.1, because a Font cannot be built with a zero or
        ' negative size when the projected height collapses.
        Using F As New Font("Arial", Math.Max(FH, 0.1F), FontStyle.Regular, GraphicsUnit.World), B As New SolidBrush(Color.Black)
            For R As Integer = 0 To Rows.Length - 1
                ' The last three rows (title, number, revision) sit at the bottom of the strip.
                Dim Y As Double = If(R < Rows.Length - 3, T.GetY2 - (R + 1) * RH, T.Y1 + (Rows.Length - 1 - R) * RH)
                inViewer.DrawLine(inPaper, Frame, T.X1, Y, T.GetX2, Y)
                ' Rules are always drawn, but text appears only once the font reaches 2 device
                ' units. Each string starts 0.2 RH in from the strip edge and 0.8 RH above its
                ' rule.
                If FH >= 2 Then inPaper.DrawString(Rows(R), F, B, inViewer.ProjectedToDeviceX(T.X1 + RH * 0.2), inViewer.ProjectedToDeviceY(Y + RH * 0.8))
            Next
        End Using
    End Sub

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart("Drawing", inTabs)
        inFile.WriteValueLine("Caption", myCaption, inTabs + 1)
        inFile.WriteValueLine("DrawingNo", myDrawingNo, inTabs + 1)
        inFile.WriteValueLine("DrawingType", myDrawingType.ToString, inTabs + 1)
        inFile.WriteValueLine("ShowTitleBlock", myShowTitleBlock.ToString, inTabs + 1)
        ' Each entry is stored under "Title" plus its key, and ReadFromXML strips that prefix back
        ' off.
        For Each K As String In myTitle.Keys
            inFile.WriteValueLine("Title" & K, myTitle(K), inTabs + 1)
        Next
        myRevisions.WriteToXML(inFile, inTabs + 1)
        For I As Integer = 0 To myGrViews.Count - 1
            myGrViews(I).WriteToXML(inFile, inTabs + 1)
        Next
        inFile.WriteNodeEnd("Drawing", inTabs)
        Return True
    End Function
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        ' Reads one tagged line at a time until the end tag or the end of the file.
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Dim T As String = inFile.TagText
            Select Case T
                Case "Caption" : myCaption = inFile.ValString
                Case "DrawingNo" : myDrawingNo = inFile.ValString
                Case "DrawingType"
                    ' A type name that cannot be parsed falls back to Blank instead of aborting
                    ' the read.
                    Try : myDrawingType = [Enum].Parse(GetType(DrawingTypes), inFile.ValString)
                    Catch ex As Exception : myDrawingType = DrawingTypes.Blank
                    End Try
                Case "ShowTitleBlock" : myShowTitleBlock = inFile.ValBool
                Case "Revisions"
                    ' A fresh collection replaces the revisions read so far before the nested node
                    ' is parsed.
                    myRevisions = New sRevisions(0)
                    myRevisions.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "GrView2D"
                    Dim V As New cGrView2D
                    V.ReadFromXML(inFile, inFile.TagTextEnd)
                    ' Views are added to the existing collection, so reading into a drawing that
                    ' already has views keeps those views.
                    myGrViews.Add(V, "")
                ' Option Compare Text makes these tag matches case-insensitive.
                Case inEndTag, "/Drawing"
                    Exit Do
                Case Else
                    ' The length test skips a bare "Title" tag, so no empty key is stored. Any
                    ' other unknown tag is ignored.
                    If T.Length > 5 AndAlso T.StartsWith("Title") Then myTitle(T.Substring(5)) = inFile.ValString
            End Select
        Loop
        Return True
    End Function
End Class
