' Context menu strip, hidden from the toolbox, whose font is set to size 10 at construction.
Imports System.ComponentModel
<ToolboxItem(False)>
Public Class draderexContextMenuStrip
    Inherits ContextMenuStrip
    Public Sub New()
        MyBase.Font = New Font(Font.FontFamily, 10, Font.Style)
    End Sub
End Class
