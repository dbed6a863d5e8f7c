' Stand-in for the UI library's Utils namespace (DevExpress.Utils), which no registry serves.
' Declarations only so far; members come with the jobs that need them.

Namespace DevExpress.Utils
    Public Class AppearanceObject
        Public Property Font As Font = Control.DefaultFont
        Public Property ForeColor As Color = Color.Empty
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public ReadOnly Property Options As New AppearanceOptions()
        Public ReadOnly Property TextOptions As New TextOptions()
        Public Function GetStringFormat(Optional options As TextOptions = Nothing) As StringFormat
            Return If(options, TextOptions).GetStringFormat()
        End Function
        Public Function CalcTextSize(g As Graphics, format As StringFormat, text As String, width As Integer) As SizeF
            Return g.MeasureString(text, Font, width, format)
        End Function
        Public Sub DrawString(cache As Global.DevExpress.Utils.Drawing.GraphicsCache, text As String, bounds As Rectangle, font As Font, format As StringFormat)
            Using b As New SolidBrush(If(ForeColor.IsEmpty, SystemColors.ControlText, ForeColor))
                cache.Graphics.DrawString(text, font, b, bounds, format)
            End Using
        End Sub
        Public Sub FillRectangle(cache As Global.DevExpress.Utils.Drawing.GraphicsCache, bounds As Rectangle)
            Using b As New SolidBrush(If(BackColor.IsEmpty, SystemColors.Window, BackColor))
                cache.Graphics.FillRectangle(b, bounds)
            End Using
        End Sub
    End Class
    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseBackColor As Boolean
        Public Property UseTextOptions As Boolean
    End Class
    Public Class TextOptions
        Public Property HAlignment As HorzAlignment = HorzAlignment.Default
        Public Property VAlignment As VertAlignment = VertAlignment.Default
        Public Property WordWrap As WordWrap = WordWrap.Default
        Public Function GetStringFormat() As StringFormat
            Dim f As New StringFormat()
            f.Alignment = If(HAlignment = HorzAlignment.Center, StringAlignment.Center, If(HAlignment = HorzAlignment.Far, StringAlignment.Far, StringAlignment.Near))
            f.LineAlignment = If(VAlignment = VertAlignment.Top, StringAlignment.Near, If(VAlignment = VertAlignment.Bottom, StringAlignment.Far, StringAlignment.Center))
            If WordWrap <> WordWrap.Wrap Then f.FormatFlags = StringFormatFlags.NoWrap
            Return f
        End Function
    End Class
    Public Class DXMouseEventArgs
        Inherits Global.System.Windows.Forms.MouseEventArgs
        Public Sub New(e As MouseEventArgs)
            MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        End Sub
    End Class
    Public Enum DefaultBoolean
        [Default]
        [False]
        [True]
    End Enum
    Public Enum EditorShowMode
        [Click]
    End Enum
    Public Enum FormatType
        [None]
        [Numeric]
    End Enum
    Public Enum HorzAlignment
        [Default]
        [Near]
        [Center]
        [Far]
    End Enum
    Public Class KeyShortcut
    End Class
    Public Class SerializableAppearanceObject
        Inherits Global.DevExpress.Utils.AppearanceObject
    End Class
    Public Enum ToolTipAnchor
        [Default]
    End Enum
    Public Enum VertAlignment
        [Default]
        [Top]
        [Center]
        [Bottom]
    End Enum
    Public Enum WordWrap
        [Default]
        [Wrap]
        [NoWrap]
    End Enum
End Namespace

Namespace DevExpress.Utils.Drawing
    Public Class GroupObjectInfoArgs
        Inherits Global.DevExpress.Utils.Drawing.ObjectInfoArgs
        Public Property AppearanceCaption As New Global.DevExpress.Utils.AppearanceObject()
        Public Property Bounds As Rectangle
        Public Property Caption As String = ""
        Public Property Graphics As Graphics
        Public Property TextBounds As Rectangle
    End Class
    Public Class GroupObjectPainter
        Inherits Global.DevExpress.Utils.Drawing.ObjectPainter
    End Class
    Public Interface IPanelControlOwner
    End Interface
    Public Class ObjectInfoArgs
    End Class
    Public Class ObjectPainter
    End Class
    Public Class GraphicsCache
        Public Sub New(g As Graphics)
            Graphics = g
        End Sub
        Public ReadOnly Property Graphics As Graphics
    End Class
End Namespace
