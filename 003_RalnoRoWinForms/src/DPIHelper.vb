Imports System.Runtime.InteropServices

Public Module DPIHelper

    Friend ReadOnly Property IsDefaultDPI As Boolean
        Get
            ' A window handle of zero gives a Graphics for the whole screen.
            Using GraphicsObject As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                ' Mono's gdi32 (libgdiplus) has no GetDeviceCaps: there the screen's own DPI tells.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then Return GraphicsObject.DpiX = 96
                Dim hdc As IntPtr = GraphicsObject.GetHdc
                Dim horizontalResolution As Integer = GetDeviceCaps(hdc, DeviceCaps.HORZRES)
                Dim desktopHorizontalResolution As Integer = GetDeviceCaps(hdc, DeviceCaps.DESKTOPHORZRES)
                ' DESKTOPHORZRES is the physical width and HORZRES the width reported to this
                ' process. For example, 1920 / 1280 * 96 gives 144, which is not default.
                Dim horizontalDPI As Integer = CInt(96.0F * desktopHorizontalResolution / horizontalResolution)
                ' The handle from GetHdc must be released before the Graphics object is
                ' disposed.
                GraphicsObject.ReleaseHdc(hdc)
                Return horizontalDPI = 96
            End Using
        End Get
    End Property

    ''' <summary>
    ''' used to query device context for information about a device
    ''' </summary>
    ''' <param name="hdc">Device Context</param>
    ''' <param name="nIndex">Index of the info to be rtnd</param>
    ''' <returns>device cap int val</returns>
    <DllImport("gdi32.dll")> Friend Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As DeviceCaps) As Integer

    End Function

    'found at http://www.pinvoke.net/default.aspx/gdi32/GetDeviceCaps.html
    Public Enum DeviceCaps
        LOGPIXELSX = 88 'Logical pixels/inch in X 
        HORZRES = 8 '/* Horizontal width in pixels */ 
        DESKTOPHORZRES = 118 'Horizontal width of entire desktop in pixels
    End Enum

End Module
