Option Compare Text

''' <summary>
''' A support of a beam: the stretch X1 to X2 along the beam it covers.
''' </summary>
Public Structure sSDBeamSupport
    Public IDName As String
    Public X1 As Double
    Public XMid As Double
    Public X2 As Double
    Public SupportType As BeamSupportTypes

    Public Sub New(ByVal inX1 As Double, ByVal inXMid As Double, ByVal inX2 As Double, ByVal inType As BeamSupportTypes)
        X1 = inX1
        XMid = inXMid
        X2 = inX2
        SupportType = inType
    End Sub
End Structure
