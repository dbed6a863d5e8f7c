<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImport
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
        Me.btn_import = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        '
        'btn_import
        '
        Me.btn_import.Location = New System.Drawing.Point(12, 12)
        Me.btn_import.Name = "btn_import"
        Me.btn_import.Size = New System.Drawing.Size(360, 237)
        Me.btn_import.TabIndex = 0
        Me.btn_import.Text = "Import all tables with data"
        '
        'FrmImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 261)
        Me.Controls.Add(Me.btn_import)
        Me.Name = "FrmImport"
        Me.Text = "Import Data"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btn_import As DevExpress.XtraEditors.SimpleButton
End Class
