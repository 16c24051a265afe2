''' <summary>
''' System metrics the library asks for, answered from the managed framework.
''' </summary>
Public Class WinApi
    Private Const SM_REMOTESESSION As Integer = &H1000

    ''' <summary>Only SM_REMOTESESSION (4096) is asked for; it is non-zero in a remote session.</summary>
    Public Shared Function GetSystemMetrics(ByVal index As Integer) As Integer
        If index = SM_REMOTESESSION Then Return If(SystemInformation.TerminalServerSession, 1, 0)
        Return 0
    End Function
End Class
