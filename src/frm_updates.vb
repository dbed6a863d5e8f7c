Imports System.IO
Imports System.ComponentModel
Imports System.Net
Imports System.IO.Compression
Imports DevExpress.XtraEditors
Imports Microsoft.Win32

Friend Class frm_updates

    ''' <summary>
    ''' Both files live in the temp folder; the descriptor is deleted and fetched again on every
    ''' check, while an existing installer is reused if its MD5 already matches.
    ''' </summary>
    Private xml_path_local As String
    Private msi_path_local As String

    Private xml_path_remote As String
    Private msi_path_remote As String

    Private web_client As WebClient

    Private backworker_check As BackgroundWorker

    ''' <summary>
    ''' Set when a download starts, so the speed readout covers only that download.
    ''' </summary>
    Private start_date As DateTime
    Private total_bytes As Long
    ''' <summary>
    ''' Previous displayed speed in KB/s, kept between progress events to damp small changes.
    ''' </summary>
    Private prin_bitrate As Double
    Private remote_MD5 As String

    ''' <summary>
    ''' Shell for the history panel; write_to_feed replaces the empty paragraph with the history
    ''' HTML read from the descriptor.
    ''' </summary>
    Private Const htmlBasic As String =
        "
        <!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">
        <html xmlns=""http://www.w3.org/1999/xhtml""><head><meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" /></head><body>
        <p></p>
        </body></html>
    "

#Region " * Form "

    Private Sub frm_update_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The handler is detached while the stored preference is loaded, so setting Checked does
        ' not write the same value straight back.
        RemoveHandler check_auto.CheckedChanged, AddressOf check_auto_CheckedChanged
        check_auto.Checked = PREFERENCES.CHECK_AUTO
        AddHandler check_auto.CheckedChanged, AddressOf check_auto_CheckedChanged

        Me.xml_path_local = My.Computer.FileSystem.SpecialDirectories.Temp + "\copert5.html"
        Me.msi_path_local = My.Computer.FileSystem.SpecialDirectories.Temp + "\copert5.msi"

        Me.xml_path_remote = "https://updates.example/copert_developing_do_not_delete_this_folder/copert5.html"
        Me.msi_path_remote = ""

        Me.progress_bar.Properties.Maximum = 100
        Me.progress_bar.EditValue = 0

        Me.label_version.Text = VARS.COPERT_VERSION_STRING

        ' The value is six dot-separated unpadded integers in year.month.day.hour.minute.second
        ' order, as written by the check and download paths; any other shape shows "Never".
        Dim lastupdate As String = SETTINGS.read(SETTINGS_OPTIONS.LAST_UPDATE_DATE)
        Dim lastupdate_parts() As String = lastupdate.Split(".")
        Dim lastupdate_date As Date = Now

        If lastupdate.Length = 0 OrElse lastupdate_parts.Length <> 6 Then
            Me.label_last_date.Text = "Never"
        Else
            lastupdate_date = New DateTime(lastupdate_parts(0), lastupdate_parts(1), lastupdate_parts(2), lastupdate_parts(3), lastupdate_parts(4), lastupdate_parts(5))
            Me.label_last_date.Text = lastupdate_date.ToString("dd MMM yyyy, HH:mm", New System.Globalization.CultureInfo("en-US"))
        End If

        ' The creation time of the running assembly's file is what the dialog shows as the first
        ' date.
        Dim created_last As DateTime = File.GetCreationTime(Reflection.Assembly.GetExecutingAssembly().Location)
        Me.label_first.Text = created_last.ToString("dd MMM yyyy", New System.Globalization.CultureInfo("en-US"))

        ' Feed Tag 0 makes the next message replace the feed rather than append; button Tag 1
        ' makes the next click run a check.
        Me.rich_feed.HtmlText = ""
        Me.rich_feed.Tag = 0
        Me.lablel_download_status.Text = ""
        Me.GroupControl3.Enabled = False
        Me.btn_check.Tag = 1
        Me.group_history.Enabled = False

    End Sub

    ''' <summary>
    ''' Tag 1 starts the check on a background worker and keeps Close disabled until it finishes;
    ''' any other Tag (2 after a newer release is found) runs the download.
    ''' </summary>
    Private Sub btn_check_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_check.Click
        Me.btn_check.Enabled = False
        If Me.btn_check.Tag = 1 Then
            Me.rich_feed.Tag = 0

            Me.btn_close.Enabled = False
            Me.rich_history.HtmlText = ""
            backworker_check = New BackgroundWorker With {.WorkerSupportsCancellation = True, .WorkerReportsProgress = True}
            AddHandler backworker_check.DoWork, AddressOf backworker_check_DoWork
            AddHandler backworker_check.ProgressChanged, AddressOf backworker_check_ProgressChanged
            AddHandler backworker_check.RunWorkerCompleted, AddressOf backworker_check_RunWorkerCompleted
            backworker_check.RunWorkerAsync()

        Else

            ' The installer size is read first from the server; a non-positive result means the
            ' request failed or no length was reported.
            Dim size_msi As Double = get_msi_MB(msi_path_remote)
            If size_msi <= 0 Then
                Me.write_to_feed(LOG_TYPE.ERRORED, "Cannot download remote file.")
                Me.write_to_feed(LOG_TYPE.ERRORED, "Please contact COPERT technical support.")
                Exit Sub
            End If

            Me.write_to_feed(LOG_TYPE.NORMAL)
            Me.write_to_feed(LOG_TYPE.NORMAL, "Starting download : " + size_msi.ToString + " MB total")

            Try

                ' If a file matching the expected MD5 is already in the temp folder, the download
                ' is skipped and the button moves straight to apply mode.
                If FUNCS.get_file_md5(msi_path_local) = remote_MD5 Then
                    Me.write_to_feed(LOG_TYPE.NORMAL, "File already downloaded")
                    Me.write_to_feed(LOG_TYPE.SUCCESS)
                    Me.write_to_feed(LOG_TYPE.SUCCESS, "<B>Please click ""Apply new version"" to continue.</B>")
                    Me.btn_check.Text = "Apply new version"
                    Me.btn_check.Enabled = True
                    RemoveHandler Me.btn_check.Click, AddressOf btn_check_Click
                    AddHandler Me.btn_check.Click, AddressOf btn_apply_Click
                    Exit Sub
                Else
                    ' A leftover file that cannot be removed aborts the download through the Catch
                    ' below.
                    If Not FILE_FOLD.file_delete(msi_path_local) Then Throw New Exception("Cannot delete temp download file.")
                End If

                Me.start_date = Now
                Me.total_bytes = 0

                Me.web_client = New WebClient()
                AddHandler Me.web_client.DownloadProgressChanged, AddressOf download_progress_changed
                AddHandler Me.web_client.DownloadFileCompleted, AddressOf download_file_completed

                Me.GroupControl3.Enabled = True

                ' The download runs asynchronously, so the Finally below runs as soon as it
                ' starts; progress and completion arrive through the two handlers attached above.
                Me.web_client.DownloadFileAsync(New Uri(msi_path_remote), msi_path_local)

            Catch ex As Exception
                ERROR_LOGGER.LOG(ex, "Update download file.")
                Me.write_to_feed(LOG_TYPE.ERRORED)
                Me.write_to_feed(LOG_TYPE.ERRORED, "There was an unexpected error while downloading file.")
                Me.write_to_feed(LOG_TYPE.ERRORED, "Please contact COPERT technical support.")
            Finally
                ' Records the attempt time in the same six-part format that Load parses.
                SETTINGS.write(SETTINGS_OPTIONS.LAST_UPDATE_DATE, Now.Year & "." & Now.Month & "." & Now.Day & "." & Now.Hour & "." & Now.Minute & "." & Now.Second)
            End Try

        End If

    End Sub

    Private Sub btn_apply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Installation is refused while a project is open, before the user is asked to confirm.
        If PROJECT.is_opened Then
            XtraMessageBox.Show("Please close your file first.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim res As MsgBoxResult = XtraMessageBox.Show("COPERT will close in order to process installation. Continue?", VARS.MSGBOX_TITLE, MessageBoxButtons.OKCancel, MessageBoxIcon.Information)
        If res = MsgBoxResult.Cancel Then Exit Sub

        ' The installer is opened through the shell; if that raises Win32Exception, the fallback
        ' below opens it with forward-slash separators.
        Dim Info As New ProcessStartInfo(Me.msi_path_local)
        Try
            Process.Start(Info)
        Catch ex As System.ComponentModel.Win32Exception
            ' Mono's shell runs executables only: a document goes to the desktop's opener.
            Process.Start("xdg-open", """" & Me.msi_path_local.Replace("\", "/") & """")
        End Try
        Me.Close()
        ' The process exits with code 1 right after the form closes, matching the prompt that the
        ' application will close for installation.
        Environment.Exit(1)

    End Sub

    Private Sub btn_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_close.Click
        Me.Close()
    End Sub

    Private Sub frm_update_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' A running download is cancelled and its client disposed only on Yes; No keeps the form
        ' open.
        If Me.web_client IsNot Nothing AndAlso web_client.IsBusy Then
            Dim resp As MsgBoxResult = XtraMessageBox.Show("Do you want to cancel update procedure?", VARS.MSGBOX_TITLE, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If resp = MsgBoxResult.Yes Then
                Me.web_client.CancelAsync()
                Me.web_client.Dispose()
                e.Cancel = False
            Else
                e.Cancel = True
            End If

        End If
        ' Independently of the download question, closing is always refused while the check worker
        ' is still running.
        If Me.backworker_check IsNot Nothing AndAlso Me.backworker_check.IsBusy Then
            XtraMessageBox.Show("Please wait for the process to finish.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
            Exit Sub
        End If
    End Sub

#End Region

#Region " * Background Worker "

    Private Sub backworker_check_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' Defaults to False, so every early Exit Sub leaves the dialog in check mode when
        ' RunWorkerCompleted runs.
        e.Result = False

        ' The attempt is recorded before any network access, so failed checks also update the
        ' last-check date.
        SETTINGS.write(SETTINGS_OPTIONS.LAST_UPDATE_DATE, Now.Year & "." & Now.Month & "." & Now.Day & "." & Now.Hour & "." & Now.Minute & "." & Now.Second)

        ' ReportProgress is used as a message channel: the percentage carries the LOG_TYPE and
        ' UserState the text; a call without text becomes a blank spacer line in the feed.
        Me.backworker_check.ReportProgress(LOG_TYPE.NORMAL, "Checking network connectivity . . .")

        If Not My.Computer.Network.IsAvailable Then
            Me.backworker_check.ReportProgress(LOG_TYPE.ERRORED)
            Me.backworker_check.ReportProgress(LOG_TYPE.ERRORED, "No network connectivity detected.")
            Me.backworker_check.ReportProgress(LOG_TYPE.ERRORED, "Please check your firewall and try again.")
            Exit Sub
        End If

        Me.backworker_check.ReportProgress(LOG_TYPE.SUCCESS, "Network connectivity status : OK")
        Me.backworker_check.ReportProgress(LOG_TYPE.NORMAL)
        Me.backworker_check.ReportProgress(LOG_TYPE.NORMAL, "Connecting to update server . . .")

        Try
            Dim uri As New Uri(Me.xml_path_remote)
            ' This sets TLS 1.2 on the process-wide ServicePointManager, so it also applies to the
            ' later WebClient and HttpWebRequest calls.
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ' The probe request (6000 ms timeout) only tests that the server answers; its response
            ' is closed at once, and any failure lands in the Catch below.
            Dim request As WebRequest = WebRequest.Create(uri)
            request.Timeout = 6000
            Dim response As WebResponse = request.GetResponse()
            response.Close()
            If Not FILE_FOLD.file_delete(Me.xml_path_local) Then Throw New Exception("Cannot delete temporary XML file.")
            My.Computer.Network.DownloadFile(uri.AbsoluteUri, Me.xml_path_local)

            Me.backworker_check.ReportProgress(LOG_TYPE.SUCCESS, "Connection to update server : OK")
            Me.backworker_check.ReportProgress(LOG_TYPE.SUCCESS)

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Update XML Download File Error")
            Me.backworker_check.ReportProgress(LOG_TYPE.ERRORED, "Please check your firewall and try again.")
            Exit Sub
        End Try

        Try
            Using xml_reader As StreamReader = New StreamReader(xml_path_local)
            Dim line As String
            Dim code As String = ""
            Dim cnt As Integer = 0
            Dim ver_major As Integer, ver_minor As Integer, ver_build As Integer
            Dim parts() As String

            While xml_reader.Peek() >= 0

                cnt += 1
                line = xml_reader.ReadLine()

                Select Case cnt
                    Case 1
                        parts = line.Split(".")
                        If parts.Length <> 3 Then Throw New Exception("Error in reading XML file version.")
                        ' All three parts must parse as integers for the version shown and
                        ' compared below.
                        If Not (Integer.TryParse(parts(0), ver_major) And Integer.TryParse(parts(1), ver_minor) And Integer.TryParse(parts(2), ver_build)) Then
                            If parts.Length = 3 Then Throw New Exception("Error in decoding XML file version.")
                        End If
                    Case 2
                        Dim update_date As DateTime
                        parts = line.Split(".")
                        If parts.Length <> 6 Then Throw New Exception("Error in reading XML date version.")
                        update_date = New DateTime(parts(0), parts(1), parts(2), parts(3), parts(4), parts(5))
                    Case 3
                        Me.msi_path_remote = line
                    Case 4
                        Me.remote_MD5 = line
                    Case Else
                        ' History lines are joined with no separator, so the descriptor's own HTML
                        ' markup must supply any line breaks.
                        code += line
                End Select
            End While

            xml_reader.Close()

            Me.backworker_check.ReportProgress(LOG_TYPE.HISTORY, code)
            Me.backworker_check.ReportProgress(LOG_TYPE.NORMAL, "Installed Version: " & VARS.COPERT_VERSION_STRING)
            Me.backworker_check.ReportProgress(LOG_TYPE.NORMAL, "Update Version: " & ver_major & "." & ver_minor & "." & ver_build)
            Me.backworker_check.ReportProgress(LOG_TYPE.NORMAL)

            ' Only when IsOlderVersion reports that the installed version is older is Result True,
            ' which switches the button to download mode.
            If PROJECT.scenario_funcs.IsOlderVersion(ver_major & "." & ver_minor & "." & ver_build) Then
                Me.backworker_check.ReportProgress(LOG_TYPE.SUCCESS, "<B>Please click ""Download update"" button in order to download new version.</B>")
                e.Result = True
                Exit Sub
            Else
                Me.backworker_check.ReportProgress(LOG_TYPE.SUCCESS, "<B>You are already using the most recent version of COPERT.</B>")
                e.Result = False
                Exit Sub
            End If
            End Using

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Update XML Decode File Error")
            Me.backworker_check.ReportProgress(LOG_TYPE.ERRORED, "There was an error decoding xml file. Please contact COPERT technical support.")
            Exit Sub
        End Try

    End Sub

    Private Sub backworker_check_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        Me.write_to_feed(e.ProgressPercentage, e.UserState)
    End Sub

    Private Sub backworker_check_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Me.btn_close.Enabled = True

        ' Both branches re-enable the button; only a Boolean True result sets Tag 2 and the
        ' download caption.
        If TypeOf (e.Result) Is Boolean AndAlso e.Result = True Then
            Me.btn_check.Enabled = True
            Me.btn_check.Tag = 2
            Me.btn_check.Text = "Download update"
        Else
            Me.btn_check.Enabled = True
            Me.btn_check.Tag = 1
            Me.btn_check.Text = "Check for new version"
        End If

    End Sub

#End Region

    Private Sub download_progress_changed(ByVal sender As System.Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        If Me.IsDisposed Then Exit Sub
        ' For example, 5,242,880 of 20,971,520 bytes received gives 25.
        Me.progress_bar.EditValue = (e.BytesReceived / e.TotalBytesToReceive) * 100

        Dim total_kbs As Double = e.BytesReceived / 1024
        Dim running_date As DateTime = Now
        Dim time_passed As TimeSpan = running_date.Subtract(Me.start_date)
        Dim time_passed_secs As Double = time_passed.Duration.TotalSeconds
        Dim bit_rate, eta, eta_2 As Double

        ' The speed is in KB/s, rounded to an integer: 5120 KB after 10 seconds gives 512.
        bit_rate = CInt(total_kbs / time_passed_secs)
        eta_2 = (e.TotalBytesToReceive - e.BytesReceived) / 1024 / bit_rate
        ' With 512 KB/s and 15,360 KB left, the remaining time is 30 seconds.
        eta = (e.TotalBytesToReceive - e.BytesReceived) / 1024 / bit_rate

        ' A new speed within 1% of the previous one keeps the old value: a previous 500 and a new
        ' 504 differ by 0.8%, so 500 is shown.
        If Math.Abs((bit_rate - prin_bitrate) / (prin_bitrate) * 100) < 1 Then
            bit_rate = prin_bitrate
        End If

        Dim str_eta As String
        ' Remaining times over 60 seconds are shown in rounded minutes, e.g. 130 seconds gives "2
        ' mins".
        If eta_2 > 60 Then
            str_eta = Math.Round(eta_2 / 60) & " mins"
        Else
            str_eta = Math.Round(eta_2) & " secs"
        End If

        ' Speeds above 1024 KB/s are shown in MB/s with one decimal, e.g. 2560 gives 2.5.
        If bit_rate > 1024 Then
            Me.lablel_download_status.Text = "Download speed : " & Math.Round((bit_rate / 1024), 1) & " MB/s  -  Remaining : " & str_eta
        Else
            Me.lablel_download_status.Text = "Download speed : " & bit_rate & " KB/s  -  Remaining : " & str_eta
        End If

        Me.total_bytes = e.TotalBytesToReceive
        Me.prin_bitrate = bit_rate
    End Sub

    Private Sub check_auto_CheckedChanged(sender As Object, e As EventArgs) Handles check_auto.CheckedChanged
        PREFERENCES.CHECK_AUTO = check_auto.Checked
    End Sub

    ''' <summary>
    ''' A cancelled download only clears the status area and exits, since the form is closing.
    ''' </summary>
    Private Sub download_file_completed(ByVal sender As System.Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Me.lablel_download_status.Text = ""
        Me.GroupControl3.Enabled = False
        If e.Cancelled Then
            Exit Sub
        End If

        ' Tag goes back to 1 whatever the outcome below.
        Me.progress_bar.EditValue = 100
        Me.btn_check.Enabled = True
        Me.btn_check.Tag = 1

        If e.Error Is Nothing Then

            ' The finished file must match the MD5 from the descriptor before apply mode is
            ' offered.
            If FUNCS.get_file_md5(msi_path_local) = remote_MD5 Then
                Me.write_to_feed(LOG_TYPE.SUCCESS)
                Me.write_to_feed(LOG_TYPE.SUCCESS, "Download completed")
                Me.write_to_feed(LOG_TYPE.SUCCESS, "Please click ""Apply New Version"" to continue.")
                Me.btn_check.Text = "Apply New Version"
                ' From here on, clicks launch the installer instead of checking or downloading.
                RemoveHandler Me.btn_check.Click, AddressOf btn_check_Click
                AddHandler Me.btn_check.Click, AddressOf btn_apply_Click
            Else
                Me.write_to_feed(LOG_TYPE.ERRORED)
                Me.write_to_feed(LOG_TYPE.ERRORED, "Finished downloading file with some errors.")
                Me.write_to_feed(LOG_TYPE.ERRORED, "Please contact COPERT technical support.")
                Exit Sub
            End If

        Else
            ERROR_LOGGER.LOG(e.Error, "Download update")
            Me.write_to_feed(LOG_TYPE.ERRORED)
            Me.write_to_feed(LOG_TYPE.ERRORED, "Finished downloading file with errors.")
            Me.write_to_feed(LOG_TYPE.ERRORED, "Please contact COPERT technical support.")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Returns the installer size in decimal megabytes (bytes times 0.000001), or -1 if the request
    ''' fails.
    ''' </summary>
    Private Function get_msi_MB(ByVal url_path As String) As Double
        Dim req As HttpWebRequest = Nothing
        Dim res As HttpWebResponse = Nothing
        Dim len As Double = -1
        Try
            req = WebRequest.Create(New Uri(url_path))
            req.Credentials = CredentialCache.DefaultCredentials
            res = req.GetResponse
            ' For example, a ContentLength of 52,428,800 bytes gives 52.4; an unreported length of
            ' -1 rounds to zero, which the caller treats as a failure.
            len = Math.Round(res.ContentLength * 0.000001, 1)
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Get MSI length.")
        Finally
            If Not res Is Nothing Then
                res.Close()
            End If
        End Try
        Return len
    End Function

    ''' <summary>
    ''' NORMAL, ERRORED and SUCCESS set black, red and green text in the feed; HISTORY instead
    ''' replaces the history panel's contents.
    ''' </summary>
    Private Sub write_to_feed(LOG_TYPE As LOG_TYPE, Optional ByVal text_to_add As String = "")
        Dim col As String = "Black"
        Select Case LOG_TYPE
            Case COPERT.LOG_TYPE.NORMAL
                col = "Black"
            Case COPERT.LOG_TYPE.ERRORED
                col = "Red"
            Case COPERT.LOG_TYPE.SUCCESS
                col = "Green"
        End Select

        If Not String.IsNullOrEmpty(text_to_add) Then text_to_add = text_to_add.Trim()
        ' An empty message becomes a non-breaking space, so it still produces a visible blank
        ' line.
        If String.IsNullOrEmpty(text_to_add) Then text_to_add = "&nbsp;"

        If LOG_TYPE = COPERT.LOG_TYPE.HISTORY Then
            Me.group_history.Enabled = True
            Me.rich_history.HtmlText = htmlBasic.Replace("<p></p>", text_to_add)
        Else
            ' Feed Tag 1 means earlier messages from this run are present, so the new one is
            ' appended.
            If Me.rich_feed.Tag = 1 Then
                ' We have already something to append
                Me.rich_feed.HtmlText += "<Font Color=""" & col & """ Face=""Arial"" Size=""2"">" & text_to_add & "</Font>"
            Else
                Me.rich_feed.Tag = 1
                Me.rich_feed.HtmlText = "<Font Color=""" & col & """ Face=""Arial"" Size=""2"">" & text_to_add & "</Font>"
            End If

            ' The caret is moved to the end and scrolled into view so the newest message stays
            ' visible.
            Me.rich_feed.Document.CaretPosition = Me.rich_feed.Document.Range.End
            Me.rich_feed.ScrollToCaret()
        End If
        Me.rich_feed.Update()
        ' Pumps pending UI messages so the feed repaints while UI-thread code calls this several
        ' times in a row.
        Application.DoEvents()
    End Sub

End Class
