' Provides a GroupControl whose caption text is re-measured and shifted when the Skin look is
' active. CreatePainter returns copert_group_control_paint only under that style. The painter lets
' the base class lay out the caption, then replaces the text bounds with a size measured inside
' the content margins.
Imports DevExpress.Skins
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors

Public Class copert_group_control
    Inherits GroupControl

    ''' <summary>
    ''' The custom painter is used only under the Skin style. Every other style keeps the base
    ''' painter.
    ''' </summary>
    Protected Overrides Function CreatePainter() As DevExpress.Utils.Drawing.ObjectPainter
        If LookAndFeel.ActiveStyle = ActiveLookAndFeelStyle.Skin Then Return New copert_group_control_paint(Me, LookAndFeel.ActiveLookAndFeel)
        Return MyBase.CreatePainter()
    End Function
End Class

Public Class copert_group_control_paint
    Inherits SkinGroupObjectPainter

    Public Sub New(ByVal owner As DevExpress.Utils.Drawing.IPanelControlOwner, ByVal provider As DevExpress.Skins.ISkinProvider)
        MyBase.New(owner, provider)
    End Sub

    Protected Overrides Function CalcCaptionTextSize(ByVal info As DevExpress.Utils.Drawing.GroupObjectInfoArgs) As System.Drawing.Size
        Dim SidesL, HeaderH, SidesR, SidesB As Integer

        CalcContentMargins(info, SidesL, HeaderH, SidesR, SidesB)

        ' The room for text is the bounds minus the margins: the width loses the left and right
        ' sides, and the height loses the header and bottom. For example, a width of 200 with
        ' sides of 6 and 6 leaves 188. Vertical captions wrap within the height, and others wrap
        ' within the width.
        Dim r As Integer = info.Bounds.Width - SidesL - SidesR
        Dim b As Integer = info.Bounds.Height - HeaderH - SidesB

        If IsVerticalCaption(info) Then Return info.AppearanceCaption.CalcTextSize(info.Graphics, info.AppearanceCaption.GetStringFormat(GetTextOptions), info.Caption, b).ToSize
        Return info.AppearanceCaption.CalcTextSize(info.Graphics, info.AppearanceCaption.GetStringFormat(GetTextOptions), info.Caption, r).ToSize
    End Function

    Protected Overrides Sub CalcCaptionElementsNormal(ByVal info As DevExpress.Utils.Drawing.GroupObjectInfoArgs, ByVal caption As System.Drawing.Rectangle)
        Dim SidesL, HeaderH, SidesR, SidesB As Integer

        CalcContentMargins(info, SidesL, HeaderH, SidesR, SidesB)

        MyBase.CalcCaptionElementsNormal(info, caption)

        Dim tb As System.Drawing.Rectangle = info.TextBounds
        ' This offset is half of the caption height minus the header, text height and bottom
        ' margin. For example, a caption of 30, header 20, text 14 and bottom 2 give (30-36)/2 =
        ' -3, which moves the text down 3 pixels. CInt rounds a half to the even number.
        Dim r As Integer = CInt(((caption.Height - (HeaderH + info.TextBounds.Height + SidesB)) / 2))
        tb.Y -= r
        tb.Size = CalcCaptionTextSize(info)
        info.TextBounds = tb
    End Sub
End Class
