' Stand-in for a server screen DLL (outside code): the customer inquiry form CUSTFORM, whose panel
' holds the buffer controls a server screen is made of. The client numbers the fields by position
' (top, then left): 1 CUSTNO (digits, with edit rules), 2 NAME, 3 SINCE (date), 4 CREDIT (numeric),
' 5 TERMS (drop-down), 6 TYPE (choice), 7 ACTIVE (check box), 8 SALESREP (lookup), then the orders
' grid GRID_1, the function keys FKEY0 (Enter), FKEY5, FKEY6 and FKEY8 (Exit) and the message line.
Imports IMainInterface
Imports SoltaVel

Public Class CustomerForm
    Inherits draderexFormBase

    Private ReadOnly mPanel As New draderexPanel
    Private mTop As Integer = 12

    Public Sub New()
        MyBase.New()
        Me.SuspendLayout()
        Me.Name = clsMain.FormName
        Me.Text = "Customer Inquiry"
        Me.draderexLegacy = False
        Me.ClientSize = New Size(680, 540)
        Me.draderexOriginalDimensions = New Rectangle(0, 0, 696, 579)

        mPanel.Name = "pnlCustomer"
        mPanel.Dock = DockStyle.Fill
        mPanel.draderexName = "PANEL"
        mPanel.draderexOriginalDimensions = New Rectangle(0, 0, 680, 540)
        Me.Controls.Add(mPanel)

        Dim custNo As New draderexTextBox
        ' Customer numbers are four digits: the data type keeps out anything else and MINLEN the
        ' short ones (the rules are stored as the editor stores them: character codes and dashes).
        custNo.draderexDataType = Main.draderexDataTypes.dtDig
        custNo.draderexFieldType = Main.draderexFieldTypes.ftRequired
        custNo.draderexEditRules = EncodeRules("MINLEN 4 ""A customer number has 4 digits.""")
        AddField("Customer", custNo, "CUSTNO", 1, 6, 80)

        AddField("Name", New draderexTextBox, "NAME", 2, 40, 300)
        AddField("Customer since", New draderexDateBox, "SINCE", 3, 8, 100)

        Dim credit As New DRADEREXNumeric
        credit.draderexDataType = Main.draderexDataTypes.dtNum2
        AddField("Credit limit", credit, "CREDIT", 4, 10, 120)

        Dim terms As New draderexDropDown
        terms.draderexChoices = "N10-Net 10 days;N30-Net 30 days;COD-Cash on delivery"
        AddField("Terms", terms, "TERMS", 5, 3, 200)

        Dim kind As New DRADEREXChoice
        kind.Choices = "Retail;Wholesale"
        AddField("Type", kind, "TYPE", 6, 10, 240)

        Dim active As New amsCheckbox
        active.Text = "Active"
        AddField("", active, "ACTIVE", 7, 1, 120)

        Dim rep As New draderexLookupTextBox
        rep.draderexChoices = "R01-Rita Reyes;R02-Sam Ortiz;R03-Lee Chan"
        AddField("Sales rep", rep, "SALESREP", 8, 3, 80)

        Dim grid As New draderexGrid
        grid.Name = "GRID_1"
        grid.draderexName = "GRID_1"
        grid.draderexNumber = 9
        grid.draderexGridNumber = 1
        grid.draderexInBuffer = True
        grid.SetBounds(16, mTop + 8, 640, 200)
        grid.draderexOriginalDimensions = grid.Bounds
        grid.TabIndex = 9
        mPanel.Controls.Add(grid)
        mTop = grid.Bottom + 12

        Dim left As Integer = 16
        For Each key As Integer In {0, 5, 6, 8}
            Dim button As New draderexButton
            button.Name = "FKEY" & key
            button.draderexName = "FKEY" & key
            button.draderexNumber = 20 + key
            button.draderexButtonType = draderexButton.draderexButtonTypeEnum.FunctionKey
            button.draderexFKeyIndex = key
            button.draderexFkeyMap = CType(key, draderexButton.FKey)
            button.Text = If(key = 0, "Enter", "F" & key)
            button.SetBounds(left, mTop, 110, 28)
            button.draderexOriginalDimensions = button.Bounds
            mPanel.Controls.Add(button)
            left += 120
        Next
        mTop += 40

        Dim message As New draderexMessageLabel
        message.Name = "MESSAGE"
        message.draderexName = "MESSAGE"
        message.draderexNumber = 30
        message.SetBounds(16, mTop, 640, 24)
        message.draderexOriginalDimensions = message.Bounds
        mPanel.Controls.Add(message)

        Me.ResumeLayout(False)
    End Sub

    ''' <summary>A caption and a buffer control on the next row.</summary>
    Private Sub AddField(ByVal caption As String, ByVal field As Control, ByVal name As String, ByVal number As Integer, ByVal maxLength As Integer, ByVal width As Integer)
        If caption.Length > 0 Then
            Dim label As New Label
            label.Text = caption
            label.SetBounds(16, mTop + 3, 110, 18)
            mPanel.Controls.Add(label)
        End If
        Dim buffer As iDraderexBufferControl = DirectCast(field, iDraderexBufferControl)
        field.Name = name
        buffer.draderexName = name
        buffer.draderexNumber = number
        buffer.draderexMaxLength = maxLength
        buffer.draderexLength = maxLength
        buffer.draderexInBuffer = True
        field.SetBounds(130, mTop, width, 22)
        buffer.draderexOriginalDimensions = field.Bounds
        field.TabIndex = number
        mPanel.Controls.Add(field)
        mTop += 30
    End Sub

    ''' <summary>Edit rules as the form designer stores them: each character's code, joined by dashes.</summary>
    Private Shared Function EncodeRules(ByVal rules As String) As String
        Return String.Join("-", rules.Select(Function(c) AscW(c).ToString()))
    End Function

End Class
