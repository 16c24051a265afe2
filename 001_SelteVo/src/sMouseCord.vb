Public Structure sMouseCord
    Dim Button As System.Windows.Forms.MouseButtons
    Dim Key As System.Windows.Forms.Keys

    ''' <summary>
    ''' Mouse X cordinate in pixels, positive to the right
    ''' </summary>
    Dim XDev As Single
    ''' <summary>
    ''' Mouse Y cordinate in the pixel
    ''' </summary>
    Dim YDev As Single

    Dim XRaw As Double
    Dim YRaw As Double
    Dim X As Double
    Dim Y As Double
    ''' <summary>
    ''' Active and Cancel both start as False in a new instance.
    ''' </summary>
    Dim Active As Boolean
    Dim Cancel As Boolean
End Structure

''' <summary>
''' Args is a reference type, so copying this structure shares the same event arguments.
''' </summary>
Public Structure sMouseEventCords
    Dim Args As System.Windows.Forms.MouseEventArgs
    Dim EventOn As Boolean
    Dim X As Double
    Dim Y As Double

End Structure
