' Checks in the background whether a newer release is published, then shows or hides the main
' form's new-version label. check starts a BackgroundWorker whose DoWork probes the remote file,
' downloads it to the temp folder, reads the first line as a major.minor.revision version and the
' second as a dot-separated date. Its Boolean result comes from
' PROJECT.scenario_funcs.IsOlderVersion. RunWorkerCompleted then sets the label's visibility. Each
' failure path logs through ERROR_LOGGER or exits early and leaves the result False, so the label
' is hidden.
Imports System.Net

Public Class UPDATER
    Private backworker_check As System.ComponentModel.BackgroundWorker
    Private xml_path_remote As String
    Private xml_path_local As String

    Public Sub New()
        xml_path_remote = "https://updates.example/copert_developing_do_not_delete_this_folder/copert5.html"
        ' Fixed temp file name, replaced on each check.
        xml_path_local = My.Computer.FileSystem.SpecialDirectories.Temp & "\copert5.html"

        backworker_check = New System.ComponentModel.BackgroundWorker
        backworker_check.WorkerSupportsCancellation = True
        backworker_check.WorkerReportsProgress = True
        AddHandler backworker_check.DoWork, AddressOf backworker_check_DoWork
        AddHandler backworker_check.RunWorkerCompleted, AddressOf backworker_check_RunWorkerCompleted
    End Sub

    Public Sub check()
        ' RunWorkerAsync throws while the worker is still busy, so check must not be called again
        ' before the previous run completes.
        backworker_check.RunWorkerAsync()
    End Sub

    Private Sub backworker_check_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Only a Boolean True shows the label; every failure path in DoWork leaves False.
        If TypeOf e.Result Is Boolean AndAlso e.Result Then
            COPERT.MAIN_FORM.frm_main_obj.label_new_version.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        Else
            COPERT.MAIN_FORM.frm_main_obj.label_new_version.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If
    End Sub

    Private Sub backworker_check_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Default so that every early exit reports no new version.
        e.Result = False
        If Not My.Computer.Network.IsAvailable Then Exit Sub

        Try
            Dim uri As New System.Uri(xml_path_remote)
            ' Sets TLS 1.2 for the whole process before the request is made.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(uri)
            req.Timeout = 6000
            ' The response only confirms that the file is reachable within the 6-second timeout;
            ' the old local copy is deleted only after that.
            Dim resp As System.Net.WebResponse = req.GetResponse
            resp.Close()
            ' Any previous download must be removed first; a False return aborts through the catch
            ' below.
            If Not FILE_FOLD.file_delete(xml_path_local) Then Throw New Exception("Cannot delete temporary XML file.")
            My.Computer.Network.DownloadFile(uri.AbsoluteUri, xml_path_local)

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Auto update XML Download File Error")
            Exit Sub
        End Try

        Try
            Using src_file As New System.IO.StreamReader(xml_path_local)
            Dim text As String = ""
            Dim description As String = ""
            Dim a As String()
            Dim i As Integer
            Dim major_v, minor_v, revision_v As Integer
            Dim date_xml As Date

            i = 0
            While src_file.Peek >= 0
                i += 1
                text = src_file.ReadLine
                Select Case i
                    Case 1
                        'CODE VERSION
                        a = text.Split(".")
                        ' Example: "5.2.1" splits into three parts, parsed as 5, 2 and 1.
                        If a.Count <> 3 Then Throw New Exception("Error in reading XML file version.")
                        If Not (Integer.TryParse(a(0), major_v) And Integer.TryParse(a(1), minor_v) And Integer.TryParse(a(2), revision_v)) Then If a.Count = 3 Then Throw New Exception("Error in decoding XML file version.")
                    Case 2
                        'CODE DATE
                        a = text.Split(".")
                        If a.Count <> 6 Then Throw New Exception("Error in reading XML date version.")
                        ' Parts are year, month, day, hour, minute and second, converted from
                        ' strings by Visual Basic's implicit conversion; a bad part throws into
                        ' the catch below.
                        date_xml = New Date(a(0), a(1), a(2), a(3), a(4), a(5))
                    Case 3

                    Case 4

                    Case Else
                        'Description of this release
                        description &= text
                End Select
            End While
            src_file.Close()
            ' The version parts are rejoined with dots and compared with the running version.
            e.Result = PROJECT.scenario_funcs.IsOlderVersion(major_v & "." & minor_v & "." & revision_v)
            End Using

        Catch ex As Exception
            e.Result = False
            ERROR_LOGGER.LOG(ex, "Auto update XML Decode File Error")
        End Try


    End Sub

End Class
