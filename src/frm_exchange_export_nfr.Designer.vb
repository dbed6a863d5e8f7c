<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_exchange_export_nfr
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
        Dim EditorButtonImageOptions1 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject3 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject4 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Me.btn_browse = New DevExpress.XtraEditors.ButtonEdit()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_import = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.toggle_apply = New DevExpress.XtraEditors.CheckEdit()
        Me.group_years = New DevExpress.XtraEditors.GroupControl()
        Me.check_years = New DevExpress.XtraEditors.CheckedListBoxControl()
        CType(Me.btn_browse.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.toggle_apply.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.group_years, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_years.SuspendLayout()
        CType(Me.check_years, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btn_browse
        '
        Me.btn_browse.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btn_browse.Location = New System.Drawing.Point(2, 20)
        Me.btn_browse.Name = "btn_browse"
        Me.btn_browse.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.btn_browse.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "  Browse . . .", -1, True, True, True, EditorButtonImageOptions1, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject4, "", Nothing, Nothing, DevExpress.Utils.ToolTipAnchor.Default)})
        Me.btn_browse.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.btn_browse.Size = New System.Drawing.Size(404, 18)
        Me.btn_browse.TabIndex = 0
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(330, 229)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 4
        Me.btn_cancel.Text = "Cancel"
        '
        'btn_import
        '
        Me.btn_import.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_import.Location = New System.Drawing.Point(234, 229)
        Me.btn_import.Name = "btn_import"
        Me.btn_import.Size = New System.Drawing.Size(90, 30)
        Me.btn_import.TabIndex = 4
        Me.btn_import.Text = "Export"
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.AppearanceCaption.Options.UseTextOptions = True
        Me.GroupControl1.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GroupControl1.Controls.Add(Me.btn_browse)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 12)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(408, 41)
        Me.GroupControl1.TabIndex = 5
        Me.GroupControl1.Text = "NFR Export File Path"
        '
        'toggle_apply
        '
        Me.toggle_apply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.toggle_apply.EditValue = True
        Me.toggle_apply.Location = New System.Drawing.Point(14, 240)
        Me.toggle_apply.Name = "toggle_apply"
        Me.toggle_apply.Properties.Caption = "Overwrite Other solvent use(line 91)"
        Me.toggle_apply.Size = New System.Drawing.Size(195, 19)
        Me.toggle_apply.TabIndex = 22
        '
        'group_years
        '
        Me.group_years.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.group_years.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_years.AppearanceCaption.Options.UseFont = True
        Me.group_years.AppearanceCaption.Options.UseTextOptions = True
        Me.group_years.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_years.Controls.Add(Me.check_years)
        Me.group_years.Location = New System.Drawing.Point(12, 59)
        Me.group_years.Name = "group_years"
        Me.group_years.Size = New System.Drawing.Size(408, 164)
        Me.group_years.TabIndex = 23
        Me.group_years.Text = "Years"
        '
        'check_years
        '
        Me.check_years.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.check_years.Dock = System.Windows.Forms.DockStyle.Fill
        Me.check_years.Location = New System.Drawing.Point(2, 20)
        Me.check_years.Name = "check_years"
        Me.check_years.Size = New System.Drawing.Size(404, 142)
        Me.check_years.TabIndex = 0
        '
        'frm_exchange_export_nfr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(432, 273)
        Me.Controls.Add(Me.group_years)
        Me.Controls.Add(Me.toggle_apply)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.btn_import)
        Me.Controls.Add(Me.btn_cancel)
        Me.MinimumSize = New System.Drawing.Size(448, 312)
        Me.Name = "frm_exchange_export_nfr"
        Me.Text = "NFR Export"
        CType(Me.btn_browse.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.toggle_apply.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.group_years, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_years.ResumeLayout(False)
        CType(Me.check_years, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btn_browse As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_import As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents toggle_apply As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents group_years As DevExpress.XtraEditors.GroupControl
    Friend WithEvents check_years As DevExpress.XtraEditors.CheckedListBoxControl
End Class
