' A growable, one-based list of sDetailedRib values that can write itself to the program's XML
' file and read itself back. Slot 0 of Items is never used, so Count is the array's upper bound
' and valid indexes run from 1 to Count. Add grows the array by exactly the new entries, while
' ReadFromXML grows it ten slots at a time and trims it once the end tag is met. Option Compare
' Text makes the tag tests and the empty-tag check case-insensitive.
Option Compare Text
Option Strict OFF
Option Explicit ON
Public Structure sDetailedRibs

    Public Items() As sDetailedRib

    Public XMLTag As String

    ''' <summary>
    ''' ReDim Items(inCount) creates inCount empty slots, so Count reports inCount right away.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)

        ReDim Items(inCount)

    End Sub

    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Count = Items.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function

    ''' <summary>
    ''' An index outside 1 to Count reads back as a default sDetailedRib and a write to it is
    ''' dropped, so index 0 is never touched.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sDetailedRib
        Get
            If Index > 0 And Index <= Count() Then
                Item = Items(Index)
            Else
                Item = Nothing
            End If
        End Get
        Set(ByVal Value As sDetailedRib)
            If Index > 0 And Index <= Count() Then
                Items(Index) = Value
            End If
        End Set
    End Property

    Public Function Add(ByVal inVal As sDetailedRib) As Integer
        '---------------------------------------------------------
        '   Purpose:    To Add a sDetailedRib to the structure
        '   Inputs:
        '               inVal - sDetailedRib to add.
        '   Outputs:
        '               i - Returns loc where new 1 is added

        Add = Count() + 1
        ' Preserve keeps the existing entries; on a list that has never been sized Count is 0, so
        ' the first entry lands at index 1.
        ReDim Preserve Items(Add)
        Items(Add) = inVal

    End Function

    Public Function Add(ByVal inVal As sDetailedRibs) As Integer
        '---------------------------------------------------------
        '   Purpose:    To Add a sDetailedRibs structure to the internal Items Structure
        '               -just copies the incoming structure to the internal items.
        '   Inputs:
        '               inVal - sDetailedRibs to add.
        '   Outputs:
        '               i - Returns loc where new 1 is added
        Dim incount As Integer
        Dim curcount As Integer
        Dim i As Integer

        incount = inVal.Count
        curcount = Count()
        Add = curcount + incount
        ReDim Preserve Items(Add)

        For i = 1 To incount
            Items(curcount + i) = inVal.Item(i)
        Next i

    End Function


    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean

        Dim i As Integer

        If XMLTag = "" Then
            XMLTag = "DetailedRibs"
        End If

        With inFile

            .WriteNodeStart(XMLTag, inTabs)

            For i = 1 To Count()
                Items(i).WriteToXML(inFile, inTabs + 1)
            Next

            .WriteNodeEnd(XMLTag, inTabs)

        End With

    End Function

    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        Dim TypCount As Integer
        Dim ii As Integer

        TypCount = 10

        ii = 0
        ' Starts with ten spare slots; reading the eleventh rib raises the size to 20.
        ReDim Items(TypCount)

        With inFile
            While Not .EOF()

                Call .ReadNextLine()

                Select Case .TagText
                    Case "DetailTrapezoid"
                        ii = ii + 1
                        If ii > TypCount Then
                            TypCount = TypCount + 10
                            ReDim Preserve Items(TypCount)
                        End If
                        Call Items(ii).ReadFromXML(inFile, .TagTextEnd)
                    Case inEndTag, "/" & XMLTag
                        ' Trims to the ii ribs actually read, so Count matches them; with none
                        ' read it becomes a one-element array whose Count is 0.
                        ReDim Preserve Items(ii)
                        Exit While
                    Case Else
                        'nothing, just skipping over the unknown tags
                End Select

            End While
        End With

    End Function

End Structure
