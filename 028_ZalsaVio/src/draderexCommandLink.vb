' Declares three small types: a C1 command link that carries a TreeNodeTag and starts as a
' delimiter, a menu item with its own Name property, and a list of cancelled entries identified by
' a menu option paired with a port. The list is filled through Create and is searched or cleared
' by that same two-part key.
Imports Draderex.Utils
Imports C1.Win.C1Command

Public Class draderexCommandLink
    Inherits C1.Win.C1Command.C1CommandLink

    ''' <summary>
    ''' Starts with a new TreeNodeTag, so the property returns an object even if it was never set.
    ''' </summary>
    Private mTreeNodeTag As New TreeNodeTag

    Public Sub New()
        MyBase.New()
        ' Every link made through this constructor starts with Delimiter on.
        Me.Delimiter = True
    End Sub

    Public Property TreeNodeTag() As TreeNodeTag
        Get
            Return Me.mTreeNodeTag
        End Get
        Set(ByVal value As TreeNodeTag)
            Me.mTreeNodeTag = value
        End Set
    End Property

End Class


Public Class DraderexMenuItem
    Inherits System.Windows.Forms.MenuItem
    Private mName As String

    Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

End Class

Public Class CancelledProcs
    Inherits System.Collections.CollectionBase

    Public Class CancelledProc
        Private mMenuOption As String
        Private mPort As Integer

        Public Property MenuOption() As String
            Get
                Return mMenuOption
            End Get
            Set(ByVal Value As String)
                mMenuOption = Value
            End Set
        End Property

        Public Property Port() As Integer
            Get
                Return mPort
            End Get
            Set(ByVal Value As Integer)
                mPort = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Appends without checking for an entry with the same option and port, so the list can hold
    ''' duplicates. The new entry is returned to the caller.
    ''' </summary>
    Public Function Create(ByVal MenuOption As String, ByVal Port As Integer) As CancelledProc
        Dim objReportMenuItem As New CancelledProc
        objReportMenuItem.MenuOption = MenuOption
        objReportMenuItem.Port = Port

        Me.InnerList.Add(objReportMenuItem)
        Return objReportMenuItem
    End Function

    ''' <summary>
    ''' A linear scan that returns the first entry whose option and port both match, or Nothing when
    ''' none do.
    ''' </summary>
    Overloads Default ReadOnly Property Item(ByVal MenuOption As String, ByVal Port As Integer) As CancelledProc
        Get
            Dim i As Integer
            For i = 0 To Me.InnerList.Count - 1
                If CType(InnerList(i), CancelledProcs.CancelledProc).MenuOption = MenuOption And CType(InnerList(i), CancelledProcs.CancelledProc).Port = Port Then
                    Return CType(Me.InnerList(i), CancelledProcs.CancelledProc)
                End If
            Next i
            Return Nothing
        End Get
    End Property

    Overloads Sub Remove(ByVal MenuOption As String, ByVal Port As Integer)
        ' Walks from the end so that RemoveAt does not shift entries not yet visited. Every
        ' matching entry is removed, not just the first. With matches at 1 and 3, index 3 goes
        ' first and then 1, so both are found.
        For i = InnerList.Count - 1 To 0 Step -1
            If CType(InnerList(i), CancelledProcs.CancelledProc).MenuOption = MenuOption And CType(InnerList(i), CancelledProcs.CancelledProc).Port = Port Then
                Me.InnerList.RemoveAt(i)
            End If
        Next i
    End Sub

End Class
