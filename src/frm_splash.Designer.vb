<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_splash
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_splash))
        Me.label_status = New DevExpress.XtraEditors.LabelControl()
        Me.label_register = New DevExpress.XtraEditors.LabelControl()
        Me.label_version = New DevExpress.XtraEditors.LabelControl()
        Me.timer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'label_status
        '
        Me.label_status.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.label_status.Appearance.BackColor2 = System.Drawing.Color.Transparent
        Me.label_status.Appearance.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_status.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(189, Byte), Integer), CType(CType(20, Byte), Integer), CType(CType(35, Byte), Integer))
        Me.label_status.Location = New System.Drawing.Point(42, 211)
        Me.label_status.Name = "label_status"
        Me.label_status.Size = New System.Drawing.Size(68, 16)
        Me.label_status.TabIndex = 1
        Me.label_status.Text = "Loading . . ."
        Me.label_status.UseWaitCursor = True
        '
        'label_register
        '
        Me.label_register.Appearance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_register.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(23, Byte), Integer), CType(CType(27, Byte), Integer))
        Me.label_register.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.label_register.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.label_register.AutoEllipsis = True
        Me.label_register.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.label_register.Location = New System.Drawing.Point(349, 27)
        Me.label_register.Name = "label_register"
        Me.label_register.Size = New System.Drawing.Size(232, 48)
        Me.label_register.TabIndex = 1
        Me.label_register.Text = " All we have to do now is drag out our" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "shape. Even though"
        Me.label_register.UseWaitCursor = True
        '
        'label_version
        '
        Me.label_version.Appearance.Font = New System.Drawing.Font("Calibri", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_version.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(23, Byte), Integer), CType(CType(27, Byte), Integer))
        Me.label_version.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
        Me.label_version.Location = New System.Drawing.Point(298, 116)
        Me.label_version.Name = "label_version"
        Me.label_version.Size = New System.Drawing.Size(30, 29)
        Me.label_version.TabIndex = 1
        Me.label_version.Text = "1.0"
        Me.label_version.UseWaitCursor = True
        '
        'timer
        '
        Me.timer.Interval = 400
        '
        'frm_splash
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 270)
        Me.Controls.Add(Me.label_version)
        Me.Controls.Add(Me.label_status)
        Me.Controls.Add(Me.label_register)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_splash"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.UseWaitCursor = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents label_status As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_register As DevExpress.XtraEditors.LabelControl
    Friend WithEvents label_version As DevExpress.XtraEditors.LabelControl
    Friend WithEvents timer As System.Windows.Forms.Timer
End Class
