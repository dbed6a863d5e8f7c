''' <summary>
''' Processes each file in the desktop AutoRun folder in turn: it opens the file as an autorun
''' project, with the fuel-balance flag set by the button that was clicked, waits for backworker to
''' finish, then closes the project before the next file.
''' </summary>
Public Class AutoRun

#Region "Events"
    Private Sub AutoRunNoFuel_Click(sender As Object, e As EventArgs) Handles AutoRunNoFuel.Click
        run(False)
    End Sub
    Private Sub AutoRunFuel_Click(sender As Object, e As EventArgs) Handles AutoRunFuel.Click
        run(True)
    End Sub
    Private Sub run(fuel_balance As Boolean)
        Dim files As String() = IO.Directory.GetFiles(My.Computer.FileSystem.SpecialDirectories.Desktop & "\AutoRun")
        For Each file As String In files
            Dim wrk_project_opn As New worker_project_open(file)
            wrk_project_opn.setAutorun(True)
            wrk_project_opn.setAutorunFuelBalance(fuel_balance)
            wrk_project_opn.Init()
            Try
                ' Keeps the UI pumping messages until the worker stops; any error is shown with
                ' the file name, and the loop still moves on to the next file.
                Do While (backworker IsNot Nothing) AndAlso (backworker.IsBusy)
                    Application.DoEvents()
                Loop
            Catch ex As Exception
                MsgBox(file & vbCrLf & ex.Message)
            End Try
            PROJECT.close()
        Next
        MsgBox("Telos Petrooooooooooo")
    End Sub
#End Region

End Class
