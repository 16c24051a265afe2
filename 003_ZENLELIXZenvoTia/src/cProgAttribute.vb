' Hides a member in each program whose bit is set in the given eProg value, by matching the
' current program name.
Option Strict On
Option Explicit On

Public Class cProgAttribute
  Inherits Attribute

  Private m_ProgNum As Integer

  Public Sub New(ByVal doesNotApplyToThesePrograms As eProg)
    m_ProgNum = CInt(doesNotApplyToThesePrograms)
  End Sub

  Public Function PropIsExposedInProgram() As Boolean
    Dim prog As Integer
    Select Case xProject.ProgramName
      Case "SAP2000"
        prog = 1
      Case "ETABS"
        prog = 2
      Case "SAFE"
        prog = 4
      Case "ZENLELIXBridge"
        prog = 8
      Case Else
        Return True
    End Select
    ' Example: a stored 5 hides the member in SAP2000 (bit 1) and SAFE (bit 4) but shows it in
    ' ETABS, since 5 And 2 is 0.
    Return Not ((m_ProgNum And prog) = prog)
  End Function

  Public Function ClassIsExposedInProgram() As Boolean
    Return PropIsExposedInProgram()
  End Function

End Class
