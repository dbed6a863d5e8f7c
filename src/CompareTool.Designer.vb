<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CompareTool
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.btn_export = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.SuspendLayout()
        '
        'btn_export
        '
        Me.btn_export.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_export.Location = New System.Drawing.Point(135, 135)
        Me.btn_export.Name = "btn_export"
        Me.btn_export.Size = New System.Drawing.Size(168, 30)
        Me.btn_export.TabIndex = 6
        Me.btn_export.Text = "EXPORT DATA TO ACCESS"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(135, 87)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(181, 13)
        Me.LabelControl1.TabIndex = 7
        Me.LabelControl1.Text = "Press the button and the magic starts"
        '
        'CompareTool
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 348)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.btn_export)
        Me.Name = "CompareTool"
        Me.Text = "Awesome Secret Tool"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btn_export As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
End Class
