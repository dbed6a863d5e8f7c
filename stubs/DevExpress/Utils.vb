' Stand-in for the UI library's Utils namespace (DevExpress.Utils), which no registry serves:
' appearance objects (font, colours, text options) that the stand-in controls apply, and the
' small option types and enums the program names.

Namespace DevExpress.Utils
    Public Class AppearanceObject
        Private _font As Font = Control.DefaultFont, _fontSet As Boolean, _fore, _back, _back2 As Color
        ''' <summary>Raised when a font, colour or text option is set, so the owning control applies it.</summary>
        Public Event Changed As EventHandler
        Public Sub New()
            AddHandler TextOptions.Changed, Sub() RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(value As Font)
                _font = value : _fontSet = True : RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return _fore
            End Get
            Set(value As Color)
                _fore = value : RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property BackColor As Color
            Get
                Return _back
            End Get
            Set(value As Color)
                _back = value : RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property BackColor2 As Color
            Get
                Return _back2
            End Get
            Set(value As Color)
                _back2 = value : RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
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
        ''' <summary>Gives a control the font and colours that were set here; unset ones are left alone.</summary>
        Friend Sub ApplyTo(c As Control)
            If _fontSet AndAlso _font IsNot Nothing Then c.Font = _font
            If Not _fore.IsEmpty Then c.ForeColor = _fore
            If Not _back.IsEmpty Then c.BackColor = _back
        End Sub
    End Class
    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseBackColor As Boolean
        Public Property UseTextOptions As Boolean
    End Class
    Public Class TextOptions
        Private _h As HorzAlignment, _v As VertAlignment, _wrap As WordWrap
        Friend Event Changed As EventHandler
        Public Property HAlignment As HorzAlignment
            Get
                Return _h
            End Get
            Set(value As HorzAlignment)
                _h = value : RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property VAlignment As VertAlignment
            Get
                Return _v
            End Get
            Set(value As VertAlignment)
                _v = value : RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
        Public Property WordWrap As WordWrap
            Get
                Return _wrap
            End Get
            Set(value As WordWrap)
                _wrap = value : RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
        Public Function GetStringFormat() As StringFormat
            Dim f As New StringFormat()
            f.Alignment = If(HAlignment = HorzAlignment.Center, StringAlignment.Center, If(HAlignment = HorzAlignment.Far, StringAlignment.Far, StringAlignment.Near))
            f.LineAlignment = If(VAlignment = VertAlignment.Top, StringAlignment.Near, If(VAlignment = VertAlignment.Bottom, StringAlignment.Far, StringAlignment.Center))
            If WordWrap <> WordWrap.Wrap Then f.FormatFlags = StringFormatFlags.NoWrap
            Return f
        End Function
        ''' <summary>The alignment as a WinForms ContentAlignment; default is top left as in a label.</summary>
        Friend Function ContentAlignment() As ContentAlignment
            Dim col = If(_h = HorzAlignment.Center, 1, If(_h = HorzAlignment.Far, 2, 0))
            Dim row = If(_v = VertAlignment.Center, 1, If(_v = VertAlignment.Bottom, 2, 0))
            Return CType(1 << (row * 4 + col), ContentAlignment)
        End Function
    End Class
    Public Class DXMouseEventArgs
        Inherits Global.System.Windows.Forms.MouseEventArgs
        Public Sub New(e As MouseEventArgs)
            MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        End Sub
        ''' <summary>Set by a handler to stop the control's own handling of the mouse event.</summary>
        Public Property Handled As Boolean
        Public Shared Function GetMouseArgs(e As EventArgs) As DXMouseEventArgs
            If TypeOf e Is DXMouseEventArgs Then Return DirectCast(e, DXMouseEventArgs)
            Return New DXMouseEventArgs(If(TryCast(e, MouseEventArgs), New MouseEventArgs(Control.MouseButtons, 0, 0, 0, 0)))
        End Function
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
        Public Sub New(key As Keys)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key As Keys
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
