' Holds a growable list of 2D grid lines in a one-based array whose slot 0 is never used, so Count
' is the array's upper bound and every loop runs from 1 to Count. Lines enter through the
' constructor, Add, AddNew or ReadFromXML. RemoveDuplicate clears Alive on near-coincident lines,
' and Purge then compacts the array to the live ones; WriteToXML skips dead lines without removing
' them. Sort orders the lines by Cord in place. Duplicate builds a new array from each line's own
' Duplicate result, so the copy does not share storage with the original.
Option Compare Text
Option Strict Off
Option Explicit On

Public Structure sGridLines2D
    '==============================================================================
    '= Members
    '==============================================================================
    Dim IDName As String
    ''' <summary>
    ''' One-based storage: index 0 is left unused by every method here, and a Nothing array is
    ''' treated as empty.
    ''' </summary>
    Dim GridLines() As sGridLine2D
    ''' <summary>
    ''' Node name that WriteToXML opens and closes the section with; it is set to GridLines2D the
    ''' first time the collection is written while it is empty, and it keeps that value afterwards.
    ''' </summary>
    Dim XMLTag As String '4/17/2012
    Dim Tag As String '4/17/2012
    '==============================================================================
    '= Contructors
    '==============================================================================
    Sub New(ByVal inCount As Integer)
        ' Allocates slots 0 to inCount, so Count reports inCount at once, with slots 1 to inCount
        ' holding default lines until they are set.
        ReDim GridLines(inCount)
    End Sub
    Public Function Count() As Integer
        '==============================================================================
        '= Purpose : Counts Number of GridLines2D
        '= CreateD : 9/7/2007
        '==============================================================================
        If GridLines Is Nothing Then
            Count = 0
            Exit Function
        End If
        ' The upper bound equals the number of lines because slot 0 is skipped; after Clear, or a
        ' Purge that leaves no live lines, the bound is 0 and so is the count.
        Count = GridLines.GetUpperBound(0)
    End Function
    Public Sub Clear()
        '==============================================================================
        '= Purpose : Clears grid line array
        '= CreateD : 9/7/2007
        '==============================================================================
        ReDim GridLines(0)
    End Sub
    ''' <summary>
    ''' Indexes outside 1 to Count are ignored: Get then returns a default sGridLine2D and Set
    ''' discards the value, rather than raising an error.
    ''' </summary>
    Default Property Item(ByVal Index As Integer) As sGridLine2D
        Get
            '==============================================================================
            '= Purpose : Gets a grid line based on the index.
            '= CreateD : 9/7/2007
            '==============================================================================
            If Index <= Count() And Index > 0 Then Item = GridLines(Index)
        End Get
        Set(ByVal value As sGridLine2D)
            '==============================================================================
            '= Purpose : Sets a grid line based on the index.
            '= CreateD : 9/7/2007
            '==============================================================================
            If Index <= Count() And Index > 0 Then GridLines(Index) = value
        End Set
    End Property

    Public Sub Add(ByRef inLine As sGridLine2D)
        '==============================================================================
        '= Purpose : Adds a Grid Line to the collection
        '= CreateD : 9/7/2007
        '==============================================================================
        Dim ub As Integer
        ' A fresh array starts at upper bound 1, so the first line lands in slot 1 and slot 0
        ' stays empty.
        If GridLines Is Nothing Then
            ub = 1
            ReDim GridLines(ub)
        Else
            ub = GridLines.GetUpperBound(0) + 1
            ReDim Preserve GridLines(ub)
        End If
        GridLines(ub) = inLine
    End Sub
    Public Sub Add(ByRef inLines As sGridLines2D)
        '==============================================================================
        '= Purpose : Adds a Grid Lines to the collection
        '= CreateD : 9/7/2007
        '==============================================================================
        Dim i As Integer
        Dim owncount As Integer
        Dim addcount As Integer
        owncount = Count()
        addcount = inLines.Count()
        ' Count() returns 0 for a Nothing array, so appending to an empty collection still puts
        ' the first added line in slot 1; ReDim Preserve keeps the existing lines in slots 1 to
        ' owncount.
        ReDim Preserve GridLines(owncount + addcount)
        For i = 1 To addcount
            GridLines(owncount + i) = inLines(i)
        Next i

    End Sub
    Public Function AddNew(ByVal inCap As String, ByVal inDir As GridLineDirections, ByVal inCord As Double) As sGridLine2D
        '==============================================================================
        '= Purpose : This function adds a new grid line to the collection by creating one and calling the "Add()" function
        '= Inputs  : Caption for the new grid line, Direction of the new gridline, Cord of the new gridline.
        '= CreateD : 9/11/2007
        '==============================================================================

        Dim TempGridLine2D As sGridLine2D
        TempGridLine2D = New sGridLine2D(inCap, inDir, inCord)
        Me.Add(TempGridLine2D)

        ' Returns the line value that was just stored, carrying the given caption, direction and
        ' cord.
        AddNew = TempGridLine2D

    End Function
    Public Function GetGridLinesAlong(ByVal inDir As GridLineDirections) As sGridLines2D
        '==============================================================================
        '= Purpose : Returns a sub-collection of gridlines measured along inDir.
        '= CreateD : 9/13/2007
        '==============================================================================
        Dim i As Integer
        For i = 1 To Count()
            If GridLines(i).Direction = inDir Then
                ' The function result starts with a Nothing array, which Add turns into a
                ' one-based array on the first match; with no matches the result stays empty and
                ' its Count is 0.
                GetGridLinesAlong.Add(GridLines(i))
            End If
        Next i
    End Function
    Public Function Duplicate() As sGridLines2D
        '==============================================================================
        '= Purpose : Returns a copy of the object.
        '= CreateD : 9/16/2007
        '==============================================================================
        Dim Ub As Integer 'upperbound
        Dim i As Integer
        ' Copying Me first carries IDName, XMLTag and Tag across, but the copy would still share
        ' the array, so the array is replaced below with a new one filled from each line's own
        ' Duplicate.
        Duplicate = Me
        If GridLines Is Nothing = False Then
            Ub = GridLines.GetUpperBound(0)
            ReDim Duplicate.GridLines(Ub)
            For i = 1 To Ub
                Duplicate.GridLines(i) = GridLines(i).Duplicate()
            Next
        End If

    End Function
    ''' <summary>
    ''' Bubble sort by Cord that remembers where the last swap happened: everything after that
    ''' position is already in place, so the next pass stops one short of it, and sorting ends after
    ''' a pass with no swaps. Example, ascending on cords 3,1,2: the first pass swaps twice to give
    ''' 1,2,3 with Continu = 2, and the second pass checks only slot 1 against slot 2, swaps nothing
    ''' and stops.
    ''' </summary>
    Public Sub Sort(Optional ByRef Descending As Boolean = False)
        Dim Continu As Integer
        Dim Temp As sGridLine2D
        Dim tempCord As Double
        Dim i As Integer
        Dim upb As Integer
        Dim lob As Integer

        '**Sort Continu helpful!!!!*****
        upb = Count()
        lob = 1
        Continu = upb
        Do
            ' With 0 or 1 lines, Continu starts at 0 or 1, so upb becomes -1 or 0, the For loop
            ' never runs and the Do exits after a single pass.
            upb = Continu - 1
            Continu = 0
            For i = lob To upb
                Temp = GridLines(i).Duplicate()
                tempCord = GridLines(i + 1).Cord
                ' The comparison binds before Xor, so Descending flips the test: ascending swaps
                ' when the left Cord is larger, and descending swaps when it is not larger, which
                ' includes equal cords.
                If Temp.Cord > tempCord Xor Descending Then
                    GridLines(i) = GridLines(i + 1).Duplicate()
                    GridLines(i + 1) = Temp.Duplicate()
                    Continu = i
                End If
            Next i
        Loop Until Continu = 0
    End Sub
    Public Function RemoveDuplicate() As FunctionResponse

        '==========================================================================================================================================================
        Dim i As Integer
        Dim DuplicateCheck As Integer
        For i = 1 To Count()
            If GridLines(i).Alive Then
                For DuplicateCheck = i + 1 To Count()
                    If GridLines(DuplicateCheck).Alive Then
                        ' Lines are compared by Cord alone, against ten times cApp.Tol.PointMerge;
                        ' the earlier live line wins and later ones are marked dead. With a limit
                        ' of 1.0 and cords 0, 0.6 and 1.2, the 0.6 line dies, while 1.2 survives
                        ' because it is tested only against live lines and lies 1.2 from 0.
                        If System.Math.Abs(GridLines(i).Cord - GridLines(DuplicateCheck).Cord) < cApp.Tol.PointMerge * 10.0# Then
                            GridLines(DuplicateCheck).Alive = False
                        End If
                    End If
                Next DuplicateCheck
            End If
        Next i
        '==========================================================================================================================================================
        'Now must purge the array and remove the dead lines. 
        'This is done not with a resize of the array because there were memory pointer errors when it was dimensioned greater than 16,300
        '==========================================================================================================================================================
        Purge()
        '==========================================================================================================================================================
    End Function
    ''' <summary>
    ''' Copies the live lines, in their original order, into a scratch array as large as the current
    ''' one, packing them from slot 1 upward, then swaps that array in so dead lines are dropped.
    ''' </summary>
    Public Sub Purge()
        '=========================================================================================================================================================
        '11/15/2007   ReDim Limit Bug
        Dim tempGL(Count()) As sGridLine2D
        Dim i As Integer
        Dim j As Integer
        '=========================================================================================================================================================
        For i = 1 To Count()
            If GridLines(i).Alive Then
                j = j + 1
                tempGL(j) = GridLines(i)
            End If
        Next i
        ' Trims the scratch array to j, the live count, so Count afterwards equals the number of
        ' live lines, and is 0 when none survive.
        ReDim Preserve tempGL(j)
        GridLines = tempGL

    End Sub
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        '==============================================================================
        '= Purpose : Reads the objects properties from an xml file.
        '= CreateD : 10/3/2007
        '==============================================================================
        Dim GridLineCount As Integer
        Dim ThisObject As Integer 'current object
        Dim xLine As sLine2D
        Dim tCaption As String
        Dim tDir As String
        Dim tAttachmentCount As Integer = 20
        'Redim the size of the array to a base value
        ReDim GridLines(GridLineCount)
        ' Reading continues until the end tag or the end of the file; the array starts at upper
        ' bound 0 and grows as line entries arrive.
        Do While inFile.EOF = False
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Caption"
                    'do nothing this was read by the cXMLreader
                Case "Count"
                    ' A Count tag resizes the array and discards any lines read before it, so it
                    ' has to come ahead of the line entries; the final size is still set when the
                    ' end tag is reached.
                    GridLineCount = inFile.ValInteger
                    'make array big enough to hold the GridLines
                    ReDim GridLines(GridLineCount)
                Case "GridLine2D"
                    ThisObject = ThisObject + 1
                    'make sure the array is big enough
                    If ThisObject > GridLines.GetUpperBound(0) Then ReDim Preserve GridLines(ThisObject + 20)
                    ' The array grows by 20 spare slots at a time rather than once per line, and
                    ' the spares are trimmed at the end tag; this placeholder is then overwritten
                    ' by the line's own ReadFromXML.
                    GridLines(ThisObject) = New sGridLine2D("A", GridLineDirections.X, 0.0#)
                    GridLines(ThisObject).ReadFromXML(inFile, "/GridLine2D")
                Case "Line2D"
                    ThisObject = ThisObject + 1
                    If ThisObject > GridLines.GetUpperBound(0) Then ReDim Preserve GridLines(ThisObject + 20)
                    xLine.ReadFromXML(inFile, "/Line2D")
                    If xLine.Tag <> "" Then
                        ' A Line2D Tag holds the direction letter first and the caption after it:
                        ' a Tag of XA1 gives direction X and caption A1, with Pt1.X as the cord,
                        ' while a Y tag uses Pt1.Y. Any other letter, or an empty Tag, leaves the
                        ' slot as a default line that is still counted.
                        tAttachmentCount = xLine.Tag.Length
                        tDir = xLine.Tag.Substring(0, 1)
                        tCaption = xLine.Tag.Substring(1, tAttachmentCount - 1)
                        Select Case tDir
                            Case "X"
                                GridLines(ThisObject) = New sGridLine2D(tCaption, GridLineDirections.X, xLine.Pt1.X)
                            Case "Y"
                                GridLines(ThisObject) = New sGridLine2D(tCaption, GridLineDirections.Y, xLine.Pt1.Y)
                        End Select
                    End If
                Case inEndTag, "/GridLines2D"
                    ' Trims the spare slots so Count equals the number of GridLine2D and Line2D
                    ' entries read.
                    ReDim Preserve GridLines(ThisObject)
                    Exit Do
            End Select
        Loop

    End Function
    ''' <summary>
    ''' Writes Count() ahead of the lines, and that count includes dead lines even though only live
    ''' ones are written below. ReadFromXML uses the count only to presize the array and then trims
    ''' to the entries it actually reads, so the reloaded collection holds just the written lines.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        '==============================================================================
        '= Purpose : Writes the objects properties to an xml file.
        '= CreateD : 10/3/2007
        '= Modifed : 2/23/2010 : Dont write dead gridlines
        '==============================================================================
        Dim i As Integer
        '======================================================================================
        'Set tag if not set
        If XMLTag = "" Then XMLTag = "GridLines2D"
        '======================================================================================

        With inFile
            '======================================================================================
            'Start the Section
            .WriteNodeStart(XMLTag, inTabs)
            '======================================================================================
            .WriteValueLine("Count", Count(), inTabs + 1)
            '======================================================================================
            For i = 1 To Count()
                ' Dead lines stay in memory but are left out of the file, so a reload yields only
                ' the live ones without any call to Purge.
                If GridLines(i).Alive Then
                    GridLines(i).WriteToXML(inFile, inTabs + 1)
                End If
            Next
            '======================================================================================
            'Close the Section
            .WriteNodeEnd(XMLTag, inTabs)
        End With
        '======================================================================================
    End Function
End Structure
