Partial Class FindForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                RemoveHandler mtxtFind.GotFocus, AddressOf FindTextBoxGotFocus
            End If
        Catch exc As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in FindForm.Dispose.", exc)
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents mlblFind As System.Windows.Forms.Label
    Friend WithEvents mtxtFind As System.Windows.Forms.TextBox
    Friend WithEvents mbtnDone As System.Windows.Forms.Button
    Friend WithEvents mbtnFindAll As System.Windows.Forms.Button
    Friend WithEvents milFind As System.Windows.Forms.ImageList
    Friend WithEvents mbtnFindFirst As System.Windows.Forms.Button
    Friend WithEvents mbtnFindPrevious As System.Windows.Forms.Button
    Friend WithEvents mbtnFindNext As System.Windows.Forms.Button
    Friend WithEvents mbtnFindLast As System.Windows.Forms.Button
    Friend WithEvents mlvFind As FindForm.FindTextListView
    Friend WithEvents chPageNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents chText As System.Windows.Forms.ColumnHeader
    Friend WithEvents mchkHighlightAll As System.Windows.Forms.CheckBox
    Friend WithEvents mbtnClear As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FindForm))
        Me.mlblFind = New System.Windows.Forms.Label
        Me.mtxtFind = New System.Windows.Forms.TextBox
        Me.mbtnDone = New System.Windows.Forms.Button
        Me.mbtnFindAll = New System.Windows.Forms.Button
        Me.milFind = New System.Windows.Forms.ImageList(Me.components)
        Me.mbtnFindFirst = New System.Windows.Forms.Button
        Me.mbtnFindPrevious = New System.Windows.Forms.Button
        Me.mbtnFindNext = New System.Windows.Forms.Button
        Me.mbtnFindLast = New System.Windows.Forms.Button
        Me.mlvFind = New FindForm.FindTextListView
        Me.chPageNumber = New System.Windows.Forms.ColumnHeader
        Me.chText = New System.Windows.Forms.ColumnHeader
        Me.mbtnClear = New System.Windows.Forms.Button
        Me.mchkHighlightAll = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'mlblFind
        '
        Me.mlblFind.Location = New System.Drawing.Point(13, 14)
        Me.mlblFind.Name = "mlblFind"
        Me.mlblFind.Size = New System.Drawing.Size(34, 21)
        Me.mlblFind.TabIndex = 0
        Me.mlblFind.Text = "Find:"
        Me.mlblFind.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mtxtFind
        '
        Me.mtxtFind.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mtxtFind.Location = New System.Drawing.Point(53, 14)
        Me.mtxtFind.Name = "mtxtFind"
        Me.mtxtFind.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.mtxtFind.Size = New System.Drawing.Size(382, 20)
        Me.mtxtFind.TabIndex = 1
        '
        'mbtnDone
        '
        Me.mbtnDone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnDone.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.mbtnDone.Location = New System.Drawing.Point(448, 42)
        Me.mbtnDone.Name = "mbtnDone"
        Me.mbtnDone.Size = New System.Drawing.Size(73, 27)
        Me.mbtnDone.TabIndex = 9
        Me.mbtnDone.Text = "&Hide"
        '
        'mbtnFindAll
        '
        Me.mbtnFindAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnFindAll.Location = New System.Drawing.Point(448, 7)
        Me.mbtnFindAll.Name = "mbtnFindAll"
        Me.mbtnFindAll.Size = New System.Drawing.Size(73, 28)
        Me.mbtnFindAll.TabIndex = 8
        Me.mbtnFindAll.Text = "&Find All"
        '
        'milFind
        '
        Me.milFind.ImageStream = CType(resources.GetObject("milFind.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.milFind.TransparentColor = System.Drawing.Color.Transparent
        Me.milFind.Images.SetKeyName(0, "")
        Me.milFind.Images.SetKeyName(1, "")
        Me.milFind.Images.SetKeyName(2, "")
        Me.milFind.Images.SetKeyName(3, "")
        '
        'mbtnFindFirst
        '
        Me.mbtnFindFirst.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.mbtnFindFirst.ImageIndex = 0
        Me.mbtnFindFirst.ImageList = Me.milFind
        Me.mbtnFindFirst.Location = New System.Drawing.Point(201, 42)
        Me.mbtnFindFirst.Name = "mbtnFindFirst"
        Me.mbtnFindFirst.Size = New System.Drawing.Size(26, 27)
        Me.mbtnFindFirst.TabIndex = 2
        '
        'mbtnFindPrevious
        '
        Me.mbtnFindPrevious.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.mbtnFindPrevious.ImageIndex = 1
        Me.mbtnFindPrevious.ImageList = Me.milFind
        Me.mbtnFindPrevious.Location = New System.Drawing.Point(234, 42)
        Me.mbtnFindPrevious.Name = "mbtnFindPrevious"
        Me.mbtnFindPrevious.Size = New System.Drawing.Size(27, 27)
        Me.mbtnFindPrevious.TabIndex = 3
        '
        'mbtnFindNext
        '
        Me.mbtnFindNext.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.mbtnFindNext.ImageIndex = 2
        Me.mbtnFindNext.ImageList = Me.milFind
        Me.mbtnFindNext.Location = New System.Drawing.Point(267, 42)
        Me.mbtnFindNext.Name = "mbtnFindNext"
        Me.mbtnFindNext.Size = New System.Drawing.Size(27, 27)
        Me.mbtnFindNext.TabIndex = 4
        '
        'mbtnFindLast
        '
        Me.mbtnFindLast.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.mbtnFindLast.ImageIndex = 3
        Me.mbtnFindLast.ImageList = Me.milFind
        Me.mbtnFindLast.Location = New System.Drawing.Point(301, 42)
        Me.mbtnFindLast.Name = "mbtnFindLast"
        Me.mbtnFindLast.Size = New System.Drawing.Size(26, 27)
        Me.mbtnFindLast.TabIndex = 5
        '
        'mlvFind
        '
        Me.mlvFind.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mlvFind.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chPageNumber, Me.chText})
        Me.mlvFind.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mlvFind.Form = Nothing
        Me.mlvFind.FullRowSelect = True
        Me.mlvFind.Location = New System.Drawing.Point(7, 118)
        Me.mlvFind.MultiSelect = False
        Me.mlvFind.Name = "mlvFind"
        Me.mlvFind.Size = New System.Drawing.Size(514, 235)
        Me.mlvFind.TabIndex = 7
        Me.mlvFind.UseCompatibleStateImageBehavior = False
        Me.mlvFind.View = System.Windows.Forms.View.Details
        '
        'chPageNumber
        '
        Me.chPageNumber.Text = "Page #"
        '
        'chText
        '
        Me.chText.Text = "Text"
        '
        'mbtnClear
        '
        Me.mbtnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mbtnClear.Location = New System.Drawing.Point(448, 76)
        Me.mbtnClear.Name = "mbtnClear"
        Me.mbtnClear.Size = New System.Drawing.Size(73, 28)
        Me.mbtnClear.TabIndex = 10
        Me.mbtnClear.Text = "&Clear"
        '
        'mchkHighlightAll
        '
        Me.mchkHighlightAll.Location = New System.Drawing.Point(20, 83)
        Me.mchkHighlightAll.Name = "mchkHighlightAll"
        Me.mchkHighlightAll.Size = New System.Drawing.Size(107, 21)
        Me.mchkHighlightAll.TabIndex = 6
        Me.mchkHighlightAll.Text = "Highlight &All"
        '
        'FindForm
        '
        Me.AcceptButton = Me.mbtnFindAll
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.mbtnDone
        Me.ClientSize = New System.Drawing.Size(528, 360)
        Me.Controls.Add(Me.mchkHighlightAll)
        Me.Controls.Add(Me.mbtnClear)
        Me.Controls.Add(Me.mlvFind)
        Me.Controls.Add(Me.mbtnFindLast)
        Me.Controls.Add(Me.mbtnFindNext)
        Me.Controls.Add(Me.mbtnFindPrevious)
        Me.Controls.Add(Me.mbtnFindFirst)
        Me.Controls.Add(Me.mbtnFindAll)
        Me.Controls.Add(Me.mbtnDone)
        Me.Controls.Add(Me.mtxtFind)
        Me.Controls.Add(Me.mlblFind)
        Me.Name = "FindForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Find Report Text"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
