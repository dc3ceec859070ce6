''' <summary>
''' A Form whose draderexFormMode property always reads Normal and discards any value set, kept out
''' of the property grid and designer serialization; it is Overridable so derived forms can report
''' another FormMode.
''' </summary>
Public Class MdiChildModalForm
    Inherits Form

#Region "Constructor"
    'Inherits from Form.
#End Region

#Region "Properties"


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''draderexFormMode'''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    <ComponentModel.Browsable(False)> _
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overridable Property draderexFormMode() As FormMode
        Get
            ' A form that needs to report Modal or ModalWizard must override this getter.
            Return FormMode.Normal
        End Get
        Set(ByVal NewMode As FormMode)
            'Do Nothing.
        End Set
    End Property


#End Region

#Region "User Interface"

    Enum FormMode
        Normal
        Modal
        ModalWizard
        ' The names the screen code also uses for these modes.
        NonModal = Normal
        Standard = Normal
        Modeless = Normal
        ModalWizardForm = ModalWizard
    End Enum

#End Region 'User Interface

#Region "Methods"

#End Region 'Methods

End Class
