' Stand-in for the ComponentOne C1Command component (C1.Win.C1Command): commands, command
' links and the command holder, as plain components.
Imports System.ComponentModel

Namespace C1.Win.C1Command

    Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As ClickEventArgs)

    Public Class ClickEventArgs
        Inherits EventArgs
        Private ReadOnly mLink As C1CommandLink

        Friend Sub New(ByVal callerLink As C1CommandLink)
            mLink = callerLink
        End Sub

        ''' <summary>The link the user clicked to run the command.</summary>
        Public ReadOnly Property CallerLink() As C1CommandLink
            Get
                Return mLink
            End Get
        End Property
    End Class

    ''' <summary>An action several links can share; clicking any of them raises Click.</summary>
    <ToolboxItem(False)>
    Public Class C1Command
        Inherits Component

        Public Event Click As ClickEventHandler

        ' Runs the command for a clicked link.
        Friend Sub Invoke(ByVal e As ClickEventArgs)
            OnClick(e)
        End Sub

        Protected Overridable Sub OnClick(ByVal e As ClickEventArgs)
            RaiseEvent Click(Me, e)
        End Sub
    End Class

    ''' <summary>A command that hosts a control on a toolbar (kept as a plain command).</summary>
    <ToolboxItem(False)>
    Public Class C1CommandControl
        Inherits C1Command
    End Class

    ''' <summary>The designer's owner of a form's commands (holds nothing at run time).</summary>
    Public Class C1CommandHolder
        Inherits Component
    End Class

    ''' <summary>One button of a toolbar, bound to a command.</summary>
    <ToolboxItem(False)>
    Public Class C1CommandLink
        Inherits Component

        Private mText As String = ""
        Private mToolTipText As String = ""
        Private mCommand As C1Command
        Private mDelimiter As Boolean
        Friend mBounds As Rectangle
        Friend mOwner As C1ToolBar

        ''' <summary>The button text.</summary>
        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                mText = If(value, "")
                Changed()
            End Set
        End Property

        Public Property ToolTipText() As String
            Get
                Return mToolTipText
            End Get
            Set(ByVal value As String)
                mToolTipText = If(value, "")
            End Set
        End Property

        Public Property Command() As C1Command
            Get
                Return mCommand
            End Get
            Set(ByVal value As C1Command)
                mCommand = value
                Changed()
            End Set
        End Property

        ''' <summary>Draws a separator line before the button.</summary>
        Public Property Delimiter() As Boolean
            Get
                Return mDelimiter
            End Get
            Set(ByVal value As Boolean)
                mDelimiter = value
                Changed()
            End Set
        End Property

        ''' <summary>Where the button is drawn on its toolbar (client coordinates).</summary>
        Public ReadOnly Property Bounds() As Rectangle
            Get
                Return mBounds
            End Get
        End Property

        Private Sub Changed()
            If mOwner IsNot Nothing Then mOwner.LayoutLinks()
        End Sub
    End Class

    ''' <summary>The links of a toolbar, in button order.</summary>
    Public Class C1CommandLinks
        Implements IEnumerable

        Private ReadOnly mOwner As C1ToolBar
        Private ReadOnly mList As New List(Of C1CommandLink)

        Friend Sub New(ByVal owner As C1ToolBar)
            mOwner = owner
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As C1CommandLink
            Get
                Return mList(index)
            End Get
        End Property

        Public Function Add(ByVal link As C1CommandLink) As Integer
            If link.mOwner IsNot Nothing AndAlso link.mOwner IsNot mOwner Then link.mOwner.CommandLinks.Remove(link)
            link.mOwner = mOwner
            mList.Add(link)
            mOwner.LayoutLinks()
            Return mList.Count - 1
        End Function

        Public Sub Remove(ByVal link As C1CommandLink)
            If mList.Remove(link) Then
                link.mOwner = Nothing
                mOwner.LayoutLinks()
            End If
        End Sub

        Public Sub Clear()
            For Each l As C1CommandLink In mList
                l.mOwner = Nothing
            Next
            mList.Clear()
            mOwner.LayoutLinks()
        End Sub

        Public Function IndexOf(ByVal link As C1CommandLink) As Integer
            Return mList.IndexOf(link)
        End Function

        ''' <summary>Moves a link to another position.</summary>
        Public Sub MoveTo(ByVal link As C1CommandLink, ByVal index As Integer)
            If Not mList.Remove(link) Then Exit Sub
            index = Math.Max(0, Math.Min(index, mList.Count))
            mList.Insert(index, link)
            mOwner.LayoutLinks()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.ToArray().GetEnumerator()
        End Function
    End Class

End Namespace
