''' <summary>
''' A text box whose popup helper form is chosen by WizardForm. AllocateAssistorTextBoxForm returns
''' a new WizardSpoolFile when WizardForm is SpoolFile and Nothing otherwise. SpoolFile is the
''' enum's only member and its default value, so a new control gets that wizard. Both validation
''' overrides accept any text.
''' </summary>
<Drawing.ToolboxBitmap(GetType(draderexWizardTextBox), "WizardTextBox.bmp")> _
Public Class draderexWizardTextBox
    Inherits AssistorTextBox

    Protected Overrides Function AllocateAssistorTextBoxForm() As AssistorTextBoxForm

        If mWizardForm = eWizardType.SpoolFile Then
            Return New WizardSpoolFile
        End If

        Return Nothing

    End Function

    Public Enum eWizardType
        SpoolFile = 0
    End Enum

    Private mWizardForm As eWizardType
    Public Property WizardForm As eWizardType
        Set(ByVal value As eWizardType)
            mWizardForm = value
        End Set
        Get
            Return mWizardForm
        End Get
    End Property

    Protected Overrides Function Validate() As Boolean
        Return True
    End Function

    Protected Overrides Function ValidatePreviewText(ByRef strPreviewText As String, ByRef intSelectionStart As Integer) As Boolean
        Return True
    End Function
End Class
