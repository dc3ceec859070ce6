' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid): event arguments and
' handler types of the grid's events.
Namespace C1.Win.C1FlexGrid

    Public Delegate Sub RowColEventHandler(ByVal sender As Object, ByVal e As RowColEventArgs)
    Public Delegate Sub RangeEventHandler(ByVal sender As Object, ByVal e As RangeEventArgs)
    Public Delegate Sub KeyEditEventHandler(ByVal sender As Object, ByVal e As KeyEditEventArgs)
    Public Delegate Sub KeyPressEditEventHandler(ByVal sender As Object, ByVal e As KeyPressEditEventArgs)
    Public Delegate Sub OwnerDrawCellEventHandler(ByVal sender As Object, ByVal e As OwnerDrawCellEventArgs)
    Public Delegate Sub GridErrorEventHandler(ByVal sender As Object, ByVal e As GridErrorEventArgs)
    Public Delegate Sub DragRowColEventHandler(ByVal sender As Object, ByVal e As DragRowColEventArgs)
    Public Delegate Sub SortColEventHandler(ByVal sender As Object, ByVal e As SortColEventArgs)

    Public Class RowColEventArgs
        Inherits EventArgs
        Private ReadOnly mRow As Integer
        Private ReadOnly mCol As Integer
        Private mCancel As Boolean

        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            mRow = row
            mCol = col
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return mRow
            End Get
        End Property
        Public ReadOnly Property Col() As Integer
            Get
                Return mCol
            End Get
        End Property
        Public Property Cancel() As Boolean
            Get
                Return mCancel
            End Get
            Set(ByVal value As Boolean)
                mCancel = value
            End Set
        End Property
    End Class

    Public Class RangeEventArgs
        Inherits EventArgs
        Private ReadOnly mOld As CellRange
        Private ReadOnly mNew As CellRange
        Private mCancel As Boolean

        Public Sub New(ByVal oldRange As CellRange, ByVal newRange As CellRange)
            mOld = oldRange
            mNew = newRange
        End Sub

        Public ReadOnly Property OldRange() As CellRange
            Get
                Return mOld
            End Get
        End Property
        Public ReadOnly Property NewRange() As CellRange
            Get
                Return mNew
            End Get
        End Property
        Public Property Cancel() As Boolean
            Get
                Return mCancel
            End Get
            Set(ByVal value As Boolean)
                mCancel = value
            End Set
        End Property
    End Class

    ''' <summary>A key pressed in the cell editor (KeyCode, Handled... as for KeyDown).</summary>
    Public Class KeyEditEventArgs
        Inherits KeyEventArgs
        Private ReadOnly mRow As Integer
        Private ReadOnly mCol As Integer

        Friend Sub New(ByVal row As Integer, ByVal col As Integer, ByVal keyData As Keys)
            MyBase.New(keyData)
            mRow = row
            mCol = col
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return mRow
            End Get
        End Property
        Public ReadOnly Property Col() As Integer
            Get
                Return mCol
            End Get
        End Property
    End Class

    ''' <summary>A character typed in the cell editor (KeyChar, Handled as for KeyPress).</summary>
    Public Class KeyPressEditEventArgs
        Inherits KeyPressEventArgs
        Private ReadOnly mCol As Integer

        Friend Sub New(ByVal col As Integer, ByVal keyChar As Char)
            MyBase.New(keyChar)
            mCol = col
        End Sub

        Public ReadOnly Property Col() As Integer
            Get
                Return mCol
            End Get
        End Property
    End Class

    ''' <summary>Raised for each cell painted while DrawMode is OwnerDraw; the handler may change Style.</summary>
    Public Class OwnerDrawCellEventArgs
        Inherits EventArgs
        Private ReadOnly mRow As Integer
        Private ReadOnly mCol As Integer
        Private mStyle As CellStyle

        Friend Sub New(ByVal row As Integer, ByVal col As Integer, ByVal style As CellStyle)
            mRow = row
            mCol = col
            mStyle = style
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return mRow
            End Get
        End Property
        Public ReadOnly Property Col() As Integer
            Get
                Return mCol
            End Get
        End Property
        Public Property Style() As CellStyle
            Get
                Return mStyle
            End Get
            Set(ByVal value As CellStyle)
                mStyle = value
            End Set
        End Property
    End Class

    Public Class GridErrorEventArgs
        Inherits EventArgs
        Private ReadOnly mRow As Integer
        Private ReadOnly mCol As Integer
        Private ReadOnly mException As Exception

        Friend Sub New(ByVal row As Integer, ByVal col As Integer, ByVal ex As Exception)
            mRow = row
            mCol = col
            mException = ex
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return mRow
            End Get
        End Property
        Public ReadOnly Property Col() As Integer
            Get
                Return mCol
            End Get
        End Property
        Public ReadOnly Property Exception() As Exception
            Get
                Return mException
            End Get
        End Property
    End Class

    Public Class DragRowColEventArgs
        Inherits EventArgs
        Private ReadOnly mCol As Integer
        Private ReadOnly mPosition As Integer

        Friend Sub New(ByVal col As Integer, ByVal position As Integer)
            mCol = col
            mPosition = position
        End Sub

        ''' <summary>The column's index before the drag.</summary>
        Public ReadOnly Property Col() As Integer
            Get
                Return mCol
            End Get
        End Property
        ''' <summary>The index the column was dropped at.</summary>
        Public ReadOnly Property Position() As Integer
            Get
                Return mPosition
            End Get
        End Property
    End Class

    Public Class SortColEventArgs
        Inherits EventArgs
        Private ReadOnly mCol As Integer
        Private ReadOnly mOrder As SortFlags
        Private mCancel As Boolean

        Public Sub New(ByVal col As Integer, ByVal order As SortFlags)
            mCol = col
            mOrder = order
        End Sub

        Public ReadOnly Property Col() As Integer
            Get
                Return mCol
            End Get
        End Property
        Public ReadOnly Property Order() As SortFlags
            Get
                Return mOrder
            End Get
        End Property
        ''' <summary>Set by a BeforeSort handler to keep the grid from sorting.</summary>
        Public Property Cancel() As Boolean
            Get
                Return mCancel
            End Get
            Set(ByVal value As Boolean)
                mCancel = value
            End Set
        End Property
    End Class

End Namespace
