''' <summary>
''' The program's name and version.
''' </summary>
Friend Class frm_about
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Everything is laid out in code at fixed pixel positions in a fixed-size dialog without
    ''' minimize or maximize, the label sizes itself to the name and version text, and OK just
    ''' closes the form.
    ''' </summary>
    Public Sub New()
        Me.Text = "About"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Size = New Size(320, 160)
        Dim label_version As New DevExpress.XtraEditors.LabelControl()
        label_version.Text = VARS.APP_NAME & " " & VARS.COPERT_VERSION_STRING
        label_version.Location = New Point(20, 20)
        label_version.AutoSize = True
        Dim btn_ok As New DevExpress.XtraEditors.SimpleButton()
        btn_ok.Text = "OK"
        btn_ok.Location = New Point(220, 80)
        AddHandler btn_ok.Click, Sub() Me.Close()
        Me.Controls.AddRange({label_version, btn_ok})
    End Sub
End Class
