Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports DevExpress.XtraEditors

Friend Class frm_error

    ''' <summary>
    ''' Held for the form's lifetime, but each report property builds its own local instance to
    ''' gather system details.
    ''' </summary>
    Private WMI As WMI

    ''' <summary>
    ''' Reference to the preview window opened from the view label, so it can be closed together
    ''' with this form.
    ''' </summary>
    Private frm_error_view As frm_error_view

    Private Sub frm_error_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.image_loading.Visible = False
    End Sub


#Region "backworker_check"
    Private backworker_check As BackgroundWorker

    ''' <summary>
    ''' Disables both buttons and shows the loading image before sending, so the mail is not sent
    ''' twice and the form cannot be cancelled mid-send; the completion handler restores them.
    ''' </summary>
    Private Sub btn_send_Click(sender As Object, e As EventArgs) Handles btn_send.Click

        Me.btn_send.Enabled = False
        Me.btn_cancel.Enabled = False
        Me.image_loading.Visible = True

        ' A new worker is created on each click, so its handlers are attached once per send.
        backworker_check = New BackgroundWorker
        backworker_check.WorkerSupportsCancellation = True
        backworker_check.WorkerReportsProgress = True

        AddHandler backworker_check.DoWork, AddressOf backworker_check_DoWork
        AddHandler backworker_check.ProgressChanged, AddressOf backworker_check_ProgressChanged
        AddHandler backworker_check.RunWorkerCompleted, AddressOf backworker_check_RunWorkerCompleted
        backworker_check.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Runs on a worker thread: builds the SMTP client and message, sends synchronously, and
    ''' reports the outcome through e.Result.
    ''' </summary>
    Private Sub backworker_check_DoWork(sender As Object, e As DoWorkEventArgs)
        Using oSmtpClient = New SmtpClient()

        ' Starts as False so any exception before the send completes leaves a failure result for
        ' the completion handler.
        e.Result = False

        oSmtpClient.UseDefaultCredentials = False
        oSmtpClient.Credentials = New NetworkCredential("support@errorreports.example", SETTINGS.read(SETTINGS_OPTIONS.MAIL_PASSWORD))

        oSmtpClient.Port = 25
        oSmtpClient.Host = "mail.errorreports.example"

        Using oMessage = New MailMessage()
        oMessage.From = New MailAddress("support@errorreports.example")
        oMessage.To.Add("support@errorreports.example")
        oMessage.Subject = "COPERT 5 Error File"
        oMessage.IsBodyHtml = True
        oMessage.Body = report_html

        ' The full log travels as a text attachment rather than in the mail body.
        Dim oAttachment = New Attachment(ERROR_LOGGER.GET_LOG_STREAM(), "Error_Report.txt")
        oMessage.Attachments.Add(oAttachment)

        oSmtpClient.Send(oMessage)

        ' Reached only after Send returns without throwing.
        e.Result = True
        End Using
        End Using
    End Sub

    Private Sub backworker_check_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Runs back on the UI thread, where touching the controls is allowed.
    ''' </summary>
    Private Sub backworker_check_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Me.btn_send.Enabled = True
        Me.btn_cancel.Enabled = True
        Me.image_loading.Visible = False

        ' Success needs all three checks: no exception, a Boolean result, and that result being
        ' True.
        If e.Error Is Nothing AndAlso TypeOf e.Result Is Boolean AndAlso e.Result = True Then
            XtraMessageBox.Show("Error report submitted successfully." & vbCrLf & "Our support team will contact you as soon as possible.", VARS.MSGBOX_TITLE, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
        Else
            Call ERROR_LOGGER.LOG(e.Error, "Send error mail")
            XtraMessageBox.Show("Could not connect to error server." & vbCrLf & "Please contact COPERT support team.", VARS.MSGBOX_TITLE, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End If

        ' The form closes after either outcome, so a user who wants to retry must reopen it.
        Me.Close()

    End Sub
#End Region

#Region "report"

    ''' <summary>
    ''' Preview version of the report: the same user and system sections as the mailed body, plus
    ''' the log text inlined at the end.
    ''' </summary>
    Private ReadOnly Property report() As String
        Get
            Dim s As String = ""

            Dim oWMI As New WMI
            s &= "<H2>User information</H2>"

            s &= "<Table>"
            s &= "<TR><TD>Name: </TD><TD>" & WebUtility.HtmlEncode(text_name.Text) & "</TD><TR>"
            s &= "<TR><TD>Email: </TD><TD>" & WebUtility.HtmlEncode(text_email.Text) & "</TD><TR>"
            s &= "<TR><TD>Comments: </TD><TD><Font Size=""1"">" & WebUtility.HtmlEncode(Me.text_error.Text) & "</Font></TD><TR>"
            s &= "<TR><TD></TD><TD></TD><TR>"
            s &= "</Table>"

            s &= "<H2>System information</H2>"
            s &= oWMI.get_info()

            s &= "<H2>COPERT Error Report</H2>"
            ' Inserted as is, without HTML encoding, unlike the user fields above.
            s &= "<Font Color=""Gray"" Size=""1"">" & ERROR_LOGGER.GET_LOG() & "</Font>"

            Return s
        End Get
    End Property
    ''' <summary>
    ''' Mail body version: identical to the preview but without the log section, since the mail
    ''' attaches the log separately.
    ''' </summary>
    Private ReadOnly Property report_html() As String
        Get
            Dim s As String = ""

            Dim oWMI As New WMI
            s &= "<H2>User information</H2>"

            s &= "<Table>"
            s &= "<TR><TD>Name: </TD><TD>" & WebUtility.HtmlEncode(text_name.Text) & "</TD><TR>"
            s &= "<TR><TD>Email: </TD><TD>" & WebUtility.HtmlEncode(text_email.Text) & "</TD><TR>"
            s &= "<TR><TD>Comments: </TD><TD><Font Size=""1"">" & WebUtility.HtmlEncode(Me.text_error.Text) & "</Font></TD><TR>"
            s &= "<TR><TD></TD><TD></TD><TR>"
            s &= "</Table>"

            s &= "<H2>System information</H2>"
            s &= oWMI.get_info()

            Return s
        End Get
    End Property

#End Region

#Region "Form"

    Private Sub label_view_Click(sender As Object, e As EventArgs) Handles label_view.Click
        ' The preview receives the report text, log included, as its only argument.
        Me.frm_error_view = CType(FORMS.load_form(GetType(frm_error_view), Me.ParentForm, {report}, "", Nothing), frm_error_view)
    End Sub

    ''' <summary>
    ''' Closes any open preview so it does not outlive the form that opened it.
    ''' </summary>
    Private Sub frm_error_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If Me.frm_error_view IsNot Nothing Then
            Me.frm_error_view.Close()
            Me.frm_error_view = Nothing
        End If
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

#End Region

End Class
