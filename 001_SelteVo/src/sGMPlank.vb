' Models a flat plank as a mid plane polygon with a thickness, reads and writes it as XML, and
' builds its 3D solid. GenerateSolids shifts copies of the mid plane by half the thickness for top
' and bottom, adds a side face per edge, then maps local Z onto the reference normal and moves the
' result to the reference point. ApplyMovement then swings or slides that built solid about the
' movement's reference line. Reading fills the fields but does not build Solids, so GenerateSolids
' must follow it.
Option Compare Text
Option Strict Off
Option Explicit On

Public Structure sGMPlank
    ''' <summary>
    ''' Shows the midplane of the Solid.
    ''' </summary>
    Dim MidPlane As sGMAreas
    ''' <summary>
    ''' Thickness is measured across the MidPlane
    ''' </summary>
    Dim Thickness As Double
    ''' <summary>
    ''' Uses the same name as the material already defined in the geometry model
    ''' </summary>
    Dim Material As String

    ''' <summary>
    ''' Filled from the Translation or Position, Rotation and Normal tags inside MidPlane; Point and
    ''' Normal place the generated solid.
    ''' </summary>
    Dim RefPoint As sOriginPoint
    ''' <summary>
    ''' Solids shows the 3D Volume of the plank.
    ''' </summary>
    Dim Solids As sGMSolids
    Dim Movement As sMovement
    Dim Tag As String
    Public Function Duplicate() As sGMPlank
        Duplicate = Me
        Duplicate.MidPlane = MidPlane.Duplicate
    End Function

    ''' <summary>
    ''' All faces go into the single solid at index 1; the result is stored in Solids, replacing
    ''' whatever was there before.
    ''' </summary>
    Public Function GenerateSolids() As Object
        Solids = New sGMSolids(0)

        Dim SolidCount As Integer
        SolidCount = 1

        Solids = New sGMSolids(SolidCount)

        Solids.Solids(1) = New sGMSolid(0)

        ' Generate the Top and Bottom Side of the Solid from the Middle Plane points
        Dim A1 As sGMAreas
        Dim A2 As sGMAreas

        A1 = MidPlane.Duplicate
        ' With Thickness 10 this copy sits at Z = +5, and the bottom copy built next sits at Z =
        ' -5.
        A1.Move(0.0#, 0.0#, Thickness / 2)
        Solids.Solids(1).Faces.AddAreas(A1.Duplicate.Areas)

        A1 = MidPlane.Duplicate
        A1.Move(0.0#, 0.0#, -Thickness / 2)
        Solids.Solids(1).Faces.AddAreas(A1.Duplicate.Areas)

        ' Generate the side faces across the thickness from the edges of the Middle Plane
        Dim L As sGMLines
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Object
        Dim y2 As Object

        Dim H As Double
        Dim A As Integer, N As Integer, i As Integer, j As Integer
        Dim TmpA As sGMAreas
        N = MidPlane.Count
        ' Side faces are placed at Z = -H and +H regardless of the edge points' own Z, so they
        ' close against the top and bottom only when the mid plane lies at Z = 0 in local
        ' coordinates.
        H = Thickness / 2
        For i = 1 To N
            L = MidPlane.Areas(i).ToLines()
            A = L.Count
            TmpA = New sGMAreas(A)
            For j = 1 To A
                With L.Lines(j)
                    x1 = .Pt1.Model.X
                    y1 = .Pt1.Model.Y
                    x2 = .Pt2.Model.X
                    y2 = .Pt2.Model.Y

                    ' Each edge from Pt1 to Pt2 becomes a quad spanning both heights; with H = 5
                    ' the edge (0,0)-(100,0) gives (0,0,-5), (100,0,-5), (100,0,5), (0,0,5).
                    TmpA.Areas(j) = New sGMArea(4)
                    With TmpA.Areas(j)
                        .Points(1) = New sGMPoint(x1, y1, -H, "")
                        .Points(2) = New sGMPoint(x2, y2, -H, "")
                        .Points(3) = New sGMPoint(x2, y2, H, "")
                        .Points(4) = New sGMPoint(x1, y1, H, "")
                    End With
                End With
            Next j
            Solids.Solids(1).Faces.AddAreas(TmpA.Duplicate.Areas)
        Next i

        ' Orient the solid along the reference normal and move it to the reference point.
        Dim M As sMatrix
        M = GetMatrixForGlobalZToVector(RefPoint.Normal.ToVector3)
        Solids.TransformByMatrix(M)
        Solids.Move(RefPoint.Point.X, RefPoint.Point.Y, RefPoint.Point.Z)
    End Function
    ''' <summary>
    ''' Works on the current Solids rather than a rest pose, so each call adds to the earlier
    ''' movement; run GenerateSolids first to start again from the placed solid. inVal is stored as
    ''' RelCurrVal, MoveType is matched case-insensitively under Option Compare Text, and any other
    ''' MoveType leaves the solid unchanged.
    ''' </summary>
    Public Function ApplyMovement(ByVal inVal As Double) As Object
        Dim A As Double
        Dim Dx As Double
        Dim Dy As Double
        Dim V As sVector3
        Dim M As New sMatrix
        Select Case Movement.MoveType
            Case "Swing"
                Movement.RelCurrVal = inVal
                ' The angle in degrees is the negative of the absolute value in the MinVal to
                ' MaxVal range; with MinVal 0, MaxVal 90 and inVal 0.5 it is -45, so the cosine
                ' and sine passed on are about 0.7071 and -0.7071.
                A = -Movement.CurrValAbsolute
                V = Movement.RefLine.GetDirectionVector
                ' The reference line's first point is shifted to the origin; unless the IsEqual
                ' tests on the direction's X and Y both pass, the solid goes through
                ' GetMatrixForVectorToGlobalZ before the turn about Z and
                ' GetMatrixForGlobalZToVector after it, and the shift is undone last.
                Solids.Move(-Movement.RefLine.Pt1.Model.X, -Movement.RefLine.Pt1.Model.Y, -Movement.RefLine.Pt1.Model.Z)
                If cApp.IsEqual((V.X), (0.001)) And cApp.IsEqual((V.Y), (0.001)) Then
                    'No Transformation or rotation is necessary
                Else
                    M = GetMatrixForVectorToGlobalZ(V)
                    Solids.TransformByMatrix(M)
                End If
                Dx = System.Math.Cos(cApp.DegToRadDouble(A))
                Dy = System.Math.Sin(cApp.DegToRadDouble(A))
                Solids.RotateAboutZ(Dx, Dy)
                If cApp.IsEqual((V.X), (0.001)) And cApp.IsEqual((V.Y), (0.001)) Then
                    'No Transformation or rotation is necessary
                Else
                    M = GetMatrixForGlobalZToVector(V)
                    Solids.TransformByMatrix(M)
                End If

                Solids.Move(Movement.RefLine.Pt1.Model.X, Movement.RefLine.Pt1.Model.Y, Movement.RefLine.Pt1.Model.Z)
            Case "Slide"
                Movement.RelCurrVal = inVal
                ' The slide distance is the relative value itself, not CurrValAbsolute, so inVal
                ' 2.5 shifts by 2.5 units.
                Dy = Movement.RelCurrVal
                V = Movement.RefLine.GetDirectionVector
                Solids.Move(-Movement.RefLine.Pt1.Model.X, -Movement.RefLine.Pt1.Model.Y, -Movement.RefLine.Pt1.Model.Z)
                If cApp.IsEqual((V.X), (0.001)) And cApp.IsEqual((V.Y), (0.001)) Then
                    'No Transformation or rotation is necessary
                Else
                    M = GetMatrixForVectorToGlobalZ(V)
                    Solids.TransformByMatrix(M)
                End If
                ' The offset is applied along Y in the aligned frame, between the same align and
                ' restore steps used for a swing.
                Solids.Move(0.0#, Dy, 0.0#)
                If cApp.IsEqual((V.X), (0.001)) And cApp.IsEqual((V.Y), (0.001)) Then
                    'No Transformation or rotation is necessary
                Else
                    M = GetMatrixForGlobalZToVector(V)
                    Solids.TransformByMatrix(M)
                End If
                Solids.Move(Movement.RefLine.Pt1.Model.X, Movement.RefLine.Pt1.Model.Y, Movement.RefLine.Pt1.Model.Z)
        End Select
    End Function
    '**********************************************************************************
    '******************** Input/Output Functions *******************************************
    '**********************************************************************************
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim TagText As String

        ' Tags may arrive in any order; the loop ends at /Plank, at inEndTag or at end of file,
        ' and unknown tags are skipped.
        Do While inFile.EOF = False
            inFile.ReadNextLine()
            TagText = inFile.TagText
            Select Case TagText
                Case "MidPlane"
                    ReadMidPlaneFromXML(inFile, "/MidPLane")
                Case "Movement"
                    Movement.ReadFromXML(inFile, "/Movement")
                Case "Thickness"
                    Thickness = inFile.ValDouble
                Case "Material"
                    Material = inFile.ValString
                Case "/Plank", inEndTag
                    Exit Do
            End Select
        Loop
    End Function
    Public Function ReadMidPlaneFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim TagText As String
        Do While inFile.EOF = False
            inFile.ReadNextLine()
            TagText = inFile.TagText
            Select Case TagText
                Case "Polygon"
                    MidPlane = ReadPolygonFromXML(inFile, "/Polygon")
                ' Position and Translation both set the location; WriteMidPlaneToXML emits
                ' Translation.
                Case "Position", "Translation"
                    RefPoint.Point = New sPoint3D(inFile.AttributesDouble)
                Case "Rotation"
                    RefPoint.Rot = New sPoint3D(inFile.AttributesDouble)
                Case "Normal"
                    RefPoint.Normal = New sPoint3D(inFile.AttributesDouble)
                Case "/MidPlane", inEndTag
                    Exit Do
            End Select
        Loop
    End Function
    ''' <summary>
    ''' Emits MidPlane, Thickness, Material and Movement inside a Plank node, which ReadFromXML
    ''' accepts back; Solids is not written.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        With inFile
            .WriteNodeStart("Plank", inTabs)
            WriteMidPlaneToXML(inFile, inTabs + 1)
            .WriteValueLine("Thickness", Thickness, inTabs + 1)
            .WriteValueLine("Material", Material, inTabs + 1)
            Movement.WriteToXML(inFile, inTabs + 1)
            .WriteNodeEnd("Plank", inTabs)
        End With
    End Function
    Public Function WriteMidPlaneToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        With inFile
            .WriteNodeStart("MidPlane", inTabs)
            WritePolygonToXML(MidPlane, "Polygon", inFile, inTabs + 1)
            inFile.WriteAttributeLine("Translation", inTabs + 1, New String() {"X", RefPoint.Point.X.ToString, "Y", RefPoint.Point.Y.ToString, "Z", RefPoint.Point.Z.ToString})
            inFile.WriteAttributeLine("Rotation", inTabs + 1, New String() {"X", RefPoint.Rot.X.ToString, "Y", RefPoint.Rot.Y.ToString, "Z", RefPoint.Rot.Z.ToString})
            inFile.WriteAttributeLine("Normal", inTabs + 1, New String() {"X", RefPoint.Normal.X.ToString, "Y", RefPoint.Normal.Y.ToString, "Z", RefPoint.Normal.Z.ToString})
            .WriteNodeEnd("MidPlane", inTabs)
        End With
    End Function

End Structure
