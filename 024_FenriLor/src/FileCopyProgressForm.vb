''' <summary>
''' Declares the form class; this part adds no members or behavior.
''' </summary>
Public Class FileCopyProgressForm

End Class
