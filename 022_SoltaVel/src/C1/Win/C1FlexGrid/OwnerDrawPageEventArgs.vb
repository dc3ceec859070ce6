Namespace Global.C1.Win.C1FlexGrid
    ''' <summary>
    ''' Data for owner-drawn page events of C1FlexGridPrintable: the page's graphics, the area to
    ''' draw in and the page number.
    ''' </summary>
    Public Class OwnerDrawPageEventArgs
        Inherits EventArgs

        Public Sub New(ByVal graphics As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal pageNumber As Integer)
            Me.Graphics = graphics
            Me.Bounds = bounds
            Me.PageNumber = pageNumber
        End Sub

        Public ReadOnly Property Graphics As System.Drawing.Graphics
        Public ReadOnly Property Bounds As System.Drawing.Rectangle
        Public ReadOnly Property PageNumber As Integer
    End Class
End Namespace
