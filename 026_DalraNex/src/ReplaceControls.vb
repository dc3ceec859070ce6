''' <summary>
''' List of old and new text box pairs, looked up by draderex name.
''' </summary>
Public Class ReplaceControls
    Inherits CollectionBase

    ''' <summary>
    ''' Wraps the name and the two text boxes in a new pair, appends it and returns it. Names are
    ''' not checked, so the same name can be added more than once.
    ''' </summary>
    Public Function Add(ByVal draderexName As String, ByVal newControl As SoltaVel.draderexTextBox, ByVal oldControl As SoltaVel.draderexTextBox) As ReplaceControl
        Dim ctl As New ReplaceControl
        With ctl
            .DraderexName = draderexName
            .NewControl = newControl
            .OldControl = oldControl
        End With
        ' Adding through InnerList bypasses the CollectionBase OnInsert and OnValidate hooks.
        Me.InnerList.Add(ctl)
        Return ctl
    End Function

    ''' <summary>
    ''' Searches in insertion order and returns the first pair whose name matches, or Nothing when
    ''' none does. With duplicate names, later pairs are never reached through this property. The
    ''' result is typed Object, so callers must cast it to ReplaceControl.
    ''' </summary>
    Default Public Property Item(ByVal draderexName As String) As Object
        Get
            For Each rc As ReplaceControl In Me
                If rc.DraderexName = draderexName Then
                    Return rc
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal Value As Object)

        End Set

    End Property

    ''' <summary>
    ''' Holds one entry: the lookup name plus the new and old text boxes.
    ''' </summary>
    Public Class ReplaceControl
        Private mDraderexName As String
        Private mNewControl As SoltaVel.draderexTextBox
        Private mOldControl As SoltaVel.draderexTextBox

        Property DraderexName() As String
            Get     'define the GET
                Return mDraderexName
            End Get
            Set(ByVal known_As As String)       'define the SET
                mDraderexName = known_As
            End Set
        End Property

        Property NewControl() As SoltaVel.draderexTextBox
            Get     'define the GET
                Return mNewControl
            End Get
            Set(ByVal known_As As SoltaVel.draderexTextBox)       'define the SET
                mNewControl = known_As
            End Set
        End Property

        Property OldControl() As SoltaVel.draderexTextBox
            Get     'define the GET
                Return mOldControl
            End Get
            Set(ByVal known_As As SoltaVel.draderexTextBox)       'define the SET
                mOldControl = known_As
            End Set
        End Property

    End Class
End Class
