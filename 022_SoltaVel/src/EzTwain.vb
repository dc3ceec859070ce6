' Wraps the native EZTW32.dll library to acquire images from a TWAIN source. Acquire stores the
' handle of the acquired native image in mhDIB, Save writes that image to a file, and Free
' releases it. Both acquire methods free any held image first, so at most one native image is kept
' at a time. Acquire must come before Save. Dispose frees the image as well. The public shared
' imports for choosing and listing sources are called directly.
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors

Public Class EzTwain : Implements IDisposable

	' Twain Functions
	' ===============
	<DllImport("EZTW32.dll")> _
	Public Shared Function TWAIN_SelectImageSource(ByVal hwnd As IntPtr) As Integer
	End Function

	<DllImport("EZTW32.dll")> _
	Public Shared Function TWAIN_GetSourceList() As Integer
	End Function

	<DllImport("EZTW32.dll")> _
		Public Shared Function TWAIN_OpenSource(ByVal strSourceName As String) As Integer
	End Function

	''' <summary>
	''' VBByRefStr passes the string by reference so the native call can write a source name back
	''' into the caller's variable.
	''' </summary>
	<DllImport("EZTW32.dll")> _
		Public Shared Function TWAIN_GetNextSourceName(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strSourceName As String) As Integer
	End Function

	<DllImport("EZTW32.dll")> _
	Private Shared Function TWAIN_AcquireToClipboard(ByVal nAppWind As IntPtr, ByVal nPixelTypes As Integer) As Boolean
	End Function

	<DllImport("EZTW32.dll")> _
	Private Shared Function TWAIN_AcquireNative(ByVal nAppWind As IntPtr, ByVal nPixelTypes As Integer) As IntPtr
	End Function

	<DllImport("EZTW32.dll")> _
	Private Shared Function TWAIN_WriteNativeToFilename(ByVal nDIB As IntPtr, ByVal strFileName As String) As Integer
	End Function

	<DllImport("EZTW32.dll")> _
	Private Shared Function TWAIN_FreeNative(ByVal nDIB As IntPtr) As Integer
	End Function

	<DllImport("EZTW32.dll")> _
		Public Shared Function TWAIN_SetMultiTransfer(ByVal nFlag As Integer) As Integer
	End Function

	Private mblnDisposed As Boolean = False
	''' <summary>
	''' Handle of the held native image; IntPtr.Zero means none is held.
	''' </summary>
	Private mhDIB As IntPtr = IntPtr.Zero

	Public Function AcquireToClipboard(ByVal hAppWind As IntPtr, ByVal nPixelTypes As Integer) As Boolean
		' The clipboard transfer does not use mhDIB, but any previously held image is still
		' released first.
		Me.Free()
		Return TWAIN_AcquireToClipboard(hAppWind, nPixelTypes)
	End Function

	Public Sub Acquire(ByVal hAppWind As IntPtr, ByVal nPixelTypes As Integer)
		Me.Free()
		Me.mhDIB = TWAIN_AcquireNative(hAppWind, nPixelTypes)
		' A zero handle means acquisition failed; mhDIB stays Zero and the caller gets an
		' exception.
		If Me.mhDIB.Equals(IntPtr.Zero) Then
			Throw New Exception("Failed to acquire image.")
		End If
	End Sub

	Public Sub Save(ByVal strFileName As String)
		' The native call reports success with 0; any other result is raised as an exception
		' naming the file.
		If TWAIN_WriteNativeToFilename(Me.mhDIB, strFileName) <> 0 Then
			Throw New Exception("Failed to save " & strFileName & ".")
		End If

	End Sub

	Public Sub Free()
		If Not Me.mhDIB.Equals(IntPtr.Zero) Then
			' The handle is cleared only when the native free reports 0, so a failed free keeps it
			' and a later Free tries again.
			If TWAIN_FreeNative(Me.mhDIB) = 0 Then
				Me.mhDIB = IntPtr.Zero
			End If
		End If
	End Sub

	Public ReadOnly Property DIBHandle() As IntPtr
		Get
			Return Me.mhDIB
		End Get
	End Property

	Public Sub Dispose() Implements IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	Protected Sub Dispose(ByVal disposing As Boolean)
		Try
			' The flag makes repeated Dispose calls do nothing after the first one has freed the
			' image.
			If Not mblnDisposed Then
				If disposing Then
					' Dispose managed resources.
				End If
				' Release unmanaged resources.
				Free()
				mblnDisposed = True
			End If

		Catch excError As Exception
			XtraMessageBox.Show("An error occurred in EZTwain:Dispose. Please save a copy of this error message and notify DRADEREX." & vbCrLf & _
			 excError.Message & vbCrLf & excError.StackTrace, "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

End Class
