' Loads a predefined system warning icon when the form loads and paints it beside the statement
' label on every repaint. OnLoad fills mIcon once, and OnPaint only reads it. While mIcon is still
' Nothing, OnPaint draws no icon, so a failed load just leaves the form without it.
Option Strict On
Option Explicit On 

Imports Draderex.Utils

Public Class FixMarginsForm

    ''' <summary>
    ''' Set only by OnLoad from a system icon handle; Nothing before that or if the load fails.
    ''' </summary>
    Private mIcon As Icon

#Region "User32.DLL Methods & Consts"

    Private Declare Function LoadIconA Lib "user32.dll" (ByVal hIcon As IntPtr, ByVal lpIconName As Integer) As IntPtr
    ' Not used in this example. For getting your own .exe icons.
    Private Declare Function LoadImageA Lib "user32.dll" (ByVal hInstance As IntPtr, ByVal lpszName As Integer, ByVal uType As UInteger, ByVal cxDesired As Integer, ByVal cyDesired As Integer, ByVal fuLoad As UInteger) As IntPtr
    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean
    Private Declare Function GetLastError Lib "kernel32.dll" () As UInteger

    Const LR_DEFAULTSIZE As Integer = 64

    Const IMAGE_BITMAP As Integer = 0
    Const IMAGE_ICON As Integer = 1
    Const OIC_BANG As Integer = &H7F03
    Const OIC_WARNING As Integer = &H7F03

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        Dim lpIcon As Integer = OIC_WARNING
        Dim hIcon As IntPtr
        Dim ercd As UInteger

        ' Kept in its own Try so a failure in the Load handlers is reported but does not stop the
        ' icon from being loaded below.
        Try
            MyBase.OnLoad(e)
        Catch exc As Exception
            GarreFenDlg.ShowError("An error occurred in FixMarginsForm.OnLoad.", exc)
        End Try

        Try

            ' With a null module handle, LoadIconA returns one of the system's predefined icons,
            ' chosen by the integer identifier.
            hIcon = LoadIconA(IntPtr.Zero, lpIcon)
            If hIcon.Equals(IntPtr.Zero) Then
                ' Problem.
                ercd = CUInt(System.Runtime.InteropServices.Marshal.GetLastWin32Error())
            Else
                mIcon = Icon.FromHandle(hIcon)
            End If

        Catch exc As Exception

        End Try

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        Dim pntIcon As Point = New Point()

        Try

            MyBase.OnPaint(e)

            If Not mIcon Is Nothing Then
                ' Centres the icon in the margin left of the label: with the label at Left 64 and
                ' a 32-pixel icon, X = 64 \ 2 - 32 \ 2 = 16.
                pntIcon.X = mlblStatement.Left \ 2
                pntIcon.X = pntIcon.X - mIcon.Width \ 2
                ' The top of the icon lines up with the top of the label.
                pntIcon.Y = mlblStatement.Top

                e.Graphics.DrawIcon(mIcon, pntIcon.X, pntIcon.Y)
            End If

        Catch exc As Exception
            GarreFenDlg.ShowError("An error occurred in FixMarginsForm.OnPaint.", exc)
        End Try

    End Sub

End Class
