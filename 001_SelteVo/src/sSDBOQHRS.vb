Option Compare Text

''' <summary>
''' Bill of quantities of steel (HRS) members: one row per mark with section, length, number and
''' weights. Items are 1-based.
''' </summary>
Public Structure sSDBOQHRS
    Public Caption As String
    Public Items() As sSDBOQHRSItem

    Public Sub New(ByVal inCap As String)
        Caption = inCap
        ReDim Items(0)
    End Sub

    Public Function Count() As Integer
        If Items Is Nothing Then Return 0
        Return Items.GetUpperBound(0)
    End Function
End Structure

Public Structure sSDBOQHRSItem
    Public MarkID As String
    Public SectID As String
    Public Length As Double
    Public Number As Integer
    Public UnitWt As Double
    Public TotWt As Double
End Structure
