<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_year_select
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
        Me.label_year = New DevExpress.XtraEditors.LabelControl()
        Me.combo_year_from = New DevExpress.XtraEditors.LookUpEdit()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_ok = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.combo_year_from.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'label_year
        '
        Me.label_year.Location = New System.Drawing.Point(42, 12)
        Me.label_year.Name = "label_year"
        Me.label_year.Size = New System.Drawing.Size(22, 13)
        Me.label_year.TabIndex = 3
        Me.label_year.Text = "Year"
        '
        'combo_year_from
        '
        Me.combo_year_from.Location = New System.Drawing.Point(34, 31)
        Me.combo_year_from.Name = "combo_year_from"
        Me.combo_year_from.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.combo_year_from.Properties.NullText = ""
        Me.combo_year_from.Properties.PopupFormMinSize = New System.Drawing.Size(10, 0)
        Me.combo_year_from.Properties.ShowFooter = False
        Me.combo_year_from.Properties.ShowHeader = False
        Me.combo_year_from.Size = New System.Drawing.Size(150, 20)
        Me.combo_year_from.TabIndex = 2
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(116, 70)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 8
        Me.btn_cancel.Text = "Cancel"
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.Location = New System.Drawing.Point(12, 70)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(90, 30)
        Me.btn_ok.TabIndex = 7
        Me.btn_ok.Text = "Select"
        '
        'frm_year_select
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(218, 112)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.label_year)
        Me.Controls.Add(Me.combo_year_from)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(228, 144)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(228, 144)
        Me.Name = "frm_year_select"
        Me.Text = "Select active year"
        CType(Me.combo_year_from.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents label_year As DevExpress.XtraEditors.LabelControl
    Friend WithEvents combo_year_from As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_ok As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents validation_provider As DevExpress.XtraEditors.DXErrorProvider.DXValidationProvider
End Class
