<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_file_create
    Inherits DevExpress.XtraEditors.XtraForm

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.label_custom = New DevExpress.XtraEditors.LabelControl()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_ok = New DevExpress.XtraEditors.SimpleButton()
        Me.text_country_name = New DevExpress.XtraEditors.TextEdit()
        Me.label_continent = New DevExpress.XtraEditors.LabelControl()
        Me.label_country = New DevExpress.XtraEditors.LabelControl()
        Me.check_custom_country = New DevExpress.XtraEditors.CheckEdit()
        Me.combo_continent = New DevExpress.XtraEditors.LookUpEdit()
        Me.combo_country = New DevExpress.XtraEditors.LookUpEdit()
        Me.group_country = New DevExpress.XtraEditors.GroupControl()
        Me.group_run_mode = New DevExpress.XtraEditors.GroupControl()
        Me.text_entity_name = New DevExpress.XtraEditors.TextEdit()
        Me.radio_run_mode = New DevExpress.XtraEditors.RadioGroup()
        Me.group_tier_mode = New DevExpress.XtraEditors.GroupControl()
        Me.radio_tier_type = New DevExpress.XtraEditors.RadioGroup()
        CType(Me.text_country_name.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.check_custom_country.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.combo_continent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.combo_country.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.group_country, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_country.SuspendLayout()
        CType(Me.group_run_mode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_run_mode.SuspendLayout()
        CType(Me.text_entity_name.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.radio_run_mode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.group_tier_mode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_tier_mode.SuspendLayout()
        CType(Me.radio_tier_type.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'label_custom
        '
        Me.label_custom.Location = New System.Drawing.Point(40, 126)
        Me.label_custom.Name = "label_custom"
        Me.label_custom.Size = New System.Drawing.Size(34, 13)
        Me.label_custom.TabIndex = 1
        Me.label_custom.Text = "Name :"
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(258, 304)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 4
        Me.btn_cancel.Text = "Cancel"
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.Location = New System.Drawing.Point(162, 304)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(90, 30)
        Me.btn_ok.TabIndex = 2
        Me.btn_ok.Text = "Create"
        '
        'text_country_name
        '
        Me.text_country_name.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.text_country_name.Location = New System.Drawing.Point(80, 123)
        Me.text_country_name.Name = "text_country_name"
        Me.text_country_name.Size = New System.Drawing.Size(238, 20)
        Me.text_country_name.TabIndex = 7
        '
        'label_continent
        '
        Me.label_continent.Location = New System.Drawing.Point(20, 40)
        Me.label_continent.Name = "label_continent"
        Me.label_continent.Size = New System.Drawing.Size(54, 13)
        Me.label_continent.TabIndex = 1
        Me.label_continent.Text = "Continent :"
        '
        'label_country
        '
        Me.label_country.Location = New System.Drawing.Point(28, 66)
        Me.label_country.Name = "label_country"
        Me.label_country.Size = New System.Drawing.Size(46, 13)
        Me.label_country.TabIndex = 1
        Me.label_country.Text = "Country :"
        '
        'check_custom_country
        '
        Me.check_custom_country.Location = New System.Drawing.Point(80, 98)
        Me.check_custom_country.Name = "check_custom_country"
        Me.check_custom_country.Properties.Caption = "Custom name"
        Me.check_custom_country.Size = New System.Drawing.Size(220, 19)
        Me.check_custom_country.TabIndex = 9
        '
        'combo_continent
        '
        Me.combo_continent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.combo_continent.Location = New System.Drawing.Point(80, 37)
        Me.combo_continent.Name = "combo_continent"
        Me.combo_continent.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.combo_continent.Properties.NullText = ""
        Me.combo_continent.Properties.PopupSizeable = False
        Me.combo_continent.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.combo_continent.Size = New System.Drawing.Size(238, 20)
        Me.combo_continent.TabIndex = 6
        '
        'combo_country
        '
        Me.combo_country.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.combo_country.Location = New System.Drawing.Point(80, 63)
        Me.combo_country.Name = "combo_country"
        Me.combo_country.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.combo_country.Properties.NullText = ""
        Me.combo_country.Properties.PopupSizeable = False
        Me.combo_country.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.combo_country.Size = New System.Drawing.Size(238, 20)
        Me.combo_country.TabIndex = 6
        '
        'group_country
        '
        Me.group_country.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.group_country.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_country.AppearanceCaption.Options.UseFont = True
        Me.group_country.AppearanceCaption.Options.UseTextOptions = True
        Me.group_country.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_country.Controls.Add(Me.check_custom_country)
        Me.group_country.Controls.Add(Me.text_country_name)
        Me.group_country.Controls.Add(Me.label_country)
        Me.group_country.Controls.Add(Me.label_continent)
        Me.group_country.Controls.Add(Me.label_custom)
        Me.group_country.Controls.Add(Me.combo_continent)
        Me.group_country.Controls.Add(Me.combo_country)
        Me.group_country.Location = New System.Drawing.Point(12, 12)
        Me.group_country.Name = "group_country"
        Me.group_country.Size = New System.Drawing.Size(336, 162)
        Me.group_country.TabIndex = 10
        Me.group_country.Text = "Country name"
        '
        'group_run_mode
        '
        Me.group_run_mode.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_run_mode.AppearanceCaption.Options.UseFont = True
        Me.group_run_mode.AppearanceCaption.Options.UseTextOptions = True
        Me.group_run_mode.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_run_mode.Controls.Add(Me.text_entity_name)
        Me.group_run_mode.Controls.Add(Me.radio_run_mode)
        Me.group_run_mode.Location = New System.Drawing.Point(12, 180)
        Me.group_run_mode.Name = "group_run_mode"
        Me.group_run_mode.Size = New System.Drawing.Size(336, 56)
        Me.group_run_mode.TabIndex = 11
        Me.group_run_mode.Text = "Run mode"
        '
        'text_entity_name
        '
        Me.text_entity_name.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.text_entity_name.Location = New System.Drawing.Point(167, 26)
        Me.text_entity_name.Name = "text_entity_name"
        Me.text_entity_name.Properties.MaxLength = 30
        Me.text_entity_name.Size = New System.Drawing.Size(151, 20)
        Me.text_entity_name.TabIndex = 7
        '
        'radio_run_mode
        '
        Me.radio_run_mode.EditValue = CType(1, Byte)
        Me.radio_run_mode.Location = New System.Drawing.Point(20, 21)
        Me.radio_run_mode.Name = "radio_run_mode"
        Me.radio_run_mode.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.radio_run_mode.Properties.Appearance.Options.UseBackColor = True
        Me.radio_run_mode.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.radio_run_mode.Properties.Columns = 2
        Me.radio_run_mode.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(CType(1, Byte), "Timeseries"), New DevExpress.XtraEditors.Controls.RadioGroupItem(CType(2, Byte), "Entity : ")})
        Me.radio_run_mode.Size = New System.Drawing.Size(185, 30)
        Me.radio_run_mode.TabIndex = 8
        '
        'group_tier_mode
        '
        Me.group_tier_mode.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_tier_mode.AppearanceCaption.Options.UseFont = True
        Me.group_tier_mode.AppearanceCaption.Options.UseTextOptions = True
        Me.group_tier_mode.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_tier_mode.Controls.Add(Me.radio_tier_type)
        Me.group_tier_mode.Location = New System.Drawing.Point(12, 242)
        Me.group_tier_mode.Name = "group_tier_mode"
        Me.group_tier_mode.Size = New System.Drawing.Size(336, 52)
        Me.group_tier_mode.TabIndex = 11
        Me.group_tier_mode.Text = "Tier mode"
        '
        'radio_tier_type
        '
        Me.radio_tier_type.EditValue = CType(3, Byte)
        Me.radio_tier_type.Location = New System.Drawing.Point(20, 21)
        Me.radio_tier_type.Name = "radio_tier_type"
        Me.radio_tier_type.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.radio_tier_type.Properties.Appearance.Options.UseBackColor = True
        Me.radio_tier_type.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.radio_tier_type.Properties.Columns = 2
        Me.radio_tier_type.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(CType(2, Byte), "Tier 2"), New DevExpress.XtraEditors.Controls.RadioGroupItem(CType(3, Byte), "Tier 3")})
        Me.radio_tier_type.Size = New System.Drawing.Size(185, 26)
        Me.radio_tier_type.TabIndex = 8
        '
        'frm_file_create
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(359, 346)
        Me.Controls.Add(Me.group_tier_mode)
        Me.Controls.Add(Me.group_run_mode)
        Me.Controls.Add(Me.group_country)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_ok)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(375, 385)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(375, 385)
        Me.Name = "frm_file_create"
        Me.Text = "Create file"
        CType(Me.text_country_name.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.check_custom_country.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.combo_continent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.combo_country.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.group_country, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_country.ResumeLayout(False)
        Me.group_country.PerformLayout()
        CType(Me.group_run_mode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_run_mode.ResumeLayout(False)
        CType(Me.text_entity_name.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.radio_run_mode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.group_tier_mode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_tier_mode.ResumeLayout(False)
        CType(Me.radio_tier_type.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents label_custom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_ok As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents text_country_name As DevExpress.XtraEditors.TextEdit
    Friend WithEvents label_continent As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_country As DevExpress.XtraEditors.LabelControl
    Friend WithEvents check_custom_country As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents combo_continent As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents combo_country As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents group_country As DevExpress.XtraEditors.GroupControl
    Friend WithEvents group_run_mode As DevExpress.XtraEditors.GroupControl
    Friend WithEvents radio_run_mode As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents text_entity_name As DevExpress.XtraEditors.TextEdit
    Friend WithEvents group_tier_mode As DevExpress.XtraEditors.GroupControl
    Friend WithEvents radio_tier_type As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents validation_provider As DevExpress.XtraEditors.DXErrorProvider.DXValidationProvider
End Class
