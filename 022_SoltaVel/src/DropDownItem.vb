''' <summary>
''' One entry of a draderexDropDown: the Code that goes into the buffer and the Description the
''' list shows (ToString gives the Description, so the ComboBox displays it).
''' </summary>
Public Class DropDownItem

    Public Property Code As String = ""
    Public Property Description As String = ""

    Public Overrides Function ToString() As String
        Return Description
    End Function

End Class
