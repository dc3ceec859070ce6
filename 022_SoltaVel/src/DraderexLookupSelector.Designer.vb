Imports DevExpress.XtraEditors

Partial Class DRADEREXLookupSelector
    Inherits UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not mListView Is Nothing AndAlso Not mTextBox Is Nothing Then
                    With mListView
                        For i As Integer = 0 To .Columns.Count - 1
                            RemoveHandler mTextBox(i).GotFocus, AddressOf TextBox_GotFocus
                            RemoveHandler mTextBox(i).LostFocus, AddressOf TextBox_LostFocus
                            RemoveHandler mTextBox(i).TextChanged, AddressOf TextBox_TextChanged
                            RemoveHandler mTextBox(i).KeyDown, AddressOf TextBox_KeyDown
                        Next
                    End With
                End If

                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception
            'Sometimes there are problems that occur with the Edit Client screen so for now I will
            'put in a try catch here for that dialog only
            XtraMessageBox.Show("An error occurred in DraderexLookupSelector:Dispose. " & _
                                "Please save a copy of this error message and notify DRADEREX." & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, _
                                "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents mListView As draderexListView

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mListView = New draderexListView
        Me.SuspendLayout()
        '
        'mListView
        '
        Me.mListView.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mListView.FullRowSelect = True
        Me.mListView.GridLines = True
        Me.mListView.HideSelection = False
        Me.mListView.Location = New System.Drawing.Point(0, 40)
        Me.mListView.MultiSelect = False
        Me.mListView.Name = "mListView"
        Me.mListView.Size = New System.Drawing.Size(236, 172)
        Me.mListView.UseCompatibleStateImageBehavior = False
        Me.mListView.View = System.Windows.Forms.View.Details
        '
        'DRADEREXLookupSelector
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.mListView)
        Me.DoubleBuffered = True
        Me.Name = "DRADEREXLookupSelector"
        Me.Size = New System.Drawing.Size(236, 212)
        Me.ResumeLayout(False)

    End Sub

End Class
