' Builds a prism by sweeping a face profile along a centre line. Face1 and Face2 hold the profile
' in local coordinates; GenerateSolids lifts Face2 by the centre line's length along Z, joins the
' two with side faces, then turns the result onto the line's direction and moves it to its first
' point. Move, Scale, rotation, transforms, bounds and drawing act on CLine and the built Solids
' together. XML keeps only Face1 and the centre line points, so after ReadFromXML the caller must
' run GenerateSolids.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Drawing

Public Structure sGMPrism
    ''' <summary>
    ''' The Long name of the Solid.  Notice that the IDName is unique among prisms.
    ''' </summary>
    Dim IDName As String
    Dim CLine As sGMLine
    Dim Face1 As sGMAreas
    Dim Face2 As sGMAreas
    Dim Solids As sGMSolids
    Dim Factor As Double  'input factor for a particulat input point
    Dim DrawProps As sDrawProperties
    Dim MembTag As String   'reserved for use by windform
    Dim DispTag As String   'reserved for use by windform
    Dim Alive As Boolean
    Dim Selected As Boolean
    Dim Tag As String

    ''' <summary>
    ''' The argument is not read; this sets the drawing defaults and Alive, which the implicit
    ''' parameterless constructor of a structure leaves unset.
    ''' </summary>
    Public Sub New(ByVal Dummy As Integer)
        DrawProps = New sDrawProperties(Color.Firebrick, 1, Color.DimGray)
        Alive = True
    End Sub
    ''' <summary>
    ''' Generates Solids
    ''' </summary>
    Public Sub New(ByVal inFace As sGMArea, ByVal inCL As sGMLine)
        ' Both faces start as copies of the same profile, so the ends of the prism match.
        Face1 = New sGMAreas(1)
        Face2 = New sGMAreas(1)
        Face1(1) = inFace.Duplicate
        Face2(1) = inFace.Duplicate
        CLine = inCL
        DrawProps = New sDrawProperties(Color.Firebrick, 1, Color.DimGray)
        Alive = True
        GenerateSolids()
    End Sub
    Public Function Duplicate() As sGMPrism
        Duplicate = Me
        Duplicate.Face1 = Face1.Duplicate
        Duplicate.Face2 = Face2.Duplicate
        Duplicate.CLine = CLine.Duplicate
    End Function
    Public Sub GenerateSolids()
        Dim i As Integer, j As Integer, NP As Integer, K As Integer
        Dim AR1 As sGMAreas, ar2 As sGMAreas
        Dim L As Double
        ' Prism length comes from the centre line in model coordinates; a line of length 200
        ' places Face2's copy 200 units up Z.
        L = CLine.Length(CoordinateTypes.Model)
        AR1 = Face1.Duplicate
        ar2 = Face2.Duplicate
        ar2.Move(0.0#, 0.0#, L)
        Solids = New sGMSolids(0)
        ' Each area of the profile becomes its own solid; if the two faces differ in area count,
        ' Solids stays empty and only the transform below runs.
        If AR1.Count = ar2.Count Then
            K = AR1.Count
            Solids = New sGMSolids(K)
            'Generate the side faces
            For i = 1 To K
                If AR1(i).Points.Count = ar2(i).Points.Count Then
                    NP = AR1(i).Points.Count
                    ' An area of NP points gives NP - 1 side faces from consecutive point pairs,
                    ' then the bottom at index NP and the top at NP + 1; four points give three
                    ' sides, bottom at 4 and top at 5. A closing edge gets a side only if the
                    ' point list repeats its first point.
                    Solids(i) = New sGMSolid(NP - 1 + 2)
                    For j = 1 To NP - 1
                        Solids(i).Faces.Areas(j) = New sGMArea(AR1(i).Points(j), AR1(i).Points(j + 1), ar2(i).Points(j), ar2(i).Points(j + 1))
                    Next j
                End If
                'Add the bottom and top faces
                Solids(i).Faces.Areas(NP) = AR1(i)
                Solids(i).Faces.Areas(NP + 1) = ar2(i)
            Next i
        End If
        Dim Mat As sMatrix
        ' Geometry is built with the axis on Z, so this maps Z onto the centre line direction
        ' before the move to Pt1.
        Mat = GetMatrixForGlobalZToVector(CLine.GetDirectionVector)
        Solids.TransformByMatrix(Mat)
        Solids.Move(CLine.Pt1.Model.X, CLine.Pt1.Model.Y, CLine.Pt1.Model.Z)
    End Sub
    ''' <summary>
    ''' Face1 and Face2 are not moved; a later GenerateSolids places the prism again from the moved
    ''' CLine.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        CLine.Move(inDx, inDy, inDz)
        Solids.Move(inDx, inDy, inDz)
    End Sub
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        CLine.Scale(inDx, inDy, inDz)
        Solids.Scale(inDx, inDy, inDz)
    End Sub
    Public Function RotateAboutZ(ByRef CX As Double, ByRef CY As Double) As Object
        CLine.RotateAboutZ(CX, CY)
        Solids.RotateAboutZ(CX, CY)
    End Function
    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D, Optional ByVal CoordType As CoordinateTypes = CoordinateTypes.Model)
        CLine.UpdateBounds3D(inBound, CoordType)
        Solids.UpdateBounds3D(inBound, CoordType)
    End Sub
    Public Sub UpdateBounds2D(ByRef inBound As sBounds2D, Optional ByVal CoordType As CoordinateTypes = CoordinateTypes.Projected)
        CLine.UpdateBounds2D(inBound, CoordType)
        Solids.UpdateBounds2D(inBound, CoordType)
    End Sub
    Public Sub CopyModelToProj()
        CLine.CopyModelToProj()
        Solids.CopyModelToProj()
    End Sub
    Public Function TransformByMatrix(ByVal inMat As sMatrix) As Boolean
        CLine.TransformByMatrix(inMat)
        Solids.TransformByMatrix(inMat)
    End Function
    Public Function ProjectByMatrix(ByVal inMat As sMatrix) As Boolean
        CLine.ProjectByMatrix(inMat)
        Solids.ProjectByMatrix(inMat)
    End Function

    Public Function RenderOnOGL(ByVal inViewer As cGraphicViewrOGL) As FunctionResponse
        Solids.RenderOnOGL(inViewer)
    End Function
    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI, Optional ByVal SetDrawProps As Boolean = True, Optional ByVal DrawInvisible As Boolean = False) As Boolean
        CLine.Draw2D(inPaper, inViewer, SetDrawProps)
        Solids.Draw2D(inPaper, inViewer, SetDrawProps, DrawInvisible)
    End Function

    Public Function SelectAtPoint2D(ByVal inXp As Double, ByVal inYp As Double) As sGMAreas
        SelectAtPoint2D = Solids.SelectAtPoint2D(inXp, inYp)
    End Function
    Public Sub ClearSelection()
        Solids.ClearSelection()
    End Sub
    '**********************************************************************************
    '******************** Input/Output Functions *******************************************
    '**********************************************************************************
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        ' Writes Face1 and the two centre line points only; Face2, Solids, DrawProps and the flags
        ' are not stored.
        inFile.WriteNodeStart("Prism", inTabs)
        WriteFaceToXML(Face1, "Face1", inFile, inTabs + 1)
        inFile.WriteNodeStart("CLine", inTabs + 1)
        With CLine
            inFile.WriteAttributeLine("Pt1", inTabs + 2, New String() {"X", .Pt1.Model.X, "Y", .Pt1.Model.Y, "Z", .Pt1.Model.Z})
            inFile.WriteAttributeLine("Pt2", inTabs + 2, New String() {"X", .Pt2.Model.X, "Y", .Pt2.Model.Y, "Z", .Pt2.Model.Z})
        End With
        inFile.WriteNodeEnd("CLine", inTabs + 1)
        inFile.WriteNodeEnd("Prism", inTabs)
    End Function
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim TagText As String

        Do While inFile.EOF = False
            inFile.ReadNextLine()
            TagText = inFile.TagText
            Select Case TagText
                Case "Face1"
                    Face1 = ReadFaceFromXML(inFile, "/Face1")
                ' Pt1 and Pt2 are matched wherever they appear, so the CLine wrapper tag needs no
                ' handling of its own.
                Case "Cline"
                Case "Pt1"
                    CLine.Pt1 = New sGMPoint(inFile.AttributesDouble)
                Case "Pt2"
                    CLine.Pt2 = New sGMPoint(inFile.AttributesDouble)
                Case "/Prism", inEndTag
                    Exit Do
            End Select
        Loop
        ' Face2 is rebuilt as a copy of Face1 because only Face1 is stored; Solids is left as it
        ' was.
        Face2 = Face1.Duplicate
    End Function
    ''' <summary>
    ''' Keeps the last Polygon read and ignores placement tags; it stops on any of the three face
    ''' end tags or at end of file, not on inEndTag, and returns the default value if no Polygon
    ''' came.
    ''' </summary>
    Private Function ReadFaceFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As sGMAreas
        Dim TagText As String
        Do While inFile.EOF = False
            inFile.ReadNextLine()
            TagText = inFile.TagText
            Select Case TagText
                Case "Polygon"
                    ReadFaceFromXML = ReadPolygonFromXML(inFile, "/Polygon")
                Case "Position", "Rotation", "Normal"
                Case "/Face1", "/Face2", "/Face"
                    Exit Do
            End Select
        Loop
    End Function
    Public Function WriteFaceToXML(ByVal inFace As sGMAreas, ByVal inTag As String, ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart(inTag, inTabs)
        WritePolygonToXML(inFace, "Polygon", inFile, inTabs + 1)
        inFile.WriteNodeEnd(inTag, inTabs)
    End Function


End Structure
