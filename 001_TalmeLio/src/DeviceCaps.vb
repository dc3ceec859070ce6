' Reads display or printer metrics through the Win32 GetDeviceCaps call, using a device context
' taken either from a Graphics object or from a raw handle. Every public property passes a
' capability index to GetCapability. The inch sizes are the millimetre values multiplied by
' 0.03937. When a Graphics object is held, its handle is borrowed and released on each query, so
' no handle stays open between property reads.
Imports System.Runtime.InteropServices

Class DeviceCaps

    Private mGraphics As Graphics
    Private mhDC As IntPtr

    Public Sub New(ByVal g As Graphics)
        mGraphics = g
        mhDC = IntPtr.Zero
    End Sub

    ''' <summary>
    ''' The raw handle is used as given and never released here, so the caller keeps ownership and
    ''' must keep it valid while properties are read.
    ''' </summary>
    Public Sub New(ByVal hDC As IntPtr)
        mGraphics = Nothing
        mhDC = hDC
    End Sub

    Public ReadOnly Property HorizontalSizeInMillimeters() As Integer
        Get
            Return GetCapability(DeviceCapabilities.HORZSIZE)
        End Get
    End Property

    Public ReadOnly Property VerticalSizeInMillimeters() As Integer
        Get
            Return GetCapability(DeviceCapabilities.VERTSIZE)
        End Get
    End Property

    Public ReadOnly Property HorizontalSizeInInches() As Double
        Get
            ' Example: 300 mm times 0.03937 gives about 11.81 inches; a failed read of -1 becomes
            ' -0.03937.
            Return CDbl(HorizontalSizeInMillimeters) * 0.03937
        End Get
    End Property

    Public ReadOnly Property VerticalSizeInInches() As Double
        Get
            Return VerticalSizeInMillimeters * 0.03937
        End Get
    End Property

    Public ReadOnly Property HorizontalWidthInPixels() As Integer
        Get
            Return GetCapability(DeviceCapabilities.HORZRES)
        End Get
    End Property

    Public ReadOnly Property VerticalHeightInPixels() As Integer
        Get
            Return GetCapability(DeviceCapabilities.VERTRES)
        End Get
    End Property

    ''' <summary>
    ''' Logical pixels per inch along the width, which can differ from pixels divided by physical
    ''' inches.
    ''' </summary>
    Public ReadOnly Property DPIX() As Integer
        Get
            Return GetCapability(DeviceCapabilities.LOGPIXELSX)
        End Get
    End Property

    Public ReadOnly Property DPIY() As Integer
        Get
            Return GetCapability(DeviceCapabilities.LOGPIXELSY)
        End Get
    End Property

    Public ReadOnly Property PhysicalWidth() As Integer
        Get
            Return GetCapability(DeviceCapabilities.PHYSICALWIDTH)
        End Get
    End Property

    Public ReadOnly Property PhysicalHeight() As Integer
        Get
            Return GetCapability(DeviceCapabilities.PHYSICALHEIGHT)
        End Get
    End Property

    Public ReadOnly Property PhysicalOffsetX() As Integer
        Get
            Return GetCapability(DeviceCapabilities.PHYSICALOFFSETX)
        End Get
    End Property

    Public ReadOnly Property PhysicalOffsetY() As Integer
        Get
            Return GetCapability(DeviceCapabilities.PHYSICALOFFSETY)
        End Get
    End Property

    ''' <summary>
    ''' Returns -1 when no handle is available or the call throws; exceptions are swallowed, so
    ''' callers must treat negative results as failures.
    ''' </summary>
    Private Function GetCapability(ByVal intCapabilityIndex As Integer) As Integer
        Dim hDC As IntPtr = IntPtr.Zero
        Dim ret As Integer = -1
        Try
            If mGraphics Is Nothing Then
                hDC = mhDC
            Else
                hDC = mGraphics.GetHdc
            End If
            If Not hDC.Equals(IntPtr.Zero) Then
                ret = GetDeviceCaps(hDC, intCapabilityIndex)
            End If
        Catch ex As Exception
            'do nothing - leave at default vals
        Finally
            ' Only a handle obtained from GetHdc is released, and only when one was actually
            ' obtained; a constructor-supplied handle is left for its owner.
            If Not mGraphics Is Nothing Then
                'Only release this DC if it was created by this Graphics object
                If Not hDC.Equals(IntPtr.Zero) Then
                    mGraphics.ReleaseHdc(hDC)
                End If
            End If
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Each value is passed unchanged as the GDI index argument of GetDeviceCaps.
    ''' </summary>
    Private Enum DeviceCapabilities As Integer
        DRIVERVERSION = 0
        TECHNOLOGY = 2
        HORZSIZE = 4
        VERTSIZE = 6
        HORZRES = 8
        VERTRES = 10
        BITSPIXEL = 12
        LOGPIXELSX = 88
        LOGPIXELSY = 90
        DESKTOPHORZRES = 117
        DESKTOPVERTRES = 118
        PHYSICALOFFSETX = 112
        PHYSICALOFFSETY = 113
        PHYSICALWIDTH = 110
        PHYSICALHEIGHT = 111
    End Enum

    <DllImport("gdi32.dll")> _
    Private Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal intCapabilityIndex As Integer) As Integer
    End Function

End Class
