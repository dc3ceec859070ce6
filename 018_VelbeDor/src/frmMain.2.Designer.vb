Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents SSSTab1_Retention As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdRetentionCancel As System.Windows.Forms.Button
    Friend WithEvents cmdRetentionOK As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents updnInbox As System.Windows.Forms.NumericUpDown
    Friend WithEvents updnDeleted As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkShowUnderlineLetters As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisableDocumentCache As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents nudRecentItems As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents nudDeliveries As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents nudHistory As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents chkUseSelectWizard As System.Windows.Forms.CheckBox
    Friend WithEvents lblRetentionInfo As System.Windows.Forms.Label

End Class
