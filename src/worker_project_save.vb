''' <summary>
''' Saves the project by writing the in-memory tables back into the working database, compacting it
''' and zipping it into a temporary archive; BackworkerFinished then replaces the target file with
''' that archive. DoWork releases the lock on the open file, and BackworkerFinished re-locks it and
''' restores the previous dates whenever the replace does not succeed. The connection is closed for
''' zipping and reopened afterwards, with constraints dropped again unless the project is about to
''' close.
''' </summary>
Public Class worker_project_save
    Inherits worker_base
#Region "Variables"
    Private file_path As String
    Private file_path_temp As String
    Private after_save_action As AFTER_SAVE
    ''' <summary>
    ''' START is the working database size taken at construction, before compacting; CURRENT is
    ''' measured after compacting, just before zipping.
    ''' </summary>
    Private zip_bytes_total_START As Long
    Private zip_bytes_total_CURRENT As Long
    Private zip_progress As Integer

    Private prev_date_edited As DateTime
    Private prev_date_saved As DateTime
    Private lock_released As Boolean
#End Region
#Region "Constructors"
    Sub New(ByVal file_path_local As String, ByVal after_action As AFTER_SAVE)
        MyBase.New("Saving file", True, PROGRES_TYPE.PROJECT_SAVE, WOKING_PATH & "\copuser.saf")
        file_path = file_path_local
        after_save_action = after_action
        ' The dates before this save are kept so a failed save can put them back.
        prev_date_edited = PROJECT.properties.DateEdited
        prev_date_saved = PROJECT.properties.DateSaved
        zip_bytes_total_START = FILE_FOLD.get_file_size(WOKING_PATH & "\copuser.saf")
    End Sub
#End Region
#Region "Backworker"
    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ProgVal += 1
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        If String.IsNullOrEmpty(file_path) Then file_path = PROJECT.save_path
        If System.IO.Path.GetFileName(file_path) = "." & file_extension Then Throw New worker_warning_error("Please select a proper filename.")
        If Not is_copert_filename(file_path) Then Throw New worker_warning_error("Please select a proper COPERT filename.")

        ' The project's own lock is released first so file_is_inuse does not report the file as
        ' held by this program; lock_released tells BackworkerFinished to take it back on failure.
        file_unlock()
        lock_released = True
        If file_is_inuse(file_path) Then Throw New worker_warning_error("Selected file is already in use by another program.")

        'save current year
        If Not (PROJECT.active_year Is Nothing) Then
            SaveCurrentYear(e, True)
        Else
            ' With no active year there is nothing to save, so progress advances three units per
            ' year table instead.
            ProgVal += 3 * PROJECT.table_count_with_year
            If backworker.CancellationPending Then
                e.Cancel = True
                Return
            End If
        End If
        PROJECT.tD_YEAR.AcceptChanges()

        'delete emissions table
        exec_sql("DELETE FROM " & PROJECT.tI_EMISSIONS.TableName, PROJECT.sqlce_con)
        bulk_save_table(PROJECT.sqlce_con, PROJECT.tI_EMISSIONS, "")
        ProgVal += 1

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        'save global tables
        PROJECT.tD_YEAR.AcceptChanges()
        exec_sql("DELETE FROM " & PROJECT.tD_YEAR.TableName, PROJECT.sqlce_con)
        bulk_save_table(PROJECT.sqlce_con, PROJECT.tD_YEAR, "")
        ProgVal += 1

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        'save project info table
        PROJECT.tD_Entity.AcceptChanges()
        exec_sql("DELETE FROM " & PROJECT.tD_Entity.TableName, PROJECT.sqlce_con)
        bulk_save_table(PROJECT.sqlce_con, PROJECT.tD_Entity, "")

        ' The previous dates are captured again just before the new timestamps are set, so a
        ' restore returns the values held before this run.
        prev_date_edited = PROJECT.properties.DateEdited
        prev_date_saved = PROJECT.properties.DateSaved

        PROJECT.properties.DateEdited = Now
        PROJECT.properties.DateSaved = PROJECT.properties.DateEdited

        PROJECT.tD_PROJECT.AcceptChanges()
        exec_sql("DELETE FROM " & PROJECT.tD_PROJECT.TableName, PROJECT.sqlce_con)
        bulk_save_table(PROJECT.sqlce_con, PROJECT.tD_PROJECT, "")
        ProgVal += 1

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        ' Constraints dropped while the project was open are restored before compacting, so the
        ' stored file carries them.
        add_contraints(PROJECT.sqlce_con, PROJECT.constraint_table)

        If Not shrink(PROJECT.sqlce_con, EMPTY_DB.NO) Then Throw New System.Exception("Error compacting database")
        ProgVal += 1

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        zip_bytes_total_CURRENT = FILE_FOLD.get_file_size(WOKING_PATH & "\copuser.saf")
        ' The connection is closed so the database file can be read into the archive.
        close_connection(PROJECT.sqlce_con)

        Dim zip_done As Boolean = False
        Try
            Using zip As Ionic.Zip.ZipFile = New Ionic.Zip.ZipFile
                ' No compression, no parallel deflate and no Zip64 are used; the random temp name
                ' keeps the existing project file intact until BackworkerFinished replaces it.
                zip.CompressionLevel = Ionic.Zlib.CompressionLevel.None
                zip.ParallelDeflateThreshold = -1
                zip.UseZip64WhenSaving = Ionic.Zip.Zip64Option.Never
                zip.ZipErrorAction = Ionic.Zip.ZipErrorAction.InvokeErrorEvent
                zip.AddFile(WOKING_PATH & "\copuser.saf", "/")
                AddHandler zip.SaveProgress, AddressOf progress_progress
                file_path_temp = get_rand_filename(file_extension)
                zip.Save(file_path_temp)

                If backworker.CancellationPending Then
                    e.Cancel = True
                    Return
                End If
            End Using
            zip_done = True
        Finally
            ' zip_done stays False on an exception or on the cancel Return inside the Using block;
            ' both paths reopen the connection and drop constraints again so the open project
            ' returns to its working state.
            If Not zip_done Then
                open_connection(PROJECT.sqlce_con, WOKING_PATH + "\copuser.saf", "<database-password>")
                PROJECT.constraint_table = drop_contraints(PROJECT.sqlce_con)
            End If
        End Try


        ' Reached only after the archive was written, so this is the single reopen on that path.
        open_connection(PROJECT.sqlce_con, WOKING_PATH + "\copuser.saf", "<database-password>")
        ProgVal += 1

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        ' Constraints are dropped again only when the project stays open; closing the app or the
        ' project leaves them in place.
        If after_save_action = AFTER_SAVE.NONE Then
            PROJECT.constraint_table = drop_contraints(PROJECT.sqlce_con)
        End If
        ProgVal += 1

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        e.Result = True
    End Sub
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim save_ok As Boolean = False
        Dim keep_temp As Boolean = False
        If Not (e.Error Is Nothing) Then
            ERROR_LOGGER.LOG(e.Error, "Save file")
            ErrorMessage("Error while saving project.", e.Error)
        ElseIf e.Cancelled Then
            'nothing to do
        ElseIf Not file_delete(file_path) Then
            ' Reached when the existing target could not be deleted; the copy is not attempted.
            ERROR_LOGGER.LOG(New Exception, "Save file delete")
            ErrorMessage("Error while saving project file.", Nothing)
        Else
            Try
                System.IO.File.Copy(file_path_temp, file_path)
                save_ok = True
            Catch ex As Exception
                keep_temp = True
                ERROR_LOGGER.LOG(ex, "Save file copy")
                ErrorMessage("Error while saving project file. The saved project is kept in " & file_path_temp, ex)
            End Try
        End If
        If save_ok Then
            PROJECT.save_path = file_path
            last_path = file_path
            SETTINGS.add_mru_item(file_path)
            If after_save_action = AFTER_SAVE.CLOSE_APP Then
                end_app()
            ElseIf after_save_action = AFTER_SAVE.CLOSE_PROJECT Then
                PROJECT.clear()
            ElseIf after_save_action = AFTER_SAVE.NONE Then
                file_lock(file_path)
            End If
        End If

        ' The temp archive is removed unless it holds the only copy of the project.
        If Not keep_temp Then file_delete(file_path_temp)

        If Not save_ok Then
            PROJECT.properties.DateEdited = prev_date_edited
            PROJECT.properties.DateSaved = prev_date_saved
            ' The lock released in DoWork is put back on the previous file, provided it still
            ' exists.
            If lock_released AndAlso System.IO.File.Exists(PROJECT.save_path) Then file_lock(PROJECT.save_path)
        End If
    End Sub
    Private Sub progress_progress(sender As Object, e As Ionic.Zip.SaveProgressEventArgs)
        If backworker.CancellationPending Then
            e.Cancel = True
            Return
        End If
        If e.EventType = Ionic.Zip.ZipProgressEventType.Saving_EntryBytesRead Then
            If e.BytesTransferred > 0 Then
                ProgVal -= zip_progress
                ' Bytes read from the compacted file are scaled to the size measured at
                ' construction. Example: START 5000000, CURRENT 2000000 and 1000000 bytes read
                ' give 1000000/2000000*5000000/10000 = 250, reaching 500 at the end.
                zip_progress = Math.Ceiling(e.BytesTransferred / zip_bytes_total_CURRENT * zip_bytes_total_START / 10000)
                ProgVal += zip_progress
                backworker.ReportProgress(0)
            End If
        End If
    End Sub
#End Region
End Class
