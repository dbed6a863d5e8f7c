<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class copert_grid
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.grid_control = New DevExpress.XtraGrid.GridControl()
        Me.grid_view = New DevExpress.XtraGrid.Views.BandedGrid.BandedGridView()
        Me.drop_export = New DevExpress.XtraEditors.DropDownButton()
        Me.popup_export = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.btn_export_excel_2010 = New DevExpress.XtraBars.BarButtonItem()
        Me.btn_export_excel_2003 = New DevExpress.XtraBars.BarButtonItem()
        Me.btn_export_csv = New DevExpress.XtraBars.BarButtonItem()
        Me.bar_manager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.btn_import_excel_2010 = New DevExpress.XtraBars.BarButtonItem()
        Me.btn_import_excel_2003 = New DevExpress.XtraBars.BarButtonItem()
        Me.btn_import_csv = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_grid_btn_cancel = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_grid_btn_copy = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_grid_btn_paste = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_grid_btn_copy_headers = New DevExpress.XtraBars.BarButtonItem()
        Me.pop_grid_btn_default = New DevExpress.XtraBars.BarButtonItem()
        Me.drop_import = New DevExpress.XtraEditors.DropDownButton()
        Me.popup_import = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.pop_grid = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.btn_redo = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_undo = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.grid_control, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grid_view, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popup_export, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.popup_import, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pop_grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grid_control
        '
        Me.grid_control.Cursor = System.Windows.Forms.Cursors.Default
        Me.grid_control.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grid_control.Location = New System.Drawing.Point(0, 0)
        Me.grid_control.MainView = Me.grid_view
        Me.grid_control.Name = "grid_control"
        Me.grid_control.Size = New System.Drawing.Size(351, 237)
        Me.grid_control.TabIndex = 0
        Me.grid_control.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grid_view})
        '
        'grid_view
        '
        Me.grid_view.ActiveFilterEnabled = False
        Me.grid_view.GridControl = Me.grid_control
        Me.grid_view.GroupPanelText = " "
        Me.grid_view.Name = "grid_view"
        Me.grid_view.OptionsView.ShowIndicator = False
        '
        'drop_export
        '
        Me.drop_export.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.drop_export.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.drop_export.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.drop_export.DropDownControl = Me.popup_export
        Me.drop_export.Location = New System.Drawing.Point(263, 6)
        Me.drop_export.Name = "drop_export"
        Me.drop_export.Size = New System.Drawing.Size(80, 23)
        Me.drop_export.TabIndex = 2
        Me.drop_export.Text = "Export"
        '
        'popup_export
        '
        Me.popup_export.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btn_export_excel_2010), New DevExpress.XtraBars.LinkPersistInfo(Me.btn_export_excel_2003), New DevExpress.XtraBars.LinkPersistInfo(Me.btn_export_csv)})
        Me.popup_export.Manager = Me.bar_manager
        Me.popup_export.Name = "popup_export"
        '
        'btn_export_excel_2010
        '
        Me.btn_export_excel_2010.Caption = "Excel 2010"
        Me.btn_export_excel_2010.Id = 0
        Me.btn_export_excel_2010.ImageOptions.Image = My.Resources.Resources.xlsx_32
        Me.btn_export_excel_2010.Name = "btn_export_excel_2010"
        '
        'btn_export_excel_2003
        '
        Me.btn_export_excel_2003.Caption = "Excel 2003"
        Me.btn_export_excel_2003.Id = 1
        Me.btn_export_excel_2003.ImageOptions.Image = My.Resources.Resources.xls_32
        Me.btn_export_excel_2003.Name = "btn_export_excel_2003"
        '
        'btn_export_csv
        '
        Me.btn_export_csv.Caption = "CSV"
        Me.btn_export_csv.Id = 2
        Me.btn_export_csv.ImageOptions.Image = My.Resources.Resources.csv_32
        Me.btn_export_csv.Name = "btn_export_csv"
        '
        'bar_manager
        '
        Me.bar_manager.DockControls.Add(Me.barDockControlTop)
        Me.bar_manager.DockControls.Add(Me.barDockControlBottom)
        Me.bar_manager.DockControls.Add(Me.barDockControlLeft)
        Me.bar_manager.DockControls.Add(Me.barDockControlRight)
        Me.bar_manager.Form = Me
        Me.bar_manager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.btn_export_excel_2010, Me.btn_export_excel_2003, Me.btn_export_csv, Me.btn_import_excel_2010, Me.btn_import_excel_2003, Me.btn_import_csv, Me.pop_grid_btn_cancel, Me.pop_grid_btn_copy, Me.pop_grid_btn_paste, Me.pop_grid_btn_copy_headers, Me.pop_grid_btn_default})
        Me.bar_manager.MaxItemId = 13
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.bar_manager
        Me.barDockControlTop.Size = New System.Drawing.Size(351, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 237)
        Me.barDockControlBottom.Manager = Me.bar_manager
        Me.barDockControlBottom.Size = New System.Drawing.Size(351, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.bar_manager
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 237)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(351, 0)
        Me.barDockControlRight.Manager = Me.bar_manager
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 237)
        '
        'btn_import_excel_2010
        '
        Me.btn_import_excel_2010.Caption = "Excel 2010"
        Me.btn_import_excel_2010.Id = 3
        Me.btn_import_excel_2010.ImageOptions.Image = My.Resources.Resources.xlsx_32
        Me.btn_import_excel_2010.Name = "btn_import_excel_2010"
        '
        'btn_import_excel_2003
        '
        Me.btn_import_excel_2003.Caption = "Excel 2003"
        Me.btn_import_excel_2003.Id = 4
        Me.btn_import_excel_2003.ImageOptions.Image = My.Resources.Resources.xls_32
        Me.btn_import_excel_2003.Name = "btn_import_excel_2003"
        '
        'btn_import_csv
        '
        Me.btn_import_csv.Caption = "CSV"
        Me.btn_import_csv.Id = 5
        Me.btn_import_csv.ImageOptions.Image = My.Resources.Resources.csv_32
        Me.btn_import_csv.Name = "btn_import_csv"
        '
        'pop_grid_btn_cancel
        '
        Me.pop_grid_btn_cancel.Caption = "Cancel changes"
        Me.pop_grid_btn_cancel.Id = 6
        Me.pop_grid_btn_cancel.ImageOptions.Image = My.Resources.Resources.cancel_16
        Me.pop_grid_btn_cancel.Name = "pop_grid_btn_cancel"
        '
        'pop_grid_btn_copy
        '
        Me.pop_grid_btn_copy.Caption = "Copy"
        Me.pop_grid_btn_copy.Id = 7
        Me.pop_grid_btn_copy.ImageOptions.Image = My.Resources.Resources.copy_16
        Me.pop_grid_btn_copy.Name = "pop_grid_btn_copy"
        '
        'pop_grid_btn_paste
        '
        Me.pop_grid_btn_paste.Caption = "Paste"
        Me.pop_grid_btn_paste.Id = 8
        Me.pop_grid_btn_paste.ImageOptions.Image = My.Resources.Resources.paste_16
        Me.pop_grid_btn_paste.Name = "pop_grid_btn_paste"
        '
        'pop_grid_btn_copy_headers
        '
        Me.pop_grid_btn_copy_headers.Caption = "Copy with headers"
        Me.pop_grid_btn_copy_headers.Id = 10
        Me.pop_grid_btn_copy_headers.ImageOptions.Image = My.Resources.Resources.copey_headers_16
        Me.pop_grid_btn_copy_headers.Name = "pop_grid_btn_copy_headers"
        '
        'pop_grid_btn_default
        '
        Me.pop_grid_btn_default.Caption = "Reset to default values"
        Me.pop_grid_btn_default.Id = 11
        Me.pop_grid_btn_default.ImageOptions.Image = My.Resources.Resources.reset_16
        Me.pop_grid_btn_default.Name = "pop_grid_btn_default"
        '
        'drop_import
        '
        Me.drop_import.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.drop_import.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.drop_import.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.drop_import.DropDownControl = Me.popup_import
        Me.drop_import.Location = New System.Drawing.Point(182, 6)
        Me.drop_import.Name = "drop_import"
        Me.drop_import.Size = New System.Drawing.Size(80, 23)
        Me.drop_import.TabIndex = 2
        Me.drop_import.Text = "Import"
        '
        'popup_import
        '
        Me.popup_import.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btn_import_excel_2010), New DevExpress.XtraBars.LinkPersistInfo(Me.btn_import_excel_2003), New DevExpress.XtraBars.LinkPersistInfo(Me.btn_import_csv)})
        Me.popup_import.Manager = Me.bar_manager
        Me.popup_import.Name = "popup_import"
        '
        'pop_grid
        '
        Me.pop_grid.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.pop_grid_btn_copy), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_grid_btn_copy_headers), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_grid_btn_paste), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_grid_btn_default, True), New DevExpress.XtraBars.LinkPersistInfo(Me.pop_grid_btn_cancel)})
        Me.pop_grid.Manager = Me.bar_manager
        Me.pop_grid.Name = "pop_grid"
        '
        'btn_redo
        '
        Me.btn_redo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_redo.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.btn_redo.ImageOptions.Image = My.Resources.Resources.redo_16
        Me.btn_redo.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.btn_redo.Location = New System.Drawing.Point(87, 6)
        Me.btn_redo.Name = "btn_redo"
        Me.btn_redo.Size = New System.Drawing.Size(80, 23)
        Me.btn_redo.TabIndex = 82
        Me.btn_redo.Text = "Redo"
        Me.btn_redo.ToolTip = "Redo last change [ Ctrl + R ]"
        '
        'btn_undo
        '
        Me.btn_undo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_undo.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.btn_undo.ImageOptions.Image = My.Resources.Resources.undo_16
        Me.btn_undo.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btn_undo.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.btn_undo.Location = New System.Drawing.Point(5, 6)
        Me.btn_undo.Name = "btn_undo"
        Me.btn_undo.Size = New System.Drawing.Size(80, 23)
        Me.btn_undo.TabIndex = 81
        Me.btn_undo.Text = "Undo"
        Me.btn_undo.ToolTip = "Undo last change [ Ctrl + Z ]"
        '
        'copert_grid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.btn_redo)
        Me.Controls.Add(Me.btn_undo)
        Me.Controls.Add(Me.drop_import)
        Me.Controls.Add(Me.drop_export)
        Me.Controls.Add(Me.grid_control)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Name = "copert_grid"
        Me.Size = New System.Drawing.Size(351, 237)
        CType(Me.grid_control, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grid_view, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popup_export, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bar_manager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.popup_import, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pop_grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grid_control As DevExpress.XtraGrid.GridControl
    Friend WithEvents drop_export As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents popup_export As DevExpress.XtraBars.PopupMenu
    Friend WithEvents btn_export_excel_2010 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btn_export_excel_2003 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btn_export_csv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bar_manager As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents drop_import As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents popup_import As DevExpress.XtraBars.PopupMenu
    Friend WithEvents btn_import_excel_2010 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btn_import_excel_2003 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btn_import_csv As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_grid_btn_cancel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_grid_btn_copy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_grid_btn_paste As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_grid As DevExpress.XtraBars.PopupMenu
    Friend WithEvents pop_grid_btn_copy_headers As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents pop_grid_btn_default As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents grid_view As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView
    Friend WithEvents btn_redo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_undo As DevExpress.XtraEditors.SimpleButton

End Class
