' Exports a filtered and ordered copy of a baseline table to an xlsx, xls or csv file on a
' background worker. BackworkerDoWork checks the target path and saves the active year. It narrows
' base_table with the initial, vehicle and bifuel filters and replaces base_table with that copy,
' then calls table_used to build the table to export. table_used sorts the rows, adds header
' columns, turns IDs into looked-up names or values, fills values from proj_table and swaps the
' looked-up columns into place. The exporter writes to a random temporary file, which is then
' copied over the target; BackworkerFinished deletes the temporary file and, on success, remembers
' the path.
Imports System.IO

Public Class worker_table_export
    Inherits worker_base_imp_exp

    ''' <summary>
    ''' Read by table_used only when year_export is False: among ID, primary, vehicle and value
    ''' columns, only those named here are kept in a non-year export.
    ''' </summary>
    Public export_cols() As String
    ''' <summary>
    ''' Uses the message "Exporting", allows cancelling and reports progress as an EXPORT_TABLE job.
    ''' </summary>
    Sub New()
        MyBase.New("Exporting", True, PROGRES_TYPE.EXPORT_TABLE)

    End Sub

    ''' <summary>
    ''' Passes a custom message, cancel flag, progress type and optional progress path straight to
    ''' the base worker.
    ''' </summary>
    Sub New(msg As String, cancel As Boolean, PROG_TYPE As PROGRES_TYPE, Optional progress_path As String = "")

        MyBase.New(msg, cancel, PROG_TYPE, progress_path)
    End Sub

    Protected Overrides Sub BackworkerDoWork(sender As System.Object, 
                                   e As System.ComponentModel.DoWorkEventArgs)

        Dim dt_tosave_noorderear As DataTable = Nothing
        Dim exporter As exporter_base = Nothing
        Dim t As TABLE

        ' Each progress step is followed by a cancellation check; cancelling sets e.Cancel and
        ' returns, so the target file is left untouched.
        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If


        ' Rejects an empty path or a name that is only the extension, for example ".xlsx" when ext
        ' is "xlsx".
        If file_path = "" Or Path.GetFileName(file_path).ToLower() = "." & ext Then Throw New worker_warning_error("Please select a proper filename.")
        ' A target that exists and is locked aborts the export before any work is done, with a
        ' warning rather than an error.
        If My.Computer.FileSystem.FileExists(file_path) Then
            If FILE_FOLD.file_is_inuse(file_path) Then
                Throw New worker_warning_error("File is already used by another process.")
            End If

        End If
        If base_table Is Nothing Then Throw New worker_warning_error("No baseline table has been set.")
        ' With no projection table, projected values are read back from the baseline itself.
        If proj_table Is Nothing Then proj_table = base_table

        ' The exporter writes to a random file with the same extension, so the real target is only
        ' replaced after writing has succeeded.
        file_path_used = FILE_FOLD.get_rand_filename((Path.GetExtension(file_path)))
        FILE_FOLD.create_path_of_file(file_path_used, False)

        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If


        ' Saving the active year first means its edits are in the exported data; without an active
        ' year, progress jumps three steps per table with a year instead.
        If PROJECT.active_year IsNot Nothing Then
            SaveCurrentYear(e, True)
        Else
            ProgVal += 3 * PROJECT.table_count_with_year
        End If


        ' filter_string is rebuilt from initial_filter, which is wrapped in parentheses so later
        ' AND clauses cannot change its meaning.
        If Not String.IsNullOrEmpty(initial_filter) Then filter_string = "(" & initial_filter & ")"

        ' Tables keyed by vehicle, other than the vehicles table itself, are limited to the
        ' vehicle filter; for example "(A=1)" becomes "(A=1) AND (<vehicle filter>)".
        If base_table IsNot BASE.tB_VEHICLES AndAlso base_table.Columns.Contains("VEH_ID") Then
            If Not String.IsNullOrEmpty(filter_string) Then filter_string &= " AND "
            filter_string &= "(" & PROJECT.vehicle_funcs.get_vehicle_filter("") & ")"
        End If
        t = New TABLE(base_table)

        ' Unless the table shows bifuel vehicles, the secondary entries of bifuel vehicles are
        ' left out by ID.
        If base_table.Columns.Contains("VEH_ID") AndAlso Not t.show_bifuel_vehs Then
            If Not String.IsNullOrEmpty(filter_string) Then filter_string &= " AND "
            filter_string &= " (VEH_ID NOT IN(" & PROJECT.bifuel_funcs.get_ids_string(BIFUEL_TYPE.SECONDARY) & ")) "
        End If


        ' If no rows match, CopyToDataTable throws, so the export ends through the error path in
        ' BackworkerFinished.
        Dim dt_proj As DataTable = base_table.Select(filter_string).CopyToDataTable
        ' CopyToDataTable does not carry over the primary key or extended properties; table_used
        ' needs both (IS_ORDER, EXPORT_ID and the key), so they are restored here by column name.
        dt_proj.PrimaryKey = base_table.PrimaryKey.Select(Function(x) dt_proj.Columns(x.ColumnName)).ToArray
        EXTENSIONS.CopyPropertiesFrom(dt_proj.ExtendedProperties, base_table.ExtendedProperties)
        For Each col As DataColumn In base_table.Columns
            EXTENSIONS.CopyPropertiesFrom(dt_proj.Columns(col.ColumnName).ExtendedProperties, col.ExtendedProperties)
        Next
        dt_proj.TableName = base_table.TableName
        dt_proj.AcceptChanges()
        ' table_used reads base_table, so base_table must be replaced by the filtered copy before
        ' table_used is called.
        base_table = dt_proj
        ' table_used uses sheet_name as the output table name.
        sheet_name = form_name

        ' Not a year export, so only columns listed in export_cols survive.
        dt_tosave_noorderear = table_used(False)


        ProgVal += 1

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If


        ' All three exporters get the same prepared table and the same temporary path.
        Select Case file_type_table
            Case EXPORT_TABLE_TYPE.EXCEL_2010
                exporter = New exporter_xlsx(dt_tosave_noorderear, file_path_used)
            Case EXPORT_TABLE_TYPE.EXCEL_2003
                exporter = New exporter_xls(dt_tosave_noorderear, file_path_used)
            Case EXPORT_TABLE_TYPE.CSV
                exporter = New exporter_csv(dt_tosave_noorderear, file_path_used)
        End Select

        exporter.to_data()
        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' The old target is removed before the copy; if it cannot be deleted, the export fails and
        ' BackworkerFinished still removes the temporary file.
        If Not FILE_FOLD.file_delete(file_path) Then Throw New Exception("File is already used by another process.")
        FILE_FOLD.create_path_of_file(file_path, False)

        ' Copying from the temporary file means a failed write never leaves a half-written target.
        File.Copy(file_path_used, file_path)
        FILE_FOLD.file_delete(file_path_used)

        ProgVal += 1
        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        If VARS.backworker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        ' A True result marks a completed export for BackworkerFinished.
        e.Result = True
    End Sub

    ''' <summary>
    ''' Runs after success, error or cancel, so the temporary file is deleted in every case; a
    ''' cancel is silent, and only success updates last_path.
    ''' </summary>
    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        FILE_FOLD.file_delete(file_path_used)

        If e.Error IsNot Nothing Then
            ERROR_LOGGER.LOG(e.Error, "Export table")
            ErrorMessage("Error while exporting.", e.Error)
        ElseIf e.Cancelled Then
            Exit Sub

        Else
            FUNCS.last_path = file_path
        End If
    End Sub

    ''' <summary>
    ''' Builds the table to export from base_table. year_export True keeps every column and reads
    ''' Original row versions; False keeps only export_cols and reads Current versions. Columns
    ''' ending in _NEW are temporary companions that replace their source columns at the end.
    ''' </summary>
    Protected Function table_used(ByVal year_export As Boolean) As DataTable
        Dim dt_tosave As DataTable
        Dim rproj2 As DataRow
        Dim col_h As DataColumn
        Dim dr_new, dr_veh, dr_tech As DataRow
        Dim val_new As Object
        Dim dh As TABLE
        Dim t As New copert_names

        dh = New TABLE(base_table)

        ' Sorts by every column flagged IS_ORDER, joined by commas (for example "ORD_A,ORD_B");
        ' with none, the sort string is empty and rows keep table order.
        base_table.DefaultView.Sort = String.Join(",", base_table.Columns.Cast(Of Object).Select(Function(x) CType(x, DataColumn)).Where(Function(x) x.ExtendedProperties.ContainsKey("IS_ORDER")).Select(Function(x) x.ColumnName).ToArray)
        dt_tosave = base_table.DefaultView.ToTable()
        dt_tosave.TableName = base_table.TableName
        ' The SHOW_BIFUELS flag goes with the table so the exporter can see it.
        If dh.show_bifuel_vehs Then dt_tosave.ExtendedProperties.Add("SHOW_BIFUELS", True)

        ' Order columns are needed only for sorting, so they are dropped once ToTable has applied
        ' the order.
        Dim col_to_remove() As String = base_table.Columns.Cast(Of Object).Select(Function(x) CType(x, DataColumn)).Where(Function(x) x.ExtendedProperties.ContainsKey("IS_ORDER")).Select(Function(x) x.ColumnName).ToArray

        For Each col_name As String In col_to_remove
            dt_tosave.Columns.Remove(col_name)
        Next
        ' ToTable does not copy column extended properties; they are copied back for every column
        ' that remains.
        For Each col As DataColumn In base_table.Columns.Cast(Of Object).Select(Function(x) CType(x, DataColumn)).Where(Function(x) dt_tosave.Columns.Contains(x.ColumnName)).Select(Function(x) x)
            EXTENSIONS.CopyPropertiesFrom(dt_tosave.Columns(col.ColumnName).ExtendedProperties, col.ExtendedProperties)
        Next
        ' The key is kept only while rows are filled and is cleared before any column is removed,
        ' because a key column cannot be removed.
        dt_tosave.PrimaryKey = base_table.PrimaryKey.Select(Function(x) dt_tosave.Columns(x.ColumnName)).ToArray

        ' Loops over a snapshot of names, because the body adds and removes columns.
        For Each col_name As String In dt_tosave.Columns.Cast(Of Object).Select(Function(x) CType(x, DataColumn)).Select(Function(x) x.ColumnName).ToArray
            Dim c As New COLUMN(col_name, True)
            ' A VEH_ID column is expanded into string header columns for the vehicle descriptors,
            ' placed first in veh_cols order. Each For Each reads its collection once, so
            ' reassigning c inside the loop does not change what is iterated.
            If c.IS_VEH_ID Then
                For Each col_veh As String In c.veh_cols
                    If Not dt_tosave.Columns.Contains(col_veh) Then
                        c = New COLUMN(col_veh, True)
                        col_h = dt_tosave.Columns.Add(c.ColumnName, GetType(String))
                        col_h.ExtendedProperties.Add("EXPORT_TYPE", EXPORT_COL_TYPE.HEADER)
                        col_h.Caption = c.get_caption_one_row_unit("")
                        col_h.SetOrdinal(Array.IndexOf(c.veh_cols, col_veh))
                    End If
                Next

                If dh.show_techs Then
                    For Each col_tech As String In c.tech_cols
                        If Not dt_tosave.Columns.Contains(col_tech) Then
                            c = New COLUMN(col_tech, True)
                            col_h = dt_tosave.Columns.Add(c.ColumnName, GetType(String))
                            col_h.ExtendedProperties.Add("EXPORT_TYPE", EXPORT_COL_TYPE.HEADER)
                            col_h.Caption = c.get_caption_one_row_unit("")
                            ' Tech headers go after the vehicle headers; with three veh_cols,
                            ' tech_cols index 0 goes to ordinal 4.
                            col_h.SetOrdinal(c.veh_cols.Length + Array.IndexOf(c.tech_cols, col_tech) + 1)
                        End If
                    Next
                End If


            Else
                ' Kept columns are non-tech ID, primary, vehicle or value columns; value columns
                ' export as DATA and the rest as HEADER.
                If (Not c.IS_TECH_COL AndAlso (c.IS_ID OrElse c.IS_PRIMARY OrElse c.IS_VEH_COL OrElse c.IS_VALUE)) AndAlso (year_export OrElse export_cols.Contains(col_name)) Then
                    'add export type (header or data)
                    col_h = dt_tosave.Columns(c.ColumnName)
                    col_h.ExtendedProperties.Add("EXPORT_TYPE", IIf(c.IS_VALUE, EXPORT_COL_TYPE.DATA, EXPORT_COL_TYPE.HEADER))



                    ' ID columns, and columns naming a lookup table in EXPORT_ID, get a companion
                    ' "<name>_NEW" column typed like the lookup's VALUE column, or NAME if there
                    ' is none. It is flagged NEW so the fill loop skips it and the final pass can
                    ' find it.
                    If c.IS_ID OrElse col_h.ExtendedProperties.ContainsKey("EXPORT_ID") Then
                        Dim t_id As DataTable

                        If col_h.ExtendedProperties.ContainsKey("EXPORT_ID") Then
                            t_id = BASE.tA_DATASET.Tables(col_h.ExtendedProperties("EXPORT_ID").ToString)
                        Else
                            t_id = c.get_table_id
                        End If

                        If t_id.Columns.Contains("VALUE") Then
                            col_h = dt_tosave.Columns.Add(c.ColumnName & "_NEW", t_id.Columns("VALUE").DataType)
                        Else
                            col_h = dt_tosave.Columns.Add(c.ColumnName & "_NEW", t_id.Columns("NAME").DataType)
                        End If
                        EXTENSIONS.CopyPropertiesFrom(col_h.ExtendedProperties, dt_tosave.Columns(c.ColumnName).ExtendedProperties)
                        col_h.ExtendedProperties.Add("NEW", True)
                    Else
                        col_h = dt_tosave.Columns(c.ColumnName)
                    End If
                    'set caption
                    If dt_tosave.TableName.Equals(PROJECT.tF_EF_HOT_FINAL.TableName) Then

                        'fix emission factors caption
                        Select Case PROJECT.row_funcs.get_column_filter("POLLUTANT_ID", filter_string)
                            ' The emission factor unit depends on the single POLLUTANT_ID in the
                            ' filter: MJ/km for energy and g/km for the others listed; any other
                            ' pollutant keeps the default caption.
                            Case POLLUTANTS.EC
                                col_h.Caption = c.get_caption_full_unit("[MJ/km]")
                            Case POLLUTANTS.CO
                                col_h.Caption = c.get_caption_full_unit("[g/km]")
                            Case POLLUTANTS.NOx
                                col_h.Caption = c.get_caption_full_unit("[g/km]")
                            Case POLLUTANTS.VOC
                                col_h.Caption = c.get_caption_full_unit("[g/km]")
                            Case POLLUTANTS.PM
                                col_h.Caption = c.get_caption_full_unit("[g/km]")
                            Case POLLUTANTS.CH4
                                col_h.Caption = c.get_caption_full_unit("[g/km]")
                            Case POLLUTANTS.N2O
                                col_h.Caption = c.get_caption_full_unit("[g/km]")

                        End Select
                    ElseIf dt_tosave.TableName.Equals(PROJECT.tF_EF_EVAP.TableName) Then

                        ' The evaporation unit depends on EVAP_ID in the filter: 1 gives g/day,
                        ' 2–4 give g/procedure and 5–7 give g/trip; any other value aborts the
                        ' export.
                        Select Case PROJECT.row_funcs.get_column_filter("EVAP_ID", filter_string)
                            Case 1
                                col_h.Caption = c.get_caption_full_unit("[g/day]")
                            Case 2, 3, 4
                                col_h.Caption = c.get_caption_full_unit("[g/procedure]")
                            Case 5, 6, 7
                                col_h.Caption = c.get_caption_full_unit("[g/trip]")
                            Case Else
                                Throw New Exception("Cannot find EVAP_ID.")
                        End Select
                    ElseIf (dt_tosave.TableName.Equals(PROJECT.tH_EMISSIONS.TableName) Or dt_tosave.TableName.Equals(PROJECT.tH_ENERGY_BREAKDOWN.TableName)) And col_name = "POLLUTANT_ID" Then
                        ' For emissions and energy breakdown, the POLLUTANT_ID caption gets the
                        ' unit that copert_names gives for the pollutant in the filter.
                        col_h.Caption = c.get_caption_full_unit(t.getUnit(PROJECT.row_funcs.get_pollutant_id(filter_string)))
                    Else
                        col_h.Caption = c.get_caption_one_row_unit("")
                    End If


                Else
                    If year_export Then

                        col_h = dt_tosave.Columns(c.ColumnName)
                        'add export type (header or data)
                        col_h.ExtendedProperties.Add("EXPORT_TYPE", IIf(c.IS_VALUE, EXPORT_COL_TYPE.DATA, EXPORT_COL_TYPE.HEADER))
                        ' In a year export, columns outside the kept set stay, and their IDs still
                        ' get a NAME-typed companion column.
                        If c.IS_ID OrElse col_h.ExtendedProperties.ContainsKey("EXPORT_ID") Then
                            Dim t_id As DataTable

                            If col_h.ExtendedProperties.ContainsKey("EXPORT_ID") Then
                                t_id = BASE.tA_DATASET.Tables(col_h.ExtendedProperties("EXPORT_ID").ToString)
                            Else
                                t_id = c.get_table_id
                            End If
                            col_h = dt_tosave.Columns.Add(c.ColumnName & "_NEW", t_id.Columns("NAME").DataType)
                            EXTENSIONS.CopyPropertiesFrom(col_h.ExtendedProperties, dt_tosave.Columns(c.ColumnName).ExtendedProperties)
                            col_h.ExtendedProperties.Add("NEW", True)

                        End If
                    Else
                        If Not year_export Then
                            col_h = dt_tosave.Columns(c.ColumnName)
                            ' In a non-year export, columns outside the kept set are dropped.
                            dt_tosave.Columns.Remove(col_h)
                        End If


                    End If

                End If
            End If
        Next

        ' Committing before the fill makes each row's Original and Current versions start equal.
        ' BeginLoadData suspends notifications, index upkeep and constraints while the values are
        ' written.
        dt_tosave.AcceptChanges()
        dt_tosave.BeginLoadData()

        Dim type_conv As Boolean = False
        For Each dr_new In dt_tosave.Rows
            dr_new.BeginEdit()
            ' Only source columns are visited; companions flagged NEW are written through their
            ' source column.
            For Each col_used As DataColumn In dt_tosave.Columns.Cast(Of Object).Select(Function(x) CType(x, DataColumn)).Where(Function(x) Not x.ExtendedProperties.ContainsKey("NEW")).Select(Function(x) x).ToArray
                Dim c As New COLUMN(col_used, type_conv)

                ' Columns that are not ID, vehicle or tech columns jump to notconv and take
                ' projected values.
                If Not c.IS_ID AndAlso Not c.IS_VEH_COL AndAlso Not c.IS_TECH_COL Then GoTo notconv

                dr_tech = Nothing
                dr_veh = Nothing
                ' The vehicle row is found by VEH_ID, then the descriptor row by that vehicle's ID
                ' in this column. Its NAME goes into the column itself, or into its _NEW companion
                ' when exporting the vehicles table.
                If (c.IS_VEH_COL OrElse c.IS_TECH_COL) AndAlso dt_tosave.Columns.Contains("VEH_ID") Then
                    dr_veh = BASE.tB_VEHICLES.Rows.Find(dr_new("VEH_ID"))
                    dr_tech = c.get_table_id.Rows.Find(dr_veh(c.ColumnName))

                    If dr_tech IsNot Nothing Then
                        dr_new(c.ColumnName & IIf(base_table.TableName.Equals(BASE.tB_VEHICLES.TableName), "_NEW", "")) = dr_tech("NAME")

                        If dh.show_bifuel_vehs Then
                            ' For bifuel vehicles, the fuel label becomes the primary name, then
                            ' BifuelSeparator, then the second fuel's name.
                            If c.ColumnName.Equals("FUEL_LABEL_ID") AndAlso Not PROJECT.bifuel_funcs.get_type(dr_veh).Equals(BIFUEL_TYPE.NO) Then
                                Dim dr_fuel As DataRow = BASE.tA_FUEL.Rows.Find(PROJECT.bifuel_funcs.get_fuel(dr_veh))
                                If dr_fuel IsNot Nothing Then
                                    dr_new(c.ColumnName & IIf(base_table.TableName.Equals(BASE.tB_VEHICLES.TableName), "_NEW", "")) &= PROJECT.bifuel_funcs.BifuelSeparator & dr_fuel("NAME")
                                End If
                            End If
                        End If
                    End If
                ElseIf Not c.IS_VEH_ID Then

                    ' Other IDs are looked up by their own value. A missing entry leaves the
                    ' companion as DBNull; otherwise VALUE is preferred over NAME.
                    dr_tech = c.get_table_id.Rows.Find(dr_new(c.ColumnName))
                    If dr_tech Is Nothing Then
                        dr_new(c.ColumnName & "_NEW") = DBNull.Value
                    Else
                        If dr_tech.Table.Columns.Contains("VALUE") Then
                            dr_new(c.ColumnName & "_NEW") = dr_tech("VALUE")
                        Else
                            dr_new(c.ColumnName & "_NEW") = dr_tech("NAME")
                        End If

                    End If

                End If

                GoTo exit_none
notconv:
                ' Values come from the matching proj_table row: the Original version for a year
                ' export, the Current version otherwise.
                If proj_table IsNot Nothing Then
                    rproj2 = PROJECT.row_funcs.get_proj_row(dr_new, proj_table)

                    If year_export Then
                        val_new = PROJECT.row_funcs.get_proj_value(dr_new, rproj2, col_used.ColumnName, DataRowVersion.Original)

                    Else
                        val_new = PROJECT.row_funcs.get_proj_value(dr_new, rproj2, col_used.ColumnName, DataRowVersion.Current)
                    End If
                    If year_export AndAlso col_used.ExtendedProperties.ContainsKey("EXPORT_ID") Then
                        ' A cell holding Double.MinValue is exported as "#N/I!" in a string
                        ' companion, or copied unchanged into a companion of another type.
                        If year_export AndAlso dr_new(c.ColumnName).Equals(Double.MinValue) Then


                            If Type.GetTypeCode(dt_tosave.Columns(c.ColumnName & "_NEW").DataType) = TypeCode.String Then
                                dr_new(c.ColumnName & "_NEW") = "#N/I!"
                            Else
                                dr_new(c.ColumnName & "_NEW") = dr_new(c.ColumnName)
                            End If
                        Else

                            ' Otherwise the projected value is looked up in the EXPORT_ID table,
                            ' with the same DBNull and VALUE-before-NAME rules.
                            dr_tech = BASE.tA_DATASET.Tables(col_used.ExtendedProperties("EXPORT_ID").ToString).Rows.Find(val_new)
                            If dr_tech Is Nothing Then
                                dr_new(c.ColumnName & "_NEW") = DBNull.Value
                            Else
                                If dr_tech.Table.Columns.Contains("VALUE") Then
                                    dr_new(c.ColumnName & "_NEW") = dr_tech("VALUE")
                                Else
                                    dr_new(c.ColumnName & "_NEW") = dr_tech("NAME")
                                End If

                            End If

                        End If

                    Else
                        ' A DBNull projected value keeps the baseline value; a year export also
                        ' keeps cells that hold Double.MinValue.
                        If val_new Is DBNull.Value Then
                            Continue For
                        Else
                            If year_export AndAlso dr_new(c.ColumnName).Equals(Double.MinValue) Then Continue For
                            dr_new(c.ColumnName) = val_new
                        End If

                    End If
                End If
exit_none:
            Next

            dr_new.EndEdit()
        Next

        dt_tosave.EndLoadData()
        dt_tosave.PrimaryKey = Nothing


        ' Final pass: VEH_ID columns are dropped because the descriptor headers replace them. Each
        ' column with a NEW companion is replaced by it, so POLLUTANT_ID_NEW moves to
        ' POLLUTANT_ID's position, POLLUTANT_ID is removed and the companion is renamed
        ' POLLUTANT_ID.
        For Each col_name As String In dt_tosave.Columns.Cast(Of Object).Select(Function(x) CType(x, DataColumn)).Where(Function(x) Not x.ExtendedProperties.ContainsKey("NEW")).Select(Function(x) x.ColumnName).ToArray
            Dim c As New COLUMN(col_name, type_conv)

            If c.IS_VEH_ID Then
                dt_tosave.Columns.Remove(col_name)
            Else
                If dt_tosave.Columns.Contains(col_name & "_NEW") AndAlso dt_tosave.Columns(col_name & "_NEW").ExtendedProperties.ContainsKey("NEW") Then
                    dt_tosave.Columns(col_name & "_NEW").SetOrdinal(dt_tosave.Columns(col_name).Ordinal)
                    dt_tosave.Columns.Remove(col_name)
                    dt_tosave.Columns(col_name & "_NEW").ColumnName = col_name

                End If
            End If

        Next

        ' The table name becomes the cleaned sheet name used by the exporter.
        dt_tosave.TableName = FUNCS.clear_sheet_name(sheet_name)
        dt_tosave.AcceptChanges()
        table_used = dt_tosave
    End Function


End Class
