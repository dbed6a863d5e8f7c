<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_year_add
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
        Me.combo_year = New DevExpress.XtraEditors.LookUpEdit()
        Me.label_year = New DevExpress.XtraEditors.LabelControl()
        Me.combo_year_copy = New DevExpress.XtraEditors.LookUpEdit()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_ok = New DevExpress.XtraEditors.SimpleButton()
        Me.combo_year_to = New DevExpress.XtraEditors.LookUpEdit()
        Me.check_add_range = New DevExpress.XtraEditors.CheckEdit()
        Me.label_year_to = New DevExpress.XtraEditors.LabelControl()
        Me.check_copy = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.combo_year.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.combo_year_copy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.combo_year_to.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.check_add_range.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.check_copy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'combo_year
        '
        Me.combo_year.Location = New System.Drawing.Point(12, 33)
        Me.combo_year.Name = "combo_year"
        Me.combo_year.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.combo_year.Properties.NullText = ""
        Me.combo_year.Properties.PopupFormMinSize = New System.Drawing.Size(10, 0)
        Me.combo_year.Properties.ShowFooter = False
        Me.combo_year.Properties.ShowHeader = False
        Me.combo_year.Size = New System.Drawing.Size(74, 20)
        Me.combo_year.TabIndex = 0
        '
        'label_year
        '
        Me.label_year.Location = New System.Drawing.Point(16, 18)
        Me.label_year.Name = "label_year"
        Me.label_year.Size = New System.Drawing.Size(22, 13)
        Me.label_year.TabIndex = 1
        Me.label_year.Text = "Year"
        '
        'combo_year_copy
        '
        Me.combo_year_copy.Location = New System.Drawing.Point(12, 100)
        Me.combo_year_copy.Name = "combo_year_copy"
        Me.combo_year_copy.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.combo_year_copy.Properties.NullText = ""
        Me.combo_year_copy.Properties.PopupFormMinSize = New System.Drawing.Size(10, 0)
        Me.combo_year_copy.Properties.ShowFooter = False
        Me.combo_year_copy.Properties.ShowHeader = False
        Me.combo_year_copy.Size = New System.Drawing.Size(74, 20)
        Me.combo_year_copy.TabIndex = 0
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(115, 139)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 6
        Me.btn_cancel.Text = "Cancel"
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.Location = New System.Drawing.Point(19, 139)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(90, 30)
        Me.btn_ok.TabIndex = 5
        Me.btn_ok.Text = "Add"
        '
        'combo_year_to
        '
        Me.combo_year_to.Location = New System.Drawing.Point(123, 33)
        Me.combo_year_to.Name = "combo_year_to"
        Me.combo_year_to.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.combo_year_to.Properties.NullText = ""
        Me.combo_year_to.Properties.PopupFormMinSize = New System.Drawing.Size(10, 0)
        Me.combo_year_to.Properties.ShowFooter = False
        Me.combo_year_to.Properties.ShowHeader = False
        Me.combo_year_to.Size = New System.Drawing.Size(70, 20)
        Me.combo_year_to.TabIndex = 0
        '
        'check_add_range
        '
        Me.check_add_range.Location = New System.Drawing.Point(123, 12)
        Me.check_add_range.Name = "check_add_range"
        Me.check_add_range.Properties.Caption = "add range"
        Me.check_add_range.Size = New System.Drawing.Size(74, 19)
        Me.check_add_range.TabIndex = 8
        '
        'label_year_to
        '
        Me.label_year_to.Location = New System.Drawing.Point(101, 36)
        Me.label_year_to.Name = "label_year_to"
        Me.label_year_to.Size = New System.Drawing.Size(4, 13)
        Me.label_year_to.TabIndex = 1
        Me.label_year_to.Text = "-"
        '
        'check_copy
        '
        Me.check_copy.Location = New System.Drawing.Point(12, 79)
        Me.check_copy.Name = "check_copy"
        Me.check_copy.Properties.Caption = "Copy from existing year"
        Me.check_copy.Size = New System.Drawing.Size(185, 19)
        Me.check_copy.TabIndex = 8
        '
        'frm_year_add
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(221, 181)
        Me.Controls.Add(Me.combo_year_copy)
        Me.Controls.Add(Me.check_copy)
        Me.Controls.Add(Me.check_add_range)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.label_year_to)
        Me.Controls.Add(Me.label_year)
        Me.Controls.Add(Me.combo_year_to)
        Me.Controls.Add(Me.combo_year)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(237, 220)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(237, 220)
        Me.Name = "frm_year_add"
        Me.Text = "Add new year"
        CType(Me.combo_year.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.combo_year_copy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.combo_year_to.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.check_add_range.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.check_copy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents combo_year As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents label_year As DevExpress.XtraEditors.LabelControl
    Friend WithEvents combo_year_copy As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_ok As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents combo_year_to As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents check_add_range As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents label_year_to As DevExpress.XtraEditors.LabelControl
    Friend WithEvents check_copy As DevExpress.XtraEditors.CheckEdit
End Class
