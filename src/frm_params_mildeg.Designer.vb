<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_params_mildeg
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
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_apply = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_ok = New DevExpress.XtraEditors.SimpleButton()
        Me.check_effect_no = New DevExpress.XtraEditors.CheckButton()
        Me.check_effect_without = New DevExpress.XtraEditors.CheckButton()
        Me.check_effect_with = New DevExpress.XtraEditors.CheckButton()
        Me.check_effect_user = New DevExpress.XtraEditors.CheckButton()
        Me.copert_grid = New COPERT.copert_grid()
        Me.SuspendLayout()
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(907, 403)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 4
        Me.btn_cancel.Text = "Cancel"
        '
        'btn_apply
        '
        Me.btn_apply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_apply.Location = New System.Drawing.Point(811, 403)
        Me.btn_apply.Name = "btn_apply"
        Me.btn_apply.Size = New System.Drawing.Size(90, 30)
        Me.btn_apply.TabIndex = 3
        Me.btn_apply.Text = "Apply"
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.Location = New System.Drawing.Point(715, 403)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(90, 30)
        Me.btn_ok.TabIndex = 2
        Me.btn_ok.Text = "OK"
        '
        'check_effect_no
        '
        Me.check_effect_no.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.check_effect_no.Location = New System.Drawing.Point(12, 403)
        Me.check_effect_no.Name = "check_effect_no"
        Me.check_effect_no.Size = New System.Drawing.Size(90, 30)
        Me.check_effect_no.TabIndex = 5
        Me.check_effect_no.Text = "No effect"
        '
        'check_effect_without
        '
        Me.check_effect_without.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.check_effect_without.Location = New System.Drawing.Point(108, 403)
        Me.check_effect_without.Name = "check_effect_without"
        Me.check_effect_without.Size = New System.Drawing.Size(105, 30)
        Me.check_effect_without.TabIndex = 5
        Me.check_effect_without.Text = "Without IM effect"
        '
        'check_effect_with
        '
        Me.check_effect_with.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.check_effect_with.Location = New System.Drawing.Point(219, 403)
        Me.check_effect_with.Name = "check_effect_with"
        Me.check_effect_with.Size = New System.Drawing.Size(90, 30)
        Me.check_effect_with.TabIndex = 5
        Me.check_effect_with.Text = "With IM effect"
        '
        'check_effect_user
        '
        Me.check_effect_user.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.check_effect_user.Location = New System.Drawing.Point(315, 403)
        Me.check_effect_user.Name = "check_effect_user"
        Me.check_effect_user.Size = New System.Drawing.Size(90, 30)
        Me.check_effect_user.TabIndex = 5
        Me.check_effect_user.Text = "User values"
        '
        'copert_grid
        '
        Me.copert_grid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.copert_grid.Location = New System.Drawing.Point(12, 12)
        Me.copert_grid.Name = "copert_grid"
        Me.copert_grid.Size = New System.Drawing.Size(985, 377)
        Me.copert_grid.TabIndex = 0
        '
        'frm_params_mildeg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1009, 445)
        Me.Controls.Add(Me.check_effect_user)
        Me.Controls.Add(Me.check_effect_with)
        Me.Controls.Add(Me.check_effect_without)
        Me.Controls.Add(Me.check_effect_no)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_apply)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.copert_grid)
        Me.Name = "frm_params_mildeg"
        Me.Text = "Mileage Degradation Parameters"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents copert_grid As COPERT.copert_grid
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_apply As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_ok As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents check_effect_no As DevExpress.XtraEditors.CheckButton
    Friend WithEvents check_effect_without As DevExpress.XtraEditors.CheckButton
    Friend WithEvents check_effect_with As DevExpress.XtraEditors.CheckButton
    Friend WithEvents check_effect_user As DevExpress.XtraEditors.CheckButton
End Class
