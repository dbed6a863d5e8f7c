''' <summary>
''' Exports the emission table behind a pivot grid on a background worker. BackworkerDoWork checks
''' the target path and builds a flattened DataTable through export_pivottable. It then lets a CSV,
''' legacy Excel or Office Open XML exporter write that table to a randomly named temporary file,
''' and only afterwards replaces the target with it. ProgVal advances after each of five stages, and
''' cancellation is checked between them. BackworkerFinished removes the temporary file on every
''' outcome, then reports an error or remembers the saved path.
''' </summary>
Public Class worker_pivot_export
    Inherits worker_table_export
    ''' <summary>
    ''' Supplies the POLLUTANT_ID filter value and the field captions used by export_pivottable, and
    ''' is handed on to the exporter.
    ''' </summary>
    Public pivot_control As DevExpress.XtraPivotGrid.PivotGridControl
    ''' <summary>
    ''' When True the table has no YEAR column and is laid out per vehicle with EURO_ID and
    ''' VEH_ORDER, like the energy breakdown.
    ''' </summary>
    Public IS_SINGLE_YEAR As Boolean
    Public Sub New()
        MyBase.New("Exporting", True, PROGRES_TYPE.EXPORT_PIVOT, "")
    End Sub

    Protected Overrides Sub BackworkerDoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim data_table As DataTable = Nothing
        Dim exporter As exporter_base = Nothing

        ProgVal += 1

        ' A pending cancellation sets e.Cancel and returns before the next stage, so nothing more
        ' is written. The same check follows every stage.
        If backworker.CancellationPending = True Then
            e.Cancel = True
            Exit Sub
        End If

        ' Rejects an empty path and a name that is only the extension, such as ".xlsx" when ext is
        ' "xlsx".
        If (file_path = "" Or System.IO.Path.GetFileName(file_path).ToLower = "." & ext) Then Throw New worker_warning_error("Please select a proper filename.")
        ' An existing target held by another process is refused here, before any export work is
        ' done.
        If My.Computer.FileSystem.FileExists(file_path) AndAlso file_is_inuse(file_path) = True Then Throw New worker_warning_error("File is already used by another process.")
        ' The export is written to a random file with the same extension. If anything fails before
        ' the copy below, an existing target file is left unchanged.
        file_path_used = get_rand_filename(System.IO.Path.GetExtension(file_path))
        create_path_of_file(file_path_used, False)

        ProgVal += 1


        If backworker.CancellationPending = True Then
            e.Cancel = True
            Exit Sub
        End If

        data_table = export_pivottable()

        ProgVal += 1

        If backworker.CancellationPending = True Then
            e.Cancel = True
            Exit Sub
        End If

        ' The first Select picks the writer by output format and the second picks the shape.
        ' EXCEL_2010_PIVOT_TABLE alone uses to_pivot_table, each PIVOT type uses to_pivot and each
        ' DATA type uses to_data.
        Select Case Me.file_type_pivot
            Case EXPORT_PIVOT_TYPE.EXCEL_2010_PIVOT_TABLE, EXPORT_PIVOT_TYPE.EXCEL_2010_PIVOT, EXPORT_PIVOT_TYPE.EXCEL_2010_DATA
                exporter = New exporter_xlsx(data_table, file_path_used)
            Case EXPORT_PIVOT_TYPE.EXCEL_2003_PIVOT, EXPORT_PIVOT_TYPE.EXCEL_2003_DATA
                exporter = New exporter_xls(data_table, file_path_used)
            Case EXPORT_PIVOT_TYPE.CSV_PIVOT, EXPORT_PIVOT_TYPE.CSV_DATA
                exporter = New exporter_csv(data_table, file_path_used)
        End Select

        exporter.pivot_control = pivot_control

        Select Case Me.file_type_pivot
            Case EXPORT_PIVOT_TYPE.EXCEL_2010_PIVOT_TABLE
                Call exporter.to_pivot_table()
            Case EXPORT_PIVOT_TYPE.EXCEL_2010_PIVOT
                Call exporter.to_pivot()
            Case EXPORT_PIVOT_TYPE.EXCEL_2010_DATA
                Call exporter.to_data()
            Case EXPORT_PIVOT_TYPE.EXCEL_2003_PIVOT
                Call exporter.to_pivot()
            Case EXPORT_PIVOT_TYPE.EXCEL_2003_DATA
                Call exporter.to_data()
            Case EXPORT_PIVOT_TYPE.CSV_PIVOT
                Call exporter.to_pivot()
            Case EXPORT_PIVOT_TYPE.CSV_DATA
                Call exporter.to_data()
        End Select

        ProgVal += 1


        If backworker.CancellationPending = True Then
            e.Cancel = True
            Exit Sub
        End If

        ' The old target must be deletable, otherwise the exception ends the run before the copy.
        ' The temporary file is then copied into place and deleted.
        If file_delete(file_path) = False Then Throw New Exception("File is already used by another process.")
        create_path_of_file(file_path, False)
        System.IO.File.Copy(file_path_used, file_path)
        file_delete(file_path_used)

        ProgVal += 1


        If backworker.CancellationPending = True Then
            e.Cancel = True
            Exit Sub
        End If

        If backworker.CancellationPending = True Then
            e.Cancel = True
            Exit Sub
        End If


        ' True in e.Result marks a run that reached the end.
        e.Result = True
    End Sub

    Protected Overrides Sub BackworkerFinished(e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' Runs for success, failure and cancellation alike, so a cancelled or failed run does not
        ' leave its temporary file behind.
        file_delete(file_path_used)
        If e.Error IsNot Nothing Then
            '--------------------------------------------------
            Call ERROR_LOGGER.LOG(e.Error, "Export pivot")
            Call ErrorMessage("Error while exporting.", e.Error)
            '--------------------------------------------------
        ElseIf e.Cancelled = True Then
        Else
            ' Only a successful run records file_path in FUNCS.last_path. A cancelled run does
            ' nothing further.
            FUNCS.last_path = file_path
        End If
    End Sub

    ''' <summary>
    ''' Builds the export table in four steps. It defines header columns tagged HEADER, data columns
    ''' tagged DATA, and sort-only columns flagged IS_ORDER. It fills one row per selected source
    ''' row, replacing ids with names and order values from lookup tables. Finally it sorts by the
    ''' order columns, drops them and applies pivot captions.
    ''' </summary>
    Private Function export_pivottable() As DataTable
        Dim table_export As New DataTable("EMISSIONS")

        ' The layout flags come from object identity: base_table is compared by reference with the
        ' project tables, not by content.
        Dim is_pk_nmvoc As Boolean = base_table Is PROJECT.tH_NMVOC
        Dim is_pk_veh_emission As Boolean = base_table Is PROJECT.tI_EMISSIONS
        Dim is_pk_energy As Boolean = base_table Is PROJECT.tH_ENERGY_BREAKDOWN

        Dim col As COLUMN

        Dim bifuel_fun As New BifuelFuncs

        If IS_SINGLE_YEAR = False Then
            ' In ENTITY run mode YEAR is text, since years are replaced by their labels from
            ' tD_YEAR below. Otherwise it holds the numeric year.
            If PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY Then
                Call table_export.Columns.Add("YEAR", GetType(String)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Else
                Call table_export.Columns.Add("YEAR", GetType(Int16)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            End If
        End If
        Call table_export.Columns.Add("EMISSION_ID", GetType(String)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
        Call table_export.Columns.Add("EMISSION_ORDER", GetType(Int16)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
        Call table_export.Columns("EMISSION_ORDER").ExtendedProperties.Add("IS_ORDER", True)
        If is_pk_energy = True Then
            Call table_export.Columns.Add("FOSSILBIO_ID", GetType(String)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns.Add("FOSSILBIO_ORDER", GetType(Int16)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns("FOSSILBIO_ORDER").ExtendedProperties.Add("IS_ORDER", True)
            Call table_export.Columns.Add("FUEL_FOSSILBIO_ID", GetType(String)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns.Add("FUEL_FOSSILBIO_ORDER", GetType(Int16)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns("FUEL_FOSSILBIO_ORDER").ExtendedProperties.Add("IS_ORDER", True)
        End If
        Call table_export.Columns.Add("CATEGORY_ID", GetType(String)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
        Call table_export.Columns.Add("FUEL_LABEL_ID", GetType(String)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
        Call table_export.Columns.Add("SEGMENT_ID", GetType(String)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
        ' Single-year and energy exports go down to vehicle level, sorted by one VEH_ORDER and
        ' showing EURO_ID. Other exports stay at category, fuel label and segment level, each with
        ' its own order column.
        If IS_SINGLE_YEAR Or is_pk_energy = True Then
            Call table_export.Columns.Add("EURO_ID", GetType(String)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns.Add("VEH_ORDER", GetType(Int16)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns("VEH_ORDER").ExtendedProperties.Add("IS_ORDER", True)    'Tell the sys that this col is orderage
        Else
            Call table_export.Columns.Add("CATEGORY_ORDER", GetType(Int16)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns("CATEGORY_ORDER").ExtendedProperties.Add("IS_ORDER", True)    'Tell the sys that this col is orderage
            Call table_export.Columns.Add("FUEL_ORDER", GetType(Int16)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns("FUEL_ORDER").ExtendedProperties.Add("IS_ORDER", True)    'Tell the sys that this col is orderage
            Call table_export.Columns.Add("SEGMENT_ORDER", GetType(Int16)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns("SEGMENT_ORDER").ExtendedProperties.Add("IS_ORDER", True)    'Tell the sys that this col is orderage
        End If
        If is_pk_nmvoc = False Then
            Call table_export.Columns.Add("POLLUTANT_ID", GetType(String)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns.Add("POLLUTANT_ORDER", GetType(Int16)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns("POLLUTANT_ORDER").ExtendedProperties.Add("IS_ORDER", True)    'Tell the sys that this col is orderage
        ElseIf is_pk_nmvoc = True Then
            Call table_export.Columns.Add("NMVOC_ID", GetType(String)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns.Add("NMVOC_ORDER", GetType(Int16)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.HEADER)
            Call table_export.Columns("NMVOC_ORDER").ExtendedProperties.Add("IS_ORDER", True) 'Tell the sys that this col is orderage
        End If

        ' NMVOC tables get only TL_NMVOC and energy tables only TL_EMISSIONS. The rest get the
        ' four split columns plus TL_EMISSIONS.
        If is_pk_nmvoc = False Then
            If is_pk_energy = False Then
                Call table_export.Columns.Add("OP_EMISSIONS", GetType(Double)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.DATA)
                Call table_export.Columns.Add("PK_EMISSIONS", GetType(Double)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.DATA)
                Call table_export.Columns.Add("R_EMISSIONS", GetType(Double)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.DATA)
                Call table_export.Columns.Add("H_EMISSIONS", GetType(Double)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.DATA)
            End If
            Call table_export.Columns.Add("TL_EMISSIONS", GetType(Double)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.DATA)
        ElseIf is_pk_nmvoc = True Then
            Call table_export.Columns.Add("TL_NMVOC", GetType(Double)).ExtendedProperties.Add("TYPE", EXPORT_COL_TYPE.DATA)
        End If

        Dim SORT_STR As String = ""
        Dim col_export As String() = New String() {}
        ' Each column that COLUMN reports as an order column goes into the sort string. Every
        ' other column is listed in col_export to be kept and gets a one-row caption. A year
        ' column is also added to the sort string.
        For Each DC As DataColumn In table_export.Columns
            col = New COLUMN(DC, False)
            If col.IS_YEAR = True Then SORT_STR &= "YEAR ASC,"
            If col.IS_ORDER = True Then
                SORT_STR &= DC.ColumnName & " ASC,"
            Else
                array_insert(col_export, DC.ColumnName)
                DC.Caption = col.get_caption_one_row_unit("")
            End If
        Next
        ' Drops the trailing comma, so "EMISSION_ORDER ASC,POLLUTANT_ORDER ASC," becomes
        ' "EMISSION_ORDER ASC,POLLUTANT_ORDER ASC". At least one entry is needed: an empty string
        ' gives Substring a length of -1, which throws.
        SORT_STR = SORT_STR.Substring(0, SORT_STR.Length - 1)

        Call table_export.AcceptChanges()


        ' These hold the last row found in each lookup table. A new Find is made only when the
        ' source row's id differs, so a run of equal ids costs one lookup. POLLUTANT holds an
        ' NMVOC row for NMVOC tables.
        Dim EMISSION As DataRow = Nothing
        Dim VEHICLE As DataRow = Nothing
        Dim CATEGORY As DataRow = Nothing
        Dim SEGMENT As DataRow = Nothing
        Dim EURO As DataRow = Nothing
        Dim FUEL_LABEL As DataRow = Nothing

        Dim FOSSILBIO As DataRow = Nothing
        Dim FUEL_FOSSILBIO As DataRow = Nothing

        Dim POLLUTANT As DataRow = Nothing

        Dim row_export As DataRow

        Dim selClause As String

        ' Non-NMVOC tables export only the first value included in the grid's POLLUTANT_ID filter,
        ' concatenated unquoted into a filter such as "POLLUTANT_ID = 3". NMVOC tables use an
        ' empty filter, which selects every row.
        If is_pk_nmvoc = False Then selClause = "POLLUTANT_ID = " & pivot_control.Fields("POLLUTANT_ID").FilterValues.ValuesIncluded.First() Else If is_pk_nmvoc = True Then selClause = ""

        ' base_table is rebound to a copy, so SumBifuelsValues and the Dispose after the loop act
        ' on the copy and leave the table it referred to before untouched by them.
        base_table = base_table.Copy

        Call bifuel_fun.SumBifuelsValues(base_table)

        For Each row In base_table.Select(selClause)
            row_export = table_export.NewRow

            If Not IS_SINGLE_YEAR Then
                If PROJECT.properties.RUN_MODE = RUN_MODE.ENTITY Then
                    ' In ENTITY mode the year id is looked up by primary key in tD_YEAR and its
                    ' LABEL is exported. An id not found there is exported as is.
                    Dim year = PROJECT.tD_YEAR.Rows.Find(row("YEAR"))
                    If Not year Is Nothing Then
                        row_export("YEAR") = year("LABEL")
                    Else
                        row_export("YEAR") = row("YEAR")
                    End If
                Else
                    row_export("YEAR") = row("YEAR")
                End If
            End If

            If EMISSION Is Nothing OrElse EMISSION("EMISSION_ID") <> row("EMISSION_ID") Then EMISSION = BASE.tA_EMISSION.Rows.Find(row("EMISSION_ID"))
            row_export("EMISSION_ID") = EMISSION("NAME")
            row_export("EMISSION_ORDER") = EMISSION("ORDER")

            If is_pk_energy Then
                If FOSSILBIO Is Nothing OrElse FOSSILBIO("FOSSILBIO_ID") <> row("FOSSILBIO_ID") Then FOSSILBIO = BASE.tA_FOSSILBIO.Rows.Find(row("FOSSILBIO_ID"))
                row_export("FOSSILBIO_ID") = FOSSILBIO("NAME")
                row_export("FOSSILBIO_ORDER") = FOSSILBIO("ORDER")

                If FUEL_FOSSILBIO Is Nothing OrElse FUEL_FOSSILBIO("FUEL_FOSSILBIO_ID") <> row("FUEL_FOSSILBIO_ID") Then FUEL_FOSSILBIO = BASE.tA_FUEL_FOSSILBIO.Rows.Find(row("FUEL_FOSSILBIO_ID"))
                row_export("FUEL_FOSSILBIO_ID") = FUEL_FOSSILBIO("NAME")
                row_export("FUEL_FOSSILBIO_ORDER") = FUEL_FOSSILBIO("ORDER")
            End If

            If IS_SINGLE_YEAR Or is_pk_energy = True Then
                ' At vehicle level, category, segment, EURO and fuel label are all taken from the
                ' vehicle row. They are refreshed only when VEH_ID changes, so one Find on the
                ' vehicle drives four more.
                If VEHICLE Is Nothing OrElse VEHICLE("VEH_ID") <> row("VEH_ID") Then
                    VEHICLE = BASE.tB_VEHICLES.Rows.Find(row("VEH_ID"))

                    CATEGORY = BASE.tA_CATEGORY.Rows.Find(VEHICLE("CATEGORY_ID"))
                    SEGMENT = BASE.tA_SEGMENT.Rows.Find(VEHICLE("SEGMENT_ID"))
                    EURO = BASE.tA_EURO.Rows.Find(VEHICLE("EURO_ID"))
                    FUEL_LABEL = BASE.tA_FUEL_LABEL.Rows.Find(VEHICLE("FUEL_LABEL_ID"))
                End If

                row_export("CATEGORY_ID") = CATEGORY("NAME")
                row_export("SEGMENT_ID") = SEGMENT("NAME")
                row_export("EURO_ID") = EURO("NAME")
                row_export("FUEL_LABEL_ID") = FUEL_LABEL("NAME")
                row_export("VEH_ORDER") = VEHICLE("ORDER")
            Else
                ' At category level each id is looked up in its own table and cached separately.
                If CATEGORY Is Nothing OrElse CATEGORY("CATEGORY_ID") <> row("CATEGORY_ID") Then CATEGORY = BASE.tA_CATEGORY.Rows.Find(row("CATEGORY_ID"))
                row_export("CATEGORY_ID") = CATEGORY("NAME")
                row_export("CATEGORY_ORDER") = CATEGORY("ORDER")

                If FUEL_LABEL Is Nothing OrElse FUEL_LABEL("FUEL_LABEL_ID") <> row("FUEL_LABEL_ID") Then FUEL_LABEL = BASE.tA_FUEL_LABEL.Rows.Find(row("FUEL_LABEL_ID"))
                row_export("FUEL_LABEL_ID") = FUEL_LABEL("NAME")
                row_export("FUEL_ORDER") = FUEL_LABEL("ORDER")

                If SEGMENT Is Nothing OrElse SEGMENT("SEGMENT_ID") <> row("SEGMENT_ID") Then SEGMENT = BASE.tA_SEGMENT.Rows.Find(row("SEGMENT_ID"))
                row_export("SEGMENT_ID") = SEGMENT("NAME")
                row_export("SEGMENT_ORDER") = SEGMENT("ORDER")
            End If

            If is_pk_nmvoc = False Then
                If POLLUTANT Is Nothing OrElse POLLUTANT("POLLUTANT_ID") <> row("POLLUTANT_ID") Then POLLUTANT = BASE.tA_POLLUTANT.Rows.Find(row("POLLUTANT_ID"))
                row_export("POLLUTANT_ID") = POLLUTANT("NAME")
                row_export("POLLUTANT_ORDER") = POLLUTANT("ORDER")
            ElseIf is_pk_nmvoc = True Then
                ' The NMVOC row is kept in POLLUTANT. Since one call takes only this branch, the
                ' cached row always has an NMVOC_ID column to compare.
                If POLLUTANT Is Nothing OrElse POLLUTANT("NMVOC_ID") <> row("NMVOC_ID") Then POLLUTANT = BASE.tA_NMVOC.Rows.Find(row("NMVOC_ID"))
                row_export("NMVOC_ID") = POLLUTANT("NAME")
                row_export("NMVOC_ORDER") = POLLUTANT("ORDER")
            End If

            If is_pk_nmvoc = False Then
                If is_pk_energy = False Then
                    row_export("OP_EMISSIONS") = row("OP_EMISSIONS")
                    row_export("PK_EMISSIONS") = row("PK_EMISSIONS")
                    row_export("R_EMISSIONS") = row("R_EMISSIONS")
                    row_export("H_EMISSIONS") = row("H_EMISSIONS")
                End If
                row_export("TL_EMISSIONS") = row("TL_EMISSIONS")
            ElseIf is_pk_nmvoc = True Then
                row_export("TL_NMVOC") = row("TL_NMVOC")
            End If

            Call table_export.Rows.Add(row_export)

        Next

        base_table.Dispose()

        ' Sorting is skipped for an empty table because CopyToDataTable throws on a sequence with
        ' no rows. Select with an empty filter returns every row in SORT_STR order.
        If table_export.Rows.Count > 0 Then
            table_export = table_export.Select("", SORT_STR).CopyToDataTable
        End If


        ' Walks columns from last to first so RemoveAt never shifts a column not yet visited.
        ' Columns missing from col_export, the sorted-on ones, are removed. A kept column whose
        ' name matches a pivot field takes that field's caption.
        For icol = table_export.Columns.Count - 1 To 0 Step -1
            If Not col_export.Contains(table_export.Columns(icol).ColumnName) Then
                table_export.Columns.RemoveAt(icol)
            Else
                If pivot_control.Fields(table_export.Columns(icol).ColumnName) IsNot Nothing Then
                    table_export.Columns(icol).Caption = pivot_control.Fields(table_export.Columns(icol).ColumnName).Caption
                End If
            End If
        Next
        Call table_export.AcceptChanges()

        Return table_export
    End Function

End Class
