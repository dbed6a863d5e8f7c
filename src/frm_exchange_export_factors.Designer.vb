<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_exchange_export_factors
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
        Me.group_years = New DevExpress.XtraEditors.GroupControl()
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
        CType(Me.check_years, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.group_years, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.group_years.SuspendLayout()
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pop_up, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'check_years
        '
        Me.check_years.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.check_years.Dock = System.Windows.Forms.DockStyle.Fill
        Me.check_years.Location = New System.Drawing.Point(2, 21)
        Me.check_years.Name = "check_years"
        Me.check_years.Size = New System.Drawing.Size(344, 135)
        Me.check_years.TabIndex = 0
        '
        'group_years
        '
        Me.group_years.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.group_years.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.group_years.AppearanceCaption.Options.UseFont = True
        Me.group_years.AppearanceCaption.Options.UseTextOptions = True
        Me.group_years.AppearanceCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.group_years.Controls.Add(Me.check_years)
        Me.group_years.Location = New System.Drawing.Point(12, 12)
        Me.group_years.Name = "group_years"
        Me.group_years.Size = New System.Drawing.Size(348, 158)
        Me.group_years.TabIndex = 1
        Me.group_years.Text = "Years"
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(270, 181)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 7
        Me.btn_cancel.Text = "Cancel"
        '
        'btn_create_xls
        '
        Me.btn_create_xls.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_create_xls.Image = My.Resources.Resources.xls_16
        Me.btn_create_xls.Location = New System.Drawing.Point(144, 181)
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
        Me.barDockControlTop.Size = New System.Drawing.Size(372, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 223)
        Me.barDockControlBottom.Size = New System.Drawing.Size(372, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 223)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(372, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 223)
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
        Me.btn_create_xlsx.Image = My.Resources.Resources.xlsx_16
        Me.btn_create_xlsx.Location = New System.Drawing.Point(12, 181)
        Me.btn_create_xlsx.Name = "btn_create_xlsx"
        Me.btn_create_xlsx.Size = New System.Drawing.Size(126, 30)
        Me.btn_create_xlsx.TabIndex = 5
        Me.btn_create_xlsx.Text = "Export Excel 2010"
        '
        'frm_exchange_export_factors
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(372, 223)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_create_xlsx)
        Me.Controls.Add(Me.btn_create_xls)
        Me.Controls.Add(Me.group_years)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "frm_data_export_factors"
        Me.Text = "Export Factors to EXCEL"
        CType(Me.check_years, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.group_years, System.ComponentModel.ISupportInitialize).EndInit()
        Me.group_years.ResumeLayout(False)
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pop_up, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents check_years As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents group_years As DevExpress.XtraEditors.GroupControl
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
End Class
