''' <summary>
''' Builds and maintains a row of DevExpress LookUpEdit dropdown filters above the copert_grid, one
''' per column, each bound to a DataTable stored in filters_dataset under that column's name. add
''' builds a dropdown's values as the distinct values of the grid's baseline table, restricted by
''' the vehicle and bifuel filter; a vehicle attribute the baseline table lacks is reached through
''' VEH_ID in tB_VEHICLES. Every dropdown's EditValueChanged calls copert_grid.apply_filters, and
''' apply turns the selected values into one filter expression stored in copert_grid.filter.
''' refresh_filters_datasource reconciles each dropdown's rows in place, re-lays them out and
''' reapplies the filter. The key -666 marks the "All" choice, which apply ignores.
''' </summary>
Friend Class grid_filters


    Dim copert_grid As copert_grid

    Dim grid_control As DevExpress.XtraGrid.GridControl
    Dim grid_view As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView

    ''' <summary>
    ''' One table per active filter, named after its column and holding WIDTH and SHOW_ALL extended
    ''' properties; the order of the tables sets each dropdown's horizontal position.
    ''' </summary>
    Dim filters_dataset As DataSet

    Public Sub New(ByRef copertgrid As copert_grid)
        Me.copert_grid = copertgrid

        grid_control = copertgrid.grid_control
        grid_view = copertgrid.grid_view

        filters_dataset = New DataSet
    End Sub

    Friend Sub add(ByVal col_name As String, ByVal show_all As Boolean)
        Try
            ' Adding the same column twice does nothing.
            If filters_dataset.Tables.Contains(col_name) Then
                Exit Sub
            End If

            ' With no arguments this returns only the vehicle category and bifuel restriction, so
            ' the dropdown offers only values that occur in rows the grid can show.
            Dim filter As String = get_vehilce_filter()

            'check if column is a vehicle info column
            Dim tmp_col As New COLUMN(col_name, True)
            Dim tmp_col_join As COLUMN
            'check if baseline table contains it 
            'if not, we should join it with tB_VEHICLES to find unfiltered results (for vehicle categories that exist) 
            If tmp_col.IS_VEH_COL AndAlso Not copert_grid.baseline_table.Columns.Contains(tmp_col.ColumnName) Then
                tmp_col_join = New COLUMN("VEH_ID", True)
            Else
                tmp_col_join = New COLUMN(tmp_col.ColumnName, True)
            End If

            Dim tmp_datatable As DataTable = DATA_TABLES.distinct_vals(copert_grid.baseline_table, filter, {tmp_col_join.ColumnName})
            tmp_datatable.PrimaryKey = {tmp_datatable.Columns(tmp_col_join.ColumnName)}
            tmp_datatable.TableName = tmp_col_join.ColumnName

            If tmp_col.IS_VEH_COL AndAlso Not copert_grid.baseline_table.Columns.Contains(tmp_col.ColumnName) Then
                ' Starting the list with -666 keeps the IN list valid when no VEH_ID was found;
                ' VEH_IDs 3 and 7 give "VEH_ID IN(-666,3,7)".
                Dim tmp_filter = "VEH_ID IN(-666"
                Dim veh_row As DataRow
                For Each veh_row In tmp_datatable.Rows
                    tmp_filter += "," & veh_row("VEH_ID")
                Next
                tmp_filter += ")"

                tmp_datatable = DATA_TABLES.distinct_vals(tB_VEHICLES, tmp_filter, {tmp_col.ColumnName})
                tmp_datatable.PrimaryKey = {tmp_datatable.Columns(tmp_col.ColumnName)}
                tmp_datatable.TableName = tmp_col.ColumnName
            End If

            ' The merged table must supply a NAME column by the time the "All" row is built, since
            ' that row writes NAME unconditionally.
            If tmp_col_join.IS_ID Then
                Dim join_table As DataTable = tmp_col.get_table_id
                merge_datatables(tmp_datatable, join_table, False)
            End If

            Dim show_all_row As DataRow
            Dim original_sort_order As DataView
            ' The "All" row stores -666 as its key and, where present, as ORDER, so the ORDER ASC
            ' sort below places it ahead of any larger ORDER value and it becomes the initial
            ' selection.
            If show_all = True Then

                show_all_row = tmp_datatable.NewRow
                show_all_row(tmp_col.ColumnName) = -666
                If tmp_datatable.Columns.Contains("ORDER") Then show_all_row("ORDER") = -666

                show_all_row("NAME") = "All"
                tmp_datatable.Rows.Add(show_all_row)
            Else
            End If

            'sort filter (based on order)
            If tmp_datatable.Columns.Contains("ORDER") Then
                ' ToTable returns a new table, which is why the primary key and table name are set
                ' again afterwards.
                original_sort_order = New DataView(tmp_datatable)
                original_sort_order.Sort = "ORDER ASC"
                tmp_datatable = original_sort_order.ToTable
            End If
            tmp_datatable.PrimaryKey = {tmp_datatable.Columns(tmp_col.ColumnName)}
            tmp_datatable.TableName = tmp_col.ColumnName

            ' WIDTH drives both this control's size and the x offset of every dropdown added
            ' later; SHOW_ALL is read by show_all_cols.
            tmp_datatable.ExtendedProperties.Add("WIDTH", get_max_length(tmp_datatable, "NAME"))
            tmp_datatable.ExtendedProperties.Add("SHOW_ALL", show_all)
            tmp_datatable.AcceptChanges()

            Dim DropDown_filter_vehcat As New DevExpress.XtraEditors.LookUpEdit
            With DropDown_filter_vehcat
                ' The x position is 8 plus WIDTH + 10 for each existing filter; widths 60 and 80
                ' give 8 + 70 + 90 = 168. The new table is added only after this loop, so it is
                ' not counted.
                Dim ctrls_pos As Integer = 8
                For Each tbl In filters_dataset.Tables
                    ctrls_pos += tbl.ExtendedProperties("WIDTH") + 10
                Next

                'set controls properties here
                .Location = New System.Drawing.Point(ctrls_pos, 7)
                .Size = New System.Drawing.Size(tmp_datatable.ExtendedProperties("WIDTH"), 23)
                .Name = tmp_col.ColumnName
                .Properties.AutoHeight = False
                .Properties.BestFitMode = DevExpress.XtraEditors.Controls.BestFitMode.BestFitResizePopup
                .Properties.BestFitRowCount = 10
                .Properties.DropDownRows = 8
                .Properties.PopupSizeable = False
                .Properties.ShowFooter = False
                .Properties.ShowHeader = False
                .Properties.ValidateOnEnterKey = True
                .TabIndex = filters_dataset.Tables.Count + 1
                .Properties.NullText = ""

                'set datasource and data collumns here
                .Properties.DataSource = tmp_datatable
                .Properties.PopulateColumns()
                .Properties.ValueMember = tmp_col.ColumnName

                If tmp_datatable.Columns.Contains("NAME") Then
                    .Properties.DisplayMember = "NAME"
                Else
                    .Properties.DisplayMember = tmp_col.ColumnName
                End If

                ' Columns are populated again after ForceInitialize; the loops below index
                ' Properties.Columns by every DataTable column name, so each must exist there.
                .Properties.ForceInitialize()
                .Properties.PopulateColumns()

                'set display and value member   
                If tmp_datatable.Rows.Count > 0 Then
                    .EditValue = tmp_datatable.Rows(0)(tmp_col.ColumnName)
                End If

                If tmp_datatable.Columns.Contains("ORDER") Then
                    .Properties.Columns("ORDER").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
                End If
                For Each column As DataColumn In tmp_datatable.Columns
                    ' Only the NAME column is shown in the popup; the key and ORDER stay hidden.
                    .Properties.Columns(column.ColumnName).Visible = column.ColumnName = "NAME"
                Next


            End With

            ' The table joins filters_dataset only after the control is configured, so a failure
            ' above leaves no stale table to shift the layout.
            filters_dataset.Tables.Add(tmp_datatable)
            copert_grid.Controls.Add(DropDown_filter_vehcat)
            DropDown_filter_vehcat.BringToFront()

            ' Each selection change reapplies all filters through copert_grid.apply_filters.
            AddHandler DropDown_filter_vehcat.EditValueChanged, AddressOf copert_grid.apply_filters

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Cannot add filter with name " & col_name)
            If filters_dataset.Tables.Contains(col_name) Then
                filters_dataset.Tables.Remove(col_name)
            End If
            DevExpress.XtraEditors.XtraMessageBox.Show("Cannot add filter.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Returns the widest rendered width of the column's values in 9pt Tahoma, with a floor of 50
    ''' pixels, so an empty table yields 50.
    ''' </summary>
    Private Function get_max_length(ByRef data_table As DataTable, ByVal col_name As String) As Integer
        Dim font_tahoma As New Font("Tahoma", 9, FontStyle.Regular)

        Dim size As Size
        Dim length_int As Integer = 0

        For Each row As DataRow In data_table.Rows
            size = TextRenderer.MeasureText(row(col_name), font_tahoma)
            If size.Width > length_int Then
                length_int = size.Width
            End If
        Next
        font_tahoma.Dispose()

        If length_int < 50 Then length_int = 50
        Return length_int
    End Function

    ''' <summary>
    ''' Rebuilds the candidate values the same way add does, then merges them into the existing
    ''' filter table rather than replacing it, so the dropdown keeps its DataSource object.
    ''' </summary>
    Private Sub refresh_filter_datasource(ByVal col_name As String)
        Try
            Dim filter As String = get_vehilce_filter()

            'check if column is a vehicle info column
            Dim tmp_col As New COLUMN(col_name, True)
            Dim tmp_col_join As COLUMN
            'check if baseline table contains it 
            'if not, we should join it with tB_VEHICLES to find unfiltered results (for vehicle categories that exist) 
            If tmp_col.IS_VEH_COL AndAlso Not copert_grid.baseline_table.Columns.Contains(tmp_col.ColumnName) Then
                tmp_col_join = New COLUMN("VEH_ID", True)
            Else
                tmp_col_join = New COLUMN(tmp_col.ColumnName, True)
            End If

            Dim tmp_datatable As DataTable = DATA_TABLES.distinct_vals(copert_grid.baseline_table, filter, {tmp_col_join.ColumnName})
            tmp_datatable.PrimaryKey = New DataColumn() {tmp_datatable.Columns(tmp_col_join.ColumnName)}
            tmp_datatable.TableName = tmp_col_join.ColumnName

            If tmp_col.IS_VEH_COL AndAlso Not copert_grid.baseline_table.Columns.Contains(tmp_col.ColumnName) Then

                Dim tmp_filter = "VEH_ID IN(-666"
                Dim veh_row
                For Each veh_row In tmp_datatable.Rows
                    tmp_filter += "," & veh_row("VEH_ID")
                Next
                tmp_filter += ")"

                tmp_datatable = DATA_TABLES.distinct_vals(tB_VEHICLES, tmp_filter, {tmp_col.ColumnName})
                tmp_datatable.PrimaryKey = {tmp_datatable.Columns(tmp_col.ColumnName)}
                tmp_datatable.TableName = tmp_col.ColumnName
            End If

            If tmp_col.IS_ID Then
                Dim join_table As DataTable = tmp_col.get_table_id
                merge_datatables(tmp_datatable, join_table, False)
            End If

            Dim row, row_tmp As DataRow
            ' Rows whose key no longer appears are deleted, except keys of -666 or less, which
            ' keeps the "All" row. Every row was accepted earlier, so Delete only marks it and the
            ' enumeration stays valid until AcceptChanges removes it.
            For Each row In filters_dataset.Tables(tmp_col.ColumnName).Rows
                row_tmp = tmp_datatable.Rows.Find(row.Item(0))
                If row.Item(0) > -666 AndAlso row_tmp Is Nothing Then
                    row.Delete()
                End If
            Next

            ' New values are appended by copying ItemArray, which relies on the fresh table having
            ' the same column layout as the stored one.
            For Each row In tmp_datatable.Rows
                row_tmp = filters_dataset.Tables(tmp_col.ColumnName).Rows.Find(row.Item(0))
                If row_tmp Is Nothing Then
                    row_tmp = filters_dataset.Tables(tmp_col.ColumnName).NewRow
                    row_tmp.ItemArray = row.ItemArray
                    filters_dataset.Tables(tmp_col.ColumnName).Rows.Add(row_tmp)
                End If
            Next

            'sort filter (based on order)
            If filters_dataset.Tables(tmp_col.ColumnName).Columns.Contains("ORDER") Then filters_dataset.Tables(tmp_col.ColumnName).DefaultView.Sort = "ORDER ASC"
            filters_dataset.Tables(tmp_col.ColumnName).AcceptChanges()
            'get old selected row (if any)
            Dim old_filter As DevExpress.XtraEditors.LookUpEdit

            old_filter = copert_grid.Controls(tmp_col.ColumnName)

            ' The current selection is kept when it still exists; an empty selection, or one whose
            ' value disappeared, falls back to the first stored row, or to Nothing when the table
            ' is empty.
            If old_filter.EditValue Is Nothing AndAlso filters_dataset.Tables(tmp_col.ColumnName).Rows.Count > 0 Then
                old_filter.EditValue = filters_dataset.Tables(tmp_col.ColumnName).Rows(0).Item(tmp_col.ColumnName)
            ElseIf filters_dataset.Tables(tmp_col.ColumnName).Rows.Find(old_filter.EditValue) Is Nothing Then
                If filters_dataset.Tables(tmp_col.ColumnName).Rows.Count > 0 Then
                    old_filter.EditValue = filters_dataset.Tables(tmp_col.ColumnName).Rows(0).Item(tmp_col.ColumnName)
                Else
                    old_filter.EditValue = Nothing
                End If
            End If

            ' Only tables before this one in filters_dataset contribute to its x position, so the
            ' loop stops when it reaches this table.
            filters_dataset.Tables(tmp_col.ColumnName).ExtendedProperties("WIDTH") = get_max_length(tmp_datatable, "NAME")
            Dim ctrls_pos As Integer = 8
            For Each tbl In filters_dataset.Tables
                If tbl Is filters_dataset.Tables(tmp_col.ColumnName) Then Exit For
                ctrls_pos += tbl.ExtendedProperties("WIDTH") + 10
            Next

            old_filter.Location = New System.Drawing.Point(ctrls_pos, 7)
            old_filter.Size = New System.Drawing.Size(filters_dataset.Tables(tmp_col.ColumnName).ExtendedProperties("WIDTH"), 23)
            old_filter.Refresh()

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Cannot refresh filter datasource with name " & col_name)
            If filters_dataset.Tables.Contains(col_name) Then
                filters_dataset.Tables.Remove(col_name)
            End If
            DevExpress.XtraEditors.XtraMessageBox.Show("Cannot refresh filter.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub

    Friend Sub remove(ByVal col_name As String)
        Try
            ' Both the table and a control with the same name must exist; otherwise nothing is
            ' removed.
            If Not filters_dataset.Tables.Contains(col_name) Then Exit Sub
            If copert_grid.Controls(col_name) Is Nothing Then Exit Sub
            Dim removed_filter As DevExpress.XtraEditors.LookUpEdit = copert_grid.Controls(col_name)
            copert_grid.Controls.RemoveByKey(col_name)
            removed_filter.Dispose()
            filters_dataset.Tables.Remove(col_name)
            ' The grid column is made visible again and the filters are reapplied without this
            ' dropdown.
            grid_view.Columns(col_name).Visible = True
            copert_grid.apply_filters()

        Catch ex As Exception
            ERROR_LOGGER.LOG(ex, "Cannot remove filter with name " & col_name)
            DevExpress.XtraEditors.XtraMessageBox.Show("Cannot remove filter.", VARS.MSGBOX_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
    End Sub

    Friend Sub apply()

        Dim tmp_combo As DevExpress.XtraEditors.LookUpEdit
        Dim tmp_col As COLUMN

        ' The row count is taken before filtering, so columns are best-fitted only when the grid
        ' was empty beforehand.
        Dim row_count As Integer = grid_view.RowCount

        ' The busy flag is raised and lowered only outside loading.
        If Not copert_grid.is_loading Then MAIN_FORM.is_busy = True

        Dim filter As String = ""
        Dim filter_veh As String = ""

        'apply selected filters
        For Each tmp_ctrl As Control In copert_grid.Controls
            If TypeOf tmp_ctrl Is DevExpress.XtraEditors.LookUpEdit Then

                tmp_combo = tmp_ctrl

                ' Dropdowns with no value, a non-numeric value or the -666 "All" key add no
                ' condition.
                If tmp_combo.EditValue Is Nothing OrElse Not IsNumeric(tmp_combo.EditValue) OrElse tmp_combo.EditValue = -666 Then

                    Continue For

                End If

                tmp_col = New COLUMN(tmp_combo.Name, True)

                'check if baseline table contains it 
                'if not, we should join it with tB_VEHICLES to find unfiltered results  
                If tmp_col.IS_VEH_COL AndAlso Not copert_grid.baseline_table.Columns.Contains(tmp_col.ColumnName) Then

                    If filter_veh <> "" Then
                        filter_veh = filter_veh & " AND "
                    End If

                    filter_veh = filter_veh & "(" & tmp_combo.Name & " = " & tmp_combo.EditValue & ")"

                Else

                    If filter <> "" Then
                        filter = filter & " AND "
                    End If

                    filter = filter & "(" & tmp_combo.Name & " = " & tmp_combo.EditValue & ")"

                End If

            End If


        Next

        filter = get_vehilce_filter(filter, filter_veh)

        ' The grid's extra_filter is always ANDed on last.
        If copert_grid.extra_filter <> "" Then
            If filter <> "" Then filter = filter & " AND "
            filter = filter & copert_grid.extra_filter
        End If

        ' BeginUpdate and EndUpdate batch the filter change and the best-fit into one repaint.
        grid_view.BeginUpdate()
        grid_view.ActiveFilter.Clear()

        copert_grid.filter = filter
        copert_grid.enabled_elements()

        'best fit all columns
        If row_count = 0 Then copert_grid.best_fit_columns()
        grid_view.EndUpdate()

        'move to first row 
        grid_view.ClearSelection()
        ' Focus and selection return to the first row and first visible column, which requires at
        ' least one visible column.
        grid_view.FocusedRowHandle = 0
        grid_view.FocusedColumn = grid_view.VisibleColumns(0)
        grid_view.SelectCell(0, grid_view.VisibleColumns(0))

        If Not copert_grid.is_loading Then MAIN_FORM.is_busy = False

    End Sub

    Friend Sub refresh_filters_datasource()
        Dim ctrl_index As Integer

        ' Each dropdown is refreshed first, and the filters are applied once after all of them.
        For ctrl_index = copert_grid.Controls.Count - 1 To 0 Step -1
            If TypeOf copert_grid.Controls(ctrl_index) Is DevExpress.XtraEditors.LookUpEdit Then
                refresh_filter_datasource(copert_grid.Controls(ctrl_index).Name)
            End If
        Next

        copert_grid.apply_filters()
    End Sub

    'get filter for vehicle categories and fuel
    Private Function get_vehilce_filter(Optional filter As String = "", Optional ByVal filter_veh As String = "") As String

        'veh categories filter
        If copert_grid.baseline_table IsNot tB_VEHICLES Then
            ' Appends each clause to the given filter with AND. The vehicle category clause is
            ' added only when the baseline table is not tB_VEHICLES itself and has VEH_ID, and it
            ' receives filter_veh so those conditions apply inside the vehicle filter.
            If copert_grid.baseline_table.Columns.Contains("VEH_ID") Then

                If filter <> "" Then
                    filter = filter & " AND "
                End If

                filter = filter & "(" & PROJECT.vehicle_funcs.get_vehicle_filter(filter_veh) & ")"

            End If
        End If

        'filter bifuel based on project option (hide/show)
        If copert_grid.baseline_table.Columns.Contains("VEH_ID") Then
            ' Secondary bifuel vehicles are excluded by VEH_ID unless the grid is set to show
            ' them.
            If Not copert_grid.show_bifuel_vehs Then
                If filter <> "" Then
                    filter = filter & " AND "
                End If

                filter = filter & " (VEH_ID NOT IN(" & PROJECT.bifuel_funcs.get_ids_string(BIFUEL_TYPE.SECONDARY) & ")) "
            End If
        End If

        Return filter

    End Function

    ''' <summary>
    ''' Names of the filters created without an "All" row, collected through array_insert; an empty
    ''' array when there are none.
    ''' </summary>
    Public ReadOnly Property show_all_cols() As String()
        Get
            Dim show_all_names As String() = {}
            For Each data_table_col As DataTable In filters_dataset.Tables
                If data_table_col.ExtendedProperties("SHOW_ALL") = False Then
                    array_insert(show_all_names, data_table_col.TableName)
                End If
            Next
            Return show_all_names
        End Get
    End Property

End Class
