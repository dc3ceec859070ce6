Imports System.Reflection

''' <summary>
''' The buffer-control states the screen code tests that the buffer control interface has no member
''' for. The read-only state of a buffer control: Every buffer control carries one, most as
''' draderexReadonly and the image, check box, multi-line and text-file fields as amsReadonly, but
''' the buffer control interface has no member for it, so the screen code reads and sets it here by
''' the control's own property.
''' </summary>
Friend Module BufferControlStates

    ''' <summary>
    ''' The state of a control that its own code is filling. The interface's states are G, Y and N
    ''' (the three the server's FUNKEYS and SETPROPERTY codes name); this one lies outside them, so
    ''' a control in one of those states is never taken for one being filled.
    ''' </summary>
    Friend Const Populating As SoltaVel.iDraderexBufferControl.buffCtlState = CType(3, SoltaVel.iDraderexBufferControl.buffCtlState)

    Private Function ReadonlyProperty(ByVal ctl As Object) As PropertyInfo
        If ctl Is Nothing Then Return Nothing
        Dim t As Type = ctl.GetType
        Dim p As PropertyInfo = t.GetProperty("draderexReadonly", BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
        If p Is Nothing Then p = t.GetProperty("amsReadonly", BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
        Return p
    End Function

    ''' <summary>A control without such a property counts as not read-only and ignores a set.</summary>
    Friend Property ReadonlyOf(ByVal ctl As Object) As Boolean
        Get
            Dim p As PropertyInfo = ReadonlyProperty(ctl)
            If p Is Nothing Then Return False
            Return CBool(p.GetValue(ctl, Nothing))
        End Get
        Set(ByVal value As Boolean)
            Dim p As PropertyInfo = ReadonlyProperty(ctl)
            If p IsNot Nothing AndAlso p.CanWrite Then p.SetValue(ctl, value, Nothing)
        End Set
    End Property

End Module
