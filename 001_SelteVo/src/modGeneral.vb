Option Compare Text

''' <summary>
''' Small general helpers used across the program.
''' </summary>
Public Module modGeneral

    ''' <summary>
    ''' A colour packed red + green*256 + blue*65536 (ColorTypes); a negative value is "no colour"
    ''' and gives Transparent.
    ''' </summary>
    Public Function ColorFromColorTypes(ByVal inColor As Integer) As Color
        If inColor < 0 Then Return Color.Transparent
        Return Color.FromArgb(255, inColor And &HFF, (inColor >> 8) And &HFF, (inColor >> 16) And &HFF)
    End Function

    ''' <summary>
    ''' Logs the pending VB error (Err) of an On Error handler and clears it.
    ''' </summary>
    Public Sub GetFWError()
        If Err.Number <> 0 Then
            cApp.HandleException(Err.GetException, Err.Source, Err.Description, ExceptionActions.AddToLog, ExceptionLevels.Warning)
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' The program's icon and centred placement for a dialog.
    ''' </summary>
    Public Sub ConfromFormToZENLELIXStandards(ByVal inForm As Form)
        If cApp.AppIcon IsNot Nothing Then inForm.Icon = cApp.AppIcon
        inForm.StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Tool images are drawn with magenta as the transparent colour.
    ''' </summary>
    Public Sub FixToolBarTranspareantColor(ByVal inBar As ToolStrip)
        For Each it As ToolStripItem In inBar.Items
            it.ImageTransparentColor = Color.Magenta
        Next
    End Sub

End Module
