<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_vehicles_stock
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
        Me.btn_ok = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_apply = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.copert_grid = New COPERT.copert_grid()
        Me.check_all_years = New DevExpress.XtraEditors.CheckEdit()
        Me.btn_check_all = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_check_none = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.check_all_years.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'btn_ok
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.Location = New System.Drawing.Point(389, 415)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(90, 30)
        Me.btn_ok.TabIndex = 1
        Me.btn_ok.Text = "OK"
        'btn_apply
        Me.btn_apply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_apply.Location = New System.Drawing.Point(293, 415)
        Me.btn_apply.Name = "btn_apply"
        Me.btn_apply.Size = New System.Drawing.Size(90, 30)
        Me.btn_apply.TabIndex = 1
        Me.btn_apply.Text = "Apply"
        'btn_cancel
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(485, 415)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 1
        Me.btn_cancel.Text = "Cancel"
        'copert_grid
        Me.copert_grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.copert_grid.Location = New System.Drawing.Point(12, 12)
        Me.copert_grid.Name = "copert_grid"
        Me.copert_grid.Size = New System.Drawing.Size(563, 380)
        Me.copert_grid.TabIndex = 0
        'check_all_years
        Me.check_all_years.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.check_all_years.Location = New System.Drawing.Point(294, 393)
        Me.check_all_years.Name = "check_all_years"
        Me.check_all_years.Properties.Caption = "All Years"
        Me.check_all_years.Size = New System.Drawing.Size(75, 19)
        Me.check_all_years.TabIndex = 2
        'btn_check_all
        Me.btn_check_all.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_check_all.Location = New System.Drawing.Point(12, 415)
        Me.btn_check_all.Name = "btn_check_all"
        Me.btn_check_all.Size = New System.Drawing.Size(90, 30)
        Me.btn_check_all.TabIndex = 1
        Me.btn_check_all.Text = "Check All"
        'btn_check_none
        Me.btn_check_none.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_check_none.Location = New System.Drawing.Point(108, 415)
        Me.btn_check_none.Name = "btn_check_none"
        Me.btn_check_none.Size = New System.Drawing.Size(90, 30)
        Me.btn_check_none.TabIndex = 1
        Me.btn_check_none.Text = "Check None"
        'frm_vehicles_stock
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(587, 457)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_apply)
        Me.Controls.Add(Me.btn_check_none)
        Me.Controls.Add(Me.btn_check_all)
        Me.Controls.Add(Me.copert_grid)
        Me.Controls.Add(Me.check_all_years)
        Me.Name = "frm_vehicles_stock"
        Me.Text = "Stock Configuration"
        CType(Me.check_all_years.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents copert_grid As COPERT.copert_grid
    Friend WithEvents btn_ok As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_apply As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents check_all_years As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents btn_check_all As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_check_none As DevExpress.XtraEditors.SimpleButton
End Class
