''' <summary>Answers the modal dialogs a user action opens, as the user would.</summary>
Friend Module ModalDialogs

    ''' <summary>Runs action; each modal form it opens is handed to answer (which must close it).</summary>
    Friend Sub Answer(ByVal answer As Action(Of Form), ByVal action As Action)
        Dim seen As New HashSet(Of Form)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim dlg As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Modal AndAlso o.Visible AndAlso Not seen.Contains(o))
                               If dlg Is Nothing Then Return
                               seen.Add(dlg)
                               answer(dlg)
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Dispose()
        End Try
    End Sub

    ''' <summary>The control named name on dlg.</summary>
    Friend Function Find(Of T As Control)(ByVal dlg As Control, ByVal name As String) As T
        Return CType(dlg.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Types fileName into a file dialog's name box and accepts it.</summary>
    Friend Sub FileDialogChoose(ByVal dlg As Form, ByVal fileName As String)
        Dim nameBox As ComboBox = ScreenForm.Descendants(Of ComboBox)(dlg).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
        nameBox.Text = fileName
        dlg.AcceptButton.PerformClick()
    End Sub
End Module
