''' <summary>
''' Holds four margins that are either absolute lengths or fractions of a box's size, as Absolute
''' says. The array constructor reads top, left, bottom, right and the flag from index 1, with
''' nonzero meaning True, so missing entries leave zero and False; the other constructor defaults
''' Absolute to True. Net sizes subtract the margins: width 100 with left 10 and right 5 gives 85
''' when absolute, and with 0.1 and 0.05 gives 85 when fractional. XML writes Absolute through CDbl,
''' so True is written as -1.
''' </summary>
Public Structure sMargins2D
    Public Top As Double
    Public Left As Double
    Public Bottom As Double
    Public Right As Double
    Public Absolute As Boolean
    Public Sub New(ByVal inTop As Double, ByVal inLeft As Double, ByVal inBot As Double, ByVal inRight As Double, Optional ByVal isAbs As Boolean = True)
        Top = inTop : Left = inLeft : Bottom = inBot : Right = inRight : Absolute = isAbs
    End Sub
    Public Sub New(ByVal inVars() As Double)
        Dim u As Double
        u = inVars.GetUpperBound(0)
        If u > 0 Then Top = inVars(1)
        If u > 1 Then Left = inVars(2)
        If u > 2 Then Bottom = inVars(3)
        If u > 3 Then Right = inVars(4)
        If u > 4 Then Absolute = inVars(5) <> 0
    End Sub
    Public Function GetNetWidth(ByVal inW As Double) As Double
        If Absolute Then
            GetNetWidth = inW - (Me.Left + Me.Right)
        Else
            GetNetWidth = inW * (1 - (Me.Left + Me.Right))
        End If
    End Function
    Public Function GetNetHeight(ByVal inH As Double) As Double
        If Absolute Then
            GetNetHeight = inH - (Me.Top + Me.Bottom)
        Else
            GetNetHeight = inH * (1 - (Me.Top + Me.Bottom))
        End If
    End Function
    Public Function WriteAttributesToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        inFile.WriteAttributeLine(inTag, inTabs, _
                                  New String() {"Top", cApp.DblToStr(Top), _
                                                "Left", cApp.DblToStr(Left), _
                                                "Bot", cApp.DblToStr(Bottom), _
                                                "Right", cApp.DblToStr(Right), _
                                                "Absolute", CDbl(Absolute)})
    End Function

End Structure
