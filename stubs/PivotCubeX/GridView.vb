' Part of the PivotCubeX stand-in (see PivotCubeXControl.vb): draws the pivot grid with its settings
' (header, total and value colours, lines, border), scrolls it and marks the cell clicked last. The
' same drawing prints the grid page by page.
Imports System.Drawing.Drawing2D
Imports PivotCubeXLib

Friend Class GridView
    Inherits ScrollableControl

    Private ReadOnly mGrid As PivotGrid
    Private mColWidths() As Integer = New Integer() {}
    Private mintRowHeight As Integer = 18
    Private mintFocusCol As Integer = -1
    Private mintFocusRow As Integer = -1

    Public Sub New(ByVal grid As PivotGrid)
        mGrid = grid
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        AutoScroll = True
        BackColor = Drawing.Color.White
        Name = "Grid"
    End Sub

    ''' <summary>Measures the columns again after the grid was built.</summary>
    Public Sub LayoutGrid()
        Using g As Graphics = CreateGraphics()
            mColWidths = MeasureColumns(g, Font)
            mintRowHeight = CInt(Math.Ceiling(Font.GetHeight(g))) + 4
        End Using
        mintFocusCol = -1 : mintFocusRow = -1
        AutoScrollMinSize = New Size(mColWidths.Sum() + 1, mintRowHeight * mGrid.RowCount + 1)
        Invalidate()
    End Sub

    Friend Function MeasureColumns(ByVal g As Graphics, ByVal fnt As Font) As Integer()
        Dim widths(mGrid.ColumnCount - 1) As Integer
        For c As Integer = 0 To mGrid.ColumnCount - 1
            If c < mGrid.FixedColumns AndAlso mGrid.FixedColWidth > 0 Then
                widths(c) = mGrid.FixedColWidth
                Continue For
            End If
            Dim intWidth As Integer = 30
            For r As Integer = 0 To mGrid.RowCount - 1
                intWidth = Math.Max(intWidth, CInt(g.MeasureString(mGrid.Cells(c, r), fnt).Width) + 8)
            Next
            widths(c) = If(mGrid.MaxColWidth > 0, Math.Min(intWidth, mGrid.MaxColWidth), intWidth)
        Next
        Return widths
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim s As GridSettings = mGrid.Settings.Specific
        e.Graphics.Clear(s.Background.BackColor)
        e.Graphics.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
        DrawRows(e.Graphics, Font, mColWidths, mintRowHeight, 0, mGrid.RowCount - 1, 0, True)
        If mGrid.BorderStyle <> TxActiveFormBorderStyle.afbNone Then
            e.Graphics.ResetTransform()
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, Drawing.Color.Gray, ButtonBorderStyle.Solid)
        End If
    End Sub

    ''' <summary>Draws rows intFrom to intTo starting at y; returns the y below them.</summary>
    Friend Function DrawRows(ByVal g As Graphics, ByVal fnt As Font, ByVal widths() As Integer, ByVal intRowHeight As Integer,
                             ByVal intFrom As Integer, ByVal intTo As Integer, ByVal y As Integer, ByVal blnColour As Boolean) As Integer
        Dim s As PivotGridProperties = mGrid.Settings
        Using pen As New Pen(CellDrawing.ToColor(s.Specific.LineColor))
            For r As Integer = intFrom To intTo
                Dim x As Integer = 0
                For c As Integer = 0 To Math.Min(widths.Length, mGrid.ColumnCount) - 1
                    Dim rc As New Rectangle(x, y, widths(c), intRowHeight)
                    Dim look As CellDrawing = LookOf(c, r)
                    If blnColour Then Fill(g, rc, look)
                    Dim fmt As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
                    ' Numbers are right aligned, headings left.
                    fmt.Alignment = If(Double.IsNaN(mGrid.Value(c, r)), StringAlignment.Near, StringAlignment.Far)
                    Using brush As New SolidBrush(If(blnColour, look.ForeColor, Drawing.Color.Black))
                        g.DrawString(mGrid.Cells(c, r), fnt, brush, New RectangleF(rc.X + 3, rc.Y, rc.Width - 6, rc.Height), fmt)
                    End Using
                    If s.Specific.Lines Then g.DrawRectangle(pen, rc)
                    x += widths(c)
                Next
                y += intRowHeight
            Next
        End Using
        Return y
    End Function

    Private Function LookOf(ByVal c As Integer, ByVal r As Integer) As CellDrawing
        Dim s As PivotGridProperties = mGrid.Settings
        If c = mintFocusCol AndAlso r = mintFocusRow Then Return s.Cells.Focused
        Select Case mGrid.Kind(c, r)
            Case CellKind.Corner : Return s.Specific.Dimension
            Case CellKind.ColumnHeader : Return s.ColumnHeader
            Case CellKind.RowHeader : Return s.RowHeader
            Case CellKind.Total : Return s.Totals
        End Select
        Dim dblValue As Double = mGrid.Value(c, r)
        If Double.IsNaN(dblValue) Then Return s.Specific.Background
        If dblValue < 0 Then Return s.Cells.Negative
        If dblValue = 0 Then Return s.Cells.Zero
        Return s.Cells.Positive
    End Function

    Private Shared Sub Fill(ByVal g As Graphics, ByVal rc As Rectangle, ByVal look As CellDrawing)
        If look.Style = TxStyleType.gssGradient Then
            Using brush As New LinearGradientBrush(rc, Drawing.Color.White, look.BackColor, LinearGradientMode.Vertical)
                g.FillRectangle(brush, rc)
            End Using
        Else
            Using brush As New SolidBrush(look.BackColor)
                g.FillRectangle(brush, rc)
            End Using
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Focus()
        Dim y As Integer = e.Y - AutoScrollPosition.Y
        Dim x As Integer = e.X - AutoScrollPosition.X
        mintFocusRow = y \ mintRowHeight
        mintFocusCol = -1
        For c As Integer = 0 To mColWidths.Length - 1
            If x < mColWidths(c) Then mintFocusCol = c : Exit For
            x -= mColWidths(c)
        Next
        If mintFocusRow >= mGrid.RowCount Then mintFocusRow = -1
        Invalidate()
    End Sub
End Class
