<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_error
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.PictureEdit1 = New DevExpress.XtraEditors.PictureEdit()
        Me.btn_send = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.label_view = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.text_name = New DevExpress.XtraEditors.TextEdit()
        Me.text_email = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.image_loading = New DevExpress.XtraEditors.PictureEdit()
        Me.text_error = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.text_name.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.text_email.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.image_loading.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.text_error.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.PanelControl1.Controls.Add(Me.LabelControl7)
        Me.PanelControl1.Controls.Add(Me.PictureEdit1)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Style3D
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(541, 100)
        Me.PanelControl1.TabIndex = 0
        '
        'LabelControl7
        '
        Me.LabelControl7.Appearance.Font = New System.Drawing.Font("Tahoma", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.LabelControl7.Location = New System.Drawing.Point(117, 31)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(396, 33)
        Me.LabelControl7.TabIndex = 1
        Me.LabelControl7.Text = "COPERT Error Report Submission"
        '
        'PictureEdit1
        '
        Me.PictureEdit1.EditValue = My.Resources.Resources.error_report
        Me.PictureEdit1.Location = New System.Drawing.Point(15, 12)
        Me.PictureEdit1.Name = "PictureEdit1"
        Me.PictureEdit1.Properties.AllowFocused = False
        Me.PictureEdit1.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PictureEdit1.Properties.ReadOnly = True
        Me.PictureEdit1.Properties.ShowMenu = False
        Me.PictureEdit1.Size = New System.Drawing.Size(101, 72)
        Me.PictureEdit1.TabIndex = 0
        '
        'btn_send
        '
        Me.btn_send.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_send.Location = New System.Drawing.Point(269, 28)
        Me.btn_send.Name = "btn_send"
        Me.btn_send.Size = New System.Drawing.Size(126, 30)
        Me.btn_send.TabIndex = 3
        Me.btn_send.Text = "Send error report"
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(401, 28)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(126, 30)
        Me.btn_cancel.TabIndex = 4
        Me.btn_cancel.Text = "Cancel"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(15, 117)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(376, 13)
        Me.LabelControl1.TabIndex = 2
        Me.LabelControl1.Text = "Please send us this error report to help us fix any problems with this software."
        '
        'label_view
        '
        Me.label_view.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_view.Appearance.ForeColor = System.Drawing.Color.Blue
        Me.label_view.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_view.Location = New System.Drawing.Point(15, 36)
        Me.label_view.Name = "label_view"
        Me.label_view.Size = New System.Drawing.Size(145, 13)
        Me.label_view.TabIndex = 3
        Me.label_view.Text = "See what this report contains."
        '
        'LabelControl3
        '
        Me.LabelControl3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic)
        Me.LabelControl3.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl3.AutoEllipsis = True
        Me.LabelControl3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelControl3.Location = New System.Drawing.Point(15, 308)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(517, 34)
        Me.LabelControl3.TabIndex = 2
        Me.LabelControl3.Text = "By pressing the ""Send Error Report"" button, I confirm that I am familiar with the " &
    "contents of the report and accept to send it to COPERT technical team."
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(15, 151)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(287, 13)
        Me.LabelControl4.TabIndex = 2
        Me.LabelControl4.Text = "Provide us your details in order to contact you if necessary."
        '
        'text_name
        '
        Me.text_name.Location = New System.Drawing.Point(55, 170)
        Me.text_name.Name = "text_name"
        Me.text_name.Properties.MaxLength = 200
        Me.text_name.Size = New System.Drawing.Size(191, 20)
        Me.text_name.TabIndex = 1
        '
        'text_email
        '
        Me.text_email.Location = New System.Drawing.Point(322, 170)
        Me.text_email.Name = "text_email"
        Me.text_email.Properties.MaxLength = 200
        Me.text_email.Size = New System.Drawing.Size(205, 20)
        Me.text_email.TabIndex = 2
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(15, 173)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl5.TabIndex = 2
        Me.LabelControl5.Text = "Name : "
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(282, 173)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(34, 13)
        Me.LabelControl6.TabIndex = 2
        Me.LabelControl6.Text = "Email : "
        '
        'GroupControl1
        '
        Me.GroupControl1.AppearanceCaption.ForeColor = System.Drawing.Color.DarkGray
        Me.GroupControl1.AppearanceCaption.Options.UseForeColor = True
        Me.GroupControl1.Controls.Add(Me.btn_send)
        Me.GroupControl1.Controls.Add(Me.image_loading)
        Me.GroupControl1.Controls.Add(Me.btn_cancel)
        Me.GroupControl1.Controls.Add(Me.label_view)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupControl1.Location = New System.Drawing.Point(0, 346)
        Me.GroupControl1.LookAndFeel.SkinName = "Visual Studio 2013 Light"
        Me.GroupControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(541, 76)
        Me.GroupControl1.TabIndex = 5
        Me.GroupControl1.Text = "Error Report"
        '
        'image_loading
        '
        Me.image_loading.EditValue = My.Resources.Resources.ajax_loader
        Me.image_loading.Location = New System.Drawing.Point(221, 23)
        Me.image_loading.Name = "image_loading"
        Me.image_loading.Properties.AllowFocused = False
        Me.image_loading.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.image_loading.Properties.Appearance.Options.UseBackColor = True
        Me.image_loading.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.image_loading.Properties.ReadOnly = True
        Me.image_loading.Properties.ShowMenu = False
        Me.image_loading.Size = New System.Drawing.Size(42, 42)
        Me.image_loading.TabIndex = 0
        '
        'text_error
        '
        Me.text_error.Location = New System.Drawing.Point(12, 210)
        Me.text_error.Name = "text_error"
        Me.text_error.Properties.MaxLength = 5000
        Me.text_error.Size = New System.Drawing.Size(515, 83)
        Me.text_error.TabIndex = 6
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(15, 192)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "Comments : "
        '
        'frm_error
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(541, 422)
        Me.Controls.Add(Me.text_error)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.text_email)
        Me.Controls.Add(Me.text_name)
        Me.Controls.Add(Me.LabelControl3)
        Me.Controls.Add(Me.LabelControl6)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.LabelControl5)
        Me.Controls.Add(Me.LabelControl4)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.PanelControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(551, 450)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(551, 450)
        Me.Name = "frm_error"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Error Report Submission"
        Me.TopMost = True
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.text_name.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.text_email.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.image_loading.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.text_error.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btn_send As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_view As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents text_name As DevExpress.XtraEditors.TextEdit
    Friend WithEvents text_email As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PictureEdit1 As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents image_loading As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents text_error As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
End Class
