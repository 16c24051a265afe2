''' <summary>
''' Defines the geometry value types used by the drawing code: 3D points and lines, line lists,
''' origin points, 3D bounding boxes and their list, page grid settings and selectable items. Lists
''' use a one-based layout with index 0 unused, so Count is the array's upper bound. The
''' Double-array constructors read their values starting at index 1. Several of these types write
''' themselves to cXMLFile as attribute lines or small nodes. Point and bounds comparisons use
''' cApp's tolerances instead of exact equality.
''' </summary>
Public Structure sPoint3D
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public W As Double		'work vlaue for temp variable Sx ETC
    Public Sub New(inX As Double, inY As Double, inZ As Double)
        X = inX
        Y = inY
        Z = inZ
    End Sub
    ''' <summary>
    ''' Reads up to three values starting at index 1 and ignores index 0. Missing values leave the
    ''' coordinate at 0, so an array with upper bound 2 sets X and Y and leaves Z at 0.
    ''' </summary>
    Public Sub New(inVars As Double())
        Dim nx As Double = inVars.GetUpperBound(0)
        If nx > 0 Then X = inVars(1)
        If nx > 1 Then Y = inVars(2)
        If nx > 2 Then Z = inVars(3)
    End Sub
    Public Function ToVector3() As sVector3
        ' Each coordinate is narrowed to Single, which keeps only about seven significant digits.
        ToVector3 = New sVector3(CSng(X), CSng(Y), CSng(Z))
    End Function
    Public Function ToPoint2D() As sPoint2D
        ToPoint2D = New sPoint2D(X, Y)
    End Function
    ''' <summary>
    ''' Z is taken from the 2D point's W field, not from a Z coordinate.
    ''' </summary>
    Public Sub FromPoint2D(inPt As sPoint2D)
        X = inPt.X
        Y = inPt.Y
        Z = inPt.W
    End Sub
    Public Sub Move(inDx As Double, inDy As Double, inDz As Double)
        X += inDx
        Y += inDy
        Z += inDz
    End Sub
    ''' <summary>
    ''' Takes a cosine and sine that are already computed, so one pair can be reused for many
    ''' points. It uses the same formula as the angle overload below.
    ''' </summary>
    Public Sub RotateAboutZ(CX As Double, CY As Double)
        Dim XX, YY As Double
        XX = X
        YY = Y
        X = XX * CX + YY * CY
        Y = -XX * CY + YY * CX
    End Sub
    ''' <summary>
    ''' The test is inclusive, so points exactly the point-merge tolerance apart still count as the
    ''' same point.
    ''' </summary>
    Public Function CheckOnPoint(inPt As sPoint3D) As Boolean
        CheckOnPoint = False
        If DistanceFromPoint(inPt) <= cApp.Tol.PointMerge Then
            CheckOnPoint = True
        End If
    End Function
    Public Function DistanceFromPoint(inPt As sPoint3D) As Double
        DistanceFromPoint = Math.Sqrt((X - inPt.X) ^ 2 + (Y - inPt.Y) ^ 2 + (Z - inPt.Z) ^ 2)
    End Function
    Public Sub RotateAboutZ(Angle As Double) 'VELVIVAN: trig named after opposite because of LH/RH rule
        ' The angle is in degrees. These signs turn the point clockwise in a right-handed XY view:
        ' at 90 degrees CA is 0 and SA is 1, so (1, 0) becomes (0, -1). Z and W are not changed.
        Dim CA As Double = Math.Cos((cApp.DegToRadDouble(Angle)))
        Dim SA As Double = Math.Sin((cApp.DegToRadDouble(Angle)))
        Dim XX, YY As Double
        XX = X
        YY = Y
        X = XX * CA + YY * SA
        Y = -XX * SA + YY * CA
    End Sub
    Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) As Boolean
        ' Coordinates are formatted with ToString here, while sLine3D and sBounds3D format theirs
        ' through cApp.DblToStr.
        inFile.WriteAttributeLine("Point3D", inTabs, New String() {"X", X.ToString, "Y", Y.ToString, "Z", Z.ToString})
    End Function
    Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer, inTag As String) As Boolean
        inFile.WriteAttributeLine(inTag, inTabs, New String() {"X", X.ToString, "Y", Y.ToString, "Z", Z.ToString})
    End Function

End Structure
Public Structure sLine3D	'Constructor: require 2 points to make line
    'type:	"DP	",	: detailer object
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Sub New(inX1 As Double, inY1 As Double, inZ1 As Double, inX2 As Double, inY2 As Double, inZ2 As Double)
        Pt1 = New sPoint3D(inX1, inY1, inZ1)
        Pt2 = New sPoint3D(inX2, inY2, inZ2)
    End Sub
    Public Sub New(inLine As sLine2D)
        ' Both ends are placed at Z 0.
        Pt1 = New sPoint3D(inLine.Pt1.X, inLine.Pt1.Y, 0.0)
        Pt2 = New sPoint3D(inLine.Pt2.X, inLine.Pt2.Y, 0)
    End Sub
    Public Sub New(inVars As Double())
        ' Values 1 to 3 fill Pt1 and values 4 to 6 fill Pt2. Index 0 is ignored, and missing
        ' values stay 0.
        Dim nx As Double = inVars.GetUpperBound(0)
        If nx > 0 Then Pt1.X = inVars(1)
        If nx > 1 Then Pt1.Y = inVars(2)
        If nx > 2 Then Pt1.Z = inVars(3)
        If nx > 3 Then Pt2.X = inVars(4)
        If nx > 4 Then Pt2.Y = inVars(5)
        If nx > 5 Then Pt2.Z = inVars(6)
    End Sub
    Public Function Length() As Double
        Length = Math.Sqrt((Pt2.X - Pt1.X) ^ 2 + (Pt2.Y - Pt1.Y) ^ 2 + (Pt2.Z - Pt1.Z) ^ 2)
    End Function
    Public Function ToLine2D() As sLine2D
        ToLine2D = New sLine2D(Pt1.ToPoint2D, Pt2.ToPoint2D)
        ' LevelZ is the mean of the two end heights, so Z values of 2 and 6 give a level of 4.
        ToLine2D.LevelZ = (Pt1.Z + Pt2.Z) / 2
    End Function
    Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer, inTag As String) As Boolean
        inFile.WriteAttributeLine(inTag, inTabs, New String() {"X1", cApp.DblToStr(Pt1.X), "Y1", cApp.DblToStr(Pt1.Y), "Z1", cApp.DblToStr(Pt1.Z), "X2", cApp.DblToStr(Pt2.X), "Y2", cApp.DblToStr(Pt2.Y), "Z2", cApp.DblToStr(Pt2.Z)})
    End Function
End Structure
''' <summary>
''' Uses the same one-based layout as the other lists: slot 0 is unused and Count is the upper
''' bound.
''' </summary>
Public Structure sLines3D
    Public Lines() As sLine3D
    Public XMLTag As String
    Public Sub New(inCount As Integer)
        ReDim Lines(inCount)
    End Sub
    Public Function Count() As Integer
        If Not Lines Is Nothing Then
            Count = Lines.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    Default Public Property Item(ByVal Index As Integer) As sLine3D
        Get
            If Index > 0 And Index <= Count() Then
                Item = Lines(Index)
            Else
                Item = Nothing
            End If
        End Get
        Set(value As sLine3D)
            If Index > 0 And Index <= Count() Then
                Lines(Index) = value
            Else
                ' Index 0 writes the spare slot, a larger index grows the array to that bound with
                ' empty lines in any gap, and negative indexes are ignored.
                If Index >= 0 Then
                    ReDim Preserve Lines(Index)
                    Lines(Index) = value
                End If
            End If
        End Set
    End Property
    Public Sub Add(inLins As sLines3D)
        Dim pc As Integer = inLins.Count
        Dim nx As Integer = Count()
        ReDim Preserve Lines(nx + pc)
        For i As Integer = 1 To pc
            Lines(nx + i) = inLins(i)
        Next
    End Sub
    Public Sub Add(inLin As sLine3D)
        Dim nx As Integer = Count()
        ReDim Preserve Lines(nx + 1)
        Lines(nx + 1) = inLin
    End Sub
End Structure
Public Structure sOriginPoint 'used for allignment of INSTANCES
    Public Point As sPoint3D
    Public Rot As sPoint3D
    Public Normal As sPoint3D
    Public Scale As sPoint3D
    Public UseNormal As Boolean
    ''' <summary>
    ''' The argument is ignored. Only Scale is set, to 1 on each axis; Normal stays zero and
    ''' UseNormal stays False.
    ''' </summary>
    Public Sub New(inDef As Double)
        Point.X = 0 : Point.Y = 0 : Point.Z = 0
        Rot.X = 0 : Rot.Y = 0 : Rot.Z = 0
        Scale.X = 1 : Scale.Y = 1 : Scale.Z = 1
    End Sub
    Public Sub New(inX As Double, inY As Double, inZ As Double, inRX As Double, inRY As Double, inRZ As Double)
        Point.X = inX : Point.Y = inY : Point.Z = inZ
        Rot.X = inRX : Rot.Y = inRY : Rot.Z = inRZ
        Scale.X = 1 : Scale.Y = 1 : Scale.Z = 1
    End Sub
    Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) As Boolean
        ' Writes one node with four child lines: translation, rotation, normal and scale.
        ' UseNormal is not written.
        inFile.WriteNodeStart("OriginPoint", inTabs)
        inFile.WriteAttributeLine("Translation", inTabs + 1, New String() {"X", Point.X.ToString, "Y", Point.Y.ToString, "Z", Point.Z.ToString})
        inFile.WriteAttributeLine("Rotation", inTabs + 1, New String() {"X", Rot.X.ToString, "Y", Rot.Y.ToString, "Z", Rot.Z.ToString})
        inFile.WriteAttributeLine("Normal", inTabs + 1, New String() {"X", Normal.X.ToString, "Y", Normal.Y.ToString, "Z", Normal.Z.ToString})
        inFile.WriteAttributeLine("Scale", inTabs + 1, New String() {"X", Scale.X.ToString, "Y", Scale.Y.ToString, "Z", Scale.Z.ToString})
        inFile.WriteNodeEnd("OriginPoint", inTabs)
    End Function
End Structure
Public Structure sBounds3D	'cPartDef.Size
    Implements IComparable
    Public MinX, MinY, MinZ As Double
    Public MaxX, MaxY, MaxZ As Double
    Public WidthX, WidthY, HeightZ As Double	'used for "Absolute" transforms
    ''' <summary>
    ''' Creates an inverted box: each Min holds the largest Single value and each Max holds its
    ''' negative, so any real coordinate lies below every Min and above every Max. Widths start at
    ''' 0.
    ''' </summary>
    Public Sub New(inDummy As Double)
        'cant have parameterless constructor at some version of vb
        MinX = 3.4028234663852886E+38 : MinY = 3.4028234663852886E+38 : MinZ = 3.4028234663852886E+38
        MaxX = -3.4028234663852886E+38 : MaxY = -3.4028234663852886E+38 : MaxZ = -3.4028234663852886E+38
        WidthX = 0 : WidthY = 0 : HeightZ = 0
    End Sub
    ''' <summary>
    ''' Stores the corners as given, without ordering them. ComputeSize uses absolute differences,
    ''' so the widths come out positive even if the corners are swapped.
    ''' </summary>
    Public Sub New(inX1 As Double, inY1 As Double, inZ1 As Double, inX2 As Double, inY2 As Double, inZ2 As Double)
        MinX = inX1
        MinY = inY1
        MinZ = inZ1
        MaxX = inX2
        MaxY = inY2
        MaxZ = inZ2
        ComputeSize()
    End Sub
    ''' <summary>
    ''' Unlike the six-argument constructor, this one does not call ComputeSize, so the width fields
    ''' stay 0 until it is called.
    ''' </summary>
    Public Sub New(inVars As Double())
        Dim nx As Double = inVars.GetUpperBound(0)
        If nx > 0 Then MinX = inVars(1)
        If nx > 1 Then MinY = inVars(2)
        If nx > 2 Then MinZ = inVars(3)
        If nx > 3 Then MaxX = inVars(4)
        If nx > 4 Then MaxY = inVars(5)
        If nx > 5 Then MaxZ = inVars(6)
    End Sub
    Public Function MidX() As Double
        MidX = (MaxX + MinX) / 2
    End Function
    Public Function MidY() As Double
        MidY = (MaxY + MinY) / 2
    End Function
    Public Function MidZ() As Double
        MidZ = (MaxZ + MinZ) / 2
    End Function

    Public Sub ComputeSize()
        WidthX = Math.Abs(MaxX - MinX)
        WidthY = Math.Abs(MaxY - MinY)
        HeightZ = Math.Abs(MaxZ - MinZ)
    End Sub
    ''' <summary>
    ''' Absolute mode moves each face outward by the amount given, so inDx 1 turns a box 10 wide
    ''' into one 12 wide. Relative mode multiplies the amount by the current width, so inDx 0.1 on
    ''' that box also adds 1 per side. Negative amounts shrink the box. Widths are recomputed at the
    ''' end in both modes.
    ''' </summary>
    Public Sub ExpandShrink(inDx As Double, inDy As Double, inDz As Double, Optional Absolute As Boolean = True)
        If Absolute Then
            MinX -= inDx
            MaxX += inDx
            MinY -= inDy
            MaxY += inDy
            MinZ -= inDz
            MaxZ += inDz
        Else
            ComputeSize()
            MinX -= inDx * WidthX
            MaxX += inDx * WidthX
            MinY -= inDy * WidthY
            MaxY += inDy * WidthY
            MinZ -= inDz * HeightZ
            MaxZ += inDz * HeightZ
        End If
        ComputeSize()
    End Sub
    ''' <summary>
    ''' Copies only the X and Y extents; Z is dropped.
    ''' </summary>
    Public Function ToBounds2D() As sBounds2D
        ToBounds2D.MinX = MinX
        ToBounds2D.MaxX = MaxX
        ToBounds2D.MinY = MinY
        ToBounds2D.MaxY = MaxY
    End Function
    Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer, inTag As String) As Boolean
        inFile.WriteAttributeLine(inTag, inTabs, New String() {"MinX", cApp.DblToStr(MinX), "MinY", cApp.DblToStr(MinY), "MinZ", cApp.DblToStr(MinZ), "MaxX", cApp.DblToStr(MaxX), "MaxY", cApp.DblToStr(MaxY), "MaxZ", cApp.DblToStr(MaxZ)})
    End Function
    ''' <summary>
    ''' This does not give an ordering. It returns ExactMatch when all six limits are equal within
    ''' cApp.IsEqual, and None otherwise. It also returns None when obj is not an sBounds3D and the
    ''' cast throws.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Dim iRes As ObjectCompareResults = ObjectCompareResults.None
        Try
            Dim cBnd As sBounds3D = CType(obj, sBounds3D)
            Dim t As sTolerances = cApp.Tol
            If cApp.IsEqual(MinX, cBnd.MinX) AndAlso
                    cApp.IsEqual(MaxX, cBnd.MaxX) AndAlso
                    cApp.IsEqual(MinY, cBnd.MinY) AndAlso
                    cApp.IsEqual(MaxY, cBnd.MaxY) AndAlso
                    cApp.IsEqual(MinZ, cBnd.MinZ) AndAlso
                    cApp.IsEqual(MaxZ, cBnd.MaxZ) Then
                iRes = ObjectCompareResults.ExactMatch
            End If
        Catch ex As Exception
            'passed an object of the wrong type
        End Try
        Return iRes
    End Function
End Structure
Public Structure sBounds3DList 'cXModify.GetJKObjectBounds
    Dim IDName As String
    Dim Items() As sBounds3D
    Public Function Count() As Integer
        If Not Items Is Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    ''' <summary>
    ''' Appends at the upper bound plus one, so the first item goes to index 1.
    ''' </summary>
    Public Sub Add(inItem As sBounds3D)
        Dim nx As Integer = Count()
        ReDim Preserve Items(nx + 1)
        Items(nx + 1) = inItem
    End Sub
End Structure
Public Structure sPageSetup
    Public Width As Double
    Public Height As Double
    Public GridX As Double
    Public GridY As Double
    Public GridNX As Integer
    Public GridNY As Integer
    ''' <summary>
    ''' Grid spacing and grid counts stay at 0.
    ''' </summary>
    Public Sub New(inW As Double, inH As Double)
        Width = inW
        Height = inH
    End Sub
    Public Sub New(inW As Double, inH As Double, inDx As Double, inDy As Double, inNx As Integer, inNy As Integer)
        Width = inW
        Height = inH
        GridX = inDx
        GridY = inDy
        GridNX = inNx
        GridNY = inNy
    End Sub
End Structure
Public Structure sSelectableItem
    Dim Value As String
    Dim Tag As String
    Dim Selected As Boolean
    ''' <summary>
    ''' Tag is not set here, so it stays Nothing.
    ''' </summary>
    Public Sub New(inVal As String, inSelected As Boolean)
        Value = inVal
        Selected = inSelected
    End Sub
    Public Sub New(inVal As String, inSelected As Boolean, inTag As String)
        Value = inVal
        Selected = inSelected
        Tag = inTag
    End Sub
End Structure
