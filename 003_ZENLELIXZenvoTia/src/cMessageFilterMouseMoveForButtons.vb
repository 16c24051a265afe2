''' <summary>
''' Raises MouseMove for every WM_MOUSEMOVE message seen once it is registered as an application
''' message filter; it always returns False, so the message still reaches its control.
''' </summary>
Public Class cMessageFilterMouseMoveForButtons
    Implements System.Windows.Forms.IMessageFilter

#Region " Mouse Move "
    Public Event MouseMove()
    Private Const WM_MOUSEMOVE As Integer = &H200

    Public Function PreFilterMessage(ByRef m As Message) As Boolean _
        Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
        Select Case m.Msg
            Case WM_MOUSEMOVE
                RaiseEvent MouseMove()
        End Select
        Return False
    End Function
#End Region

End Class
