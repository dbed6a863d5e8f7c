<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_exchange_export_crf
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
        Me.btn_import = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.group_data = New DevExpress.XtraEditors.GroupControl()
        Me.check_data = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.group_years = New DevExpress.XtraEditors.GroupControl()
        Me.check_years = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.bar_manager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.pop_btn_check_all = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_btn_check_none = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_up = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.toggle_apply = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.group_data, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_data.SuspendLayout()
        CType(Me.check_data, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.group_years, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_years.SuspendLayout()
        CType(Me.check_years, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pop_up, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.toggle_apply.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btn_import
        '
        Me.btn_import.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_import.Location = New System.Drawing.Point(222, 331)
        Me.btn_import.Name = "btn_import"
        Me.btn_import.Size = New System.Drawing.Size(90, 30)
        Me.btn_import.TabIndex = 17
        Me.btn_import.Text = "Export"
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(318, 331)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 18
        Me.btn_cancel.Text = "Cancel"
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
        Me.group_data.Location = New System.Drawing.Point(116, 12)
        Me.group_data.Name = "group_data"
        Me.group_data.Size = New System.Drawing.Size(292, 308)
        Me.group_data.TabIndex = 20
        Me.group_data.Text = "Input Data"
        '
        'check_data
        '
        Me.check_data.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.check_data.CheckOnClick = True
        Me.check_data.ColumnWidth = 180
        Me.check_data.Dock = System.Windows.Forms.DockStyle.Fill
        Me.check_data.HorizontalScrollbar = True
        Me.check_data.ItemHeight = 20
        Me.check_data.Location = New System.Drawing.Point(2, 20)
        Me.check_data.MultiColumn = True
        Me.check_data.Name = "check_data"
        Me.check_data.Size = New System.Drawing.Size(288, 286)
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
        Me.group_years.Size = New System.Drawing.Size(98, 308)
        Me.group_years.TabIndex = 19
        Me.group_years.Text = "Years"
        '
        'check_years
        '
        Me.check_years.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.check_years.Dock = System.Windows.Forms.DockStyle.Fill
        Me.check_years.Location = New System.Drawing.Point(2, 20)
        Me.check_years.Name = "check_years"
        Me.check_years.Size = New System.Drawing.Size(94, 286)
        Me.check_years.TabIndex = 0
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
        Me.barDockControlTop.Size = New System.Drawing.Size(420, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 373)
        Me.barDockControlBottom.Size = New System.Drawing.Size(420, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 373)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(420, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 373)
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
        'toggle_apply
        '
        Me.toggle_apply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.toggle_apply.EditValue = True
        Me.toggle_apply.Location = New System.Drawing.Point(12, 342)
        Me.toggle_apply.Name = "toggle_apply"
        Me.toggle_apply.Properties.Caption = "Clear all excel years"
        Me.toggle_apply.Size = New System.Drawing.Size(195, 19)
        Me.toggle_apply.TabIndex = 21
        '
        'frm_exchange_export_crf
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(420, 373)
        Me.Controls.Add(Me.toggle_apply)
        Me.Controls.Add(Me.group_data)
        Me.Controls.Add(Me.group_years)
        Me.Controls.Add(Me.btn_import)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "frm_exchange_export_crf"
        Me.Text = "CRF Export"
        CType(Me.group_data, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_data.ResumeLayout(False)
        CType(Me.check_data, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.group_years, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_years.ResumeLayout(False)
        CType(Me.check_years, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pop_up, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.toggle_apply.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_import As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents group_data As DevExpress.XtraEditors.GroupControl
    Friend WithEvents check_data As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents group_years As DevExpress.XtraEditors.GroupControl
    Friend WithEvents check_years As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents bar_manager As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents pop_btn_check_all As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_btn_check_none As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_up As DevExpress.XtraBars.PopupMenu
    Friend WithEvents toggle_apply As DevExpress.XtraEditors.CheckEdit
End Class
