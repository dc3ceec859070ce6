''' <summary>
''' Implemented by wizard controls that track unsaved changes.
''' </summary>
Public Interface iWizardControl

#Region " Properties"
    ''' <summary>Sets or returns a Boolean that represents whether the underlying data for the control has changed from the original value.</summary>
    Property IsDirty() As Boolean
#End Region

End Interface
