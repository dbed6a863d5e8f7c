' Stand-in for the UI library's docking (DevExpress.XtraBars.Docking) and its button panel
' (DevExpress.XtraBars.Docking2010), which no registry serves. A dock panel is a Windows Forms
' panel with a caption, docked on a side of the manager's form with a splitter to resize it; the
' button panel is a column of check buttons.

Namespace DevExpress.XtraBars.Docking
    Public Enum DockingStyle
        [Left]
        [Top]
        [Right]
        [Bottom]
    End Enum

    Public Class DockingOptions
        Public Property FloatOnDblClick As Boolean
        Public Property HideImmediatelyOnAutoHide As Boolean
        Public Property ShowCloseButton As Boolean
        Public Property ShowMaximizeButton As Boolean
    End Class

    Public Class DockPanelOptions
        Public Property AllowDockAsTabbedDocument As Boolean
        Public Property AllowDockBottom As Boolean
        Public Property AllowDockFill As Boolean
        Public Property AllowDockTop As Boolean
        Public Property AllowFloating As Boolean
        Public Property FloatOnDblClick As Boolean
        Public Property ShowMaximizeButton As Boolean
    End Class

    ''' <summary>Docks its root panels on its form, each with a splitter.</summary>
    Public Class DockManager
        Inherits Global.System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize
        Private initializing As Boolean
        Private _active As DockPanel
        Public Sub New(container As System.ComponentModel.IContainer)
            container?.Add(Me)
        End Sub
        Public Property Form As Control
        Public Property Controller As Global.DevExpress.XtraBars.BarAndDockingController
        Public Property MenuManager As Global.DevExpress.XtraBars.BarManager
        Public ReadOnly Property DockingOptions As New DockingOptions()
        Public ReadOnly Property RootPanels As New Global.DevExpress.XtraBars.BarList(Of DockPanel)
        Public ReadOnly Property TopZIndexControls As New List(Of String)
        Public Property ValidateDockPanelOnDeactivate As Boolean
        Public Property ValidateFloatFormChildrenOnDeactivate As Boolean
        Public Property ValidateFormChildrenOnDeactivate As Boolean
        ''' <summary>The panel whose caption shows as active.</summary>
        Public Property ActivePanel As DockPanel
            Get
                Return _active
            End Get
            Set(value As DockPanel)
                _active = value
                For Each p In RootPanels
                p.Invalidate()
                Next
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            initializing = True
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            initializing = False
            ForceInitialize()
        End Sub

        ''' <summary>Puts each root panel on the form with a splitter inside its docked edge.</summary>
        Public Sub ForceInitialize()
            If Form Is Nothing OrElse initializing Then Return
            For Each p In RootPanels
                p.Manager = Me
                If p.Parent Is Nothing Then Form.Controls.Add(p)
                If p.Splitter IsNot Nothing Then Continue For
                p.Splitter = New Splitter() With {.Dock = p.MyDock, .MinSize = 30}
                Form.Controls.Add(p.Splitter)
                ' The splitter sits just in front of its panel, so it docks right after it.
                Form.Controls.SetChildIndex(p.Splitter, Form.Controls.GetChildIndex(p))
            Next
        End Sub
    End Class

    ''' <summary>A docked panel: a caption bar with the panel's Text above its content.</summary>
    Public Class DockPanel
        Inherits Global.System.Windows.Forms.Panel
        Private _dock As DockingStyle
        Friend Manager As DockManager
        Friend Splitter As Splitter
        Public Sub New()
            ResizeRedraw = True
            Padding = New Padding(2, 24, 2, 2)
        End Sub
        Public Shadows Property Dock As DockingStyle
            Get
                Return _dock
            End Get
            Set(value As DockingStyle)
                _dock = value
                MyBase.Dock = MyDock
                If Splitter IsNot Nothing Then Splitter.Dock = MyBase.Dock
            End Set
        End Property
        Friend ReadOnly Property MyDock As DockStyle
            Get
                Return {DockStyle.Left, DockStyle.Top, DockStyle.Right, DockStyle.Bottom}(_dock)
            End Get
        End Property
        Public Property DockVertical As Global.DevExpress.Utils.DefaultBoolean
        Public Property Footer As String = ""
        Public Property ID As Guid
        Public Property OriginalSize As Size
        Public Property SavedSizeFactor As Double
        Public ReadOnly Property Options As New DockPanelOptions()

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim bounds As New Rectangle(0, 0, Width, Padding.Top - 2)
            Dim ap = If(Manager?.Controller Is Nothing, Nothing, If(Manager.ActivePanel Is Me, Manager.Controller.AppearancesDocking.PanelCaptionActive, Manager.Controller.AppearancesDocking.PanelCaption))
            Dim font = If(ap IsNot Nothing AndAlso ap.Options.UseFont, ap.Font, Global.DevExpress.XtraBars.BarViews.BoldFont)
            Dim color = If(ap IsNot Nothing AndAlso ap.Options.UseForeColor, ap.ForeColor, SystemColors.ControlText)
            Dim format = If(ap IsNot Nothing AndAlso ap.Options.UseTextOptions, ap.GetStringFormat(), New StringFormat() With {.LineAlignment = StringAlignment.Center})
            e.Graphics.FillRectangle(SystemBrushes.ControlLight, bounds)
            Using b As New SolidBrush(color)
                e.Graphics.DrawString(Text, font, b, bounds, format)
            End Using
        End Sub
    End Class

    ''' <summary>Holds a dock panel's content and fills the panel below its caption.</summary>
    Public Class ControlContainer
        Inherits Global.System.Windows.Forms.Panel
        Public Sub New()
            MyBase.Dock = DockStyle.Fill
        End Sub
        Public ReadOnly Property Panel As DockPanel
            Get
                Return TryCast(Parent, DockPanel)
            End Get
        End Property
    End Class
End Namespace

Namespace DevExpress.XtraBars.Docking2010
    Public Enum ButtonStyle
        [CheckButton]
    End Enum
    Public Enum ImageLocation
        [BeforeText]
    End Enum

    Public Class ButtonEventArgs
        Inherits Global.System.EventArgs
        Public Sub New(button As Global.DevExpress.XtraEditors.ButtonPanel.IBaseButton)
            Me.Button = button
        End Sub
        Public ReadOnly Property Button As Global.DevExpress.XtraEditors.ButtonPanel.IBaseButton
    End Class

    ''' <summary>A check button of a WindowsUIButtonPanel, shown as a push-like check box.</summary>
    Public Class WindowsUIButton
        Implements Global.DevExpress.XtraEditors.ButtonPanel.IBaseButton, Global.DevExpress.XtraEditors.ButtonPanel.IButtonProperties
        Friend ReadOnly Box As New CheckBox() With {.Appearance = Appearance.Button, .AutoCheck = False, .AutoSize = False,
            .TextAlign = ContentAlignment.MiddleLeft, .ImageAlign = ContentAlignment.MiddleLeft, .TextImageRelation = TextImageRelation.ImageBeforeText, .UseMnemonic = False}
        Friend Panel As WindowsUIButtonPanel

        Public Sub New(caption As String, image As Image, imageIndex As Integer, imageLocation As ImageLocation, style As ButtonStyle, toolTip As String,
                       useCaption As Boolean, visibleIndex As Integer, visible As Boolean, superTip As Object, useImage As Boolean, checked As Boolean,
                       enabled As Boolean, tag As Object, groupTag As Object, groupIndex As Integer, isLeft As Boolean, isSeparator As Boolean)
            Box.Text = caption
            Box.Image = image
            Box.Checked = checked
            Box.Enabled = enabled
            Box.Visible = visible
            AddHandler Box.Click, Sub() Me.Checked = Not Me.Checked
        End Sub

        Public ReadOnly Property Properties As Global.DevExpress.XtraEditors.ButtonPanel.IButtonProperties Implements Global.DevExpress.XtraEditors.ButtonPanel.IBaseButton.Properties
            Get
                Return Me
            End Get
        End Property
        Public Property Caption As String Implements Global.DevExpress.XtraEditors.ButtonPanel.IButtonProperties.Caption
            Get
                Return Box.Text
            End Get
            Set(value As String)
                Box.Text = value
            End Set
        End Property
        Public Property Enabled As Boolean Implements Global.DevExpress.XtraEditors.ButtonPanel.IButtonProperties.Enabled
            Get
                Return Box.Enabled
            End Get
            Set(value As Boolean)
                Box.Enabled = value
            End Set
        End Property
        ''' <summary>Changing it, by click or by code, raises ButtonChecked or ButtonUnchecked.</summary>
        Public Property Checked As Boolean Implements Global.DevExpress.XtraEditors.ButtonPanel.IButtonProperties.Checked
            Get
                Return Box.Checked
            End Get
            Set(value As Boolean)
                If Box.Checked = value Then Return
                Box.Checked = value
                Panel?.OnButtonToggled(Me)
            End Set
        End Property
    End Class

    Public Class WindowsUIButtonPanel
        Inherits Global.System.Windows.Forms.FlowLayoutPanel
        Public Event ButtonChecked(sender As Object, e As ButtonEventArgs)
        Public Event ButtonUnchecked(sender As Object, e As ButtonEventArgs)
        Private _interval As Integer = 5

        Public Sub New()
            WrapContents = False
            Orientation = Orientation.Horizontal
            Buttons.Added = Sub(b)
                                Dim w = DirectCast(b, WindowsUIButton)
                                w.Panel = Me
                                Controls.Add(w.Box)
                                FitButtons()
                            End Sub
        End Sub
        Public ReadOnly Property Buttons As New Global.DevExpress.XtraBars.BarList(Of Global.DevExpress.XtraEditors.ButtonPanel.IBaseButton)
        Public Property ButtonInterval As Integer
            Get
                Return _interval
            End Get
            Set(value As Integer)
                _interval = value
                FitButtons()
            End Set
        End Property
        Public Property Orientation As Orientation
            Get
                Return If(FlowDirection = FlowDirection.TopDown, Orientation.Vertical, Orientation.Horizontal)
            End Get
            Set(value As Orientation)
                FlowDirection = If(value = Orientation.Vertical, FlowDirection.TopDown, FlowDirection.LeftToRight)
                FitButtons()
            End Set
        End Property

        Friend Sub OnButtonToggled(b As WindowsUIButton)
            If b.Checked Then
                RaiseEvent ButtonChecked(Me, New ButtonEventArgs(b))
            Else
                RaiseEvent ButtonUnchecked(Me, New ButtonEventArgs(b))
            End If
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            FitButtons()
        End Sub

        ''' <summary>Vertical panels give every button the panel's width; each is as high as its image.</summary>
        Private Sub FitButtons()
            For Each b As WindowsUIButton In Buttons
                b.Box.Margin = New Padding(0, 0, _interval, _interval)
                b.Box.Height = Math.Max(28, If(b.Box.Image?.Height, 0) + 8)
                b.Box.Width = If(Orientation = Orientation.Vertical, ClientSize.Width, TextRenderer.MeasureText(b.Box.Text, b.Box.Font).Width + If(b.Box.Image?.Width, 0) + 16)
            Next
        End Sub
    End Class
End Namespace
