' Bit flags for print, preview and export; MaskAll sets every bit.
Namespace Global.C1.Win.C1FlexGrid
    <Flags()> _
   Public Enum ActionFlags
        None = 0
        Print = 1
        Preview = 2
        Export = 4
        MaskAll = &HFFFFFFFF
    End Enum
End Namespace
