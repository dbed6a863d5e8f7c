<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_updates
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
        Me.progress_bar = New DevExpress.XtraEditors.ProgressBarControl()
        Me.btn_close = New DevExpress.XtraEditors.SimpleButton()
        Me.rich_feed = New DevExpress.XtraRichEdit.RichEditControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.label_version = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.label_first = New DevExpress.XtraEditors.LabelControl()
        Me.label_last_date = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.group_feed = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.btn_check = New DevExpress.XtraEditors.SimpleButton()
        Me.lablel_download_status = New DevExpress.XtraEditors.LabelControl()
        Me.group_history = New DevExpress.XtraEditors.GroupControl()
        Me.rich_history = New DevExpress.XtraRichEdit.RichEditControl()
        Me.check_auto = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.progress_bar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.group_feed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_feed.SuspendLayout()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.group_history, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_history.SuspendLayout()
        CType(Me.check_auto.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'progress_bar
        '
        Me.progress_bar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.progress_bar.Location = New System.Drawing.Point(2, 21)
        Me.progress_bar.Name = "progress_bar"
        Me.progress_bar.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.progress_bar.Properties.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Solid
        Me.progress_bar.Properties.ShowTitle = True
        Me.progress_bar.ShowProgressInTaskBar = True
        Me.progress_bar.Size = New System.Drawing.Size(780, 26)
        Me.progress_bar.TabIndex = 3
        '
        'btn_close
        '
        Me.btn_close.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_close.Location = New System.Drawing.Point(706, 475)
        Me.btn_close.Name = "btn_close"
        Me.btn_close.Size = New System.Drawing.Size(90, 30)
        Me.btn_close.TabIndex = 5
        Me.btn_close.Text = "Close"
        '
        'rich_feed
        '
        Me.rich_feed.AcceptsEscape = False
        Me.rich_feed.AcceptsReturn = False
        Me.rich_feed.AcceptsTab = False
        Me.rich_feed.ActiveViewType = DevExpress.XtraRichEdit.RichEditViewType.Simple
        Me.rich_feed.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.rich_feed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rich_feed.Location = New System.Drawing.Point(2, 21)
        Me.rich_feed.Name = "rich_feed"
        Me.rich_feed.Options.HorizontalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
        Me.rich_feed.Options.VerticalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
        Me.rich_feed.ReadOnly = True
        Me.rich_feed.Size = New System.Drawing.Size(297, 278)
        Me.rich_feed.TabIndex = 6
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.LabelControl1.Location = New System.Drawing.Point(14, 35)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(89, 13)
        Me.LabelControl1.TabIndex = 7
        Me.LabelControl1.Text = "Installed Version : "
        '
        'label_version
        '
        Me.label_version.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_version.Location = New System.Drawing.Point(100, 35)
        Me.label_version.Name = "label_version"
        Me.label_version.Size = New System.Drawing.Size(17, 13)
        Me.label_version.TabIndex = 7
        Me.label_version.Text = "3.2"
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.AppearanceCaption.Options.UseTextOptions = True
        Me.GroupControl1.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GroupControl1.Controls.Add(Me.label_version)
        Me.GroupControl1.Controls.Add(Me.label_first)
        Me.GroupControl1.Controls.Add(Me.label_last_date)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.LabelControl4)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 12)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(784, 61)
        Me.GroupControl1.TabIndex = 8
        Me.GroupControl1.Text = "Installed Version"
        '
        'label_first
        '
        Me.label_first.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.label_first.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_first.Location = New System.Drawing.Point(373, 36)
        Me.label_first.Name = "label_first"
        Me.label_first.Size = New System.Drawing.Size(17, 13)
        Me.label_first.TabIndex = 7
        Me.label_first.Text = "3.2"
        '
        'label_last_date
        '
        Me.label_last_date.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_last_date.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_last_date.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.label_last_date.Location = New System.Drawing.Point(641, 36)
        Me.label_last_date.Name = "label_last_date"
        Me.label_last_date.Size = New System.Drawing.Size(131, 13)
        Me.label_last_date.TabIndex = 7
        Me.label_last_date.Text = "16 January 2015, 15:16"
        '
        'LabelControl3
        '
        Me.LabelControl3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.LabelControl3.Location = New System.Drawing.Point(309, 36)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl3.TabIndex = 7
        Me.LabelControl3.Text = "Install date : "
        '
        'LabelControl4
        '
        Me.LabelControl4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl4.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.LabelControl4.Location = New System.Drawing.Point(576, 36)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl4.TabIndex = 7
        Me.LabelControl4.Text = "Last check  : "
        '
        'group_feed
        '
        Me.group_feed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or
                    System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.group_feed.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_feed.AppearanceCaption.Options.UseFont = True
        Me.group_feed.AppearanceCaption.Options.UseTextOptions = True
        Me.group_feed.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_feed.Controls.Add(Me.rich_feed)
        Me.group_feed.Location = New System.Drawing.Point(12, 88)
        Me.group_feed.Name = "group_feed"
        Me.group_feed.Size = New System.Drawing.Size(301, 301)
        Me.group_feed.TabIndex = 9
        Me.group_feed.Text = "Update Status Feed"
        '
        'GroupControl3
        '
        Me.GroupControl3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl3.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.GroupControl3.AppearanceCaption.Options.UseFont = True
        Me.GroupControl3.AppearanceCaption.Options.UseTextOptions = True
        Me.GroupControl3.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GroupControl3.Controls.Add(Me.progress_bar)
        Me.GroupControl3.Location = New System.Drawing.Point(12, 404)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(784, 49)
        Me.GroupControl3.TabIndex = 10
        Me.GroupControl3.Text = "Download progress"
        '
        'btn_check
        '
        Me.btn_check.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_check.Location = New System.Drawing.Point(575, 475)
        Me.btn_check.Name = "btn_check"
        Me.btn_check.Size = New System.Drawing.Size(125, 30)
        Me.btn_check.TabIndex = 5
        Me.btn_check.Text = "Check for new version"
        '
        'lablel_download_status
        '
        Me.lablel_download_status.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lablel_download_status.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lablel_download_status.Location = New System.Drawing.Point(15, 454)
        Me.lablel_download_status.Name = "lablel_download_status"
        Me.lablel_download_status.Size = New System.Drawing.Size(31, 13)
        Me.lablel_download_status.TabIndex = 11
        Me.lablel_download_status.Text = "Status"
        '
        'group_history
        '
        Me.group_history.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.group_history.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_history.AppearanceCaption.Options.UseFont = True
        Me.group_history.AppearanceCaption.Options.UseTextOptions = True
        Me.group_history.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_history.Controls.Add(Me.rich_history)
        Me.group_history.Location = New System.Drawing.Point(319, 88)
        Me.group_history.Name = "group_history"
        Me.group_history.Size = New System.Drawing.Size(477, 301)
        Me.group_history.TabIndex = 9
        Me.group_history.Text = "Version History"
        '
        'rich_history
        '
        Me.rich_history.AcceptsEscape = False
        Me.rich_history.AcceptsReturn = False
        Me.rich_history.AcceptsTab = False
        Me.rich_history.ActiveViewType = DevExpress.XtraRichEdit.RichEditViewType.Simple
        Me.rich_history.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.rich_history.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rich_history.Location = New System.Drawing.Point(2, 21)
        Me.rich_history.Name = "rich_history"
        Me.rich_history.Options.HorizontalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
        Me.rich_history.Options.VerticalRuler.Visibility = DevExpress.XtraRichEdit.RichEditRulerVisibility.Hidden
        Me.rich_history.ReadOnly = True
        Me.rich_history.Size = New System.Drawing.Size(473, 278)
        Me.rich_history.TabIndex = 6
        '
        'check_auto
        '
        Me.check_auto.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.check_auto.Location = New System.Drawing.Point(12, 487)
        Me.check_auto.Name = "check_auto"
        Me.check_auto.Properties.Caption = "Check for updates automatically"
        Me.check_auto.Size = New System.Drawing.Size(200, 19)
        Me.check_auto.TabIndex = 12
        '
        'frm_updates
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(808, 518)
        Me.Controls.Add(Me.check_auto)
        Me.Controls.Add(Me.lablel_download_status)
        Me.Controls.Add(Me.GroupControl3)
        Me.Controls.Add(Me.group_history)
        Me.Controls.Add(Me.group_feed)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.btn_check)
        Me.Controls.Add(Me.btn_close)
        Me.MinimumSize = New System.Drawing.Size(629, 445)
        Me.Name = "frm_updates"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Check for new version"
        Me.TopMost = True
        CType(Me.progress_bar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.group_feed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_feed.ResumeLayout(False)
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        CType(Me.group_history, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_history.ResumeLayout(False)
        CType(Me.check_auto.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents progress_bar As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents btn_close As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents rich_feed As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_version As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_last_date As DevExpress.XtraEditors.LabelControl
    Friend WithEvents group_feed As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btn_check As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lablel_download_status As DevExpress.XtraEditors.LabelControl
    Friend WithEvents group_history As DevExpress.XtraEditors.GroupControl
    Friend WithEvents rich_history As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_first As DevExpress.XtraEditors.LabelControl
    Friend WithEvents check_auto As DevExpress.XtraEditors.CheckEdit
End Class
