' Keeps a 1-based array of named parameters and lets callers read and write them by name, copy
' them, convert their units and store them as an XML node. Name lookups are case-insensitive under
' Option Compare Text. The writer emits a node named by XMLTag, an optional IDName line and each
' parameter's own output. The reader grows the array in chunks of 100 while parameters arrive,
' then trims it to the count read when it meets the end tag.
Option Compare Text
Imports System.Math


Public Structure sObjParams
    Public IDName As String
    Public Params() As sObjParam 'indexed starting at 1
    Public Tag As String
    Public XMLTag As String

    Public Sub New(ByVal inCount As Integer)
        ReDim Params(inCount)
        XMLTag = "ObjParameters"
    End Sub
    ''' <summary>
    ''' Get returns the Value of the first matching name, or Nothing when there is no match or no
    ''' array. Set writes the string form of the value into every matching entry, because the loop
    ''' does not stop at the first match.
    ''' </summary>
    Default Public Property Parameter(ByVal inID As String) As Object
        Get

            If Params Is Nothing Then Exit Property
            For i As Integer = 1 To Params.GetUpperBound(0)
                If Params(i).IDName = inID Then
                    Return Params(i).Value
                End If
            Next i
        End Get
        Set(ByVal inValue As Object)
            If Params Is Nothing Then Exit Property
            For i As Integer = 1 To Params.GetUpperBound(0)
                If Params(i).IDName = inID Then
                    Params(i).Value = CStr(inValue)
                End If
            Next i
        End Set
    End Property

    Public Function ParamNames() As String()
        ' Needs Params allocated. Slot 0 of the result is left empty to keep the 1-based indexing.
        Dim C As Integer = Params.GetUpperBound(0)
        Dim R(C) As String
        For i As Integer = 1 To C
            R(i) = Me.Params(i).IDName
        Next i
        Return R
    End Function

    Public Function Duplicate() As sObjParams
        ' Copying the structure shares the same Params array, so a fresh array is filled with
        ' duplicates of each entry, keeping edits to the copy away from the original.
        Dim R As sObjParams = Me
        If Params IsNot Nothing Then
            Dim u As Integer = Params.GetUpperBound(0)
            ReDim R.Params(u)
            For i As Integer = 1 To u
                R.Params(i) = Params(i).Duplicate
            Next i
        End If
        Return R
    End Function
    Public Function ConvertUnits(ByVal inNewLengthUnit As String, _
                                 ByVal inNewForceUnit As String, _
                                 ByVal inNewTempUnit As String, _
                                 Optional ByVal inApproxFactors As Boolean = False) As FunctionResponse
        ' Each parameter converts itself. With no array there is nothing to do.
        If Params IsNot Nothing Then
            For i As Integer = 1 To Params.GetUpperBound(0)
                Params(i).ConvertUnits(inNewLengthUnit, inNewForceUnit, inNewTempUnit, inApproxFactors)
            Next i
        End If
    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        If Params IsNot Nothing Then
            ' A structure built without the constructor has an empty XMLTag, so the default is
            ' filled in before writing.
            If Me.XMLTag = "" Then Me.XMLTag = "ObjParameters"
            Dim C As Integer = Params.GetUpperBound(0)
            With inFile
                .WriteNodeStart(Me.XMLTag, inTabs)
                If Me.IDName <> "" Then
                    .WriteValueLine("IDName", Me.IDName, inTabs + 1)
                End If
                For i As Integer = 1 To C
                    Params(i).WriteToXML(inFile, inTabs + 1)
                Next i
                .WriteNodeEnd(Me.XMLTag, inTabs)
            End With
        End If
    End Function
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Dim InitialSize As Integer = 100
        Dim C As Integer
        ' Slot 0 stays unused, so C counts parameters and is also the index of the last one.
        ReDim Params(InitialSize)
        C = 0
        Dim S As String
        With inFile
            While Not .EOF
                .ReadNextLine()
                S = .TagText
                If S = "IDName" Then
                    Me.IDName = .ValString
                ElseIf S = "ObjParameter" Then
                    C += 1
                    If C > Params.GetUpperBound(0) Then
                        ' Grows ahead by 100 so that ReDim Preserve runs once per hundred
                        ' parameters rather than once per parameter.
                        ReDim Preserve Params(C + 100)
                    End If
                    ' The writer leaves out Editable and Visible when True, so a fresh slot starts at True.
                    Params(C).Editable = True : Params(C).Visible = True
                    Params(C).ReadFromXML(inFile, inEndTag)
                ElseIf S = inEndTag Or S = "/" & Me.XMLTag Then
                    ' Trims the padding so that GetUpperBound(0) equals the number of parameters
                    ' read.
                    ReDim Preserve Params(C)
                    Exit While
                End If
            End While
        End With
    End Function
End Structure
