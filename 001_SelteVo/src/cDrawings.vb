Option Compare Text
Imports System.Drawing

''' <summary>
''' The drawing set, 0-based, in sheet order.
''' </summary>
Public Class cDrawings
    Inherits cBaseCollection

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overloads Function Add(ByVal inDrg As cDrawing, Optional ByVal inKey As String = "") As cDrawing
        List.Add(inDrg)
        Return inDrg
    End Function
    Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As cDrawing
        Get
            Return List.Item(Index)
        End Get
    End Property
    ''' <summary>
    ''' Replaces the drawing at Index (0-based).
    ''' </summary>
    Public Sub SetItem(ByVal Index As Integer, ByVal inDrg As cDrawing)
        List.Item(Index) = inDrg
    End Sub
    ''' <summary>
    ''' Inserts after position Index, so the new drawing takes Index + 1; past the end it is
    ''' appended.
    ''' </summary>
    Public Sub InsertItemAfter(ByVal Index As Integer, ByVal inDrg As cDrawing)
        If Index + 1 >= List.Count Then List.Add(inDrg) Else List.Insert(Index + 1, inDrg)
    End Sub

    ''' <summary>
    ''' A borderless one-column table of the project information of inDrg, large first line, as a
    ''' library view (never regenerated from the model).
    ''' </summary>
    Public Function GenerateCoverSheetView(ByVal inDrg As cDrawing) As cGrView2D
        inDrg.UpdateTitleFromProjInfo()
        Dim Lines() As String = {inDrg.TitleText("Project"), inDrg.TitleText("JobTitle"), inDrg.TitleText("Client"),
                                 inDrg.TitleText("Consultant"), inDrg.TitleText("ProjectNo"), inDrg.TitleText("Date")}
        Dim N As sRectangle2D = inDrg.GetNetArea()
        Dim W As Double = N.Width * 0.6, RH As Double = N.Height * 0.06
        Dim T As New sTextTable(0, 0, W, RH * Lines.Length, Lines.Length, 1, False, False, False, "0000")
        T.HeaderLines = 0
        T.DefineColumn(1, W, "", HorAlignTypes.Mid)
        For I As Integer = 1 To Lines.Length
            T.DefineRow(I, RH, VerAlignTypes.Mid, Lines(I - 1))
            T.SetRowFormat(I, Color.Black, Color.White, If(I = 1, 24, 14), I = 1)
        Next
        Return MakeLibraryView("Cover Sheet", T)
    End Function
    ''' <summary>
    ''' Table of drawing numbers and titles of the whole set.
    ''' </summary>
    Public Function GenerateListView() As cGrView2D
        Dim N As Integer = Count
        Dim T As New sTextTable(0, 0, 6, 0.3 * (N + 1), N + 1, 2, True, True, True, "1111")
        T.HeaderLines = 1
        T.DefineColumn(1, 1.5, "Drawing No", HorAlignTypes.Left)
        T.DefineColumn(2, 4.5, "Title", HorAlignTypes.Left)
        T.DefineRow(1, 0.3, VerAlignTypes.Mid, "Drawing No", "Title")
        For I As Integer = 0 To N - 1
            T.DefineRow(I + 2, 0.3, VerAlignTypes.Mid, Item(I).DrawingNo, Item(I).Caption)
        Next
        Return MakeLibraryView("List of Drawings", T)
    End Function
    Private Function MakeLibraryView(ByVal inCaption As String, ByVal inTable As sTextTable) As cGrView2D
        Dim V As New sView2D(inCaption)
        V.Caption.MainText = inCaption
        V.ScaleX = 1
        V.ScaleY = 1
        V.Tables.Add(inTable)
        V.UpdateEntitiesList()
        V.ComputeBounds()
        Dim G As New cGrView2D
        G.View2D = V
        G.Caption = inCaption
        G.BaseViewID = "Library"
        G.IsCurrent = True
        Return G
    End Function

    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart("Drawings", inTabs)
        inFile.WriteValueLine("DrawingCount", Count.ToString, inTabs + 1)
        For I As Integer = 0 To Count - 1
            Item(I).WriteToXML(inFile, inTabs + 1)
        Next
        inFile.WriteNodeEnd("Drawings", inTabs)
        Return True
    End Function
    ''' <summary>
    ''' Reads Drawing nodes up to inEndTag, adding each to the set.
    ''' </summary>
    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Do While Not inFile.EOF()
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Drawing"
                    Dim D As New cDrawing("", cAppDet.PrefMain.Drg.Setup)
                    D.ReadFromXML(inFile, "/Drawing")
                    List.Add(D)
                Case inEndTag, "/Drawings"
                    Exit Do
            End Select
        Loop
        Return True
    End Function
End Class
