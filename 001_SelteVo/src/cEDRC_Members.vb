' Holds reinforced-concrete slab outlines, beams, point rebars and column design points read from
' an XML model file, plus the lists that gather them. Each list keeps items in slots 1 to the
' array's upper bound and leaves slot 0 unused, so its Count is that upper bound. Each ReadFromXML
' reads lines from the shared cXMLFile until its end tag. Nested elements go to the child's
' ReadFromXML with the current element's closing tag, so the reader position passes down and back
' up. sEDBeamsRC then groups loaded beams by story into continuous beams, or finds those lying on
' a polyline. Option Compare Text makes every tag match in Select Case case-insensitive.
Option Compare Text

Imports System
Imports Microsoft.VisualBasic

''' <summary>
''' One slab read from XML; its story and model IDs come from the embedded AreaObj, and the
''' conversions below take outline and thickness from AreaObj, not from the Thickness or OffsetZ
''' fields.
''' </summary>
Public Structure sEDSlabOutline

    Dim ModelID As Integer
    Dim IDName As String
    Dim SlabType As String
    Dim ZOffset As Double
    Dim StoryID As Integer
    Dim Tag As String
    Dim SectionID As String
    Dim Thickness As Double
    Dim OffsetZ As Double
    Dim SectionType As RALDARENSlabSectionTypes
    Dim MatProps As sMatPropRC

    Dim AreaObj As sEDAreaObj

    Dim XMLTag As String

    ''' <summary>
    ''' Assigning Me returns a field-by-field copy of the structure; objects held by reference-type
    ''' fields are shared with the original, not cloned.
    ''' </summary>
    Public Function Duplicate() As sEDSlabOutline
        Duplicate = Me
    End Function

    ''' <summary>
    ''' ModelID becomes its decimal string and the mid-plane is flattened to a 2D polygon in model
    ''' coordinates; thickness is AreaObj.Thickness, so the structure's own Thickness field plays no
    ''' part.
    ''' </summary>
    Public Function ToSDSlabOutLine() As sSDSlabOutline
        Dim OutLn As sSDSlabOutline

        OutLn.ModelID = ModelID.ToString()
        OutLn.MidPlane = AreaObj.MidPlane.ToPolygon2D(CoordinateTypes.Model)
        OutLn.Thickness = AreaObj.Thickness

        Return OutLn
    End Function

    ''' <summary>
    ''' Same ID and flattened mid-plane as ToSDSlabOutLine, packed into an opening outline that
    ''' carries no thickness here.
    ''' </summary>
    Public Function ToSDOpeningOutLine() As sSDOpeningOutline
        Dim OutLn As sSDOpeningOutline

        OutLn.ModelID = ModelID.ToString
        OutLn.MidPlane = AreaObj.MidPlane.ToPolygon2D(CoordinateTypes.Model)

        Return OutLn
    End Function

    ''' <summary>
    ''' The whole slab element is handed to AreaObj, which reads up to the current tag's closing
    ''' tag; StoryID and ModelID are then copied from what it parsed.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        AreaObj.ReadFromXML(inFile, inFile.TagTextEnd)
        Dim Bounds As sBounds3D = New sBounds3D(0)
        AreaObj.MidPlane.UpdateBounds3D(Bounds, CoordinateTypes.Model)
        StoryID = AreaObj.StoryID
        ModelID = AreaObj.ModelID
    End Function

    ''' <summary>
    ''' The bounds are passed by reference, so a caller can widen one box over many slabs.
    ''' </summary>
    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D)
        Call AreaObj.MidPlane.UpdateBounds3D(inBound, CoordinateTypes.Model)
    End Sub
End Structure


''' <summary>
''' ObjXMLTag names the element each slab is stored under in the file.
''' </summary>
Public Structure sEDSlabOutlines
    Dim IDName As String
    Dim Items() As sEDSlabOutline
    Dim ObjXMLTag As String

    Public Sub New(ByVal inObjXMLTag As String)
        ObjXMLTag = inObjXMLTag
    End Sub

    ''' <summary>
    ''' Returns the upper bound, not the length: slot 0 plus three slabs gives upper bound 3 and
    ''' Count 3; an unallocated array gives 0.
    ''' </summary>
    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function

    ''' <summary>
    ''' Indices 0 to Count are accepted; anything else reads as an empty slab, and writes to it are
    ''' dropped silently.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sEDSlabOutline
        Get
            If Index >= 0 AndAlso Index <= Me.Count() Then
                Return Items(Index)
            Else
                Return New sEDSlabOutline
            End If
        End Get
        Set(ByVal value As sEDSlabOutline)
            If Index >= 0 AndAlso Index <= Me.Count() Then
                Items(Index) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Grows the array by one slot: from Nothing, Count is 0, so the array gets upper bound 1 and
    ''' the slab lands in slot 1.
    ''' </summary>
    Public Sub Add(ByVal inObj As sEDSlabOutline)
        Dim iLast As Integer
        iLast = Me.Count() + 1
        ReDim Preserve Items(iLast)
        Items(iLast) = inObj
    End Sub

    ''' <summary>
    ''' Appends slots 1 to inObjs.Count after the current last slot. For example, 3 items plus 2
    ''' gives upper bound 5, with the new ones in slots 4 and 5.
    ''' </summary>
    Public Sub Add(ByVal inObjs As sEDSlabOutlines)

        Dim iAdd, NewLast, iLast As Integer

        iAdd = inObjs.Count()
        iLast = Me.Count()
        NewLast = iLast + iAdd
        ReDim Preserve Items(NewLast)

        For i As Integer = 1 To iAdd
            Items(iLast + i) = inObjs.Item(i)
        Next
    End Sub

    ''' <summary>
    ''' Replaces any existing items with a fresh array of upper bound 10 and grows it by 10 when a
    ''' new slab passes the bound. On the end tag it trims the array, so the upper bound equals the
    ''' slab count.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim StrVal As String
        Dim iFrames As Integer
        Dim NewUpper As Integer
        Dim GrowBy As Integer

        GrowBy = 10
        ReDim Items(GrowBy)
        iFrames = 0

        ' With no tag given, the default element name is used, so the case below then tests the
        ' same name twice.
        If ObjXMLTag = "" Then
            ObjXMLTag = "EDSlabObject"
        End If

        While inFile.EOF = False
            inFile.ReadNextLine()
            StrVal = inFile.TagText
            Select Case StrVal
                ' Each slab element reads itself up to its own closing tag before the loop
                ' resumes; other tags are skipped.
                Case "EDSlabObject", ObjXMLTag
                    iFrames = iFrames + 1
                    If iFrames > Items.GetUpperBound(0) Then
                        ReDim Preserve Items(iFrames + GrowBy)
                    End If
                    Items(iFrames).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    NewUpper = iFrames
                    ReDim Preserve Items(NewUpper)
                    Exit While
            End Select
        End While

    End Function

End Structure

''' <summary>
''' One RC beam: a centre line from Pt1 and Pt2, end offsets, and nested section, design-point and
''' material blocks.
''' </summary>
Public Structure sEDBeamRC

    Dim ModelID As Integer
    Dim IDName As String
    Dim Caption As String
    Dim StoryID As Integer
    Dim CLine As sLine3D
    Dim XSection As sSDBeamXS
    Dim DsnPts As sSDBeamDesignPoints
    Dim MatProps As sMatPropRC

    Dim OffsetZ As Double
    Dim Offset1 As Double
    Dim Offset2 As Double

    ''' <summary>
    ''' Reads child tags until inEndTag; either ModelID or ObjectID fills ModelID, and unrecognised
    ''' tags are ignored.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim StrVal As String

        While inFile.EOF = False
            inFile.ReadNextLine()
            StrVal = inFile.TagText
            Select Case StrVal
                Case "ModelID", "ObjectID"
                    ModelID = inFile.ValInteger
                Case "IDName"
                    IDName = inFile.ValString
                Case "Caption"
                    Caption = inFile.ValString
                Case "StoryID"
                    StoryID = inFile.ValInteger
                Case "Pt1"
                    ' Coordinates come from the element's attributes, split on commas and passed
                    ' to sPoint3D.
                    CLine.Pt1 = New sPoint3D(inFile.AttributesDouble(","))
                Case "Pt2"
                    CLine.Pt2 = New sPoint3D(inFile.AttributesDouble(","))
                Case "Offset1"
                    Offset1 = inFile.ValDouble
                Case "Offset2"
                    Offset2 = inFile.ValDouble

                Case "OffsetZ"
                    OffsetZ = inFile.ValDouble

                ' Nested blocks read themselves to their own closing tag, so the next line read
                ' here is back at this beam's level.
                Case "EDFrameXS"
                    XSection.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "SDBeamDesignPoints"

                    DsnPts.ReadFromXML(inFile, inFile.TagTextEnd)

                Case "RCMaterialProps"
                    MatProps.ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    Exit While
            End Select
        End While

    End Function

End Structure

Public Structure sEDBeamsRC

    Dim Items() As sEDBeamRC

    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function

    Default Public Property Item(ByVal Index As Integer) As sEDBeamRC
        Get
            If Index >= 0 AndAlso Index <= Me.Count() Then
                Return Items(Index)
            Else
                Return New sEDBeamRC
            End If
        End Get
        Set(ByVal value As sEDBeamRC)
            If Index >= 0 AndAlso Index <= Me.Count() Then
                Items(Index) = value
            End If
        End Set
    End Property

    Public Sub Add(ByVal inObj As sEDBeamRC)
        Dim iLast As Integer
        iLast = Me.Count() + 1
        ReDim Preserve Items(iLast)
        Items(iLast) = inObj
    End Sub

    Public Sub Add(ByVal inObjs As sEDBeamsRC)

        Dim iAdd, NewLast, iLast As Integer

        iAdd = inObjs.Count()
        iLast = Me.Count()
        NewLast = iLast + iAdd
        ReDim Preserve Items(NewLast)

        For i As Integer = 1 To iAdd
            Items(iLast + i) = inObjs.Item(i)
        Next
    End Sub

    ''' <summary>
    ''' Groups beams by StoryID in first-seen order and builds a 2D beam set per story for
    ''' GetContinuousBeams. Each result is tagged with its story and appended. For example, beams 1
    ''' to 3 on stories 2, 1 and 2 give story 2 with beams 1 and 3, then story 1 with beam 2.
    ''' </summary>
    Public Function GenerateContBeams() As sSDRCContBeams

        Dim newObj As sSDRCContBeams

        Dim storyList() As sEDStoryList
        Dim storyCount As Integer
        storyCount = 0

        ' storyList is 1-based too; slot 0 stays empty and storyCount is its upper bound.
        ReDim storyList(0)
        Dim StoryId As Integer
        Dim found As Boolean
        For i As Integer = 1 To Me.Count
            StoryId = Items(i).StoryID
            found = False
            ' Linear search over the stories seen so far; a new StoryID opens a new entry holding
            ' this beam's index.
            For j As Integer = 1 To storyCount
                If storyList(j).StoryID = StoryId Then
                    storyList(j).Add(i)
                    found = True
                    Exit For
                End If
            Next
            If found = False Then
                storyCount += 1
                ReDim Preserve storyList(storyCount)
                storyList(storyCount) = New sEDStoryList(StoryId)
                storyList(storyCount).Add(i)
            End If

        Next

        newObj = New sSDRCContBeams

        For I As Integer = 1 To storyCount
            Dim uppBound As Integer
            Dim newBeam As sSDRCBeams
            ' The story's list holds beam indices in slots 1 to its upper bound, so newBeam gets
            ' the same number of slots.
            uppBound = storyList(I).List.GetUpperBound(0)
            newBeam = New sSDRCBeams
            ReDim newBeam.Items(uppBound)
            Dim objID As Integer
            For j As Integer = 1 To uppBound
                objID = storyList(I).List(j)
                ' Load beam here
                Dim beam As sSDRCBeam
                beam = New sSDRCBeam
                beam.CLine = Items(objID).CLine.ToLine2D
                beam.XSection = Items(objID).XSection
                beam.DesignPts = Items(objID).DsnPts
                beam.MatProps = Items(objID).MatProps
                beam.OffsetI = Items(objID).Offset1
                beam.OffsetJ = Items(objID).Offset2
                ' Each design point's Dist is set from its X coordinate before continuity is
                ' worked out.
                For k As Integer = 1 To beam.DesignPts.Count()
                    beam.DesignPts.Items(k).Dist = beam.DesignPts.Item(k).X

                Next
                newBeam.Item(j) = beam
            Next
            Dim contBeams As sSDRCContBeams
            ' Continuous beams are formed within one story only; beams on different stories are
            ' never joined.
            contBeams = newBeam.GetContinuousBeams()
            For j As Integer = 1 To contBeams.Count
                contBeams.Items(j).StoryID = storyList(I).StoryID
            Next
            newObj.Add(contBeams)
        Next
        GenerateContBeams = newObj

    End Function

    ''' <summary>
    ''' Returns IDs of beams whose 2D centre line passes IsSameRayAsLine against any segment of
    ''' inPL, ordered by segment, then beam index. The array is 1-based, and a zero-length polyline
    ''' or no match gives upper bound 0. A beam matching several segments is listed once per
    ''' segment.
    ''' </summary>
    Public Function GetMembIDsAlongPolyline(ByVal inPL As sPolyLine2D) As sEDMemberID()
        Dim outMembIDs() As sEDMemberID
        Dim memberUpper As Integer

        memberUpper = 0
        ReDim outMembIDs(memberUpper)

        If inPL.Length > 0 Then
            ' Room for 100 IDs up front, grown by 100 more when full; memberUpper then counts the
            ' filled slots.
            memberUpper = 100
            ReDim outMembIDs(memberUpper)
            memberUpper = 0

            Dim nBms As Integer
            nBms = Me.Count()

            Dim il2 As sLines2D = inPL.GetLines
            For i As Integer = 1 To il2.Count

                For j As Integer = 1 To nBms

                    If (Items(j).CLine.ToLine2D.IsSameRayAsLine(il2.Item(i))) Then
                        memberUpper = memberUpper + 1
                        If memberUpper > outMembIDs.GetUpperBound(0) Then
                            ReDim Preserve outMembIDs(memberUpper + 100)
                        End If
                        ' The ID records the beam's index j in this list, not its ModelID, with
                        ' beam type, RC material and story.
                        outMembIDs(memberUpper) = New sEDMemberID(j, MemberTypes.Beam, DetMaterialTypes.RC, Items(j).StoryID)
                    End If

                Next

            Next

        End If
        ' Trims spare slots so the upper bound equals the number of matches.
        ReDim Preserve outMembIDs(memberUpper)
        GetMembIDsAlongPolyline = outMembIDs

    End Function

    ''' <summary>
    ''' Same grow-and-trim scheme as the slab list, but only EDBeamRC elements are taken.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim StrVal As String
        Dim iBeams As Integer
        Dim NewUpper As Integer
        Dim GrowBy As Integer

        GrowBy = 10
        ReDim Items(GrowBy)
        iBeams = 0

        While inFile.EOF = False
            inFile.ReadNextLine()
            StrVal = inFile.TagText
            Select Case StrVal
                Case "EDBeamRC"
                    iBeams = iBeams + 1
                    If iBeams > Items.GetUpperBound(0) Then
                        ReDim Preserve Items(iBeams + GrowBy)
                    End If
                    Items(iBeams).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    NewUpper = iBeams
                    ReDim Preserve Items(NewUpper)
                    Exit While
            End Select
        End While

    End Function

End Structure

''' <summary>
''' The constructor sets only the designation and 2D location; diameter, area, caption and tag keep
''' their defaults.
''' </summary>
Public Structure sEDPointRebar

    Dim Caption As String
    Dim Desig As String
    Dim Dia As Double
    Dim Area As Double
    Dim Location As sPoint2D
    Dim Tag As String

    Public Sub New(ByVal inDesig As String, ByVal inX As Double, ByVal inY As Double)
        Desig = inDesig
        Location = New sPoint2D(inX, inY)
    End Sub
End Structure

Public Structure sEDPointRebars

    Dim Rebars() As sEDPointRebar
    Dim Tag As String


    ''' <summary>
    ''' An unallocated array is created here with just slot 0, so Count has a side effect and later
    ''' access to slot 0 works.
    ''' </summary>
    Public Function Count() As Integer
        If Rebars IsNot Nothing Then
            Count = Rebars.GetUpperBound(0)
        Else
            ReDim Rebars(0)
            Count = 0
        End If
    End Function

    ''' <summary>
    ''' Array elements are variables, so calling Move on each stored Location shifts bars 1 to Count
    ''' in place.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        Dim n As Integer
        n = Me.Count()
        For i As Integer = 1 To n
            Rebars(i).Location.Move(inDx, inDy)
        Next

    End Sub

    ''' <summary>
    ''' Fills slots 1 to n of a new point set with the bar locations and sets Dia to 1 on each
    ''' point.
    ''' </summary>
    Public Function GetPoints() As sPoints2D
        Dim n As Integer
        Dim ptsOut As sPoints2D
        n = Me.Count()
        ptsOut = New sPoints2D(n)
        For i As Integer = 1 To n
            ptsOut.Points(i) = Rebars(i).Location
            ptsOut.Points(i).Dia = 1
        Next
        GetPoints = ptsOut
    End Function

    ''' <summary>
    ''' Unlike the other lists, the index is not range-checked, so an index outside the array raises
    ''' the array's exception instead of returning a default.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sEDPointRebar
        Get
            Return Rebars(Index)
        End Get
        Set(ByVal value As sEDPointRebar)
            Rebars(Index) = value
        End Set
    End Property

End Structure

''' <summary>
''' Only Dist and the three steel areas are read from XML; Location and Tag keep their defaults.
''' </summary>
Public Structure sEDRCColDesignPoint

    Dim Location As sGMPoint
    Dim Dist As Double
    Dim AstLong As Double
    Dim AstTrans2 As Double
    Dim AstTrans3 As Double
    Dim Tag As String

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim StrVal As String

        While inFile.EOF = False
            inFile.ReadNextLine()
            StrVal = inFile.TagText
            Select Case StrVal
                ' Empty and IDName tags are matched only so that they pass without effect.
                Case "", "IDName"

                Case "Dist"
                    Dist = inFile.ValDouble
                Case "AstLong"
                    AstLong = inFile.ValDouble
                ' AstVuMinor fills AstTrans3 and AstVuMajor fills AstTrans2, so the field suffixes
                ' do not follow the tag order.
                Case "AstVuMinor"
                    AstTrans3 = inFile.ValDouble
                Case "AstVuMajor"
                    AstTrans2 = inFile.ValDouble

                Case inEndTag
                    Exit While
            End Select
        End While

    End Function

End Structure


Public Structure sEDRCColDesignPoints

    Dim Items() As sEDRCColDesignPoint

    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function

    ''' <summary>
    ''' Same grow-by-10 and trim-on-end-tag scheme as the other lists; the element tag here keeps
    ''' its leading s.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim StrVal As String
        Dim iDsnPts As Integer
        Dim NewUpper As Integer
        Dim GrowBy As Integer

        GrowBy = 10
        ReDim Items(GrowBy)
        iDsnPts = 0

        While inFile.EOF = False
            inFile.ReadNextLine()
            StrVal = inFile.TagText
            Select Case StrVal
                Case "sEDRCColDesignPoint"
                    iDsnPts = iDsnPts + 1
                    If iDsnPts > Items.GetUpperBound(0) Then
                        ReDim Preserve Items(iDsnPts + GrowBy)
                    End If
                    Items(iDsnPts).ReadFromXML(inFile, inFile.TagTextEnd)
                Case inEndTag
                    NewUpper = iDsnPts
                    ReDim Preserve Items(NewUpper)
                    Exit While
            End Select
        End While

    End Function

End Structure
