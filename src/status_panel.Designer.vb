<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class status_panel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.dock_status_scroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.group_configuration = New DevExpress.XtraEditors.GroupControl()
        Me.checkbox_all_years = New DevExpress.XtraEditors.CheckEdit()
        Me.checkbox_SCR = New DevExpress.XtraEditors.CheckEdit()
        Me.checkbox_co2_correction = New DevExpress.XtraEditors.CheckEdit()
        Me.checkbox_ac = New DevExpress.XtraEditors.CheckEdit()
        Me.checkbox_lube_oil = New DevExpress.XtraEditors.CheckEdit()
        Me.checkbox_fuel_balance = New DevExpress.XtraEditors.CheckEdit()
        Me.group_calculate = New DevExpress.XtraEditors.GroupControl()
        Me.btn_calculate_all = New DevExpress.XtraEditors.SimpleButton()
        Me.group_active_year = New DevExpress.XtraEditors.GroupControl()
        Me.label_scr = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.label_4 = New DevExpress.XtraEditors.LabelControl()
        Me.label_3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.label_2 = New DevExpress.XtraEditors.LabelControl()
        Me.btn_calculate_fuel = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_calculate_year = New DevExpress.XtraEditors.SimpleButton()
        Me.label_fuel_year = New DevExpress.XtraEditors.LabelControl()
        Me.label_co2 = New DevExpress.XtraEditors.LabelControl()
        Me.label_ac = New DevExpress.XtraEditors.LabelControl()
        Me.label_fuel_balance = New DevExpress.XtraEditors.LabelControl()
        Me.label_lube = New DevExpress.XtraEditors.LabelControl()
        Me.label_mileage_degr = New DevExpress.XtraEditors.LabelControl()
        Me.label_run_fuel = New DevExpress.XtraEditors.LabelControl()
        Me.label_run = New DevExpress.XtraEditors.LabelControl()
        Me.group_project = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.label_created = New DevExpress.XtraEditors.LabelControl()
        Me.label_country_name = New DevExpress.XtraEditors.LabelControl()
        Me.label_run_mode = New DevExpress.XtraEditors.LabelControl()
        Me.label_date_saved = New DevExpress.XtraEditors.LabelControl()
        Me.label_date_created = New DevExpress.XtraEditors.LabelControl()
        Me.checkbox_NOEVAP = New DevExpress.XtraEditors.CheckEdit()
        Me.dock_status_scroll.SuspendLayout()
        CType(Me.group_configuration, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_configuration.SuspendLayout()
        CType(Me.checkbox_all_years.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.checkbox_SCR.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.checkbox_co2_correction.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.checkbox_ac.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.checkbox_lube_oil.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.checkbox_fuel_balance.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.group_calculate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_calculate.SuspendLayout()
        CType(Me.group_active_year, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_active_year.SuspendLayout()
        CType(Me.group_project, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_project.SuspendLayout()
        CType(Me.checkbox_NOEVAP.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dock_status_scroll
        '
        Me.dock_status_scroll.Controls.Add(Me.group_configuration)
        Me.dock_status_scroll.Controls.Add(Me.group_calculate)
        Me.dock_status_scroll.Controls.Add(Me.group_active_year)
        Me.dock_status_scroll.Controls.Add(Me.group_project)
        Me.dock_status_scroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dock_status_scroll.Location = New System.Drawing.Point(0, 0)
        Me.dock_status_scroll.Name = "dock_status_scroll"
        Me.dock_status_scroll.Padding = New System.Windows.Forms.Padding(10)
        Me.dock_status_scroll.Size = New System.Drawing.Size(224, 724)
        Me.dock_status_scroll.TabIndex = 16
        '
        'group_configuration
        '
        Me.group_configuration.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.group_configuration.AppearanceCaption.Options.UseTextOptions = True
        Me.group_configuration.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_configuration.Controls.Add(Me.checkbox_NOEVAP)
        Me.group_configuration.Controls.Add(Me.checkbox_all_years)
        Me.group_configuration.Controls.Add(Me.checkbox_SCR)
        Me.group_configuration.Controls.Add(Me.checkbox_co2_correction)
        Me.group_configuration.Controls.Add(Me.checkbox_ac)
        Me.group_configuration.Controls.Add(Me.checkbox_lube_oil)
        Me.group_configuration.Controls.Add(Me.checkbox_fuel_balance)
        Me.group_configuration.Location = New System.Drawing.Point(6, 479)
        Me.group_configuration.Name = "group_configuration"
        Me.group_configuration.Padding = New System.Windows.Forms.Padding(30, 10, 30, 10)
        Me.group_configuration.Size = New System.Drawing.Size(215, 224)
        Me.group_configuration.TabIndex = 18
        Me.group_configuration.Text = "Configuration"
        '
        'checkbox_all_years
        '
        Me.checkbox_all_years.AllowDrop = True
        Me.checkbox_all_years.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkbox_all_years.EditValue = True
        Me.checkbox_all_years.Location = New System.Drawing.Point(7, 190)
        Me.checkbox_all_years.Name = "checkbox_all_years"
        Me.checkbox_all_years.Properties.Caption = "Apply for all years"
        Me.checkbox_all_years.Size = New System.Drawing.Size(195, 19)
        Me.checkbox_all_years.TabIndex = 12
        '
        'checkbox_SCR
        '
        Me.checkbox_SCR.AllowDrop = True
        Me.checkbox_SCR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkbox_SCR.EditValue = True
        Me.checkbox_SCR.Location = New System.Drawing.Point(7, 126)
        Me.checkbox_SCR.Name = "checkbox_SCR"
        Me.checkbox_SCR.Properties.Caption = "Apply SCR CO2 Emissions"
        Me.checkbox_SCR.Size = New System.Drawing.Size(195, 19)
        Me.checkbox_SCR.TabIndex = 11
        '
        'checkbox_co2_correction
        '
        Me.checkbox_co2_correction.AllowDrop = True
        Me.checkbox_co2_correction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkbox_co2_correction.EditValue = True
        Me.checkbox_co2_correction.Location = New System.Drawing.Point(7, 101)
        Me.checkbox_co2_correction.Name = "checkbox_co2_correction"
        Me.checkbox_co2_correction.Properties.Caption = "Enable CO2 Correction"
        Me.checkbox_co2_correction.Size = New System.Drawing.Size(195, 19)
        Me.checkbox_co2_correction.TabIndex = 10
        '
        'checkbox_ac
        '
        Me.checkbox_ac.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkbox_ac.EditValue = True
        Me.checkbox_ac.Location = New System.Drawing.Point(7, 76)
        Me.checkbox_ac.Name = "checkbox_ac"
        Me.checkbox_ac.Properties.Caption = "Enable A/C Calculations"
        Me.checkbox_ac.Size = New System.Drawing.Size(195, 19)
        Me.checkbox_ac.TabIndex = 9
        '
        'checkbox_lube_oil
        '
        Me.checkbox_lube_oil.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkbox_lube_oil.EditValue = True
        Me.checkbox_lube_oil.Location = New System.Drawing.Point(7, 51)
        Me.checkbox_lube_oil.Name = "checkbox_lube_oil"
        Me.checkbox_lube_oil.Properties.Caption = "Add CO2 Emissions Due to Lube-Oil"
        Me.checkbox_lube_oil.Size = New System.Drawing.Size(195, 19)
        Me.checkbox_lube_oil.TabIndex = 8
        '
        'checkbox_fuel_balance
        '
        Me.checkbox_fuel_balance.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkbox_fuel_balance.EditValue = True
        Me.checkbox_fuel_balance.Location = New System.Drawing.Point(7, 26)
        Me.checkbox_fuel_balance.Name = "checkbox_fuel_balance"
        Me.checkbox_fuel_balance.Properties.Caption = "Perform automatic energy balance"
        Me.checkbox_fuel_balance.Size = New System.Drawing.Size(195, 19)
        Me.checkbox_fuel_balance.TabIndex = 7
        '
        'group_calculate
        '
        Me.group_calculate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.group_calculate.AppearanceCaption.Options.UseTextOptions = True
        Me.group_calculate.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_calculate.Controls.Add(Me.btn_calculate_all)
        Me.group_calculate.Location = New System.Drawing.Point(6, 408)
        Me.group_calculate.Name = "group_calculate"
        Me.group_calculate.Padding = New System.Windows.Forms.Padding(30, 10, 30, 10)
        Me.group_calculate.Size = New System.Drawing.Size(215, 63)
        Me.group_calculate.TabIndex = 17
        Me.group_calculate.Text = "All Years"
        '
        'btn_calculate_all
        '
        Me.btn_calculate_all.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_calculate_all.Location = New System.Drawing.Point(9, 26)
        Me.btn_calculate_all.Name = "btn_calculate_all"
        Me.btn_calculate_all.Size = New System.Drawing.Size(196, 30)
        Me.btn_calculate_all.TabIndex = 16
        Me.btn_calculate_all.Text = "Calculate All Years"
        '
        'group_active_year
        '
        Me.group_active_year.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.group_active_year.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_active_year.AppearanceCaption.Options.UseFont = True
        Me.group_active_year.AppearanceCaption.Options.UseTextOptions = True
        Me.group_active_year.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_active_year.AppearanceCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.group_active_year.AppearanceCaption.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.group_active_year.Controls.Add(Me.label_scr)
        Me.group_active_year.Controls.Add(Me.LabelControl5)
        Me.group_active_year.Controls.Add(Me.LabelControl11)
        Me.group_active_year.Controls.Add(Me.LabelControl8)
        Me.group_active_year.Controls.Add(Me.LabelControl6)
        Me.group_active_year.Controls.Add(Me.label_4)
        Me.group_active_year.Controls.Add(Me.label_3)
        Me.group_active_year.Controls.Add(Me.LabelControl2)
        Me.group_active_year.Controls.Add(Me.LabelControl3)
        Me.group_active_year.Controls.Add(Me.label_2)
        Me.group_active_year.Controls.Add(Me.btn_calculate_fuel)
        Me.group_active_year.Controls.Add(Me.btn_calculate_year)
        Me.group_active_year.Controls.Add(Me.label_fuel_year)
        Me.group_active_year.Controls.Add(Me.label_co2)
        Me.group_active_year.Controls.Add(Me.label_ac)
        Me.group_active_year.Controls.Add(Me.label_fuel_balance)
        Me.group_active_year.Controls.Add(Me.label_lube)
        Me.group_active_year.Controls.Add(Me.label_mileage_degr)
        Me.group_active_year.Controls.Add(Me.label_run_fuel)
        Me.group_active_year.Controls.Add(Me.label_run)
        Me.group_active_year.Location = New System.Drawing.Point(6, 120)
        Me.group_active_year.Name = "group_active_year"
        Me.group_active_year.Size = New System.Drawing.Size(215, 280)
        Me.group_active_year.TabIndex = 14
        Me.group_active_year.Text = "Selected Year : 2010"
        '
        'label_scr
        '
        Me.label_scr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_scr.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_scr.Appearance.Options.UseFont = True
        Me.label_scr.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_scr.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_scr.Location = New System.Drawing.Point(98, 140)
        Me.label_scr.Name = "label_scr"
        Me.label_scr.Size = New System.Drawing.Size(91, 13)
        Me.label_scr.TabIndex = 18
        Me.label_scr.Text = "YES"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(9, 140)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(83, 13)
        Me.LabelControl5.TabIndex = 17
        Me.LabelControl5.Text = "SCR CO2 Effect :"
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(9, 121)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl11.TabIndex = 15
        Me.LabelControl11.Text = "CO2 Effect :"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(9, 102)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl8.TabIndex = 15
        Me.LabelControl8.Text = "A/C Effect :"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(9, 83)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(102, 13)
        Me.LabelControl6.TabIndex = 15
        Me.LabelControl6.Text = "Lube-Oil CO2 Effect :"
        '
        'label_4
        '
        Me.label_4.Location = New System.Drawing.Point(9, 45)
        Me.label_4.Name = "label_4"
        Me.label_4.Size = New System.Drawing.Size(138, 13)
        Me.label_4.TabIndex = 15
        Me.label_4.Text = "Improved Fuel Quality Year :"
        '
        'label_3
        '
        Me.label_3.Location = New System.Drawing.Point(9, 26)
        Me.label_3.Name = "label_3"
        Me.label_3.Size = New System.Drawing.Size(67, 13)
        Me.label_3.TabIndex = 15
        Me.label_3.Text = "Fuel Balance :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(9, 64)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(105, 13)
        Me.LabelControl2.TabIndex = 15
        Me.LabelControl2.Text = "Mileage Degradation :"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(9, 165)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(120, 13)
        Me.LabelControl3.TabIndex = 15
        Me.LabelControl3.Text = "Fuel Balance Calculated :"
        '
        'label_2
        '
        Me.label_2.Location = New System.Drawing.Point(9, 224)
        Me.label_2.Name = "label_2"
        Me.label_2.Size = New System.Drawing.Size(105, 13)
        Me.label_2.TabIndex = 15
        Me.label_2.Text = "Emissions Calculated :"
        '
        'btn_calculate_fuel
        '
        Me.btn_calculate_fuel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_calculate_fuel.Location = New System.Drawing.Point(9, 182)
        Me.btn_calculate_fuel.Name = "btn_calculate_fuel"
        Me.btn_calculate_fuel.Size = New System.Drawing.Size(196, 30)
        Me.btn_calculate_fuel.TabIndex = 16
        Me.btn_calculate_fuel.Text = "Perform Energy Balance"
        '
        'btn_calculate_year
        '
        Me.btn_calculate_year.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_calculate_year.Location = New System.Drawing.Point(9, 239)
        Me.btn_calculate_year.Name = "btn_calculate_year"
        Me.btn_calculate_year.Size = New System.Drawing.Size(196, 30)
        Me.btn_calculate_year.TabIndex = 16
        Me.btn_calculate_year.Text = "Calculate Emissions"
        '
        'label_fuel_year
        '
        Me.label_fuel_year.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_fuel_year.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_fuel_year.Appearance.Options.UseFont = True
        Me.label_fuel_year.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_fuel_year.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_fuel_year.Location = New System.Drawing.Point(149, 45)
        Me.label_fuel_year.Name = "label_fuel_year"
        Me.label_fuel_year.Size = New System.Drawing.Size(40, 13)
        Me.label_fuel_year.TabIndex = 9
        Me.label_fuel_year.Text = "YES"
        '
        'label_co2
        '
        Me.label_co2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_co2.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_co2.Appearance.Options.UseFont = True
        Me.label_co2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_co2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_co2.Location = New System.Drawing.Point(71, 121)
        Me.label_co2.Name = "label_co2"
        Me.label_co2.Size = New System.Drawing.Size(118, 13)
        Me.label_co2.TabIndex = 9
        Me.label_co2.Text = "YES"
        '
        'label_ac
        '
        Me.label_ac.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_ac.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_ac.Appearance.Options.UseFont = True
        Me.label_ac.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_ac.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_ac.Location = New System.Drawing.Point(68, 102)
        Me.label_ac.Name = "label_ac"
        Me.label_ac.Size = New System.Drawing.Size(121, 13)
        Me.label_ac.TabIndex = 9
        Me.label_ac.Text = "YES"
        '
        'label_fuel_balance
        '
        Me.label_fuel_balance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_fuel_balance.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_fuel_balance.Appearance.Options.UseFont = True
        Me.label_fuel_balance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_fuel_balance.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_fuel_balance.Location = New System.Drawing.Point(78, 26)
        Me.label_fuel_balance.Name = "label_fuel_balance"
        Me.label_fuel_balance.Size = New System.Drawing.Size(111, 13)
        Me.label_fuel_balance.TabIndex = 9
        Me.label_fuel_balance.Text = "YES"
        '
        'label_lube
        '
        Me.label_lube.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_lube.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_lube.Appearance.Options.UseFont = True
        Me.label_lube.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_lube.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_lube.Location = New System.Drawing.Point(113, 83)
        Me.label_lube.Name = "label_lube"
        Me.label_lube.Size = New System.Drawing.Size(76, 13)
        Me.label_lube.TabIndex = 9
        Me.label_lube.Text = "YES"
        '
        'label_mileage_degr
        '
        Me.label_mileage_degr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_mileage_degr.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_mileage_degr.Appearance.Options.UseFont = True
        Me.label_mileage_degr.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_mileage_degr.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_mileage_degr.Location = New System.Drawing.Point(116, 64)
        Me.label_mileage_degr.Name = "label_mileage_degr"
        Me.label_mileage_degr.Size = New System.Drawing.Size(73, 13)
        Me.label_mileage_degr.TabIndex = 9
        Me.label_mileage_degr.Text = "YES"
        '
        'label_run_fuel
        '
        Me.label_run_fuel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_run_fuel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_run_fuel.Appearance.Options.UseFont = True
        Me.label_run_fuel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_run_fuel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_run_fuel.Location = New System.Drawing.Point(131, 165)
        Me.label_run_fuel.Name = "label_run_fuel"
        Me.label_run_fuel.Size = New System.Drawing.Size(58, 13)
        Me.label_run_fuel.TabIndex = 9
        Me.label_run_fuel.Text = "YES"
        '
        'label_run
        '
        Me.label_run.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_run.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_run.Appearance.Options.UseFont = True
        Me.label_run.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_run.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_run.Location = New System.Drawing.Point(116, 224)
        Me.label_run.Name = "label_run"
        Me.label_run.Size = New System.Drawing.Size(73, 13)
        Me.label_run.TabIndex = 9
        Me.label_run.Text = "YES"
        '
        'group_project
        '
        Me.group_project.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.group_project.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_project.AppearanceCaption.Options.UseFont = True
        Me.group_project.AppearanceCaption.Options.UseTextOptions = True
        Me.group_project.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_project.Controls.Add(Me.LabelControl1)
        Me.group_project.Controls.Add(Me.LabelControl10)
        Me.group_project.Controls.Add(Me.LabelControl4)
        Me.group_project.Controls.Add(Me.label_created)
        Me.group_project.Controls.Add(Me.label_country_name)
        Me.group_project.Controls.Add(Me.label_run_mode)
        Me.group_project.Controls.Add(Me.label_date_saved)
        Me.group_project.Controls.Add(Me.label_date_created)
        Me.group_project.Location = New System.Drawing.Point(6, 6)
        Me.group_project.Name = "group_project"
        Me.group_project.Size = New System.Drawing.Size(215, 103)
        Me.group_project.TabIndex = 13
        Me.group_project.Text = "File"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(9, 44)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl1.TabIndex = 15
        Me.LabelControl1.Text = "Run Mode :"
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(9, 26)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl10.TabIndex = 15
        Me.LabelControl10.Text = "Country :"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(9, 80)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl4.TabIndex = 7
        Me.LabelControl4.Text = "Saved :"
        '
        'label_created
        '
        Me.label_created.Location = New System.Drawing.Point(9, 62)
        Me.label_created.Name = "label_created"
        Me.label_created.Size = New System.Drawing.Size(46, 13)
        Me.label_created.TabIndex = 7
        Me.label_created.Text = "Created :"
        '
        'label_country_name
        '
        Me.label_country_name.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_country_name.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_country_name.Appearance.Options.UseFont = True
        Me.label_country_name.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_country_name.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_country_name.Location = New System.Drawing.Point(57, 26)
        Me.label_country_name.Name = "label_country_name"
        Me.label_country_name.Size = New System.Drawing.Size(132, 13)
        Me.label_country_name.TabIndex = 8
        Me.label_country_name.Text = "Greece"
        '
        'label_run_mode
        '
        Me.label_run_mode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_run_mode.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_run_mode.Appearance.Options.UseFont = True
        Me.label_run_mode.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_run_mode.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_run_mode.Location = New System.Drawing.Point(66, 44)
        Me.label_run_mode.Name = "label_run_mode"
        Me.label_run_mode.Size = New System.Drawing.Size(123, 13)
        Me.label_run_mode.TabIndex = 8
        Me.label_run_mode.Text = "Country"
        '
        'label_date_saved
        '
        Me.label_date_saved.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_date_saved.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_date_saved.Appearance.Options.UseFont = True
        Me.label_date_saved.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_date_saved.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_date_saved.Location = New System.Drawing.Point(48, 80)
        Me.label_date_saved.Name = "label_date_saved"
        Me.label_date_saved.Size = New System.Drawing.Size(141, 13)
        Me.label_date_saved.TabIndex = 8
        Me.label_date_saved.Text = "21 Mar 2013, 14:20"
        '
        'label_date_created
        '
        Me.label_date_created.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label_date_created.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.label_date_created.Appearance.Options.UseFont = True
        Me.label_date_created.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.label_date_created.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.label_date_created.Location = New System.Drawing.Point(57, 61)
        Me.label_date_created.Name = "label_date_created"
        Me.label_date_created.Size = New System.Drawing.Size(132, 14)
        Me.label_date_created.TabIndex = 8
        Me.label_date_created.Text = "21 Mar 2013, 14:20"
        '
        'checkbox_NOEVAP
        '
        Me.checkbox_NOEVAP.AllowDrop = True
        Me.checkbox_NOEVAP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkbox_NOEVAP.EditValue = True
        Me.checkbox_NOEVAP.Location = New System.Drawing.Point(7, 151)
        Me.checkbox_NOEVAP.Name = "checkbox_NOEVAP"
        Me.checkbox_NOEVAP.Properties.Caption = "Exclude Evaporative Emissions"
        Me.checkbox_NOEVAP.Size = New System.Drawing.Size(195, 19)
        Me.checkbox_NOEVAP.TabIndex = 13
        '
        'status_panel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dock_status_scroll)
        Me.Name = "status_panel"
        Me.Size = New System.Drawing.Size(224, 724)
        Me.dock_status_scroll.ResumeLayout(False)
        CType(Me.group_configuration, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_configuration.ResumeLayout(False)
        CType(Me.checkbox_all_years.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.checkbox_SCR.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.checkbox_co2_correction.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.checkbox_ac.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.checkbox_lube_oil.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.checkbox_fuel_balance.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.group_calculate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_calculate.ResumeLayout(False)
        CType(Me.group_active_year, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_active_year.ResumeLayout(False)
        Me.group_active_year.PerformLayout()
        CType(Me.group_project, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_project.ResumeLayout(False)
        Me.group_project.PerformLayout()
        CType(Me.checkbox_NOEVAP.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dock_status_scroll As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents group_active_year As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_run As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_ac As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_lube As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_mileage_degr As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_fuel_balance As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_fuel_year As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_co2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btn_calculate_fuel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_calculate_all As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_calculate_year As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents group_calculate As DevExpress.XtraEditors.GroupControl
    Friend WithEvents group_project As DevExpress.XtraEditors.GroupControl
    Friend WithEvents label_country_name As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_run_mode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_date_saved As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_date_created As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_created As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_run_fuel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_scr As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents group_configuration As DevExpress.XtraEditors.GroupControl
    Friend WithEvents checkbox_lube_oil As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents checkbox_fuel_balance As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents checkbox_SCR As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents checkbox_co2_correction As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents checkbox_ac As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents checkbox_all_years As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents checkbox_NOEVAP As DevExpress.XtraEditors.CheckEdit
End Class
