''' <summary>
''' Shared helpers for file-system chores: deleting and recreating folders, deleting files one by
''' one or by pattern, testing whether another handle holds a file, and building temp or parent
''' paths. file_lock and file_unlock share the single stream in VARS.file_stream and hold one file
''' open with no sharing. file_lock always releases any earlier lock first. Most methods report
''' failure through a Boolean and write the exception to ERROR_LOGGER rather than throwing.
''' </summary>
Friend NotInheritable Class FILE_FOLD
    Friend Shared Function folder_delete(ByVal dir_path As String, ByVal create_again As Boolean) As Boolean
        Try
            If My.Computer.FileSystem.DirectoryExists(dir_path) Then
                IO.Directory.Delete(dir_path, True)
            End If

            If create_again Then
                IO.Directory.CreateDirectory(dir_path)
            End If

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Delete folder error : " & dir_path)

            ' Only folder_delete also shows the message to the user; the other helpers here log
            ' silently.
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message,
                                                       VARS.MSGBOX_TITLE,
                                                       MessageBoxButtons.OK,
                                                       MessageBoxIcon.Error)
            Return False
        End Try
        Return True
    End Function

    Friend Shared Function file_delete(ByVal file_path As String) As Boolean
        Try
            If IO.File.Exists(file_path) Then
                IO.File.Delete(file_path)
            End If
            Return True
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Delete file error : " & file_path)
            Return False
        End Try
    End Function

    Friend Shared Function file_is_inuse(ByVal file_path$) As Boolean
        If IO.File.Exists(file_path) Then
            Try
                ' Opening with LockReadWrite fails if another handle already has the file open,
                ' and the Catch turns that into True; a file that does not exist counts as not in
                ' use.
                Dim fn As Short = FreeFile()
                FileOpen(fn, file_path, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                FileClose(fn)

            Catch : Return True
            End Try
        End If
        Return False
    End Function

    Friend Shared Function file_unlock() As Boolean
        Try
            If VARS.file_stream IsNot Nothing Then
                If VARS.file_stream.SafeFileHandle.IsClosed = False And VARS.file_stream.SafeFileHandle.IsInvalid = False Then
                    VARS.file_stream.Close()
                End If
            End If
            Return True
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "File unlock error")
            Return False
        Finally
            ' Runs in Finally, so the shared reference is cleared even when Close throws, and the
            ' next file_lock starts from no stream.
            VARS.file_stream = Nothing
            Application.DoEvents()
            Application.DoEvents()
            Application.DoEvents()
        End Try
    End Function

    Friend Shared Function file_lock(ByVal file_path$) As Boolean
        Try
            file_unlock()
            ' OpenOrCreate with FileShare.None creates the file if it is absent and holds it
            ' exclusively until file_unlock.
            VARS.file_stream = IO.File.Open(file_path, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.None)
            Return True
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "File lock error")
            VARS.file_stream = Nothing
            Return False
        End Try
    End Function

    Friend Shared Function folder_delete_ext(ByVal dir_path$, ByVal ext$) As Boolean
        Try
            If IO.Directory.Exists(dir_path) Then
                For Each file_path$ In IO.Directory.GetFiles(dir_path, ext)
                    ' Turns a failed deletion into an exception, so the loop stops and the call
                    ' returns False.
                    If Not file_delete(file_path) Then Throw New Exception("")
                Next

                For Each folder_path$ In IO.Directory.GetDirectories(dir_path)
                    ' Results from subfolders are not checked, so a failure deeper in the tree is
                    ' logged there while this call can still return True.
                    folder_delete_ext(folder_path, ext)
                Next
            End If
        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Folder extension delete error : " & dir_path)
            Return False
        End Try
        Return True
    End Function

    Friend Shared Function create_path_of_file(ByVal file_path$, Optional ByVal create As Boolean = False) As String
        Dim res$ = IO.Path.GetDirectoryName(file_path)
        If create AndAlso Not IO.Directory.Exists(res) Then
            IO.Directory.CreateDirectory(res)
        End If
        Return res
    End Function

    Friend Shared Function get_rand_filename(ByVal extension$) As String
        Dim nf_name = Guid.NewGuid().ToString()

        ' Accepts the extension with or without a leading dot: "txt" and ".txt" both give
        ' <temp>\<guid>.txt. An empty extension makes Substring throw.
        If extension.Substring(0, 1) = "." Then
            Return My.Computer.FileSystem.SpecialDirectories.Temp & "\" & nf_name & extension
        Else
            Return My.Computer.FileSystem.SpecialDirectories.Temp & "\" & nf_name & "." & extension
        End If
    End Function

    Friend Shared Function get_file_size(ByVal sPath As String) As Long
        Dim oFileInfo As System.IO.FileInfo = New System.IO.FileInfo(sPath)

        If (oFileInfo.Exists) Then
            ' A missing file gives 0, the same as an empty file.
            Return oFileInfo.Length
        Else

            Return 0
        End If
    End Function

    Friend Shared Function is_copert_filename(ByVal file_path As String) As Boolean
        Dim ext As String = System.IO.Path.GetExtension(file_path)
        Dim file_name As String = System.IO.Path.GetFileNameWithoutExtension(file_path)
        Dim dir_path As String = System.IO.Path.GetDirectoryName(file_path)

        ' Requires a non-empty extension, name and directory part, and compares the extension with
        ' VARS.file_extension ignoring case. So "C:\data\run.COP" passes, while a bare "run.cop"
        ' fails for lack of a directory.
        Return ext <> "" And file_name <> "" And dir_path <> "" And ext.ToLower() = "." & VARS.file_extension.ToLower
    End Function
End Class
