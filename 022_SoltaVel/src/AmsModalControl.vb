' Provides a draggable panel with a caption label, a close button and a replaceable body panel,
' shown inside a parent control as a modal-style window. Pressing the left button on the caption
' starts a drag that moves the whole control by the pointer's travel. Releasing it snaps the
' control back to the centre of its parent when it was dropped largely outside the parent's client
' area. The close button only hides the control, and resizing keeps the caption filling the width
' beside that button. Errors in these handlers go to GarreFenDlg.ShowError instead of being
' thrown.
Imports System.ComponentModel
Imports Draderex.Utils

<ToolboxBitmap(GetType(amsModalControl), "AmsModalControl.bmp")>
Public Class amsModalControl

    ''' <summary>
    ''' Pointer offset inside the caption, recorded when a drag starts; later moves are measured
    ''' against it.
    ''' </summary>
    Private mDiffX As Integer
    Private mDiffY As Integer
    ''' <summary>
    ''' Set between a left-button press and release on the caption; move events reposition the
    ''' control only while it is set.
    ''' </summary>
    Private mMouseDown As Boolean
    Private mOriginalPanelSize As Size
    Private mAmsPanelsForm As Form
    Private mFormID As String
    Private mWizardMode As Boolean
    Private mPercentSizeOfNormalWidth As Single
    Private mPercentSizeOfNormalHeight As Single
    Private mCloseButton As Button
    Private mCaption As String
    Private mPanel As Panel

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Stored for callers; nothing in this control reads this size or resizes to it.
    ''' </summary>
    Public Property OriginalPanelSize() As Size
        Get
            Return mOriginalPanelSize
        End Get
        Set(ByVal Value As Size)
            mOriginalPanelSize = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property AmsPanelsForm() As Form
        Get
            Return mAmsPanelsForm
        End Get
        Set(ByVal Value As Form)
            mAmsPanelsForm = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property FormID() As String
        Get
            Return mFormID
        End Get
        Set(ByVal Value As String)
            mFormID = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property WizardMode() As Boolean
        Get
            Return mWizardMode
        End Get
        Set(ByVal Value As Boolean)
            mWizardMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored for callers; this control neither reads nor applies the percentage values.
    ''' </summary>
    <Browsable(False)> _
    Public Property PercentSizeOfNormalWidth() As Single
        Get
            Return mPercentSizeOfNormalWidth
        End Get
        Set(ByVal Value As Single)
            mPercentSizeOfNormalWidth = Value
        End Set
    End Property

    Public Property PercentSizeOfNormalHeight() As Single
        Get
            Return mPercentSizeOfNormalHeight
        End Get
        Set(ByVal Value As Single)
            mPercentSizeOfNormalHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the designer's button itself, so callers can attach handlers to it or change it
    ''' directly.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property amsCloseButton() As Button
        Get
            Return cmdCloseBtn
        End Get
    End Property

    <Browsable(False)> _
    Public Property amsCaption() As String
        Get
            Return lblCaption.Text
        End Get
        Set(ByVal Value As String)
            lblCaption.Text = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property amsPanelBody() As Panel
        Get
            Return pnlBody
        End Get
        Set(ByVal Value As Panel)
            ' Assigning the panel already in place does nothing, and assigning Nothing just
            ' removes the current body. When the old body had no parent, the new one is added to
            ' this control at the end of its collection.
            If pnlBody IsNot Value Then
                Dim host As Control = Me
                ' The new panel takes the old one's place in the docking order, below the caption.
                Dim index As Integer = -1
                If pnlBody IsNot Nothing AndAlso pnlBody.Parent IsNot Nothing Then
                    host = pnlBody.Parent
                    index = host.Controls.GetChildIndex(pnlBody)
                End If
                If pnlBody IsNot Nothing Then host.Controls.Remove(pnlBody)
                pnlBody = Value
                If Value IsNot Nothing Then
                    host.Controls.Add(Value)
                    If index >= 0 Then host.Controls.SetChildIndex(Value, index)
                End If
            End If
        End Set
    End Property

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        Try
            ' The caption spans everything left of the close button: a 400-pixel-wide control with
            ' a 24-pixel button gets a 376-pixel caption.
            lblCaption.Width = Me.Width - cmdCloseBtn.Width
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in amsModalControl.OnResize.", ex)
        End Try
    End Sub

    Private Sub lblCaption_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCaption.MouseMove
        Try
            If mMouseDown Then
                ' e.X and e.Y are relative to the caption, which moves with the control, so
                ' shifting by the difference from the grab point keeps that point under the
                ' pointer. For example, if the caption was grabbed at X=40 and a move is reported
                ' at X=55, Left grows by 15 and the pointer is again at 40.
                Me.Left = Me.Left + (e.X - mDiffX)
                Me.Top = Me.Top + (e.Y - mDiffY)
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in amsModalControl.lblCaption.MouseMove.", ex)
        End Try
    End Sub

    Private Sub lblCaption_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCaption.MouseDown
        Try
            If e.Button = MouseButtons.Left Then
                mMouseDown = True
                mDiffX = e.X
                mDiffY = e.Y
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in amsModalControl.lblCaption.MouseDown.", ex)
        End Try
    End Sub

    Private Sub lblCaption_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCaption.MouseUp

        Dim Pad As Integer

        Try
            If e.Button = MouseButtons.Left Then
                mMouseDown = False
                Pad = 50
                ' Recentres when the control is dropped with its right edge 25 pixels or less from
                ' the parent's left, or its left edge within 25 pixels of the parent's right (in
                ' an 800-wide parent, Left of 775 or more). It also recentres when its top is at
                ' or above the parent's top, or at or below the parent's bottom.
                If Me.Left + Me.Width <= 25 Then
                    CenterPanel()
                ElseIf Me.Left >= Me.Parent.ClientSize.Width - 25 Then
                    CenterPanel()
                ElseIf Me.Top <= 0 Then
                    CenterPanel()
                ElseIf Me.Top >= Me.Parent.ClientSize.Height Then
                    CenterPanel()
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in amsModalControl.lblCaption.MouseUp.", ex)
        End Try

    End Sub

    Private Sub CenterPanel()
        Try
            ' Integer halving: a 300x200 control in an 800x600 client area lands at Left 250, Top
            ' 200.
            Me.Left = (Me.Parent.ClientSize.Width \ 2) - (Me.Width \ 2)
            Me.Top = (Me.Parent.ClientSize.Height \ 2) - (Me.Height \ 2)
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in amsModalControl.CenterPanel.", ex)
        End Try

    End Sub


    Private Sub cmdCloseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCloseBtn.Click

        ' Hiding leaves the control and its body in the parent, so it can be shown again with its
        ' contents as they were.
        Me.Hide()

    End Sub

    Private Sub lblCaption_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCaption.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub lblCaption_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCaption.MouseEnter
        ' The hand cursor marks the caption as the drag handle; MouseLeave restores the default.
        Me.Cursor = Cursors.Hand
    End Sub


End Class
