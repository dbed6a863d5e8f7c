' Stand-in for the UI library's LookAndFeel namespace (DevExpress.LookAndFeel), which no registry
' serves. The look-and-feel settings are kept as plain values; the stand-in controls draw in the
' Windows Forms style whatever they say.

Namespace DevExpress.LookAndFeel
    Public Enum ActiveLookAndFeelStyle
        [Flat]
        [UltraFlat]
        [Style3D]
        [Office2003]
        [WindowsXP]
        [Skin]
    End Enum
    Public Enum LookAndFeelStyle
        [Flat]
        [UltraFlat]
        [Style3D]
        [Office2003]
        [WindowsXP]
        [Skin]
    End Enum
    Public Class UserLookAndFeel
        Implements Global.DevExpress.Skins.ISkinProvider
        Public Property SkinName As String = ""
        Public Property Style As LookAndFeelStyle = LookAndFeelStyle.Skin
        Public Property UseDefaultLookAndFeel As Boolean = True
        ''' <summary>The style in effect: the application default (skins) unless this one is used.</summary>
        Public ReadOnly Property ActiveStyle As ActiveLookAndFeelStyle
            Get
                Return If(UseDefaultLookAndFeel, ActiveLookAndFeelStyle.Skin, CType(Style, ActiveLookAndFeelStyle))
            End Get
        End Property
        Public ReadOnly Property ActiveLookAndFeel As UserLookAndFeel
            Get
                Return Me
            End Get
        End Property
    End Class
End Namespace
