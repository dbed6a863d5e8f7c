''' <summary>
''' Appends exception reports to a text log in the user's application-data folder, and reads the log
''' back either as one string with HTML line breaks or as an in-memory byte stream. Every entry
''' point except GET_LOG_STREAM first calls shorten_log, which drops the oldest lines to keep the
''' file bounded. Failures are swallowed: LOG and shorten_log resume past errors, and the readers
''' return an empty result.
''' </summary>
Friend Module ERROR_LOGGER

    ''' <summary>
    ''' Fixed when the module loads. The folder is never created here, so if it is missing the open
    ''' fails and, under Resume Next, no entry is written.
    ''' </summary>
    Private error_path$ = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\COPERT\errlog.txt"


    Friend Sub LOG(ByVal ex As Exception, ByVal title As String)
        shorten_log()
        On Error Resume Next


        Dim fs As New IO.FileStream(error_path, IO.FileMode.Append, IO.FileAccess.Write)
        Dim writer As New IO.StreamWriter(fs)


        writer.Write("Title: " & title + vbNewLine)
        If ex IsNot Nothing Then
            If ex.Message IsNot Nothing Then
                writer.Write("Primary Message: " & ex.Message + vbNewLine)
            End If
            If ex.StackTrace IsNot Nothing Then
                writer.Write("Primary StackTrace: " & ex.StackTrace + vbNewLine)
            End If

            If ex.InnerException IsNot Nothing Then
                If ex.InnerException.Message IsNot Nothing Then
                    writer.Write("Secondary Message: " & ex.InnerException.Message + vbNewLine)
                End If
                If ex.InnerException.StackTrace IsNot Nothing Then
                    writer.Write("Secondary StackTrace: " & ex.InnerException.StackTrace + vbNewLine)
                End If
            End If
        End If

        writer.Write("Date/Time: " & DateTime.Now.ToString("dd/MM/yyyy, HH:mm:ss") + vbNewLine)
        writer.Write("===========================================================================================" + vbNewLine)

        writer.Close()
        fs.Close()
    End Sub

    Friend Function GET_LOG() As String
        Try
            shorten_log()
            Dim str_abc As String
            Dim reader As New IO.StreamReader(error_path)
            Dim text As String, temp_text$ = ""
            Do
                text = reader.ReadLine()
                ' The loop appends once more after ReadLine returns Nothing, so the result ends
                ' with an extra <Br> after the last line.
                temp_text &= text & "<Br>"
            Loop Until text Is Nothing
            reader.Close()

            str_abc = temp_text
            Return str_abc
        Catch : Return ""
        End Try
    End Function

    Friend Function GET_LOG_STREAM() As IO.MemoryStream
        Try
            Return New IO.MemoryStream(IO.File.ReadAllBytes(error_path))
        Catch : Return New IO.MemoryStream
        End Try
    End Function


    Private Sub shorten_log()
        On Error Resume Next
        If IO.File.Exists(error_path) Then
            Dim allLines() = IO.File.ReadAllLines(error_path)

            ' With 1500 lines, Skip(501) keeps the last 999, so the trimmed file holds fewer than
            ' 1000 lines.
            If allLines.Length > 1000 Then
                IO.File.WriteAllLines(error_path, allLines.Skip(allLines.Length - 999).ToArray)
            End If
        End If
    End Sub

End Module
