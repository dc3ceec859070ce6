Partial Class frmZalsaVioSettings
    Inherits System.Windows.Forms.Form

    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents lblBGGridHeading As System.Windows.Forms.Label
    Public WithEvents lblFGGridHeading As System.Windows.Forms.Label
    Public WithEvents fraGrids As System.Windows.Forms.GroupBox
    Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox

    Public WithEvents chkPlusKeyToTab As System.Windows.Forms.CheckBox
    Public WithEvents Label4 As System.Windows.Forms.Label


    Friend WithEvents lblRetentionInfo As System.Windows.Forms.Label
End Class
