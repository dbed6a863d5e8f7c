''' <summary>
''' Background worker that adds entities by name to the project's in-memory entity table. When the
''' project already had entities, it also extends year data through year_add_base. BackworkerDoWork
''' skips names already present and gives each new row the next ID after the current maximum. It
''' accepts each row so it does not appear as a pending insert. BackworkerFinished logs and reports
''' any error, otherwise it calls PROJECT.Changed.
''' </summary>
Public Class worker_entity_add
    Inherits worker_base


    Private records As List(Of Entity)
    Private years_actual_to_add() As Int16
    Private has_already_entities As Boolean

    Private base_year_add As year_add_base

    Public Sub New( _
                   ByVal records As List(Of Entity), _
                   ByVal has_already_entities As Boolean, _
                   Optional ByVal years_actual_to_add() As Int16 = Nothing _
                   )
        MyBase.New("Adding entities", False, PROGRES_TYPE.ENTITY_ADD, "")
        Me.records = records
        Me.has_already_entities = has_already_entities
        Me.years_actual_to_add = years_actual_to_add
    End Sub

    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        If records.Count > 0 Then

            'Check if entities already exists
            For Each record As Entity In records
                ' Names are matched exactly through a DataTable filter. Single quotes are doubled
                ' so a name containing an apostrophe does not break the expression.
                Dim check_exists As DataRow() = PROJECT.tD_Entity.Select("ENTITY_NAME = '" + Replace(record.EntityName, "'", "''") + "'")
                If (Not check_exists Is Nothing) AndAlso check_exists.Count > 0 Then
                    Continue For
                End If

                'Calculate ID
                Dim ID_temp As Integer
                Dim new_row As DataRow = PROJECT.tD_Entity.NewRow
                ' MAX plus one keeps IDs unique despite gaps: with IDs 1, 2 and 5 the next is 6.
                ' Each row is added before the next record, so later records in the same batch see
                ' it.
                If PROJECT.tD_Entity.Rows.Count > 0 Then
                    ID_temp = PROJECT.tD_Entity.Compute("MAX(ENTITY_ID)", "") + 1
                Else
                    ID_temp = 1
                End If

                'Get next free ID
                new_row.Item("ENTITY_ID") = ID_temp 'ACTUAL ID

                new_row.Item("ENTITY_NAME") = record.EntityName
                'Add entity to table
                PROJECT.tD_Entity.Rows.Add(new_row)
                ' AcceptChanges marks the row Unchanged, so change tracking will not list it as an
                ' Added row.
                new_row.AcceptChanges()
            Next

            ' Runs only for a project that already had entities; years_actual_to_add may be
            ' Nothing when the caller omitted it.
            If has_already_entities Then
                'Create a virtual active year 
                'Just to get the years
                base_year_add = New year_add_base(Nothing, years_actual_to_add, False)
                base_year_add.add_years_to_base()
            End If


        End If

        ProgVal += 1

        e.Result = True
    End Sub

    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If Not e.Error Is Nothing Then
            ERROR_LOGGER.LOG(e.Error, "Add Entity")

            ErrorMessage("Error while adding entity.", e.Error)
        Else
            PROJECT.Changed()
        End If

    End Sub

End Class
