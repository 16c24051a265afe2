' Loads several XML text files from one folder into in-memory line arrays through cXMLArray, one
' 1-based array per file.
Option Explicit On
Option Strict On

Public Structure sXMLToBinary

    Private Structure sStrArray
        Public XMLFile() As String
    End Structure
    Private XMLFiles() As sStrArray

    Public Function InitializeFromFiles(ByVal inPath As String, ByVal ParamArray inFiles() As String) As FunctionResponse
        Dim n As Integer = inFiles.GetUpperBound(0)
        ReDim XMLFiles(n)
        Dim i As Integer
        For i = 0 To n
            Try
                Dim fName As String = inPath & "\" & inFiles(i)
                Dim cTemp As New cXMLArray
                cTemp.ReadFromFile(fName)
                XMLFiles(i).XMLFile = cTemp.GetArray
            Catch ex As Exception
                ' Stops at the first file that fails to load, such as a missing one, and reports
                ' NotOK; arrays already loaded stay in place.
                Return FunctionResponse.NotOK

            End Try
        Next
        Return FunctionResponse.OK
    End Function

    Public Function SaveInBinaryFile(ByVal inFile As String) As FunctionResponse

    End Function

End Structure
