''' <summary>
''' Sets the NO_EVAP flag of the active year, both in E_INPUT_YEARS in the database and in the
''' matching in-memory row.
''' </summary>
Public Class worker_year_change_flags
    Inherits worker_base
#Region "Variables"
    Private no_evap As Boolean
#End Region
#Region "Constructors"
    Sub New(ByVal no_evap As Boolean)
        MyBase.New("Changing year", False, PROGRES_TYPE.YEAR_CHANGE_FLAGS, "")
        Me.no_evap = no_evap
    End Sub
#End Region
#Region "Backworker"
    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim sql_str As String
        Dim _dr_year As DataRow

        ProgVal += 1

        If (PROJECT.active_year Is Nothing) Then Throw New worker_warning_error("Please select a valid year.")

        ' The Boolean is stored as 1 or 0, and only the active year's row is updated.
        sql_str = "UPDATE E_INPUT_YEARS SET NO_EVAP = " & If(no_evap, 1, 0).ToString
        sql_str &= " WHERE YEAR " & " = " & PROJECT.active_year.year_ID
        exec_sql(sql_str, PROJECT.sqlce_con)

        ' The in-memory row gets the same value and AcceptChanges, so it matches the database and
        ' is not left as a pending edit.
        _dr_year = PROJECT.tE_INPUT_YEARS.Rows.Find(PROJECT.active_year.year_ID)
        _dr_year("NO_EVAP") = no_evap
        _dr_year.AcceptChanges()

        e.Result = True
    End Sub
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If Not (e.Error Is Nothing) Then
            ERROR_LOGGER.LOG(e.Error, "Change year")
            ErrorMessage("Error while changing year.", e.Error)
        Else
            If e.Cancelled Then
                Return
            End If

            PROJECT.Changed()
        End If
    End Sub
#End Region
End Class
