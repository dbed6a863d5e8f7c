' Stand-in for the UI library's LookAndFeel namespace (DevExpress.LookAndFeel), which no registry serves.
' Declarations only so far; members come with the jobs that need them.

Namespace DevExpress.LookAndFeel
    Public Enum ActiveLookAndFeelStyle
        [WindowsXP]
    End Enum
    Public Enum LookAndFeelStyle
        [Style3D]
    End Enum
End Namespace
