<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoRun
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
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.AutoRunNoFuel = New DevExpress.XtraEditors.SimpleButton()
        Me.AutoRunFuel = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 20.0!)
        Me.LabelControl1.Location = New System.Drawing.Point(143, 33)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(198, 33)
        Me.LabelControl1.TabIndex = 9
        Me.LabelControl1.Text = "Petro paixe bala"
        '
        'AutoRunNoFuel
        '
        Me.AutoRunNoFuel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AutoRunNoFuel.Location = New System.Drawing.Point(143, 133)
        Me.AutoRunNoFuel.Name = "AutoRunNoFuel"
        Me.AutoRunNoFuel.Size = New System.Drawing.Size(182, 58)
        Me.AutoRunNoFuel.TabIndex = 8
        Me.AutoRunNoFuel.Text = "Autorun (Desktop AutoRun folder)"
        '
        'AutoRunFuel
        '
        Me.AutoRunFuel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AutoRunFuel.Location = New System.Drawing.Point(88, 223)
        Me.AutoRunFuel.Name = "AutoRunFuel"
        Me.AutoRunFuel.Size = New System.Drawing.Size(287, 72)
        Me.AutoRunFuel.TabIndex = 10
        Me.AutoRunFuel.Text = "Autorun with Fuel Balance (Desktop AutoRun folder)"
        '
        'AutoRun
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(489, 411)
        Me.Controls.Add(Me.AutoRunFuel)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.AutoRunNoFuel)
        Me.Name = "AutoRun"
        Me.Text = "AutoRun"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AutoRunNoFuel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AutoRunFuel As DevExpress.XtraEditors.SimpleButton
End Class
