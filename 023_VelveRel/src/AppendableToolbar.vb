''' <summary>
''' Grafts this toolbar's buttons onto another toolbar and can later take them off again. Append
''' adds a set number of new separator buttons, then each of this toolbar's own buttons, to the
''' target. It copies each button's image from this toolbar's ImageList onto the end of the target's
''' ImageList and points the button's ImageIndex at the copy. It records where the added block
''' starts and sets a flag, so calls must alternate between Append and Unappend. Unappend walks the
''' same block backwards, removing the copied images and the buttons and restoring each button's
''' ImageIndex.
''' </summary>
Public Class AppendableToolbar
    Inherits System.Windows.Forms.ToolBar
    '--Usage:
    '   Create an instance of this toolbar.  Set AppendToToolbar and ImageList properties and call Append.  See the test project.

    Protected mtbAppendTo As Windows.Forms.ToolBar
    'Set the following property to insert separators - default is one, just to visually indicate start of this toolbar
    Protected mintNoOfSeparatorsToPrepend As Integer = 1
    ''' <summary>
    ''' Target index of the first button Append added, which is the first separator when any are
    ''' prepended. Unappend counts the block from here.
    ''' </summary>
    Private mintAppendToStartButtonIndex As Integer
    ''' <summary>
    ''' Enforces the Append/Unappend alternation, since each throws if called twice in a row.
    ''' </summary>
    Private mblnAppended As Boolean = False
    Private Const REQUIRED_PROPERTY_NOT_SET As String = "A required property has not been set."

    Public Property AppendToToolbar() As Windows.Forms.ToolBar
        Get
            Return mtbAppendTo
        End Get
        Set(ByVal tb As Windows.Forms.ToolBar)
            mtbAppendTo = tb
        End Set
    End Property
    Public Property NoOfSeparatorsToPrepend() As Integer
        Get
            Return mintNoOfSeparatorsToPrepend
        End Get
        Set(ByVal intNewValue As Integer)
            mintNoOfSeparatorsToPrepend = intNewValue
        End Set
    End Property

    Protected ReadOnly Property StartButtonIndex() As Integer
        Get
            Return mintAppendToStartButtonIndex
        End Get
    End Property
    ''' <summary>
    ''' Buttons in this toolbar must be of this type, because Append and Unappend cast every button
    ''' to it.
    ''' </summary>
    Public Class AppendableToolBarButton
        Inherits Windows.Forms.ToolBarButton

        'Base class for buttons that are to be appended to other toolbars

        Private mintOriginalImageIndex As Integer

        Public Sub New()
            MyBase.New()
            mintOriginalImageIndex = ImageIndex
        End Sub

        ''' <summary>
        ''' The base version does nothing.
        ''' </summary>
        Public Overridable Sub ExecuteButtonTask(ByVal o As Object)
            'Override this sub to perform button task
        End Sub
        Public Property OriginalImageIndex() As Integer
            Get
                Return mintOriginalImageIndex
            End Get
            Set(ByVal value As Integer)
                mintOriginalImageIndex = value
            End Set
        End Property

    End Class
    Public Class AppendableToolbarException
        Inherits ApplicationException
        Public Sub New(ByVal strMessage As String, ByVal strSource As String)
            MyBase.New(strMessage)
            ' Source names the method that threw, for example "AppendableToolbar.Append".
            MyBase.Source = strSource
        End Sub

    End Class
    Public Overridable Sub Append()
        Dim intButtonAppendedIndex As Integer, blnIsFirstButtonAppended As Boolean = True
        If mtbAppendTo Is Nothing Then Throw New AppendableToolbarException(REQUIRED_PROPERTY_NOT_SET, "AppendableToolbar.Append")
        If mblnAppended Then Throw New AppendableToolbarException("Already appended.  Must first call Unappend.", "AppendableToolbar.Append")
        'Any required properties not set, raise exception
        Dim tbAppendableButton As AppendableToolBarButton
        With mtbAppendTo.ImageList.Images
            ' Separators come first. With 1 separator and 2 own buttons, i runs from 0 to 2: i=0
            ' makes the separator, and i=1 and i=2 take Buttons(0) and Buttons(1).
            For i As Integer = 0 To Buttons.Count + mintNoOfSeparatorsToPrepend - 1
                If i < mintNoOfSeparatorsToPrepend Then
                    tbAppendableButton = New AppendableToolBarButton
                    tbAppendableButton.Style = Windows.Forms.ToolBarButtonStyle.Separator
                Else
                    tbAppendableButton = CType(Buttons(i - mintNoOfSeparatorsToPrepend), AppendableToolBarButton)
                End If
                ' Saved so that Unappend can restore the index into this toolbar's ImageList.
                tbAppendableButton.OriginalImageIndex = tbAppendableButton.ImageIndex
                If tbAppendableButton.ImageIndex >= 0 Then
                    mtbAppendTo.ImageList.Images.Add(ImageList.Images(tbAppendableButton.ImageIndex))
                    ' The copy was just added at the end of the list, so its position is Count -
                    ' 1.
                    tbAppendableButton.ImageIndex = .Count - 1
                End If
                intButtonAppendedIndex = mtbAppendTo.Buttons.Add(tbAppendableButton)
                ' Only the first added index is kept, because the following buttons come right
                ' after it.
                If blnIsFirstButtonAppended Then
                    blnIsFirstButtonAppended = False
                    mintAppendToStartButtonIndex = intButtonAppendedIndex
                End If
            Next
        End With
        mblnAppended = True
    End Sub
    Public Overridable Sub Unappend()
        Dim tbAppendedButton As AppendableToolBarButton

        If Not mblnAppended Then Throw New AppendableToolbarException("Not appended.  Must first call Append.", "AppendableToolbar.Unappend")
        If mtbAppendTo Is Nothing Then Throw New AppendableToolbarException(REQUIRED_PROPERTY_NOT_SET, "AppendableToolbar.Unappend")
        'Any required properties not set, raise exception
        For i As Integer = mintAppendToStartButtonIndex + Buttons.Count + mintNoOfSeparatorsToPrepend - 1 To mintAppendToStartButtonIndex Step -1
            tbAppendedButton = CType(mtbAppendTo.Buttons(i), AppendableToolBarButton)
            If tbAppendedButton.ImageIndex >= 0 Then mtbAppendTo.ImageList.Images.RemoveAt(tbAppendedButton.ImageIndex)
            mtbAppendTo.Buttons.RemoveAt(i)
            tbAppendedButton.ImageIndex = tbAppendedButton.OriginalImageIndex
        Next
        mblnAppended = False
    End Sub

End Class
