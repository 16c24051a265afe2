''' <summary>
''' Named string constants for zero to nine spaces and an empty string, so padding and blank values
''' can be written by name.
''' </summary>
Public Class xConstants

    Public Const Space0 As String = ""
    Public Const Space1 As String = " "
    Public Const Space2 As String = "  "
    Public Const Space3 As String = "   "
    Public Const Space4 As String = "    "
    Public Const Space5 As String = "     "
    Public Const Space6 As String = "      "
    Public Const Space7 As String = "       "
    Public Const Space8 As String = "        "
    Public Const Space9 As String = "         "
    Public Const EmptyString As String = ""

End Class
