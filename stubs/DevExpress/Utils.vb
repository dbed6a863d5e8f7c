' Stand-in for the UI library's Utils namespace (DevExpress.Utils), which no registry serves.
' Declarations only so far; members come with the jobs that need them.

Namespace DevExpress.Utils
    Public Class AppearanceObject
        Public Property Font As Font = Control.DefaultFont
        Public Function GetStringFormat(options As TextOptions) As StringFormat
            Return New StringFormat()
        End Function
        Public Function CalcTextSize(g As Graphics, format As StringFormat, text As String, width As Integer) As SizeF
            Return g.MeasureString(text, Font, width, format)
        End Function
    End Class
    Public Class TextOptions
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
        [Center]
        [Far]
        [Near]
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
        [Center]
        [Top]
    End Enum
    Public Enum WordWrap
        [NoWrap]
        [Wrap]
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
End Namespace
