' Wraps the user32 caret functions for one control and keeps two flags that track whether a caret
' exists and whether it is visible. Create must succeed before Show, Hide, SetBlinkTime,
' SetPosition or GetPosition do anything. Destroy clears both flags, so Create can run again. Each
' public method first checks the disposed flag, then the state flags, and calls into Win32 only
' when the call would change state; it returns True on success. Exceptions are caught inside each
' method and reported through GarreFenDlg.ShowError, after which the method returns its default
' value instead of rethrowing.
Imports Draderex

Public Class Caret
    Implements IDisposable

#Region " Win32 DllImports "
    ''' <summary>
    ''' CreateCaret gives the window a new caret shape. Win32 keeps one caret per thread, which is
    ''' why DestroyCaret below takes no window handle.
    ''' </summary>
    Private Declare Function CreateCaret Lib "user32" (ByVal hwnd As IntPtr, ByVal hBitmap As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As Boolean

    Private Declare Function ShowCaret Lib "user32" (ByVal hwnd As IntPtr) As Boolean

    Private Declare Function HideCaret Lib "user32" (ByVal hwnd As IntPtr) As Boolean

    Private Declare Function DestroyCaret Lib "user32" () As Boolean

    Private Declare Function SetCaretBlinkTime Lib "user32" (ByVal uMSeconds As Int32) As Boolean

    Private Declare Function SetCaretPos Lib "user32" (ByVal x As Int32, ByVal y As Int32) As Boolean

    ''' <summary>
    ''' Fills a Win32POINT by reference with the caret position in the owning window's client
    ''' coordinates.
    ''' </summary>
    Private Declare Function GetCaretPos Lib "user32" (ByRef ptWin32 As Win32POINT) As Boolean
#End Region

#Region " Interop Helper "
    ''' <summary>
    ''' Matches the Win32 POINT layout of two 32-bit integers, so GetCaretPos can write into it
    ''' directly.
    ''' </summary>
    Private Structure Win32POINT
        Dim x As Int32
        Dim y As Int32
    End Structure
#End Region

#Region " Member Variables "
    Private mblnDisposed As Boolean = False
    ''' <summary>
    ''' The control whose window handle owns the caret. Reading its Handle creates the window handle
    ''' if it does not exist yet.
    ''' </summary>
    Private mctl As Control
    Private mblnCaretCreated As Boolean = False
    ''' <summary>
    ''' Tracks visibility so each Show and Hide passes through to Win32 only once. Win32 counts hide
    ''' calls, so unmatched calls would leave the caret hidden.
    ''' </summary>
    Private mblnShown As Boolean = False
#End Region

#Region " Constructor "
    Public Sub New(ByVal ctl As Control)
        MyBase.New()

        mctl = ctl
    End Sub
#End Region

#Region " CreateCaret Methods "
    Public Function Create(ByVal hBitmap As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As Boolean
        Try
            If mblnDisposed Then
                Throw New ObjectDisposedException("Caret")
            End If

            ' A second Create while a caret exists returns False and leaves the current caret
            ' alone. Call Destroy first to change its shape.
            If mblnCaretCreated Then
                Return False
            End If

            If CreateCaret(mctl.Handle, hBitmap, nWidth, nHeight) Then
                mblnCaretCreated = True
            End If

            Return mblnCaretCreated

        Catch ex As Exception
            ' After the error is shown the function returns False, the default for Boolean.
            Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:Caret:Create", ex)

        End Try
    End Function

    'Takes a bitmap caret and fits it to the given Width/height
    Public Function Create(ByVal hBitmap As IntPtr) As Boolean
        Try
            If mblnDisposed Then
                Throw New ObjectDisposedException("Caret")
            End If

            If mblnCaretCreated Then
                Return False
            End If

            ' Width and height are passed as zero, so the caret takes its size from the bitmap in
            ' hBitmap.
            If CreateCaret(mctl.Handle, hBitmap, 0, 0) Then
                mblnCaretCreated = True
            End If

            Return mblnCaretCreated

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:Caret:Create", ex)

        End Try
    End Function
#End Region

#Region " ShowCaret Methods "
    Public Function Show() As Boolean
        Try
            If mblnDisposed Then
                Throw New ObjectDisposedException("Caret")
            End If

            If Not mblnCaretCreated Then
                Return False
            End If

            ' If the caret is already visible this returns False rather than calling ShowCaret
            ' again, which keeps one show per hide.
            If mblnShown Then
                Return False
            End If

            If ShowCaret(mctl.Handle) Then
                mblnShown = True
            End If

            Return mblnShown

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:Caret:Show", ex)

        End Try
    End Function
#End Region

#Region " HideCaret Methods "
    Public Function Hide() As Boolean
        Try
            If mblnDisposed Then
                Throw New ObjectDisposedException("Caret")
            End If

            If Not mblnCaretCreated Then
                Return False
            End If

            If Not mblnShown Then
                Return False
            End If

            ' The flag clears only when Win32 reports success, so after a failed HideCaret the
            ' object still treats the caret as shown.
            If HideCaret(mctl.Handle) Then
                mblnShown = False

                Return True
            End If

            Return False

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:Caret:Hide", ex)

        End Try
    End Function
#End Region

#Region " Destroy Methods "
    Public Function Destroy() As Boolean
        Try
            If mblnDisposed Then
                Throw New ObjectDisposedException("Caret")
            End If

            If Not mblnCaretCreated Then
                Return False
            End If

            ' Both flags reset together, because a destroyed caret can be neither shown nor moved.
            ' After this, Create may be called again.
            If DestroyCaret() Then
                mblnCaretCreated = False
                mblnShown = False

                Return True
            End If

            Return False

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:Caret:Destroy", ex)

        End Try
    End Function
#End Region

#Region " SetBlinkTime Methods "
    Public Function SetBlinkTime(ByVal uMSeconds As Integer) As Boolean
        Try
            If mblnDisposed Then
                Throw New ObjectDisposedException("Caret")
            End If

            If Not mblnCaretCreated Then
                Return False
            End If

            ' The Win32 blink time is a system-wide setting, so it affects carets in other windows
            ' too. The created check only gates the call.
            If SetCaretBlinkTime(uMSeconds) Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:Caret:SetBlinkTime", ex)

        End Try
    End Function
#End Region

#Region " SetPosition Methods "
    Public Function SetPosition(ByVal x As Integer, ByVal y As Integer) As Boolean
        Try
            If mblnDisposed Then
                Throw New ObjectDisposedException("Caret")
            End If

            If Not mblnCaretCreated Then
                Return False
            End If

            ' x and y are client coordinates of mctl's window. The caret moves whether it is shown
            ' or hidden.
            If SetCaretPos(x, y) Then
                Return True
            End If

            Return False

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:Caret:SetPosition", ex)

        End Try
    End Function
#End Region

#Region " GetPosition Methods "
    Public Function GetPosition() As Point
        ' Point.Empty (0, 0) comes back when the caret does not exist, when GetCaretPos fails or
        ' when an error is reported. Callers cannot tell those cases from a caret at the origin.
        Dim ret As Point = Point.Empty

        Try
            If mblnDisposed Then
                Throw New ObjectDisposedException("Caret")
            End If

            If Not mblnCaretCreated Then
                ' Unlike the other methods, a missing caret is raised as an exception here, so it
                ' is reported through ShowError before the empty point is returned.
                Throw New Exception("Caret not created.")
            End If

            Dim ptWin32 As Win32POINT
            If GetCaretPos(ptWin32) Then
                ret.X = ptWin32.x
                ret.Y = ptWin32.y
            End If

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:Caret:GetPosition", ex)
        End Try

        Return ret
    End Function
#End Region

#Region " Implements IDisposable "
    Protected ReadOnly Property HasBeenDisposed() As Boolean
        Get
            Return Me.mblnDisposed
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the explicit Dispose path (blnDisposing True) releases the caret, and only if Create
    ''' succeeded. Errors here go to a message box rather than through GarreFenDlg.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        Try
            If Not Me.mblnDisposed Then
                If blnDisposing Then
                    If Me.mblnCaretCreated Then
                        DestroyCaret()
                        Me.mblnDisposed = True
                    End If
                End If
            End If

        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in Caret:Dispose. Please save a copy of this error message and notify DRADEREX." + Microsoft.VisualBasic.vbCrLf + ex.Message + Microsoft.VisualBasic.vbCrLf + ex.StackTrace, "DRADEREX Error!", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub
#End Region
End Class
