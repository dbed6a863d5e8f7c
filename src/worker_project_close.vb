''' <summary>
''' Background worker that closes the current project. The work step only advances progress by 2
''' five times, with 50 ms pauses, and returns True. The completion handler calls PROJECT.clear()
''' after both failure and success and skips it only on cancellation; on failure it also logs and
''' shows the error.
''' </summary>
Public Class worker_project_close
    Inherits worker_base

    Public Sub New()
        MyBase.New("Closing project", False, PROGRES_TYPE.PROJECT_CLOSE)
    End Sub

    Protected Overrides Sub BackworkerDoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ProgVal += 2
        Threading.Thread.Sleep(50)
        ProgVal += 2
        Threading.Thread.Sleep(50)
        ProgVal += 2
        Threading.Thread.Sleep(50)
        ProgVal += 2
        Threading.Thread.Sleep(50)
        ProgVal += 2
        e.Result = True
    End Sub

    Protected Overrides Sub BackworkerFinished(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        '   show error/warning
        If e.Error IsNot Nothing Then
            ERROR_LOGGER.LOG(e.Error, "Close project")
            PROJECT.clear()
            ErrorMessage("Error while closing project.", e.Error)
            Return
        End If
        If e.Cancelled Then Return

        PROJECT.clear()
    End Sub
End Class
