' Holds the transform of a placed part instance as a translation, a scale, a rotation about Z, a
' normal and a Z offset. It also records transforms as an ordered sequence of typed steps. Both
' forms read and write themselves through cXMLFile: the readers consume lines until the end tag or
' end of file, and the writers emit a start node, child lines and an end node. A sequence keeps
' its steps in a one-based array, and AddStep merges a new step into the last one when their type
' and coordinate system match. Option Compare Text makes these tag and type comparisons
' case-insensitive.
Option Compare Text
Public Structure sTransforms2D 'part member instance

    Public Dx As Double
    Public Dy As Double
    Public Sx As Double
    Public Sy As Double
    Public Rz As Double
    Public Nx As Double
    Public Ny As Double
    Public Nz As Double
    Public ZOffset As Double
    Public XMLTag As String
    ''' <summary>
    ''' The argument is ignored. This sets the identity transform, with unit scale and the normal
    ''' along +Z.
    ''' </summary>
    Public Sub New(inDummy As Double)
        Dx = 0 : Dy = 0 : Sx = 1 : Sy = 1 : Rz = 0 : Nx = 0 : Ny = 0 : Nz = 1 : ZOffset = 0
    End Sub
    ''' <summary>
    ''' Translations and rotations are added and scales are multiplied: Sx 2 followed by Sx 1.5
    ''' gives 3, and Rz 30 plus 60 gives 90. Translations are summed as they are, without being
    ''' turned by the current rotation. Normal and ZOffset are left unchanged.
    ''' </summary>
    Public Sub Accumilate(inTrans As sTransforms2D)
        Dx += inTrans.Dx
        Dy += inTrans.Dy
        Sx *= inTrans.Sx
        Sy *= inTrans.Sy
        Rz += inTrans.Rz
    End Sub
    Public Function IsDefault() As Boolean
        ' Uses exact comparisons and does not check ZOffset, so a transform with only a Z offset
        ' still reports default.
        If Dx = 0 And Dy = 0 And Sx = 1.0 And Sy = 1.0 And Rz = 0 And Nx = 0 And Ny = 0 And Nz = 1 Then
            IsDefault = True
        Else
            IsDefault = False
        End If
    End Function
    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        Dim tmp2D, tmpR, tmpS, tmpN As sPoint3D
        ' Reads until the given end tag, /Transformation or EOF. If a tag appears more than once,
        ' the last one wins; a missing tag leaves its point at zero.
        While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Translation"
                    tmp2D = New sPoint3D(inFile.AttributesDouble(","))
                Case "Rotation"
                    tmpR = New sPoint3D(inFile.AttributesDouble(","))
                Case "Scaling"
                    tmpS = New sPoint3D(inFile.AttributesDouble(","))
                Case "Normal"
                    tmpN = New sPoint3D(inFile.AttributesDouble(","))
                Case inEndTag, "/Transformation"
                    Exit While
            End Select
        End While
        Dx = tmp2D.X
        Dy = tmp2D.Y
        ' The third value of Translation becomes ZOffset.
        ZOffset = tmp2D.Z
        Sx = tmpS.X
        Sy = tmpS.Y
        ' Rz is taken from the first value of the Rotation point.
        Rz = tmpR.X
        Nx = tmpN.X
        Ny = tmpN.Y
        ' Nz is always reset to 1, whatever the Normal line held.
        Nz = 1
        ' A missing or zero scale is treated as 1, so an absent Scaling line gives unit scale
        ' instead of collapsing the part.
        If Sx = 0.0 Then Sx = 1.0
        If Sy = 0.0 Then Sy = 1.0
    End Function
    Public Function WriteToXML(inFile As cXMLFile, inTabs As Integer) As FunctionResponse
        ' The default tag is stored back into XMLTag, so later writes reuse it.
        If XMLTag = "" Then XMLTag = "Transformation"
        inFile.WriteNodeStart(XMLTag, inTabs)
        WriteTranslationToXML(inFile, inTabs + 1)
        WriteScalingToXML(inFile, inTabs + 1)
        WriteRotationToXML(inFile, inTabs + 1)
        WriteNormalToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd(XMLTag, inTabs)
    End Function
    Public Function WriteTranslationToXML(inFile As cXMLFile, inTabs As Integer) As FunctionResponse
        inFile.WriteAttributeLine("Translation", inTabs, New String() {"Dx", cApp.DblToStr(Dx), "Dy", cApp.DblToStr(Dy), "ZOffset", cApp.DblToStr(ZOffset)})
    End Function
    Public Function WriteScalingToXML(inFile As cXMLFile, inTabs As Integer) As FunctionResponse
        ' Adds one to inTabs itself, so when called from WriteToXML this line sits two levels
        ' below the node start, one level deeper than Translation. Rotation and Normal do the
        ' same.
        inFile.WriteAttributeLine("Scaling", inTabs + 1, New String() {"Sx", cApp.DblToStr(Sx), "Sy", cApp.DblToStr(Sy)})
    End Function
    Public Function WriteRotationToXML(inFile As cXMLFile, inTabs As Integer) As FunctionResponse
        inFile.WriteAttributeLine("Rotation", inTabs + 1, New String() {"Rz", cApp.DblToStr(Rz)})
    End Function
    Public Function WriteNormalToXML(inFile As cXMLFile, inTabs As Integer) As FunctionResponse
        inFile.WriteAttributeLine("Normal", inTabs + 1, New String() {"Nx", cApp.DblToStr(Nx), "Ny", cApp.DblToStr(Ny), "Nz", cApp.DblToStr(Nz)})
    End Function
End Structure
''' <summary>
''' One recorded operation: a type name, a coordinate-system name and a 3D value.
''' </summary>
Public Structure sTransformStep 'transform sequencing
    Public TransType As String
    Public Value As sPoint3D
    Public CordSystem As String
    Public CordOrigin As sOriginPoint
    Public XMLTag As String
    Public Tag As String 'may be p-name also

    Public Sub New(inType As String, inCordSys As String, inX As Double, inY As Double, inZ As Double)
        TransType = inType
        Value = New sPoint3D(inX, inY, inZ)
        CordSystem = inCordSys
    End Sub
    Public Function WriteToXML(inFile As cXMLFile, inTabs As Integer) As FunctionResponse
        ' Writes only TransType, CordSystem and Value; CordOrigin, XMLTag and Tag are not saved.
        inFile.WriteNodeStart("TransformStep", inTabs)
        inFile.WriteValueLine("TransType", TransType, inTabs + 1)
        inFile.WriteValueLine("CordSystem", CordSystem, inTabs + 1)
        inFile.WriteAttributeLine("Value", inTabs + 1, New String() {"X", Value.X.ToString, "Y", Value.Y.ToString, "Z", Value.Z.ToString})
        inFile.WriteNodeEnd("TransformStep", inTabs)
    End Function
    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "TransType"
                    TransType = inFile.ValString
                Case "CordSystem"
                    CordSystem = inFile.ValString
                Case "Value"
                    Value = New sPoint3D(inFile.AttributesDouble(","))
                ' Stops at the caller's end tag or at /TransformStep, whichever comes first.
                Case inEndTag, "/TransformStep"
                    Exit While
            End Select
        End While
    End Function

End Structure
Public Structure sTransformSequence
    Public Steps() As sTransformStep
    Public XMLTag As String
    Public Sub New(inCount As Integer)
        ReDim Steps(inCount)
        XMLTag = "TransformSequence"
    End Sub
    Public Function Count() As Integer
        If Not Steps Is Nothing Then
            Count = Steps.GetUpperBound(0)
        Else
            ' When Steps is unallocated, Count calls Clear, so even a Count call allocates the
            ' array.
            Clear()
            Count = 0
        End If
    End Function
    Public Sub Clear()
        Dim i As Integer = 0
        ' Keeps only slot 0, so Count becomes 0.
        ReDim Steps(i)
    End Sub
    Public Sub Compress()
        If Steps Is Nothing Then Exit Sub
        Dim nxc As Integer = Steps.GetUpperBound(0)
        For i As Integer = 1 To nxc

        Next
    End Sub
    Public Sub AddStep(inType As String, inCordSys As String, inX As Double, inY As Double, inZ As Double)
        'add step to a transform sequence
        Dim nx As Integer = Count()
        ' Two steps of the same type and system, (1, 2, 0) then (3, 0, 0), become one step holding
        ' (4, 2, 0). Only the last step is checked, so a step of another type in between keeps
        ' them apart.
        If nx > 0 Then	'check current last step for same values and system, if so, just add this to it
            If inType = Steps(nx).TransType And inCordSys = Steps(nx).CordSystem Then
                Steps(nx).Value.X += inX
                Steps(nx).Value.Y += inY
                Steps(nx).Value.Z += inZ
                Exit Sub
            Else
                nx += 1
                ReDim Preserve Steps(nx)
                Steps(nx) = New sTransformStep(inType, inCordSys, inX, inY, inZ)
            End If
        Else
            nx += 1
            ReDim Preserve Steps(nx)
            Steps(nx) = New sTransformStep(inType, inCordSys, inX, inY, inZ)
        End If
    End Sub
    Public Function WriteToXML(inFile As cXMLFile, inTabs As Integer) As FunctionResponse
        ' The node name is always TransformSequence; XMLTag is not used here.
        inFile.WriteNodeStart("TransformSequence", inTabs)
        For i As Integer = 1 To Count()
            Steps(i).WriteToXML(inFile, inTabs + 1)
        Next
        inFile.WriteNodeEnd("TransformSequence", inTabs)
    End Function
    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        ' Starts with 100 spare slots and adds 100 more whenever the array fills, reading each
        ' step in place.
        Dim nx As Integer = 100
        ReDim Steps(nx)
        nx = 0
        While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "TransformStep"
                    nx += 1
                    If nx > Steps.GetUpperBound(0) Then
                        ReDim Preserve Steps(nx + 100)
                    End If
                    Steps(nx).ReadFromXML(inFile, "/TransformStep")
                Case inEndTag, "/TransformSequence"
                    ' Trims the array to the number of steps read. The trim happens only when the
                    ' end tag is reached.
                    ReDim Preserve Steps(nx)
                    Exit While
            End Select
        End While
    End Function
End Structure
