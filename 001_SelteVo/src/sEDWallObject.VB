Option Strict On
Public Structure sEDWallObject
    Public ModelID As Integer
    Public IDName As String
    Public AreaObj As sEDAreaObj
    Public CLine As sLine2D '2d plan centerline
    Public ZOffset As Double
    Public Height As Double
    Public StoryID As Integer
    Public Tag As String

    Public Function Duplicate() As sEDWallObject
        Return Me
    End Function
    Public Function ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) As Boolean
        AreaObj.ReadFromXML(inFile, inFile.TagTextEnd)
        Dim b As New sBounds3D(0)
        AreaObj.MidPlane.UpdateBounds3D(b, CoordinateTypes.Model)
        ZOffset = b.MinZ
        Height = b.HeightZ
        Dim ptC1(2) As sPoint2D
        Dim pI As Integer
        With AreaObj.MidPlane
            For i = 1 To .Points.Count
                If cApp.IsEqual(.Points(i).Z, ZOffset) = True Then
                    pI += 1
                    ptC1(pI) = New sPoint2D(.Points(i).Model)
                    If pI = 2 Then Exit For
                End If
            Next i
        End With
        StoryID = AreaObj.StoryID
        ModelID = AreaObj.ModelID
        CLine = New sLine2D(ptC1(1), ptC1(2))
    End Function


    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D)
        AreaObj.MidPlane.UpdateBounds3D(inBound, CoordinateTypes.Model)
    End Sub

    Public Property Thickness As Double
        Get
            Return Me.AreaObj.Thickness
        End Get
        Set(value As Double)
            Me.AreaObj.Thickness = value
        End Set
    End Property

End Structure
