' Waits for a flag or a process while keeping the Windows Forms message loop running. Both public
' waits loop: check the condition and, while it is unmet, call MsgWaitObj. MsgWaitObj sleeps in
' short slices, calls Application.DoEvents and returns once the interval has elapsed. When
' Environment.TickCount is near Int32.MaxValue, its tick arithmetic recovers from Integer overflow
' by wrapping the sum by hand.
Imports System.Threading
Imports System.Windows.Forms

Namespace RayTracer

#Region "GetNonblockingWait"

Public Class cNonblockingWait

    ''' <summary>
    ''' done is re-read after each wait, so the loop ends once code run during Application.DoEvents
    ''' sets the variable passed in.
    ''' </summary>
    Public Shared Sub WaitForBoolean(ByRef done As Boolean, ByVal waitInMiliseconds As Integer)
        Do While True
            If done = True Then
                Thread.Sleep(1)
                Exit Do
            Else
                Dim hObj As Integer = 0
                Dim nObj As Integer = 0

                MsgWaitObj(waitInMiliseconds, hObj, nObj)

            End If
        Loop

    End Sub

    ' Managed stand-ins for the Win32 calls: a short sleep that reports input (so the caller pumps messages) and the tick count.
    Private Shared Function MsgWaitForMultipleObjects(ByVal nCount As Integer, ByRef pHandles As Integer, ByVal fWaitAll As Integer, _
                 ByVal dwMilliseconds As Integer, ByVal dwWakeMask As Integer) As Integer
        Thread.Sleep(Math.Max(0, Math.Min(dwMilliseconds, 10)))
        Return nCount
    End Function

    Private Shared Function GetTickCount() As Integer
        Return Environment.TickCount
    End Function

    ''' <summary>
    ''' With an interval of -1 there is no deadline, and the loop can end only through the check
    ''' after the wait call.
    ''' </summary>
    Private Shared Function MsgWaitObj(ByRef Interval As Integer, _
                        Optional ByRef hObj As Integer = 0, _
                        Optional ByRef nObj As Integer = 0) As Integer

        Const QS_KEY = &H1
        Const QS_MOUSEMOVE = &H2
        Const QS_MOUSEBUTTON = &H4
        Const QS_POSTMESSAGE = &H8
        Const QS_TIMER = &H10
        Const QS_PAINT = &H20
        Const QS_SENDMESSAGE = &H40
        Const QS_HOTKEY = &H80
        ' Combined mask handed to MsgWaitForMultipleObjects, whose body here does not read it.
        Const QS_ALLINPUT = (QS_SENDMESSAGE Or QS_PAINT Or QS_TIMER Or QS_POSTMESSAGE Or QS_MOUSEBUTTON Or QS_MOUSEMOVE Or QS_KEY Or QS_HOTKEY)

        Dim dTickTarget As Integer
        Dim dTickNow As Integer
        Dim msRemain As Integer

        'if the interval is -1 then set the maximum Tick
        If Interval <> -1 Then
            dTickTarget = GetTickCount()
            On Error Resume Next
            ' Under On Error Resume Next, an overflowing sum leaves dTickTarget unchanged, and the
            ' branch below wraps it by hand. For example, a tick of Int32.MaxValue - 9 plus 100
            ' becomes Int32.MinValue + 90.
            dTickTarget = dTickTarget + Interval
            If Err.Number <> 0 Then
                If dTickTarget > 0 Then
                    dTickTarget = dTickTarget + Int32.MinValue + Interval + Int32.MinValue
                Else
                    dTickTarget = dTickTarget - Int32.MinValue + Interval - Int32.MinValue
                End If
            End If
            On Error GoTo 0
        Else
            msRemain = -1
        End If

        Do While True
            If Interval <> -1 Then
                dTickNow = GetTickCount()
                On Error Resume Next
                ' Time left until the deadline, with the same overflow recovery as the target
                ' computation.
                msRemain = dTickTarget - dTickNow
                If Err.Number <> 0 Then
                    If dTickTarget > 0 Then
                        msRemain = dTickTarget + Int32.MinValue - (dTickNow - Int32.MinValue)
                    Else
                        msRemain = dTickTarget - Int32.MinValue - (dTickNow + Int32.MinValue)
                    End If
                End If
                On Error GoTo 0
                ' The Xor is positive only when msRemain and Interval share a sign and differ.
                ' More time left than the whole interval, or a negative remainder, both end the
                ' wait with 258; a remainder exactly equal to Interval lets the loop continue.
                If (msRemain Xor Interval) > 0 Then
                    If msRemain > Interval Then
                        MsgWaitObj = 258
                        Exit Function
                    End If
                Else
                    If msRemain < 0 Then
                        MsgWaitObj = 258
                        Exit Function
                    End If
                End If
            End If

            ' Sleeps at most 10 ms, which keeps the loop responsive; its result equals nObj, so
            ' the check below does not exit the loop.
            MsgWaitObj = MsgWaitForMultipleObjects(nObj, hObj, 0, msRemain, QS_ALLINPUT)

            ' Pumps queued window messages so the UI keeps responding and handlers can change what
            ' the caller is waiting on.
            Application.DoEvents()
            Thread.Sleep(1)

            If MsgWaitObj <> nObj Then Exit Function

        Loop


    End Function


    ''' <summary>
    ''' Same loop as WaitForBoolean, polling proc.HasExited between waits.
    ''' </summary>
    Public Shared Sub WaitForProcess(ByVal proc As Process, ByVal waitInMiliseconds As Integer)

        Do While True
            If proc.HasExited Then
                Thread.Sleep(1)
                Exit Do
            Else
                Dim hObj As Integer = 0
                Dim nObj As Integer = 0

                MsgWaitObj(waitInMiliseconds, hObj, nObj)

            End If
        Loop

    End Sub

End Class

#End Region

End Namespace
