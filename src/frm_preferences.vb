''' <summary>
''' Apply and OK share one handler that calls PROJECT.Changed(); OK then closes the form, while
''' Cancel closes it without that call.
''' </summary>
Friend Class frm_preferences

    Private Sub frm_preferences_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_apply.Click, btn_ok.Click
        PROJECT.Changed()
        ' The sender tells the shared handler whether OK or Apply was clicked, so Apply leaves the
        ' form open.
        If ReferenceEquals(sender, btn_ok) Then
            Me.Close()
        End If
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub
End Class
