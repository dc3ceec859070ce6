Imports System.Windows.Forms

''' <summary>
''' Base for DRADEREX controls. It gives each control's original name, number and placement in its
''' container. Row and column are 1 based.
''' </summary>
Public Interface iDraderexControl

#Region " Properties"
    ''' <summary>Original position as defined in the container in which it resides (e.g., grid, dialog, form, etc.)</summary>
    Property draderexOriginalDimensions() As Rectangle

    ''' <summary>Original name of control as defined in the container in which it resides (e.g., grid, dialog, form, etc.).</summary>
    ''' <remarks>Set this property only once.  The RMF design tells you how to set this property.</remarks>
    Property draderexName() As String

    ''' <summary>Unique identifier for this particular control.</summary>
    Property draderexNumber() As Integer

    ''' <summary>Row component of the position as defined in the container in which it resides (e.g., grid, dialog, form, etc.).</summary>
    ''' <remarks>Row or the y position in the container.  It will be 1 based.</remarks>
    Property draderexRow() As Integer

    ''' <summary>Column component of the position as defined in the container in which it resides (e.g., grid, dialog, form, etc.).</summary>
    ''' <remarks>It will be 1 based.  Therefore, the rightmost column would be next to the row index.</remarks>
    Property draderexColumn() As Integer
#End Region

End Interface
