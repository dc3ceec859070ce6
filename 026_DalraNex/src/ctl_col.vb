''' <summary>
''' Stores per-grid settings in GridEnabledInfo objects: the grid, its name, field position and
''' number, edit and multi-select flags, and a return command string. GridsEnabled keeps those
''' objects in a list addressed by position. Neither type interprets the values it holds.
''' </summary>
Public Class GridEnabledInfo
    Private mGrid As SoltaVel.draderexGrid
    Private mGridName As String
    Private mFieldPosition As Integer
    Private mGridNumber As Integer
    Private mEditMode As Boolean
    Private mGridBuffer As String
    Private mMultiSelectMode As Boolean

    Public Property Grid() As SoltaVel.draderexGrid
        Get
            Return mGrid
        End Get
        Set(ByVal known_As As SoltaVel.draderexGrid)
            mGrid = known_As
        End Set
    End Property

    Public Property GridName() As String
        Get
            Return mGridName
        End Get
        Set(ByVal known_As As String)
            mGridName = known_As
        End Set
    End Property

    Public Property FieldPosition() As Integer
        Get
            Return mFieldPosition
        End Get
        Set(ByVal known_As As Integer)
            mFieldPosition = known_As
        End Set
    End Property

    Public Property GridNumber() As Integer
        Get
            Return mGridNumber
        End Get
        Set(ByVal known_As As Integer)
            mGridNumber = known_As
        End Set
    End Property

    Public Property EditMode() As Boolean
        Get
            Return mEditMode
        End Get
        Set(ByVal known_As As Boolean)
            mEditMode = known_As
        End Set
    End Property

    ''' <summary>
    ''' The value lives in the field mGridBuffer, so the property and its field have different
    ''' names.
    ''' </summary>
    Public Property GridRetCommand() As String
        Get
            Return mGridBuffer
        End Get
        Set(ByVal known_As As String)
            mGridBuffer = known_As
        End Set
    End Property

    Public Property MultiSelectMode() As Boolean
        Get
            Return mMultiSelectMode
        End Get
        Set(ByVal Value As Boolean)
            mMultiSelectMode = Value
        End Set
    End Property
End Class

Public Class GridsEnabled
    Inherits CollectionBase

    ''' <summary>
    ''' Addresses items by position in insertion order. An index outside 0 to Count-1 makes the
    ''' underlying ArrayList throw ArgumentOutOfRangeException; the getter casts the stored item
    ''' back to GridEnabledInfo.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As GridEnabledInfo
        Get
            Item = CType(Me.InnerList(index), GridEnabledInfo)
        End Get

        Set(ByVal Value As GridEnabledInfo)
            Me.InnerList(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Appends without checking for Nothing or for an existing entry for the same grid. It goes
    ''' through InnerList, so the CollectionBase OnInsert hooks are not called.
    ''' </summary>
    Public Sub Add(ByVal gridEnabled As GridEnabledInfo)
        Me.InnerList.Add(gridEnabled)
    End Sub

End Class
