<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_emissions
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
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.pivot_control = New DevExpress.XtraPivotGrid.PivotGridControl()
        Me.drop_export = New DevExpress.XtraEditors.DropDownButton()
        Me.pop_menu_export = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.label_xlsx = New DevExpress.XtraBars.BarStaticItem()
        Me.pop_export_xlsx_pivottable = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_export_xlsx_pivot = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_export_xlsx_table = New DevExpress.XtraBars.BarButtonItem()
        Me.label_xls = New DevExpress.XtraBars.BarStaticItem()
        Me.pop_export_xls_pivot = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_export_xls_table = New DevExpress.XtraBars.BarButtonItem()
        Me.label_csv = New DevExpress.XtraBars.BarStaticItem()
        Me.pop_export_csv_pivot = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_export_csv_table = New DevExpress.XtraBars.BarButtonItem()
        Me.bar_manager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.BarDockControl1 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl2 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl3 = New DevExpress.XtraBars.BarDockControl()
        Me.BarDockControl4 = New DevExpress.XtraBars.BarDockControl()
        Me.pop_pivot_copy = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_pivot_copy_headers = New DevExpress.XtraBars.BarButtonItem()
        Me.BarHeaderItem1 = New DevExpress.XtraBars.BarHeaderItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.pop_pivot = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.toggle_precision = New DevExpress.XtraEditors.ToggleSwitch()
        CType(Me.pivot_control, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pop_menu_export, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pop_pivot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.toggle_precision.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(773, 408)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 4
        Me.btn_cancel.Text = "Close"
        '
        'pivot_control
        '
        Me.pivot_control.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pivot_control.Location = New System.Drawing.Point(12, 12)
        Me.pivot_control.Name = "pivot_control"
        Me.pivot_control.Size = New System.Drawing.Size(851, 380)
        Me.pivot_control.TabIndex = 5
        '
        'drop_export
        '
        Me.drop_export.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.drop_export.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.drop_export.DropDownControl = Me.pop_menu_export
        Me.drop_export.Location = New System.Drawing.Point(791, 15)
        Me.drop_export.Name = "drop_export"
        Me.drop_export.Size = New System.Drawing.Size(69, 23)
        Me.drop_export.TabIndex = 6
        Me.drop_export.Text = "Export"
        '
        'pop_menu_export
        '
        Me.pop_menu_export.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.label_xlsx), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_export_xlsx_pivottable), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_export_xlsx_pivot), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_export_xlsx_table), New DevExpress.XtraBars.LinkPersistInfo(Me.label_xls, True), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_export_xls_pivot), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_export_xls_table), New DevExpress.XtraBars.LinkPersistInfo(Me.label_csv, True), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_export_csv_pivot), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_export_csv_table)})
        Me.pop_menu_export.Manager = Me.bar_manager
        Me.pop_menu_export.Name = "pop_menu_export"
        '
        'label_xlsx
        '
        Me.label_xlsx.Caption = "EXCEL 2010"
        Me.label_xlsx.Glyph = My.Resources.Resources.xlsx_32
        Me.label_xlsx.Id = 14
        Me.label_xlsx.ItemInMenuAppearance.Normal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_xlsx.ItemInMenuAppearance.Normal.Options.UseFont = True
        Me.label_xlsx.Name = "label_xlsx"
        Me.label_xlsx.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'pop_export_xlsx_pivottable
        '
        Me.pop_export_xlsx_pivottable.Caption = "Pivot table"
        Me.pop_export_xlsx_pivottable.Id = 0
        Me.pop_export_xlsx_pivottable.Name = "pop_export_xlsx_pivottable"
        '
        'pop_export_xlsx_pivot
        '
        Me.pop_export_xlsx_pivot.Caption = "Pivot table data"
        Me.pop_export_xlsx_pivot.Id = 1
        Me.pop_export_xlsx_pivot.Name = "pop_export_xlsx_pivot"
        '
        'pop_export_xlsx_table
        '
        Me.pop_export_xlsx_table.Caption = "Table data"
        Me.pop_export_xlsx_table.Id = 2
        Me.pop_export_xlsx_table.Name = "pop_export_xlsx_table"
        '
        'label_xls
        '
        Me.label_xls.Caption = "Excel 2003"
        Me.label_xls.Glyph = My.Resources.Resources.xls_32
        Me.label_xls.Id = 15
        Me.label_xls.ItemInMenuAppearance.Normal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_xls.ItemInMenuAppearance.Normal.Options.UseFont = True
        Me.label_xls.Name = "label_xls"
        Me.label_xls.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'pop_export_xls_pivot
        '
        Me.pop_export_xls_pivot.Caption = "Pivot table data"
        Me.pop_export_xls_pivot.Id = 17
        Me.pop_export_xls_pivot.Name = "pop_export_xls_pivot"
        '
        'pop_export_xls_table
        '
        Me.pop_export_xls_table.Caption = "Table data"
        Me.pop_export_xls_table.Id = 18
        Me.pop_export_xls_table.Name = "pop_export_xls_table"
        '
        'label_csv
        '
        Me.label_csv.Caption = "CSV"
        Me.label_csv.Glyph = My.Resources.Resources.csv_32
        Me.label_csv.Id = 16
        Me.label_csv.ItemInMenuAppearance.Normal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_csv.ItemInMenuAppearance.Normal.Options.UseFont = True
        Me.label_csv.Name = "label_csv"
        Me.label_csv.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'pop_export_csv_pivot
        '
        Me.pop_export_csv_pivot.Caption = "Pivot table data"
        Me.pop_export_csv_pivot.Id = 5
        Me.pop_export_csv_pivot.Name = "pop_export_csv_pivot"
        '
        'pop_export_csv_table
        '
        Me.pop_export_csv_table.Caption = "Table data"
        Me.pop_export_csv_table.Id = 6
        Me.pop_export_csv_table.Name = "pop_export_csv_table"
        '
        'bar_manager
        '
        Me.bar_manager.DockControls.Add(Me.BarDockControl1)
        Me.bar_manager.DockControls.Add(Me.BarDockControl2)
        Me.bar_manager.DockControls.Add(Me.BarDockControl3)
        Me.bar_manager.DockControls.Add(Me.BarDockControl4)
        Me.bar_manager.Form = Me
        Me.bar_manager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.pop_export_xlsx_pivottable, Me.pop_export_xlsx_pivot, Me.pop_export_xlsx_table, Me.pop_export_csv_pivot, Me.pop_export_csv_table, Me.label_xlsx, Me.label_xls, Me.label_csv, Me.pop_export_xls_pivot, Me.pop_export_xls_table, Me.pop_pivot_copy, Me.pop_pivot_copy_headers, Me.BarHeaderItem1})
        Me.bar_manager.MaxItemId = 23
        '
        'BarDockControl1
        '
        Me.BarDockControl1.CausesValidation = False
        Me.BarDockControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.BarDockControl1.Location = New System.Drawing.Point(0, 0)
        Me.BarDockControl1.Size = New System.Drawing.Size(875, 0)
        '
        'BarDockControl2
        '
        Me.BarDockControl2.CausesValidation = False
        Me.BarDockControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BarDockControl2.Location = New System.Drawing.Point(0, 454)
        Me.BarDockControl2.Size = New System.Drawing.Size(875, 0)
        '
        'BarDockControl3
        '
        Me.BarDockControl3.CausesValidation = False
        Me.BarDockControl3.Dock = System.Windows.Forms.DockStyle.Left
        Me.BarDockControl3.Location = New System.Drawing.Point(0, 0)
        Me.BarDockControl3.Size = New System.Drawing.Size(0, 454)
        '
        'BarDockControl4
        '
        Me.BarDockControl4.CausesValidation = False
        Me.BarDockControl4.Dock = System.Windows.Forms.DockStyle.Right
        Me.BarDockControl4.Location = New System.Drawing.Point(875, 0)
        Me.BarDockControl4.Size = New System.Drawing.Size(0, 454)
        '
        'pop_pivot_copy
        '
        Me.pop_pivot_copy.Caption = "Copy"
        Me.pop_pivot_copy.Id = 20
        Me.pop_pivot_copy.ItemShortcut = New DevExpress.XtraBars.BarShortcut((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C))
        Me.pop_pivot_copy.Name = "pop_pivot_copy"
        '
        'pop_pivot_copy_headers
        '
        Me.pop_pivot_copy_headers.Caption = "Copy With Headers"
        Me.pop_pivot_copy_headers.Id = 21
        Me.pop_pivot_copy_headers.ItemShortcut = New DevExpress.XtraBars.BarShortcut((System.Windows.Forms.Keys.Control Or CType((System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)))
        Me.pop_pivot_copy_headers.Name = "pop_pivot_copy_headers"
        '
        'BarHeaderItem1
        '
        Me.BarHeaderItem1.Caption = "Pivot Options"
        Me.BarHeaderItem1.Id = 22
        Me.BarHeaderItem1.Name = "BarHeaderItem1"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(875, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 454)
        Me.barDockControlBottom.Size = New System.Drawing.Size(875, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 454)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(875, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 454)
        '
        'pop_pivot
        '
        Me.pop_pivot.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarHeaderItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_pivot_copy), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_pivot_copy_headers)})
        Me.pop_pivot.Manager = Me.bar_manager
        Me.pop_pivot.Name = "pop_pivot"
        '
        'toggle_precision
        '
        Me.toggle_precision.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.toggle_precision.Location = New System.Drawing.Point(670, 15)
        Me.toggle_precision.MenuManager = Me.bar_manager
        Me.toggle_precision.Name = "toggle_precision"
        Me.toggle_precision.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.toggle_precision.Properties.Appearance.Options.UseBackColor = True
        Me.toggle_precision.Properties.OffText = "All digits"
        Me.toggle_precision.Properties.OnText = "All digits"
        Me.toggle_precision.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.toggle_precision.Size = New System.Drawing.Size(116, 24)
        Me.toggle_precision.TabIndex = 15
        '
        'frm_emissions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(875, 454)
        Me.Controls.Add(Me.toggle_precision)
        Me.Controls.Add(Me.drop_export)
        Me.Controls.Add(Me.pivot_control)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Controls.Add(Me.BarDockControl3)
        Me.Controls.Add(Me.BarDockControl4)
        Me.Controls.Add(Me.BarDockControl2)
        Me.Controls.Add(Me.BarDockControl1)
        Me.Name = "frm_emissions"
        Me.Text = "Emissions"
        CType(Me.pivot_control, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pop_menu_export, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pop_pivot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.toggle_precision.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pivot_control As DevExpress.XtraPivotGrid.PivotGridControl
    Friend WithEvents drop_export As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents pop_export_csv_pivot As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_export_csv_table As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bar_manager As DevExpress.XtraBars.BarManager
    Friend WithEvents BarDockControl1 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl2 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl3 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControl4 As DevExpress.XtraBars.BarDockControl
    Friend WithEvents pop_export_xlsx_pivottable As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_export_xlsx_pivot As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_export_xlsx_table As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_menu_export As DevExpress.XtraBars.PopupMenu
    Friend WithEvents label_xlsx As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents label_xls As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents label_csv As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents pop_export_xls_pivot As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_export_xls_table As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_pivot_copy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_pivot_copy_headers As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_pivot As DevExpress.XtraBars.PopupMenu
    Friend WithEvents BarHeaderItem1 As DevExpress.XtraBars.BarHeaderItem
    Friend WithEvents toggle_precision As DevExpress.XtraEditors.ToggleSwitch
End Class
