' EditValue opens a modal dialog in the designer. It decodes the stored codes into the dialog's
' TextBox1 with EditRulesToString and, on OK, encodes the edited text back with
' EditRulesToDecimal. On any other result it returns the string saved before the dialog opened.
' The dialog, the editor service and the saved string are held in fields only for one EditValue
' call, and the dialog is disposed before the call returns. Failures in each step are reported
' through ShowError.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System
Imports DevExpress.XtraEditors

''' <summary>
''' Designer dialog editor for a string stored as dash-separated decimal character codes. The
''' codes are shown as plain text while editing and are converted back to codes on OK.
''' </summary>
Public Class EditRulesEditor
    Inherits UITypeEditor

	Private mER As EditRules
	Private savedEditRules As String
	Private wfes As IWindowsFormsEditorService


	Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
		Try
			' With no context or instance there is nothing to edit, so the base class decides the
			' style.
			If context Is Nothing OrElse context.Instance Is Nothing Then
				Return MyBase.GetEditStyle(context)
			Else
				' Modal makes the property grid offer a button that calls EditValue.
				Return UITypeEditorEditStyle.Modal
			End If
		Catch excError As Exception
			ShowError("An error occurred in GetEditStyle.", excError)
        Finally

		End Try
	End Function

	Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
		Try
			' Returning value unchanged leaves the property as it was.
			If context Is Nothing OrElse context.Instance Is Nothing OrElse provider Is Nothing Then
				Return value
			End If

			' The dialog is shown through this designer service; without it no dialog can be
			' shown.
			wfes = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
			If wfes Is Nothing Then
				Return value
			End If

			' Kept so that Cancel hands back the exact original string.
			savedEditRules = CStr(value)
			mER = New EditRules
			With mER
				' Convert value to a string.
				.TextBox1.Text = EditRulesToString(CStr(value))
				.TextBox1.SelectionStart = 0

				' Only OK commits the edit; closing or cancelling keeps the saved value.
				If wfes.ShowDialog(mER) = DialogResult.OK Then
					Return EditRulesToDecimal(.TextBox1.Text)
				Else
					Return savedEditRules
				End If
			End With
		Catch excError As Exception
			ShowError("An error occurred in EditValue.", excError)
        Finally
			' This runs on every exit path, including the Return statements inside the With block.
			If mER IsNot Nothing Then
				mER.Dispose()
				mER = Nothing
			End If

		End Try
	End Function

	''' <summary>
	''' Splits on "-" and turns each decimal code into a character with Chr, so "72-105" becomes
	''' "Hi". Null or empty input skips the loop and returns no value. A piece that is not a number
	''' throws and goes to ShowError.
	''' </summary>
	Private Function EditRulesToString(ByVal value As String) As String
		Dim strArray() As String
		Dim i As Integer
		Dim blder As New System.Text.StringBuilder(2048)

		Try
			If Not String.IsNullOrEmpty(value) Then
				strArray = value.Split(New Char() {"-"c})
				For i = 0 To strArray.Length - 1
					blder.Append(Chr(CInt(strArray(i))))
				Next i
				Return blder.ToString
			End If
		Catch excError As Exception
			ShowError("An error occurred in LoadEditRules.", excError)
		End Try
	End Function

	''' <summary>
	''' Turns text into codes, so "AB" becomes "65-66". The current culture's ANSI code page is used,
	''' matching Chr, and a character outside that code page becomes 63.
	''' </summary>
	Private Function EditRulesToDecimal(ByVal editRules As String) As String
		' Chr also converts through the current ANSI code page, so text in that code page survives
		' a round trip through both functions.
		Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage)
		Dim intData As Byte()
		Dim i As Integer
		Dim blder As New System.Text.StringBuilder(2048)

		Try
			intData = enc.GetBytes(editRules)
			For i = 0 To intData.Length - 1
				' Empty text never enters the loop and returns an empty string.
				If i < intData.Length - 1 Then
					blder.Append(CStr(intData(i)) & "-")
				Else
					blder.Append(intData(i))
				End If
			Next i
			Return blder.ToString
		Catch excError As Exception
			ShowError("An error occurred in EditRulesToDecimal.", excError)
		End Try

		Return String.Empty
	End Function

	Friend Sub ShowError(ByVal Message As String, ByVal Exception As Exception)
		Try
			' The exception message and stack trace go on separate lines below the caller's
			' message.
			XtraMessageBox.Show(Message & vbCrLf & Exception.Message & vbCrLf & Exception.StackTrace, _
			 "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)

		Catch excError As Exception
			' If the detailed box itself fails, a shorter message is shown instead.
			XtraMessageBox.Show("An error occurred in ShowError." & excError.Message)
		End Try
	End Sub

End Class
