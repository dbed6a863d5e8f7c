<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_exchange_export_results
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
        Me.components = New System.ComponentModel.Container()
        Me.check_years = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.check_data = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.group_years = New DevExpress.XtraEditors.GroupControl()
        Me.group_data = New DevExpress.XtraEditors.GroupControl()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_create_xls = New DevExpress.XtraEditors.SimpleButton()
        Me.bar_manager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.pop_btn_check_all = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_btn_check_none = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_up = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.btn_create_xlsx = New DevExpress.XtraEditors.SimpleButton()
        Me.group_modes = New DevExpress.XtraEditors.GroupControl()
        Me.check_modes = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.group_emissions = New DevExpress.XtraEditors.GroupControl()
        Me.check_emissions = New DevExpress.XtraEditors.CheckedListBoxControl()
        CType(Me.check_years, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.check_data, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.group_years, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_years.SuspendLayout()
        CType(Me.group_data, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_data.SuspendLayout()
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pop_up, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.group_modes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_modes.SuspendLayout()
        CType(Me.check_modes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.group_emissions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_emissions.SuspendLayout()
        CType(Me.check_emissions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'check_years
        '
        Me.check_years.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.check_years.Dock = System.Windows.Forms.DockStyle.Fill
        Me.check_years.Location = New System.Drawing.Point(2, 20)
        Me.check_years.Name = "check_years"
        Me.check_years.Size = New System.Drawing.Size(115, 99)
        Me.check_years.TabIndex = 0
        '
        'check_data
        '
        Me.check_data.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.check_data.CheckOnClick = True
        Me.check_data.ColumnWidth = 140
        Me.check_data.Dock = System.Windows.Forms.DockStyle.Fill
        Me.check_data.HorizontalScrollbar = True
        Me.check_data.ItemHeight = 20
        Me.check_data.Location = New System.Drawing.Point(2, 20)
        Me.check_data.MultiColumn = True
        Me.check_data.Name = "check_data"
        Me.check_data.Size = New System.Drawing.Size(177, 224)
        Me.check_data.TabIndex = 0
        '
        'group_years
        '
        Me.group_years.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.group_years.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_years.AppearanceCaption.Options.UseFont = True
        Me.group_years.AppearanceCaption.Options.UseTextOptions = True
        Me.group_years.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_years.Controls.Add(Me.check_years)
        Me.group_years.Location = New System.Drawing.Point(12, 12)
        Me.group_years.Name = "group_years"
        Me.group_years.Size = New System.Drawing.Size(119, 121)
        Me.group_years.TabIndex = 1
        Me.group_years.Text = "Years"
        '
        'group_data
        '
        Me.group_data.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.group_data.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_data.AppearanceCaption.Options.UseFont = True
        Me.group_data.AppearanceCaption.Options.UseTextOptions = True
        Me.group_data.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_data.Controls.Add(Me.check_data)
        Me.group_data.Location = New System.Drawing.Point(137, 12)
        Me.group_data.Name = "group_data"
        Me.group_data.Size = New System.Drawing.Size(181, 246)
        Me.group_data.TabIndex = 2
        Me.group_data.Text = "Pollutants"
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(351, 269)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 7
        Me.btn_cancel.Text = "Cancel"
        '
        'btn_create_xls
        '
        Me.btn_create_xls.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_create_xls.ImageOptions.Image = My.Resources.Resources.xls_16
        Me.btn_create_xls.Location = New System.Drawing.Point(225, 269)
        Me.btn_create_xls.Name = "btn_create_xls"
        Me.btn_create_xls.Size = New System.Drawing.Size(120, 30)
        Me.btn_create_xls.TabIndex = 5
        Me.btn_create_xls.Text = "Export Excel 2003"
        '
        'bar_manager
        '
        Me.bar_manager.DockControls.Add(Me.barDockControlTop)
        Me.bar_manager.DockControls.Add(Me.barDockControlBottom)
        Me.bar_manager.DockControls.Add(Me.barDockControlLeft)
        Me.bar_manager.DockControls.Add(Me.barDockControlRight)
        Me.bar_manager.Form = Me
        Me.bar_manager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.pop_btn_check_all, Me.pop_btn_check_none})
        Me.bar_manager.MaxItemId = 2
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.bar_manager
        Me.barDockControlTop.Size = New System.Drawing.Size(453, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 311)
        Me.barDockControlBottom.Manager = Me.bar_manager
        Me.barDockControlBottom.Size = New System.Drawing.Size(453, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.bar_manager
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 311)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(453, 0)
        Me.barDockControlRight.Manager = Me.bar_manager
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 311)
        '
        'pop_btn_check_all
        '
        Me.pop_btn_check_all.Caption = "Check all"
        Me.pop_btn_check_all.Id = 0
        Me.pop_btn_check_all.Name = "pop_btn_check_all"
        '
        'pop_btn_check_none
        '
        Me.pop_btn_check_none.Caption = "Check none"
        Me.pop_btn_check_none.Id = 1
        Me.pop_btn_check_none.Name = "pop_btn_check_none"
        '
        'pop_up
        '
        Me.pop_up.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.pop_btn_check_all), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_btn_check_none)})
        Me.pop_up.Manager = Me.bar_manager
        Me.pop_up.Name = "pop_up"
        '
        'btn_create_xlsx
        '
        Me.btn_create_xlsx.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_create_xlsx.ImageOptions.Image = My.Resources.Resources.xlsx_16
        Me.btn_create_xlsx.Location = New System.Drawing.Point(93, 269)
        Me.btn_create_xlsx.Name = "btn_create_xlsx"
        Me.btn_create_xlsx.Size = New System.Drawing.Size(126, 30)
        Me.btn_create_xlsx.TabIndex = 5
        Me.btn_create_xlsx.Text = "Export Excel 2010"
        '
        'group_modes
        '
        Me.group_modes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.group_modes.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_modes.AppearanceCaption.Options.UseFont = True
        Me.group_modes.AppearanceCaption.Options.UseTextOptions = True
        Me.group_modes.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_modes.Controls.Add(Me.check_modes)
        Me.group_modes.Location = New System.Drawing.Point(12, 139)
        Me.group_modes.Name = "group_modes"
        Me.group_modes.Size = New System.Drawing.Size(119, 119)
        Me.group_modes.TabIndex = 12
        Me.group_modes.Text = "Modes"
        '
        'check_modes
        '
        Me.check_modes.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.check_modes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.check_modes.Location = New System.Drawing.Point(2, 20)
        Me.check_modes.Name = "check_modes"
        Me.check_modes.Size = New System.Drawing.Size(115, 97)
        Me.check_modes.TabIndex = 0
        '
        'group_emissions
        '
        Me.group_emissions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.group_emissions.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_emissions.AppearanceCaption.Options.UseFont = True
        Me.group_emissions.AppearanceCaption.Options.UseTextOptions = True
        Me.group_emissions.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_emissions.Controls.Add(Me.check_emissions)
        Me.group_emissions.Location = New System.Drawing.Point(322, 12)
        Me.group_emissions.Name = "group_emissions"
        Me.group_emissions.Size = New System.Drawing.Size(119, 246)
        Me.group_emissions.TabIndex = 17
        Me.group_emissions.Text = "Emissions"
        '
        'check_emissions
        '
        Me.check_emissions.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.check_emissions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.check_emissions.Location = New System.Drawing.Point(2, 20)
        Me.check_emissions.Name = "check_emissions"
        Me.check_emissions.Size = New System.Drawing.Size(115, 224)
        Me.check_emissions.TabIndex = 0
        '
        'frm_exchange_export_results
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(453, 311)
        Me.Controls.Add(Me.group_emissions)
        Me.Controls.Add(Me.group_modes)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_create_xlsx)
        Me.Controls.Add(Me.btn_create_xls)
        Me.Controls.Add(Me.group_data)
        Me.Controls.Add(Me.group_years)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.MinimumSize = New System.Drawing.Size(390, 333)
        Me.Name = "frm_exchange_export_results"
        Me.Text = "Export Results to EXCEL"
        CType(Me.check_years, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.check_data, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.group_years, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_years.ResumeLayout(False)
        CType(Me.group_data, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_data.ResumeLayout(False)
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pop_up, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.group_modes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_modes.ResumeLayout(False)
        CType(Me.check_modes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.group_emissions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_emissions.ResumeLayout(False)
        CType(Me.check_emissions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents check_years As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents check_data As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents group_years As DevExpress.XtraEditors.GroupControl
    Friend WithEvents group_data As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_create_xls As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents bar_manager As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents pop_btn_check_all As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_btn_check_none As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_up As DevExpress.XtraBars.PopupMenu
    Friend WithEvents btn_create_xlsx As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents group_modes As DevExpress.XtraEditors.GroupControl
    Friend WithEvents check_modes As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents group_emissions As DevExpress.XtraEditors.GroupControl
    Friend WithEvents check_emissions As DevExpress.XtraEditors.CheckedListBoxControl
End Class
