''' <summary>
''' Shared flags and helpers for the user interface, with no instance state. DoNotDoEvents and
''' DoNotDisturbMousePointer act as switches that SapDoEvents and SetScreenMousePointer check before
''' touching the message loop or the cursor. The string and path helpers use the 1-based Visual
''' Basic Mid, Len and InStr. The colour helpers convert between the Visual Basic RGB integer layout
''' and System.Drawing.Color. GetImageFromGraphicsDirect copies screen content through the GDI
''' BitBlt call.
''' </summary>
Public Class xGlobal

    Public Const POINT_OBJECT As Short = 1

    Private Shared m_ProgramForRelease As Boolean = False

#Region "Resource file usage"
    ''' <summary>
    ''' Typically set to true during the DEBUG process, but set to false for Release versions
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property ProgramForRelease() As Boolean
        Get
            Return m_ProgramForRelease
        End Get
        Set(ByVal value As Boolean)
            m_ProgramForRelease = value
        End Set
    End Property
#End Region

#Region "Do Not Do Events"
    Private Shared m_DoNotDoEvents As Boolean
    Public Shared Property DoNotDoEvents() As Boolean
        Get
            Return m_DoNotDoEvents
        End Get
        Set(value As Boolean)
            m_DoNotDoEvents = value
        End Set
    End Property

#End Region

#Region "Max Number of Concurrent SapWindows"
    Private Shared m_MaxWindows As Integer
    Public Shared Property MaxWindows() As Integer
        Get
            Return m_MaxWindows
        End Get
        Set(value As Integer)
            m_MaxWindows = value
        End Set
    End Property

#End Region

#Region "Trinkets Not dealing with Cursors"
    Private Shared m_OtherModelChanged As Boolean
    Public Shared Property OtherModelChanged() As Boolean
        Get
            Return m_OtherModelChanged
        End Get
        Set(ByVal value As Boolean)
            m_OtherModelChanged = value
        End Set
    End Property

    Private Shared m_DoNotDisturbMousePointer As Boolean
    Public Shared Property DoNotDisturbMousePointer() As Boolean
        Get
            Return m_DoNotDisturbMousePointer
        End Get
        Set(value As Boolean)
            m_DoNotDisturbMousePointer = value
        End Set
    End Property

#End Region

#Region "String Trimming"
    ''' <summary>
    ''' Trims the string and then drops every remaining space. The parameter is ByRef, so the
    ''' caller's variable is also replaced by its trimmed form. For "  a b  ", the caller keeps "a
    ''' b" and the function returns "ab".
    ''' </summary>
    Public Shared Function RemoveSpaces(ByRef tmpString As String) As String
        Dim tString As String
        Dim aString As String
        Dim i As Integer
        tString = ""
        tmpString = Trim(tmpString)
        For i = 1 To Len(tmpString)
            aString = Mid(tmpString, i, 1)
            If aString <> " " Then
                tString = tString & aString
            End If
        Next i
        RemoveSpaces = tString
    End Function
    ''' <summary>
    ''' Same as RemoveSpaces, but periods are also dropped, so "1.2 m" gives "12m".
    ''' </summary>
    Public Shared Function RemoveSpacesAndPeriods(ByRef tmpString As String) As String
        Dim tString As String
        Dim aString As String
        Dim i As Integer
        tString = ""
        tmpString = Trim(tmpString)
        For i = 1 To Len(tmpString)
            aString = Mid(tmpString, i, 1)
            If aString <> " " And aString <> "." Then
                tString = tString & aString
            End If
        Next i
        RemoveSpacesAndPeriods = tString
    End Function
#End Region

#Region "SapDoEvents"
    ''' <summary>
    ''' When DoNotDoEvents is set, pending messages are not processed. Otherwise the cursor is saved
    ''' first and put back afterwards, because message handling can change Cursor.Current.
    ''' </summary>
    Public Shared Sub SapDoEvents()
        Dim PointerType As System.Windows.Forms.Cursor
        PointerType = System.Windows.Forms.Cursor.Current
        If DoNotDoEvents = False Then
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = PointerType
        End If

    End Sub
#End Region


#Region "GetFilePath"

    Private Shared m_ExternalResourceFileAvailable As Boolean = False
    Private Shared m_UseExternalResourceFile As Boolean = False
    Private Shared m_IniFileSaysUseExternalResourceFile As Boolean = False

#Region "Use Application Resources Properties"

    ''' <summary>
    ''' To be set by the calling program in the Release Version
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property ExternalResourceFileAvailable() As Boolean
        Get
            Return m_ExternalResourceFileAvailable
        End Get
        Set(ByVal value As Boolean)
            m_ExternalResourceFileAvailable = value
        End Set
    End Property

    Public Shared Property UseExternalResourceFile() As Boolean
        Get
            Return m_UseExternalResourceFile
        End Get
        Set(ByVal value As Boolean)
            m_UseExternalResourceFile = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' This is actually NOT GETTING the autuo-user mode or Basic-mode value from 
    ''' the INI file. It is merely SETTING that value from the INI file to be gotten
    ''' when it needs to be accessed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property IniFileSaysUseExternalResourceFile() As Boolean
        Get
            Return m_IniFileSaysUseExternalResourceFile
        End Get
        Set(ByVal value As Boolean)
            m_IniFileSaysUseExternalResourceFile = value
        End Set
    End Property
    ''' <summary>
    ''' Strips characters from the end until the last one is a backslash, and returns the folder
    ''' with its trailing separator. "C:\a\b.txt" gives "C:\a\", and a name with no backslash gives
    ''' "". The argument is not changed.
    ''' </summary>
    Public Shared Function GetFilePath(ByRef fileName As String) As String
        Dim tString As String
        Dim aString As String
        Dim i As Integer
        tString = fileName
        For i = Len(tString) To 1 Step -1
            aString = Mid(tString, i, 1)
            If aString = "\" Then
                Exit For
            End If
            tString = Mid(tString, 1, i - 1)
        Next i

        Return tString
    End Function

#End Region

#Region "Colors"
    Private Shared m_ColorArg As Integer
    ''' <summary>
    ''' The shared counter is incremented before use, so calls give QBColor 9 to 15, then 8, and
    ''' repeat. Once the counter passes 2000000 it goes back to 0.
    ''' </summary>
    Public Shared Function GetQBColor() As Integer

        m_ColorArg = m_ColorArg + 1
        Dim lColor As Integer = QBColor(m_ColorArg Mod 8 + 8)
        If m_ColorArg > 2000000 Then m_ColorArg = 0

        Return lColor
    End Function

#End Region

#Region "RemoveExtension"
    ''' <summary>
    ''' Only the last three or four positions are searched, so only extensions of up to three
    ''' characters are removed. "C:\d\file.txt" gives "C:\d\file", and "a.json" is returned
    ''' unchanged. If a backslash follows the dot, as in "a.\b", the name is kept whole.
    ''' </summary>
    Public Shared Function RemoveExtension(ByRef FileName As String) As String
        Dim iper As Integer
        Dim tFile As String = FileName
        Dim bSlash As Boolean = False
        Dim Numlook As Integer = 3
        If Len(FileName) <= Numlook Then Numlook = Len(FileName) - 1
        Dim i As Integer
        For i = Len(FileName) To Len(FileName) - Numlook Step -1
            iper = InStr(i, FileName, ".")
            If InStr(i, FileName, "\") <> 0 Then bSlash = True
            If iper <> 0 Then
                If bSlash Then Exit For
                tFile = Left(FileName, i - 1)
                Exit For
            End If
        Next i
        RemoveExtension = tFile
    End Function
#End Region

#Region "SapScreenMousePointer"
    Public Shared Sub SetScreenMousePointer(ByVal ptype As System.Windows.Forms.Cursor)
        If DoNotDisturbMousePointer = False Then
            System.Windows.Forms.Cursor.Current = ptype
        End If
    End Sub
#End Region

#Region "GetMultiples"

    Public Shared Function ModifyCoordinate(ByVal LeastCount As Double, ByVal inValue As Double) As Double
        ModifyCoordinate = GetMultipleOfbaseDouble(inValue, LeastCount)
    End Function
    ''' <summary>
    ''' CType to Integer rounds half to even. Value 7.3 with base 2 gives 3.65, which rounds to 4,
    ''' so the result is 8. Value 5 with base 2 gives 2.5, which rounds to 2, so the result is 4.
    ''' Base 0 returns 0.
    ''' </summary>
    Public Shared Function GetMultipleOfbaseDouble(ByVal Value As Double, ByVal Base As Double) As Double
        If Base = 0 Then Return 0

        Return CType(Value / Base, Integer) * Base
    End Function
#End Region

    ''' <summary>
    ''' Values beyond the Integer range are clamped. Other values go through Math.Round, which
    ''' rounds half to even, so 2.5 gives 2 and 3.5 gives 4.
    ''' </summary>
    Public Shared Function SetDoubleToInteger(ByRef x As Double) As Integer
        If x > 2147483647 Then
            SetDoubleToInteger = Integer.MaxValue
        ElseIf x < -2147483648 Then
            SetDoubleToInteger = Integer.MinValue
        Else
            SetDoubleToInteger = Math.Round(x)
        End If
    End Function


    ' Performs a bitblt from the specified graphics context
    Public Declare Auto Function BitBlt Lib "GDI32.DLL" ( _
         ByVal hdcDest As IntPtr, _
         ByVal nXDest As Int32, _
         ByVal nYDest As Int32, _
         ByVal nWidth As Integer, _
         ByVal nHeight As Int32, _
         ByVal hdcSrc As IntPtr, _
         ByVal nXSrc As Int32, _
         ByVal nYSrc As Int32, _
         ByVal dwRop As Int32 _
        ) As Boolean

    ''' <summary>
    ''' Performs Memcopy from Source graphics Context to the Bitmap Context to assure all render parts of the graphics are copied
    ''' </summary>
    ''' <param name="grap"></param>
    ''' <param name="rect"></param>
    ''' <returns></returns>
    Public Shared Function GetImageFromGraphicsDirect(ByVal grap As Graphics, ByVal rect As RectangleF) As Bitmap

        ' Copies the rect area of the source device context into a new bitmap of that size. Both
        ' device handles are released before the Graphics objects are used again, and a clone is
        ' returned so that the working bitmap and its Graphics can be disposed.
        Dim temp As Bitmap

        Dim source As Graphics = grap
        temp = New Bitmap(CType(rect.Width, Integer), CType(rect.Height, Integer))
        Dim target As Graphics = Graphics.FromImage(temp)
        Dim sourceHandle As IntPtr = source.GetHdc
        Dim targetHandle As IntPtr = target.GetHdc
        ' The last argument is passed as the raster operation code of the BitBlt call.
        BitBlt( _
             targetHandle, _
             0, _
             0, _
             CType(rect.Width, Integer), _
             CType(rect.Height, Integer), _
             sourceHandle, _
             CType(rect.X, Integer), _
             CType(rect.Y, Integer), _
             13369376 _
             )
        source.ReleaseHdc(sourceHandle)
        target.ReleaseHdc(targetHandle)
        Dim img As Bitmap = CType(temp.Clone(), Bitmap)
        target.Dispose()
        temp.Dispose()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Return img
    End Function

#Region "Color Conversions"
    ''' <summary>
    ''' RGB packs r + 256 * g + 65536 * b, and GetRGBFromIntegerColor reverses it. Color (30, 20,
    ''' 10) becomes 660510, which turns back into r = 30, g = 20 and b = 10.
    ''' </summary>
    Public Shared Function GetSystemColorFromIntegerColor(ByVal MyColor As Integer) As Color
        Dim r, g, b As Integer
        GetRGBFromIntegerColor(MyColor, r, g, b)
        Return Color.FromArgb(r, g, b)
    End Function
    Public Shared Function GetIntegerColorFromSystemColor(ByVal MyColor As Color) As Integer
        Return RGB(MyColor.R, MyColor.G, MyColor.B)
    End Function
    Public Shared Function GetRGBFromIntegerColor(ByVal MyColor As Integer, ByRef r As Integer, ByRef g As Integer, ByRef b As Integer) As Color
        b = Int(MyColor / 65536#)
        Dim tmpColor As Color
        Dim tmpColorI As Integer = MyColor - b * 65536#
        g = Int(tmpColorI / 256#)
        tmpColorI = tmpColorI - g * 256
        r = tmpColorI
        Return tmpColor
    End Function

#End Region

End Class
