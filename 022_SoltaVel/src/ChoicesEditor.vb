' Property-grid editor that opens a modal EditRules dialog to edit a string value. GetEditStyle
' asks for a modal editor only when the grid supplies an instance. EditValue then gets the Windows
' Forms editor service and fills the dialog's TextBox1 with the current value. It returns the
' edited text on OK and the original string otherwise. A new dialog is created for each edit and
' disposed in Finally.
Imports Draderex.Utils
Imports System
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design


Public Class ChoicesEditor
    Inherits System.Drawing.Design.UITypeEditor

    Private mOriginalString As String
    Private mCE As EditRules
    Private wfes As IWindowsFormsEditorService

    Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Try
            If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
                Return System.Drawing.Design.UITypeEditorEditStyle.Modal
            End If

            Return (MyBase.GetEditStyle(context))

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetEditStyle.", ex)

        Finally

        End Try
    End Function 'GetEditStyle

    Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Try
            'value is the value of this object instance as a string.
            If context Is Nothing OrElse context.Instance Is Nothing OrElse provider Is Nothing Then
                Return value
            End If
            wfes = CType(provider.GetService(GetType(IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)

            If wfes Is Nothing Then
                Return value
            End If
            ' Kept so that Cancel, or any result other than OK, returns the text as it was before
            ' editing.
            mOriginalString = value
            mCE = New EditRules()

            With mCE
                .Text = "DRADEREX Choices Editor"
                .TextBox1.Text = value

                .TextBox1.SelectionStart = 0
                If wfes.ShowDialog(mCE) = System.Windows.Forms.DialogResult.OK Then
                    Return .TextBox1.Text
                Else
                    Return mOriginalString
                End If
            End With

        Catch ex As Exception
            ' After the error is shown the function returns Nothing, the default for Object.
            GarreFenDlg.ShowError("An error occurred in EditValue.", ex)

        Finally
            ' Runs on every path, including the Returns inside the With block, so the dialog is
            ' disposed and the field cleared before the next edit.
            If mCE IsNot Nothing Then
                mCE.Dispose()
                mCE = Nothing
            End If
        End Try
    End Function 'EditValue

    Private Function ValidateChoices() As Boolean
        Try
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ValidateChoices.", ex)

        Finally

        End Try

    End Function

End Class
