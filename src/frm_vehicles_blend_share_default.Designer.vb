<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_vehicles_blend_share_default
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
        Me.label_fuelblends_petrol = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.combo_fuelblends_petrol = New DevExpress.XtraEditors.LookUpEdit()
        Me.combo_fuelblends_diesel = New DevExpress.XtraEditors.LookUpEdit()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_ok = New DevExpress.XtraEditors.SimpleButton()
        Me.check_reset_others = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.combo_fuelblends_petrol.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.combo_fuelblends_diesel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.check_reset_others.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'label_fuelblends_petrol
        '
        Me.label_fuelblends_petrol.Location = New System.Drawing.Point(21, 25)
        Me.label_fuelblends_petrol.Name = "label_fuelblends_petrol"
        Me.label_fuelblends_petrol.Size = New System.Drawing.Size(124, 13)
        Me.label_fuelblends_petrol.TabIndex = 0
        Me.label_fuelblends_petrol.Text = "Select main petrol blend : "
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(21, 64)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(123, 13)
        Me.LabelControl2.TabIndex = 0
        Me.LabelControl2.Text = "Select main diesel blend : "
        '
        'combo_fuelblends_petrol
        '
        Me.combo_fuelblends_petrol.Location = New System.Drawing.Point(151, 22)
        Me.combo_fuelblends_petrol.Name = "combo_fuelblends_petrol"
        Me.combo_fuelblends_petrol.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.combo_fuelblends_petrol.Properties.NullText = ""
        Me.combo_fuelblends_petrol.Properties.PopupFormMinSize = New System.Drawing.Size(10, 0)
        Me.combo_fuelblends_petrol.Properties.ShowFooter = False
        Me.combo_fuelblends_petrol.Properties.ShowHeader = False
        Me.combo_fuelblends_petrol.Size = New System.Drawing.Size(109, 20)
        Me.combo_fuelblends_petrol.TabIndex = 1
        '
        'combo_fuelblends_diesel
        '
        Me.combo_fuelblends_diesel.Location = New System.Drawing.Point(151, 61)
        Me.combo_fuelblends_diesel.Name = "combo_fuelblends_diesel"
        Me.combo_fuelblends_diesel.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.combo_fuelblends_diesel.Properties.NullText = ""
        Me.combo_fuelblends_diesel.Properties.PopupFormMinSize = New System.Drawing.Size(10, 0)
        Me.combo_fuelblends_diesel.Properties.ShowFooter = False
        Me.combo_fuelblends_diesel.Properties.ShowHeader = False
        Me.combo_fuelblends_diesel.Size = New System.Drawing.Size(109, 20)
        Me.combo_fuelblends_diesel.TabIndex = 1
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(170, 139)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 8
        Me.btn_cancel.Text = "Cancel"
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.Location = New System.Drawing.Point(74, 139)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(90, 30)
        Me.btn_ok.TabIndex = 7
        Me.btn_ok.Text = "Save"
        '
        'check_reset_others
        '
        Me.check_reset_others.Location = New System.Drawing.Point(151, 98)
        Me.check_reset_others.Name = "check_reset_others"
        Me.check_reset_others.Properties.Caption = ""
        Me.check_reset_others.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.check_reset_others.Size = New System.Drawing.Size(100, 19)
        Me.check_reset_others.TabIndex = 9
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(30, 101)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(116, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "Reset changed blends : "
        '
        'frm_vehicles_blend_default
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(272, 181)
        Me.Controls.Add(Me.check_reset_others)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.combo_fuelblends_diesel)
        Me.Controls.Add(Me.combo_fuelblends_petrol)
        Me.Controls.Add(Me.LabelControl3)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.label_fuelblends_petrol)
        Me.Name = "frm_vehicles_blend_default"
        Me.Text = "Select main fuels"
        CType(Me.combo_fuelblends_petrol.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.combo_fuelblends_diesel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.check_reset_others.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents label_fuelblends_petrol As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents combo_fuelblends_petrol As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents combo_fuelblends_diesel As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_ok As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents check_reset_others As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents validation_provider As DevExpress.XtraEditors.DXErrorProvider.DXValidationProvider
End Class
