' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid): cell ranges and
' hit-test results.
Imports System.Text

Namespace C1.Win.C1FlexGrid

    ''' <summary>A block of cells, from (r1, c1) to (r2, c2). Ranges the grid hands out know their
    ''' grid; one made with New only holds the numbers.</summary>
    Public Structure CellRange
        Friend mGrid As C1FlexGrid
        Public r1 As Integer
        Public c1 As Integer
        Public r2 As Integer
        Public c2 As Integer

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            mGrid = grid
            r1 = row1 : c1 = col1 : r2 = row2 : c2 = col2
        End Sub

        Friend ReadOnly Property TopRow() As Integer
            Get
                Return Math.Min(r1, r2)
            End Get
        End Property
        Public ReadOnly Property BottomRow() As Integer
            Get
                Return Math.Max(r1, r2)
            End Get
        End Property
        Friend ReadOnly Property LeftCol() As Integer
            Get
                Return Math.Min(c1, c2)
            End Get
        End Property
        Public ReadOnly Property RightCol() As Integer
            Get
                Return Math.Max(c1, c2)
            End Get
        End Property

        ''' <summary>True when no corner is negative and, for a grid's range, every corner lies inside it.</summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                If TopRow < 0 OrElse LeftCol < 0 Then Return False
                If mGrid Is Nothing Then Return True
                Return BottomRow < mGrid.Rows.Count AndAlso RightCol < mGrid.Cols.Count
            End Get
        End Property

        Friend ReadOnly Property IsSingleCell() As Boolean
            Get
                Return r1 = r2 AndAlso c1 = c2
            End Get
        End Property

        ''' <summary>Makes r1 &lt;= r2 and c1 &lt;= c2.</summary>
        Public Sub Normalize()
            Dim t As Integer
            If r1 > r2 Then t = r1 : r1 = r2 : r2 = t
            If c1 > c2 Then t = c1 : c1 = c2 : c2 = t
        End Sub

        Friend Function Contains(ByVal row As Integer, ByVal col As Integer) As Boolean
            Return ContainsRow(row) AndAlso col >= LeftCol AndAlso col <= RightCol
        End Function

        Friend Function ContainsRow(ByVal row As Integer) As Boolean
            Return row >= TopRow AndAlso row <= BottomRow
        End Function

        ''' <summary>The range as text: cells separated by tabs, rows by CR LF. Setting pastes such text
        ''' from the top-left cell on (within the range, or as far as the grid goes for one cell).</summary>
        Public Property Clip() As String
            Get
                If mGrid Is Nothing OrElse Not IsValid Then Return ""
                Dim sb As New StringBuilder
                For r As Integer = TopRow To BottomRow
                    If r > TopRow Then sb.Append(vbCrLf)
                    For c As Integer = LeftCol To RightCol
                        If c > LeftCol Then sb.Append(vbTab)
                        Dim v As Object = mGrid.GetData(r, c)
                        If v IsNot Nothing Then sb.Append(v.ToString())
                    Next
                Next
                Return sb.ToString()
            End Get
            Set(ByVal value As String)
                If mGrid Is Nothing OrElse value Is Nothing OrElse Not IsValid Then Exit Property
                Dim lines() As String = value.Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
                Dim n As Integer = lines.Length
                If n > 1 AndAlso lines(n - 1).Length = 0 Then n -= 1
                For i As Integer = 0 To n - 1
                    Dim r As Integer = TopRow + i
                    If r >= mGrid.Rows.Count OrElse (Not IsSingleCell AndAlso r > BottomRow) Then Exit For
                    Dim cells() As String = lines(i).Split(ControlChars.Tab)
                    For j As Integer = 0 To cells.Length - 1
                        Dim c As Integer = LeftCol + j
                        If c >= mGrid.Cols.Count OrElse (Not IsSingleCell AndAlso c > RightCol) Then Exit For
                        mGrid(r, c) = cells(j)
                    Next
                Next
            End Set
        End Property

        ''' <summary>Own style of the top-left cell; setting it gives every cell of the range that style.</summary>
        Public Property Style() As CellStyle
            Get
                If mGrid Is Nothing OrElse Not IsValid Then Return Nothing
                Return mGrid.GetCellStyle(TopRow, LeftCol)
            End Get
            Set(ByVal value As CellStyle)
                If mGrid Is Nothing OrElse Not IsValid Then Exit Property
                For r As Integer = TopRow To BottomRow
                    For c As Integer = LeftCol To RightCol
                        mGrid.SetCellStyle(r, c, value)
                    Next
                Next
            End Set
        End Property

        ''' <summary>The style the top-left cell is drawn with.</summary>
        Public ReadOnly Property StyleDisplay() As CellStyle
            Get
                If mGrid Is Nothing OrElse Not IsValid Then Return Nothing
                Return mGrid.GetCellStyleDisplay(TopRow, LeftCol)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Format("({0},{1})-({2},{3})", r1, c1, r2, c2)
        End Function
    End Structure

    ''' <summary>What lies under a point of the grid (Row/Column -1 outside the cells).</summary>
    Public Structure HitTestInfo
        Private ReadOnly mType As HitTestTypeEnum
        Private ReadOnly mRow As Integer
        Private ReadOnly mColumn As Integer

        Friend Sub New(ByVal type As HitTestTypeEnum, ByVal row As Integer, ByVal col As Integer)
            mType = type : mRow = row : mColumn = col
        End Sub

        Public ReadOnly Property Type() As HitTestTypeEnum
            Get
                Return mType
            End Get
        End Property
        Public ReadOnly Property Row() As Integer
            Get
                Return mRow
            End Get
        End Property
        Public ReadOnly Property Column() As Integer
            Get
                Return mColumn
            End Get
        End Property
    End Structure

End Namespace
