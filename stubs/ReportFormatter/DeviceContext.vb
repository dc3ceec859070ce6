' Part of the report formatter stand-in (stands in for the AMSREPORTFORMATTER COM component): the
' device context a caller hands over as a 32-bit number, opened as a Graphics to draw on. Under Mono a
' device context is the libgdiplus Graphics of the caller's GetHdc; the gdi32 stand-in (stubs/win32)
' knows its full handle and the viewport origin set on it. The caller holds that Graphics busy while the
' formatter draws, so it is released for the drawing and taken again after, as GDI would leave it.
Imports System.Runtime.InteropServices

Namespace AMSREPORTFORMATTER

    Friend NotInheritable Class DeviceContext
        Implements IDisposable

        Private Declare Function GdiStandInResolveDC Lib "gdi32" (ByVal low As Integer, ByRef originX As Integer, ByRef originY As Integer) As IntPtr
        Private Declare Function GdipReleaseDC Lib "gdiplus" (ByVal graphics As IntPtr, ByVal hdc As IntPtr) As Integer
        Private Declare Function GdipGetDC Lib "gdiplus" (ByVal graphics As IntPtr, ByRef hdc As IntPtr) As Integer

        Private mHandle As IntPtr
        Private mReleased As Boolean
        Private mSameObject As Boolean
        Private mState As Drawing2D.GraphicsState
        Private mDpi As Single
        Public ReadOnly Graphics As Graphics

        Private Sub New(ByVal handle As IntPtr, ByVal originX As Integer, ByVal originY As Integer)
            mHandle = handle
            mReleased = GdipReleaseDC(handle, handle) = 0
            Graphics = Graphics.FromHdc(handle)
            ' A printer page gives back its own Graphics; a bitmap or window gives a new one on it.
            Dim own As IntPtr = Graphics.GetHdc()
            mSameObject = own = handle
            Graphics.ReleaseHdc(own)
            mDpi = Graphics.DpiY
            mState = Graphics.Save()
            Graphics.ResetTransform()
            Graphics.PageUnit = GraphicsUnit.Pixel
            Graphics.TranslateTransform(originX, originY)
        End Sub

        ''' <summary>A printer page (libgdiplus PostScript) draws text larger than it measures it, by
        ''' its resolution over 72; a bitmap or window draws it as measured.</summary>
        Public ReadOnly Property TextScale() As Single
            Get
                Return If(mSameObject, mDpi / 72.0F, 1.0F)
            End Get
        End Property

        Public Shared Function Open(ByVal hdc As Integer) As DeviceContext
            Dim x, y As Integer
            Dim handle As IntPtr = IntPtr.Zero
            If hdc <> 0 Then handle = GdiStandInResolveDC(hdc, x, y)
            If handle = IntPtr.Zero AndAlso hdc <> 0 Then handle = NearbyHandle(hdc)
            If handle = IntPtr.Zero Then Throw New FormatterException(FormatterException.BadDeviceContext)
            Return New DeviceContext(handle, x, y)
        End Function

        ''' <summary>
        ''' A device context taken (GetHdc) without any GDI call on it: its Graphics was allocated
        ''' where a Graphics made now on this thread is, so the upper half of the address is taken
        ''' from one. It is used only when that address is mapped and is a Graphics its caller holds.
        ''' </summary>
        Private Shared Function NearbyHandle(ByVal hdc As Integer) As IntPtr
            Dim probe As Long
            Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
                Dim own As IntPtr = g.GetHdc()
                probe = own.ToInt64()
                g.ReleaseHdc(own)
            End Using
            Dim candidate As Long = (probe And &HFFFFFFFF00000000L) Or (CLng(hdc) And &HFFFFFFFFL)
            If Not Mapped(candidate, 64) Then Return IntPtr.Zero
            Dim handle As New IntPtr(candidate)
            ' Only a Graphics held by its caller can be released here; it is taken again at once.
            If GdipReleaseDC(handle, handle) <> 0 Then Return IntPtr.Zero
            Dim again As IntPtr
            GdipGetDC(handle, again)
            Return handle
        End Function

        Private Shared Function Mapped(ByVal address As Long, ByVal length As Integer) As Boolean
            Try
                For Each line As String In IO.File.ReadAllLines("/proc/self/maps")
                    Dim range As String() = line.Split(" "c)(0).Split("-"c)
                    Dim first As Long = Convert.ToInt64(range(0), 16), last As Long = Convert.ToInt64(range(1), 16)
                    If address >= first AndAlso address + length <= last Then Return line.Split(" "c)(1).StartsWith("r")
                Next
            Catch ex As IO.IOException
            End Try
            Return False
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Graphics.Restore(mState)
            If mSameObject Then
                ' The Graphics is the caller's own: it must live on after this wrapper.
                GC.SuppressFinalize(Graphics)
            Else
                Graphics.Dispose()
            End If
            If mReleased Then
                Dim again As IntPtr
                GdipGetDC(mHandle, again)
            End If
        End Sub
    End Class

End Namespace
