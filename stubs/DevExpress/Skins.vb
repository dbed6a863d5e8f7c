' Stand-in for the UI library's Skins namespace (DevExpress.Skins), which no registry serves: the
' group caption painter that the program subclasses, with the layout helpers it calls.

Namespace DevExpress.Skins
    Public Interface ISkinProvider
    End Interface
    Public Class SkinGroupObjectPainter
        Inherits Global.DevExpress.Utils.Drawing.GroupObjectPainter
        Public Sub New(owner As Global.DevExpress.Utils.Drawing.IPanelControlOwner, provider As ISkinProvider)
        End Sub
        Protected GetTextOptions As New Global.DevExpress.Utils.TextOptions()
        Protected Overridable Function CalcCaptionTextSize(info As Global.DevExpress.Utils.Drawing.GroupObjectInfoArgs) As Size
            Return info.TextBounds.Size
        End Function
        Protected Overridable Sub CalcCaptionElementsNormal(info As Global.DevExpress.Utils.Drawing.GroupObjectInfoArgs, caption As Rectangle)
            info.TextBounds = caption
        End Sub
        Protected Sub CalcContentMargins(info As Global.DevExpress.Utils.Drawing.GroupObjectInfoArgs, ByRef left As Integer, ByRef top As Integer, ByRef right As Integer, ByRef bottom As Integer)
            left = 2 : top = 20 : right = 2 : bottom = 2
        End Sub
        Protected Function IsVerticalCaption(info As Global.DevExpress.Utils.Drawing.GroupObjectInfoArgs) As Boolean
            Return False
        End Function
    End Class
End Namespace
