''' <summary>
''' Closes the active year: it saves that year if one is open, clears it, and empties every year
''' dataset except PROJECT.tI_DATASET before refreshing the forms.
''' </summary>
Public Class worker_year_close
    Inherits worker_base
#Region "Constructors"
    Sub New()
        MyBase.New("Closing year", False, PROGRES_TYPE.YEAR_CLOSE, "")
    End Sub
#End Region
#Region "Backworker"
    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ProgVal += 1
        If Not (PROJECT.active_year Is Nothing) Then
            SaveCurrentYear(e, True)
        Else
            ' With no active year there is nothing to save, so progress advances three units per
            ' year table instead.
            ProgVal += 3 * PROJECT.table_count_with_year
        End If
        PROJECT.active_year = Nothing
        For Each ds As DataSet In PROJECT.datasets_with_year
            ProgVal += 1
            If ds Is PROJECT.tI_DATASET Then Continue For
            ds.Clear()
            ds.AcceptChanges()
        Next
        e.Result = True
    End Sub
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If Not (e.Error Is Nothing) Then
            ERROR_LOGGER.LOG(e.Error, "Close year")
            ErrorMessage("Error while closing year.", e.Error)
        End If

        ' Runs after errors as well, so the forms reflect whatever state the worker left.
        PROJECT.controls_funcs.refresh_data_forms()
        PROJECT.Changed()
    End Sub
#End Region
End Class
