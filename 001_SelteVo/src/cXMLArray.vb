' Keeps an XML document as a string array and reuses the cXMLFile parsing and writing API by
' overriding EOF, ReadNextLine and WriteLine. Lines sit at indexes 1 to the current count, and
' index 0 is unused. Writing grows the array in blocks and CloseArray trims it. Writing and
' trimming leave the counter at the end, so GotoBegining must be called before reading back.
Option Strict On
Option Explicit On
<System.Runtime.InteropServices.ComVisible(False)> Public Class cXMLArray
    Inherits cXMLFile

    Private myArray() As String

    Public Sub New()

    End Sub
    Public Sub New(ByVal inVal() As String)
        myArray = inVal
        If Not myArray Is Nothing Then
            myEstLineCount = myArray.GetUpperBound(0)
            myCurrLineCount = 0
            myLineProgCounter = 0
            ' Sets one progress step per percent of the bound, e.g. 300 lines give a step of 3.
            myLineCountStep = CInt(myEstLineCount / 100)
        Else
            myEstLineCount = 0
            myCurrLineCount = 0
        End If
    End Sub

    Public Sub GotoBegining()
        myCurrLineCount = 0
        myLineProgCounter = 0
    End Sub

    Public Overrides Function EOF() As Boolean
        If myCurrLineCount < myEstLineCount Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Function ReadNextLine() As String
        If myCurrLineCount < myEstLineCount Then
            myLineProgCounter += 1
            myCurrLineCount += 1
            myTag = ""
            myVal = ""
            myTagText = ""
            ' The counter is incremented first, so the first read returns element 1.
            myCurrLine = myArray(CInt(myCurrLineCount))
            myCurrLine = Trim(myCurrLine)
            GetTagAndValueFromXMLLine(myCurrLine, myTag, myVal, myTagText)
            Return myCurrLine
        Else
            Return ""
        End If
    End Function

    Public Function CloseArray() As Boolean
        ' Cuts the bound down to the written count, so EOF is then true until GotoBegining resets
        ' the counter.
        ReDim Preserve myArray(CInt(myCurrLineCount))
        myEstLineCount = myArray.GetUpperBound(0)
    End Function

    Public Function GetArray() As String()
        Return myArray
    End Function

    Public Sub SetArray(ByVal inVal() As String)
        myArray = inVal
        ' Unlike the constructor, there is no Nothing check here, so a Nothing array raises an
        ' exception.
        myEstLineCount = inVal.GetUpperBound(0)
        myCurrLineCount = 0
        myLineProgCounter = 0
    End Sub

    Public Overrides Function WriteLine(ByVal inText As String) As Boolean
        myCurrLineCount += 1
        If myCurrLineCount > myEstLineCount Then
            ' Grows in blocks of 1000. Starting empty, the first call sets the bound to 1000 and
            ' stores at index 1, and the 1001st call grows it to 2000.
            myEstLineCount += 1000
            ReDim Preserve myArray(CInt(myEstLineCount))
        End If
        myArray(CInt(myCurrLineCount)) = inText
    End Function

    Public Function SaveToFile(ByVal inFile As String) As Boolean 'uses myCurrLineCount for count
        CloseArray() 'trim

        Dim k As Integer
        Dim j As Integer
        k = FreeFile()
        FileOpen(k, inFile, OpenMode.Output)
        For j = 1 To CInt(myCurrLineCount)
            PrintLine(k, myArray(j))
        Next

        FileClose(k)

    End Function

    Public Function ReadFromFile(ByVal inFile As String) As Boolean
        Dim k As Integer
        Dim s As String
        k = FreeFile()
        FileOpen(k, inFile, OpenMode.Input)
        Do Until FileSystem.EOF(k)
            s = LineInput(k)
            ' Appends after anything already written and leaves the counter at the end.
            WriteLine(s)
        Loop
        FileClose(k)
        CloseArray()
    End Function

End Class
