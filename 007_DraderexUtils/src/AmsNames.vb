' The old "AMS" names that other parts still use for classes that now carry the DRADEREX name.
' Each is the renamed class under its old name, with the old member and enum names mapped to
' the renamed ones.

''' <summary>
''' The old name of DRADEREXApplicationDirectory.
''' </summary>
Public Class AMSApplicationDirectory
    Inherits DRADEREXApplicationDirectory
End Class

''' <summary>
''' The old name of draderexMessageBox, with the old MB_ names of its flags.
''' </summary>
Public Class amsMessageBox
    Inherits draderexMessageBox

    Enum mbButtonFlags
        MB_OK = mbFlags.OK
        MB_YESNO = mbFlags.YESNO
        MB_ICONQUESTION = mbFlags.ICONQUESTION
        MB_DEFBUTTON2 = mbFlags.DEFBUTTON2
        MB_TASKMODAL = mbFlags.TASKMODAL
    End Enum
End Class

''' <summary>
''' The old name of DraderexMessage, with its old property names.
''' </summary>
Public Class AmsMessage
    Inherits DraderexMessage

    Public Property amsNumButtonsToShow() As Integer
        Get
            Return draderexNumButtonsToShow
        End Get
        Set(ByVal Value As Integer)
            draderexNumButtonsToShow = Value
        End Set
    End Property

    Public Property amsButtonPositionOnForm() As ButtonPosition
        Get
            Return draderexButtonPositionOnForm
        End Get
        Set(ByVal Value As ButtonPosition)
            draderexButtonPositionOnForm = Value
        End Set
    End Property
End Class

''' <summary>
''' The old name of draderexInputBox.
''' </summary>
Public Class amsInputBox
    Inherits draderexInputBox
End Class
