' Stand-in for the ComponentOne C1Command component (C1.Win.C1Command): enumerations.
Namespace C1.Win.C1Command

    ''' <summary>What a toolbar button shows.</summary>
    <Flags()> Public Enum ButtonLookFlags
        [Default] = 0
        Text = 1
        Image = 2
    End Enum

    ''' <summary>Where a button's text goes relative to its image.</summary>
    Public Enum ButtonLayoutEnum
        TextOnRight = 0
        TextBelow = 1
    End Enum

    <Flags()> Public Enum CustomizeOptionsFlags
        AllowRename = 1
        AllowDelete = 2
        AllowClose = 4
        CustomizeContextMenu = 8
    End Enum

    ''' <summary>Colour scheme of the bars (kept; the stand-in draws one plain look).</summary>
    Public Enum VisualStyle
        Custom = 0
    End Enum

    ''' <summary>Look of an outlook bar (kept; the stand-in draws one plain look).</summary>
    Public Enum LookAndFeelEnum
        [Default] = 0
        Office2003 = 2
    End Enum

End Namespace
