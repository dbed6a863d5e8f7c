Imports System.Net
Imports System.Reflection

''' <summary>
''' Check for updates against a small HTTP site of the test's own (the manifest and the installer
''' at the addresses the form reads), and the error report's content.
''' </summary>
<Collection("app")>
Public Class UpdateTests
    Inherits OnFormsThread
    ''' <summary>
    ''' Maps a request's absolute path to the bytes served for it. Check writes entries here on the
    ''' test thread, while the serving thread reads them, so each test's manifest replaces the last
    ''' one at the same path.
    ''' </summary>
    Private Shared ReadOnly site As New Dictionary(Of String, Byte())
    Private Shared ReadOnly root As String = StartSite()
    Private Shared ReadOnly msi As Byte() = Enumerable.Range(0, 300000).Select(Function(i) CByte(i Mod 251)).ToArray()

    Private Shared Function StartSite() As String
        Dim listener As New HttpListener()
        ' Random.Next excludes its upper bound, so the port is between 20000 and 39999.
        Dim url = "http://localhost:" & New Random().Next(20000, 40000) & "/"
        listener.Prefixes.Add(url)
        listener.Start()
        ' Answers requests one at a time, for as long as the process lives. As a background
        ' thread, it does not keep the test run from ending.
        Dim serve As New Threading.Thread(Sub()
                                              Do
                                                  Dim c = listener.GetContext()
                                                  Dim body As Byte() = Nothing
                                                  ' An unknown path gets status 404 and an empty body,
                                                  ' so the form sees a failed fetch rather than a
                                                  ' hang.
                                                  If Not site.TryGetValue(c.Request.Url.AbsolutePath, body) Then c.Response.StatusCode = 404 : body = {}
                                                  c.Response.ContentLength64 = body.Length
                                                  c.Response.OutputStream.Write(body, 0, body.Length)
                                                  c.Response.Close()
                                              Loop
                                          End Sub) With {.IsBackground = True}
        serve.Start()
        Return url
    End Function

    ''' <summary>Serves a manifest as the developers write it, opens the form and runs its check.</summary>
    Private Shared Function Check(version As String, Optional [date] As String = "2026.3.4.5.6.7", Optional md5 As String = Nothing) As frm_updates
        site("/setup.msi") = msi
        ' The MD5 is written as uppercase hex, two digits per byte, which is what the manifest's
        ' fourth line carries unless md5 overrides it.
        Dim hash = String.Concat(System.Security.Cryptography.MD5.Create().ComputeHash(msi).Select(Function(b) b.ToString("X2")))
        ' The manifest's lines, in order, are: version, date, installer address, MD5, and then the
        ' HTML history the form turns into text.
        site("/copert5.html") = Text.Encoding.UTF8.GetBytes(String.Join(vbCrLf, version, [date], root & "setup.msi", If(md5, hash),
                                                                         "<h3>Version " & version & "</h3>", "<ul><li>Faster cold-start calculation.</li></ul>"))
        Dim f As New frm_updates()
        f.Show()
        ' Set by reflection after construction and before the click, so that the check reads this
        ' test's site instead of the form's own address.
        GetType(frm_updates).GetField("xml_path_remote", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, root & "copert5.html")
        Click(f)
        Return f
    End Function

    ''' <summary>Clicks the form's main button and waits until the form takes clicks again.</summary>
    Private Shared Sub Click(f As frm_updates)
        f.btn_check.PerformClick()
        Dim start = DateTime.Now
        Do
            ' Pumping messages lets the form's background work post its updates back to this
            ' thread. Without this, the buttons would never re-enable and the loop would hit the
            ' 60-second timeout, whose message carries the feed text.
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
            If (DateTime.Now - start).TotalSeconds > 60 Then Throw New TimeoutException(f.rich_feed.Text)
        Loop Until f.btn_close.Enabled AndAlso f.btn_check.Enabled
    End Sub

    <Fact>
    Public Sub Check_finds_a_newer_version_and_downloads_the_installer()
        Dim f = Check("5.4.53")
        Assert.Equal("Download update", f.btn_check.Text)
        Assert.Contains("Version 5.4.53" & vbLf & ChrW(&H2022) & " Faster cold-start calculation.", f.rich_history.Text)
        ' The stored date begins with year.month.day, with no zero padding, e.g. "2026.3.4.".
        Assert.StartsWith(Now.Year & "." & Now.Month & "." & Now.Day & ".", SETTINGS.read(SETTINGS_OPTIONS.LAST_UPDATE_DATE))
        ' Removing any earlier download means the byte check below proves that this click wrote
        ' the file.
        FILE_FOLD.file_delete(My.Computer.FileSystem.SpecialDirectories.Temp & "\copert5.msi")
        Click(f)
        Assert.Equal("Apply New Version", f.btn_check.Text)
        Assert.Equal(msi, IO.File.ReadAllBytes(My.Computer.FileSystem.SpecialDirectories.Temp & "\copert5.msi"))
        f.Close()
    End Sub

    <Fact>
    Public Sub A_download_with_another_MD5_is_refused()
        Dim f = Check("5.4.53", md5:="00000000000000000000000000000000")
        ' The second click downloads a file whose hash differs from the manifest's MD5.
        Click(f)
        Assert.Contains("Finished downloading file with some errors.", f.rich_feed.Text)
        Assert.NotEqual("Apply New Version", f.btn_check.Text)
        f.Close()
    End Sub

    ''' <summary>
    ''' An older patch or an older minor version reports up to date. A version with two parts or a
    ''' non-numeric part, or a date with three parts, is refused. In every case the button stays a
    ''' plain check.
    ''' </summary>
    <Theory>
    <InlineData("5.4.52", Nothing, "You are already using the most recent version")>
    <InlineData("5.3.60", Nothing, "You are already using the most recent version")>
    <InlineData("5.4", Nothing, "There was an error decoding xml file.")>
    <InlineData("5.4.x", Nothing, "There was an error decoding xml file.")>
    <InlineData("6.0.0", "2026.3.4", "There was an error decoding xml file.")>
    Public Sub Check_says_up_to_date_or_refuses_a_malformed_manifest(version As String, [date] As String, message As String)
        Dim f = Check(version, If([date], "2026.3.4.5.6.7"))
        Assert.Contains(message, f.rich_feed.Text)
        Assert.Equal("Check for new version", f.btn_check.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub The_error_report_holds_the_users_fields_the_system_and_the_log()
        ' Gives the report a log entry. Its angle brackets test whether the log is escaped.
        ERROR_LOGGER.LOG(New Exception("probe <fault>"), "Report test")
        Dim f As New frm_error()
        f.text_name.Text = "Ana <Tester>"
        f.text_email.Text = "ana@example.org"
        f.text_error.Text = "It failed & closed."
        ' Reads a private string property of the form by reflection.
        Dim prop = Function(name As String) CStr(GetType(frm_error).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
        Dim report = prop("report"), mail = prop("report_html")
        ' The user's fields must appear HTML-escaped, in both the view and the mail.
        For Each s In {"Ana &lt;Tester&gt;", "ana@example.org", "It failed &amp; closed.", "Operating system: ", "Program: </TD><TD>" & VARS.COPERT_VERSION_STRING}
            Assert.Contains(s, report)
            Assert.Contains(s, mail)
        Next
        ' The view shows the log; the mail carries it as its attachment instead.
        Assert.Contains("Title: Report test<Br>Primary Message: probe <fault><Br>", report)
        Assert.DoesNotContain("Report test", mail)
        ' Carriage returns are dropped, so the log's lines compare equal whether they end in CRLF
        ' or LF.
        Assert.Contains("Title: Report test" & vbLf & "Primary Message: probe <fault>" & vbLf, Text.Encoding.UTF8.GetString(ERROR_LOGGER.GET_LOG_STREAM().ToArray()).Replace(vbCr, ""))
        f.Dispose()
    End Sub
End Class
