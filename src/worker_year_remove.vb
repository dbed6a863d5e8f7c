' Removes a set of years from the project in the background: it checks the selection, removes the
' years from the database, compacts it and, on success, marks the project changed. Failed checks
' are thrown as warning exceptions, which ErrorMessage shows as warnings.
Option Explicit On

Public Class worker_year_remove
    Inherits worker_base
    Private remove_year_base As year_remove_base

    Sub New(ByVal years_to_remove_local() As Int16)
        MyBase.New("Removing years", False, PROGRES_TYPE.YEAR_REMOVE)
        remove_year_base = New year_remove_base(years_to_remove_local)
    End Sub

    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ProgVal += 1
        ' Every check throws before anything is removed: an empty list, the active year or a year
        ' missing from PROJECT.years fails the whole run.
        If remove_year_base.years_for_removal.Length = 0 Then
            Throw New worker_warning_error("Please select at least one year to remove.")
        End If

        If (PROJECT.active_year IsNot Nothing AndAlso Array.IndexOf(remove_year_base.years_for_removal, PROJECT.active_year.year_ID) >= 0) Then
            Throw New worker_warning_error("Cannot remove active year.")
        End If

        For Each year In remove_year_base.years_for_removal
            If Array.IndexOf(PROJECT.years, year) < 0 Then
                Throw New worker_warning_error("Year " + year.ToString + " does not exists in the project.")
            End If
        Next

        remove_year_base.remove_years_from_base(ProgVal)

        ProgVal += 1
        If Not DATA_BASE.shrink(PROJECT.sqlce_con, EMPTY_DB.NO) Then
            Throw New Exception("Error compacting database")
        End If

        ProgVal += 1
        e.Result = True

    End Sub

    ''' <summary>
    ''' Errors are logged and shown; neither errors nor cancels mark the project changed.
    ''' </summary>
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            ERROR_LOGGER.LOG(e.Error, "Remove year")
            ErrorMessage("Error while removing year.", e.Error)
            Return
        ElseIf e.Cancelled Then
            Return
        End If
        PROJECT.Changed()
    End Sub

End Class
