Imports Draderex.Utils

''' <summary>
''' Text box that hands its entry to server-lookup buffer processing instead of opening a lookup
''' form.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(amsServerLookup), "ServerLookup.bmp")> _
Public Class amsServerLookup
    Inherits AssistorTextBox

    Protected Overrides Function AllocateAssistorTextBoxForm() As AssistorTextBoxForm
        Return Nothing
    End Function
    ' In .NET, a constructor is not an assignment, so the overridden amsControlState
    ' in the app can be kept as input only by calling the base class directly.
    ' In .NET, a constructor is some sort of special method and will call the most base
    ' constructor nonexplicitely.
    Public Sub New()
        ' Calling through MyBase sets the base implementation directly, so an override in a
        ' derived class does not run during construction.
        MyBase.draderexControlState = iDraderexBufferControl.buffCtlState.G
    End Sub

    Protected Overrides Sub OnF12KeyDown()
        ' The "ProcessControl(Me.amsControlState)" method below will decide what to do ie:
        ' if the user is able to buffer or not (MI_8Buff) Precise code is in the call.
        ' A control is processed even though it has no data so the current control can be buffered when tabbed out of.
        ProcessControlBuffer(Me)
    End Sub

    Protected Overrides Sub AssistorClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Focus is taken first so that this control is the current one when buffer processing
        ' runs.
        Me.Focus()
        ProcessControlBuffer(Me)
    End Sub

    Protected Overrides Sub OnAltDownKeyDown()
        ' F12, assistor click and Alt+Down all lead to the same buffer processing.
        ProcessControlBuffer(Me)

    End Sub

End Class
