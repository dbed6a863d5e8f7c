<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_year_add_entity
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
        Me.text_entity = New DevExpress.XtraEditors.TextEdit()
        Me.label_entity = New DevExpress.XtraEditors.LabelControl()
        Me.btn_ok = New DevExpress.XtraEditors.SimpleButton()
        Me.lookupedit_entities = New DevExpress.XtraEditors.LookUpEdit()
        Me.btn_cancel = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.text_entity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lookupedit_entities.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'text_entity
        '
        Me.text_entity.EditValue = ""
        Me.text_entity.Location = New System.Drawing.Point(8, 40)
        Me.text_entity.Name = "text_entity"
        Me.text_entity.Properties.MaxLength = 30
        Me.text_entity.Size = New System.Drawing.Size(140, 20)
        Me.text_entity.TabIndex = 11
        '
        'label_entity
        '
        Me.label_entity.Location = New System.Drawing.Point(12, 24)
        Me.label_entity.Name = "label_entity"
        Me.label_entity.Size = New System.Drawing.Size(57, 13)
        Me.label_entity.TabIndex = 10
        Me.label_entity.Text = "Entity name"
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.Location = New System.Drawing.Point(154, 40)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(36, 20)
        Me.btn_ok.TabIndex = 12
        Me.btn_ok.Text = "Add"
        '
        'lookupedit_entities
        '
        Me.lookupedit_entities.Location = New System.Drawing.Point(8, 75)
        Me.lookupedit_entities.Name = "lookupedit_entities"
        Me.lookupedit_entities.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lookupedit_entities.Size = New System.Drawing.Size(100, 20)
        Me.lookupedit_entities.TabIndex = 13
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Location = New System.Drawing.Point(114, 139)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(90, 30)
        Me.btn_cancel.TabIndex = 15
        Me.btn_cancel.Text = "Cancel"
        '
        'SimpleButton1
        '
        Me.SimpleButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton1.Location = New System.Drawing.Point(18, 139)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(90, 30)
        Me.SimpleButton1.TabIndex = 14
        Me.SimpleButton1.Text = "OK"
        '
        'frm_year_add_entity
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(221, 181)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.SimpleButton1)
        Me.Controls.Add(Me.lookupedit_entities)
        Me.Controls.Add(Me.btn_ok)
        Me.Controls.Add(Me.text_entity)
        Me.Controls.Add(Me.label_entity)
        Me.MaximumSize = New System.Drawing.Size(237, 220)
        Me.MinimumSize = New System.Drawing.Size(237, 220)
        Me.Name = "frm_year_add_entity"
        Me.Text = "Add entities"
        CType(Me.text_entity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lookupedit_entities.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents text_entity As DevExpress.XtraEditors.TextEdit
    Friend WithEvents label_entity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btn_ok As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lookupedit_entities As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
End Class
