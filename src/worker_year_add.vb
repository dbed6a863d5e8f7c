' Adds new years to the open project, or with is_copying overwrites years it already has, on a
' background worker. year_add_base turns the labels and actual values into year IDs, which are
' checked against PROJECT.years together with the optional source year. With a source year, each
' year-keyed table is rewritten in the database: target-year rows are deleted, and source rows are
' duplicated once per target year and bulk saved. For tI_DATASET they are also merged in memory,
' and D_YEAR is rebuilt the same way. Without a source, add_years_to_base does the work; the
' database is then shrunk, and a failure or cancel removes the years again.
Imports System.ComponentModel
Imports System.Data.SqlServerCe

Public Class worker_year_add
    Inherits worker_base

    ''' <summary>
    ''' Set from yearsAdded before any check, so BackworkerFinished can remove these IDs after a
    ''' failure or cancel.
    ''' </summary>
    Private years_ID_to_add() As Short
    Private years_labels_to_add() As String
    Private years_actual_to_add() As Short
    Private year_ID_copy_from As Short
    Private is_copying As Boolean

    Private base_year_add As year_add_base

    ''' <summary>
    ''' A year_ID_copy_from of -1 means no source year; the new years are then only added to the
    ''' base.
    ''' </summary>
    Public Sub New(ByVal years_labels_to_add() As String, ByVal years_actual_to_add() As Short, ByVal year_ID_copy_from As Short, Optional is_copying As Boolean = False)
        MyBase.New("Adding years", True, PROGRES_TYPE.YEAR_ADD, "")
        Me.years_labels_to_add = years_labels_to_add
        Me.years_actual_to_add = years_actual_to_add
        Me.year_ID_copy_from = year_ID_copy_from
        Me.is_copying = is_copying
    End Sub


    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)

        base_year_add = New year_add_base(years_labels_to_add, years_actual_to_add, is_copying)
        years_ID_to_add = base_year_add.yearsAdded

        ' When adding, every ID must be new. When copying, every ID must already exist, because
        ' its data is overwritten.
        If Not is_copying Then
            For Each y In base_year_add.yearsAdded
                If Array.IndexOf(PROJECT.years, y) >= 0 Then
                    Throw New worker_warning_error(PROJECT.properties.EntityLabel & " " & y & " is already exists in the project.")
                End If
            Next
        ElseIf is_copying Then
            For Each y In base_year_add.yearsAdded
                If Array.IndexOf(PROJECT.years, y) < 0 Then
                    Throw New worker_warning_error(PROJECT.properties.EntityLabel & " " & y & " does not exists in the project.")
                End If
            Next
        End If

        If year_ID_copy_from > -1 Then
            If Array.IndexOf(PROJECT.years, year_ID_copy_from) < 0 Then
                Throw New worker_warning_error(PROJECT.properties.EntityLabel & " " & year_ID_copy_from & " does not exists in the project.")
            End If
        End If

        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        If year_ID_copy_from > -1 Then

            ' When the source is the active year, SaveCurrentYear runs before the source rows are
            ' read. Otherwise progress advances by 3 per year-keyed table in its place.
            If PROJECT.active_year IsNot Nothing AndAlso year_ID_copy_from = PROJECT.active_year.year_ID Then
                SaveCurrentYear(e, True)
            Else
                ProgVal += 3 * PROJECT.table_count_with_year
                If VARS.backworker.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            Dim t, t_cpy, t_cpy_sel As DataTable
            Dim r As DataRow
            For Each ds As DataSet In PROJECT.datasets_with_year
                For Each t In ds.Tables
                    ' Tables with a space in the name count as temporary and are skipped, as is
                    ' the CO2 correction table.
                    If t.TableName.IndexOf(" ") = -1 AndAlso Not t.TableName.Equals(PROJECT.tE_INPUT_CO2_CORRECTION.TableName) Then 'So not temporary table

                        ' Deleting the target-year rows first keeps a copy over existing years
                        ' from duplicating rows. For targets 2021 and 2022 the filter reads YEAR
                        ' IN(2021,2022).
                        DATA_BASE.exec_sql("DELETE FROM " & t.TableName & " WHERE YEAR IN(" & String.Join(",", base_year_add.yearsAdded) & ")", PROJECT.sqlce_con)

                        t_cpy = DATA_BASE.get_datatable("SELECT " & t.TableName & ".* FROM " & t.TableName & " WHERE YEAR = " & year_ID_copy_from, PROJECT.sqlce_con, t.TableName, Nothing, False)
                        ' t_cpy_sel starts as an empty clone of the source table's schema and
                        ' receives only the rewritten rows.
                        t_cpy_sel = t_cpy.Clone()

                        ' For tI_DATASET the in-memory table's source-year rows replace the
                        ' database read. With none, an empty clone means nothing is copied.
                        If ds Is PROJECT.tI_DATASET Then
                            If t.Compute("COUNT([YEAR])", "YEAR = " & year_ID_copy_from) > 0 Then
                                t_cpy = t.Select("YEAR = " & year_ID_copy_from).CopyToDataTable()
                            Else
                                t_cpy = t.Clone()
                            End If
                        End If

                        ' Each source row is imported once per target year, changing YEAR before
                        ' each import. With 5 source rows and 2 targets, this gives 10 rows. For
                        ' tI_DATASET the rows changed belong to the CopyToDataTable copy, not to
                        ' the in-memory table.
                        t_cpy_sel.PrimaryKey = {}
                        For Each r In t_cpy.Rows
                            For Each y As Short In base_year_add.yearsAdded
                                r("YEAR") = y
                                t_cpy_sel.ImportRow(r)
                            Next
                        Next

                        ProgVal += 1
                        If VARS.backworker.CancellationPending Then
                            e.Cancel = True
                            Exit Sub
                        End If

                        t_cpy_sel.AcceptChanges()
                        DATA_BASE.bulk_save_table(PROJECT.sqlce_con, t_cpy_sel, "")
                        If ds Is PROJECT.tI_DATASET Then
                            'Doing that for the input emissions
                            For Each r In PROJECT.tI_EMISSIONS.Rows
                                Dim rz = t_cpy_sel.Select("YEAR = " & r.Item("YEAR") &
                                                    " AND EMISSION_ID = " & r.Item("EMISSION_ID") &
                                                    " AND CATEGORY_ID = " & r.Item("CATEGORY_ID") &
                                                    "  AND FUEL_LABEL_ID = " & r.Item("FUEL_LABEL_ID") &
                                                    " AND SEGMENT_ID = " & r.Item("SEGMENT_ID") &
                                                    " AND POLLUTANT_ID = " & r.Item("POLLUTANT_ID"))
                                If rz IsNot Nothing AndAlso rz.Length > 0 Then
                                    r.Delete()
                                End If
                            Next
                            PROJECT.tI_EMISSIONS.AcceptChanges()

                            DATA_TABLES.merge_rows(ds.Tables(t.TableName), t_cpy_sel.Select())
                            ds.Tables(t.TableName).AcceptChanges()
                        End If

                        ProgVal += 1
                        If VARS.backworker.CancellationPending Then
                            e.Cancel = True
                            Exit Sub
                        End If
                    Else
                        ProgVal += 3 'Skip this
                        If VARS.backworker.CancellationPending Then
                            e.Cancel = True
                            Exit Sub
                        End If

                    End If  'So not temporary table
                Next

            Next

            'Now save the year table and add to the base table
            PROJECT.tD_YEAR.AcceptChanges()
            ' Takes the D_YEAR rows for the source and the targets, for example YEAR
            ' IN(2020,2021,2022), and lets base_year_add.copy work on them. It then drops the
            ' source row, so only target rows are deleted and saved.
            t_cpy = DATA_TABLES.datatable_copy_datatable(PROJECT.tD_YEAR, "YEAR IN(" & year_ID_copy_from & "," & String.Join(",", base_year_add.yearsAdded) & ")", "") 'Only the selected and the ones to be added
            base_year_add.copy(t_cpy)
            DATA_TABLES.remove_rows(t_cpy, "YEAR = " & year_ID_copy_from)
            t_cpy.AcceptChanges()
            DATA_BASE.exec_sql("DELETE FROM D_YEAR WHERE YEAR IN(" & String.Join(",", base_year_add.yearsAdded) & ")", PROJECT.sqlce_con)
            DATA_BASE.bulk_save_table(PROJECT.sqlce_con, t_cpy, "")

            ' The in-memory D_YEAR gains rows only when adding, since copied years are already
            ' there.
            If Not is_copying Then DATA_TABLES.merge_rows(PROJECT.tD_DATASET.Tables(PROJECT.tD_YEAR.TableName), t_cpy.Select()) 'The new years
            PROJECT.tD_DATASET.Tables(PROJECT.tD_YEAR.TableName).AcceptChanges()

            ProgVal += 1
            If VARS.backworker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

        Else

            ' Both increments stand in for the per-table progress of the copy branch.
            ProgVal += 3 * PROJECT.table_count_with_year

            ProgVal += 3 * PROJECT.table_count_with_year

            base_year_add.add_years_to_base()

            ProgVal += 1
            If VARS.backworker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

        End If

        ' A failed shrink raises a plain Exception rather than a worker_warning_error, so the
        ' finished handler removes the years.
        If Not DATA_BASE.shrink(PROJECT.sqlce_con, EMPTY_DB.NO) Then Throw New Exception("Error compacting database")

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        e.Result = True 'Success

    End Sub

    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            ERROR_LOGGER.LOG(e.Error, "Add year")
            ' Warning errors come from the checks, which run before any write, so the years are
            ' removed only for other errors. After a cancel they are always removed.
            If Not TypeOf e.Error Is worker_warning_error Then PROJECT.year_funcs.Remove(years_ID_to_add, False)
            ErrorMessage("Error while adding year.", e.Error)
        ElseIf e.Cancelled Then
            PROJECT.year_funcs.Remove(years_ID_to_add, False)
        Else
            PROJECT.Changed()
        End If
    End Sub

End Class
