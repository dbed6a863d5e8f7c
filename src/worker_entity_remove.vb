''' <summary>
''' Background worker that deletes entities by ID from the project database and the in-memory table,
''' then removes the given years via year_remove_base. It then compacts the database. A failed
''' compaction throws, and BackworkerFinished logs and reports the error; on success without
''' cancellation it calls PROJECT.Changed.
''' </summary>
Public Class worker_entity_remove
    Inherits worker_base

    Private entities_id() As Int16
    Private remove_year_base As year_remove_base

    Public Sub New(ByVal entities_id() As Int16, ByVal years_to_remove_local() As Int16)
        MyBase.New("Removing entities", False, PROGRES_TYPE.ENTITY_REMOVE, "")
        Me.entities_id = entities_id
        remove_year_base = New year_remove_base(years_to_remove_local)
    End Sub

    Protected Overrides Sub BackworkerDoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        ' IDs are joined into an IN list, so {3, 7} gives IN(3,7). The same filter is applied to
        ' the database and the in-memory table so the two stay in step.
        DATA_BASE.exec_sql("DELETE FROM D_ENTITY WHERE ENTITY_ID IN(" + String.Join(",", entities_id) + ")", PROJECT.sqlce_con)
        DATA_TABLES.remove_rows(PROJECT.tD_Entity, "ENTITY_ID IN(" + String.Join(",", entities_id) + ")")

        ProgVal += 1
        remove_year_base.remove_years_from_base(ProgVal)

        If DATA_BASE.shrink(PROJECT.sqlce_con, EMPTY_DB.NO) = False Then
            Throw New Exception("Error compacting database")
        End If
        ProgVal += 1

        e.Result = True
    End Sub

    Protected Overrides Sub BackworkerFinished(ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        If Not e.Error Is Nothing Then
            ERROR_LOGGER.LOG(e.Error, "Remove entity")
            ErrorMessage("Error while removing entity.", e.Error)
        Else
            If e.Cancelled Then Exit Sub
            PROJECT.Changed()
        End If
    End Sub

End Class
