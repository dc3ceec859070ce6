' Declares the GDI calls and structures used to draw into device contexts: creating memory DCs and
' bitmaps, selecting objects into them, copying pixels with BitBlt, moving origins and releasing
' handles. Each DC or bitmap handle returned here belongs to the caller, who releases DCs with
' DeleteDC and bitmaps with DeleteObject. An object selected into a DC is normally selected back
' out, using the handle SelectObject returned, before either is deleted.
Imports System.Runtime.InteropServices

<Assembly: CLSCompliant(True)> 
Public Class Win32GDI
    Public Enum RasterOps As Integer
        ''' <summary>
        ''' SRCCOPY copies source pixels unchanged to the destination; BitBlt takes it through dwRop
        ''' as a UInteger, so callers convert the enum value.
        ''' </summary>
        SRCCOPY = &HCC0020
    End Enum

    ''' <summary>
    ''' Return values of GetClipBox: 0 means the call failed, and the others give the complexity of
    ''' the clip region.
    ''' </summary>
    Public Const RGN_ERROR As Integer = 0
    Public Const NULLREGION As Integer = 1
    Public Const SIMPLEREGION As Integer = 2
    Public Const COMPLEXREGION As Integer = 3

    ''' <summary>
    ''' Field order and 32-bit width must match the native RECT, because it is marshalled by layout.
    ''' </summary>
    Public Structure RECT
        Dim left, top, right, bottom As Integer
    End Structure '"RECT"

    ''' <summary>
    ''' Receives the previous origin from SetViewportOrgEx and SetWindowOrgEx.
    ''' </summary>
    Public Structure POINT
        Dim x As Integer
        Dim y As Integer
    End Structure

    ''' <summary>
    ''' Copies an nWidth by nHeight block from hdcSrc at (nXSrc, nYSrc) to hdcDest at (nXDest,
    ''' nYDest) with the raster operation in dwRop, returning False on failure.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="BitBlt")> _
    <CLSCompliant(False)> _
    Public Shared Function BitBlt( _
                ByVal hdcDest As IntPtr, _
                ByVal nXDest As Integer, _
                ByVal nYDest As Integer, _
                ByVal nWidth As Integer, _
                ByVal nHeight As Integer, _
                ByVal hdcSrc As IntPtr, _
                ByVal nXSrc As Integer, _
                ByVal nYSrc As Integer, _
                ByVal dwRop As UInteger) As Boolean
    End Function

    ''' <summary>
    ''' Returns IntPtr.Zero on failure; a bitmap it creates is released with DeleteObject.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="CreateBitmap")> _
    <CLSCompliant(False)> _
    Public Shared Function CreateBitmap( _
                ByVal nWidth As Integer, _
                ByVal nHeight As Integer, _
                ByVal cPlanes As UInteger, _
                ByVal cBitsPerPel As UInteger, _
                ByRef lpvBits As UInteger) As IntPtr
    End Function

    ''' <summary>
    ''' The new bitmap takes the colour format of the device behind hdc, so it can be selected into
    ''' a DC made by CreateCompatibleDC from the same hdc.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="CreateCompatibleBitmap")> _
    Public Shared Function CreateCompatibleBitmap( _
                ByVal hdc As IntPtr, _
                ByVal nWidth As Integer, _
                ByVal nHeight As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' Passing IntPtr.Zero gives a memory DC compatible with the screen.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="CreateCompatibleDC")> _
    Public Shared Function CreateCompatibleDC( _
                ByVal hdc As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' The names go in as plain ANSI strings; Nothing passes a null pointer. (A Declare passes them
    ''' by reference, which Mono cannot do for Nothing.)
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="CreateDCA", CharSet:=CharSet.Ansi)> _
    Public Shared Function CreateDC( _
        ByVal lpDriverName As String, _
        ByVal lpDeviceName As String, _
        ByVal lpOutput As String, _
        ByVal lpInitData As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Applies the DEVMODE bytes in bytDevMode, such as a buffer filled by DocumentProperties, to
    ''' an existing printer DC.
    ''' </summary>
    Public Declare Function ResetPrinterDC Lib "gdi32" Alias "ResetDCA" ( _
        ByVal hdc As IntPtr, _
        ByVal bytDevMode As Byte()) As Integer

    <DllImport("gdi32.dll", EntryPoint:="DeleteDC")> _
    Public Shared Function DeleteDC( _
                ByVal hDC As IntPtr) As Boolean
    End Function

    <DllImport("gdi32.dll", EntryPoint:="DeleteObject")> _
    Public Shared Function DeleteObject( _
                ByVal hgdiobj As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Fills lpRect with the smallest rectangle bounding the clip region, in logical units, and
    ''' returns one of the region constants above.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="GetClipBox")> _
    Public Shared Function GetClipBox( _
            ByVal hdc As IntPtr, _
            ByRef lpRect As Win32GDI.RECT) As Integer
    End Function

    ''' <summary>
    ''' Returns the handle of the object it replaces, which is what gets selected back before
    ''' cleanup.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="SelectObject")> _
    Public Shared Function SelectObject( _
            ByVal hdc As IntPtr, _
            ByVal hgdiobj As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Moves the device origin of hdc to (X, Y) and writes the old origin into lpPoint.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="SetViewportOrgEx")> _
    Public Shared Function SetViewportOrgEx( _
            ByVal hdc As IntPtr, _
            ByVal X As Integer, _
            ByVal Y As Integer, _
            ByRef lpPoint As Win32GDI.POINT) As Boolean
    End Function

    ''' <summary>
    ''' Moves the logical origin of hdc to (X, Y) and writes the old origin into lpPoint.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="SetWindowOrgEx")> _
    Public Shared Function SetWindowOrgEx( _
            ByVal hdc As IntPtr, _
            ByVal X As Integer, _
            ByVal Y As Integer, _
            ByRef lpPoint As Win32GDI.POINT) As Boolean
    End Function

End Class
