' Builds a Windows cursor from a bitmap and a hotspot: it fills an icon-info structure, copies it
' into unmanaged memory, and passes it to CreateIconIndirect, then wraps the returned handle. The
' last handle is kept in a field and destroyed on the next call. The caller's preview bitmap is
' disposed and replaced on every call.
Imports Cursor = System.Windows.Forms.Cursor

Public Class cZenleLixCursor
    <System.Runtime.InteropServices.DllImport("user32.dll")> Private Shared Function CreateIconIndirect(iconInfo As IntPtr) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> Public Shared Function DestroyIcon(handle As IntPtr) As Boolean
    End Function

    <System.Runtime.InteropServices.DllImport("gdi32.dll")> Public Shared Function DeleteObject(hObject As IntPtr) As Boolean
    End Function

    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Private Structure IconInfo
        Public fIcon As Boolean
        Public xHotspot As Integer
        Public yHotspot As Integer
        Public hbmMask As IntPtr
        Public hbmColor As IntPtr
    End Structure

    ''' <summary>
    ''' Icon handle wrapped by the returned Cursor, so that cursor stays usable only until the next
    ''' CreateCursor call destroys it.
    ''' </summary>
    Private curPtr As IntPtr

    ''' <summary>
    ''' To create a cursor, simply create a new Cursor object using the icon's handle
    ''' </summary>
    Public Function CreateCursor(bmp As Bitmap, ByRef _gCursorImage As Bitmap, _gHotSpotPt As Point, _gBlackBitBack As Boolean) As Cursor
        If _gCursorImage IsNot Nothing Then
            _gCursorImage.Dispose()
        End If
        If curPtr <> IntPtr.Zero Then
            DestroyIcon(curPtr)
        End If
        Dim tmp As IntPtr
        Dim ii As IconInfo = New IconInfo()
        ii.xHotspot = _gHotSpotPt.X
        ii.yHotspot = _gHotSpotPt.Y
        ' False marks the result as a cursor, so Windows uses the hotspot fields as the click
        ' point.
        ii.fIcon = False

        If _gBlackBitBack Then
            ' Transparent pixels are flattened onto fully transparent black instead of the default
            ' background.
            ii.hbmMask = bmp.GetHbitmap(Color.FromArgb(0, 0, 0, 0))
            ii.hbmColor = bmp.GetHbitmap(Color.FromArgb(0, 0, 0, 0))
        Else
            ii.hbmMask = bmp.GetHbitmap()
            ii.hbmColor = bmp.GetHbitmap()
        End If

        ' create cursor
        tmp = Runtime.InteropServices.Marshal.AllocHGlobal(Runtime.InteropServices.Marshal.SizeOf(ii))
        Runtime.InteropServices.Marshal.StructureToPtr(ii, tmp, True)
        curPtr = CreateIconIndirect(tmp)

        ' Icon.FromHandle does not take ownership, so curPtr stays valid after this copy.
        _gCursorImage = Icon.FromHandle(curPtr).ToBitmap()

        ' CreateIconIndirect copies the bitmaps, so the buffer and both GDI bitmaps can be freed
        ' at once.
        If tmp <> IntPtr.Zero Then
            Runtime.InteropServices.Marshal.FreeHGlobal(tmp)
        End If
        tmp = Nothing
        If ii.hbmMask <> IntPtr.Zero Then
            DeleteObject(ii.hbmMask)
        End If
        If ii.hbmColor <> IntPtr.Zero Then
            DeleteObject(ii.hbmColor)
        End If
        ii = Nothing

        Return New Cursor(curPtr)
    End Function
End Class
