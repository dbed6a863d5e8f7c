''' <summary>
''' Shows a grid over the base and project slope/load input tables, with a computed MIN_MAX column
''' giving a speed range for each vehicle. The constructor chooses the tables, and Load passes them
''' to copert_grid, adds the unbound column and its handler, then binds. The handler reads slope and
''' load for the vehicle from the same tables the grid edits, turns them into a key with the
''' vehicle, first technology and EC pollutant, and searches tC_PARAMS_HOT. If that fails, it
''' retries with looser keys. OK, Apply, Cancel and closing all go through copert_grid's submit or
''' cancel_changes.
''' </summary>
Class frm_vehicles_driving

    ''' <summary>
    ''' Base and project tables the grid edits; assigned once in the constructor.
    ''' </summary>
    Private BASE_TABLE, PROJ_TABLE As DataTable

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        BASE_TABLE = BASE.tC_INPUT_VEHICLES_sloap_load
        PROJ_TABLE = PROJECT.tE_INPUT_VEHICLES_sloap_load

    End Sub


    Private Sub frm_Load(sender As Object, e As EventArgs) Handles Me.Load

        '-------------------
        'grid inizialization
        '-------------------
        copert_grid.base_table = BASE_TABLE
        copert_grid.proj_table = PROJ_TABLE

        copert_grid.show_bands = True
        copert_grid.add_filter("CATEGORY_ID", True)

        copert_grid.add_unbound("MIN_MAX", DevExpress.Data.UnboundColumnType.String)
        copert_grid.format_columns({"MIN_MAX"}, ALIGN.CENTER)
        ' Registered before apply_datasource so MIN_MAX has values as soon as rows are bound.
        AddHandler copert_grid.grid_view.CustomUnboundColumnData, AddressOf grid_view_CustomUnboundColumnData


        copert_grid.apply_datasource()

    End Sub

    Private Sub grid_view_CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs)

        If e.IsGetData AndAlso e.Column.FieldName.Equals("MIN_MAX") Then

            Dim current_base_row = TryCast(e.Row, DataRowView).Row

            ' Only off-peak is handled: the fixed OP prefix selects the OP_SLOPE_ID and OP_LOAD
            ' columns.
            Dim MODE As MODES = MODES.OFF_PEAK
            Dim hot_prefix = "OP"

            Dim vehicle_x_fk As Short
            Dim curr_b_veh_row, curr_b_slope_row, curr_p_slope_row As DataRow
            Dim tech_x_fk As Short
            Dim pollutant_x_fk As Short
            Dim mode_x_fk As Short
            Dim slope_x_fk As Short
            Dim load_x_fk As Short

            Dim tmp_min_speed, tmp_max_speed As Double
            Dim tmp_val As String

            '------------------------------------------------
            'get MIN - MAX SPEED from HOT PARAMETERS TABLE
            '------------------------------------------------
            vehicle_x_fk = current_base_row("VEH_ID")


            curr_b_veh_row = BASE.tB_VEHICLES.Rows.Find({vehicle_x_fk})

            curr_b_slope_row = BASE.tC_INPUT_VEHICLES_sloap_load.Rows.Find({vehicle_x_fk})
            curr_p_slope_row = PROJECT.tE_INPUT_VEHICLES_sloap_load.Rows.Find({vehicle_x_fk})


            tech_x_fk = -1
            ' -1 stands in the key for a null 1_TECH_ID, and likewise for an unset mode, slope or
            ' load.
            If Not curr_b_veh_row("1_TECH_ID") Is DBNull.Value Then tech_x_fk = curr_b_veh_row("1_TECH_ID")

            pollutant_x_fk = POLLUTANTS.EC

            mode_x_fk = -1
            ' Mode enters the key only when the vehicle has no slope/load row.
            If curr_b_slope_row Is Nothing Then mode_x_fk = MODE

            slope_x_fk = -1
            ' Slope and load are read with the Current row version, while the speeds below use
            ' Original.
            If Not curr_b_slope_row Is Nothing Then slope_x_fk = row_funcs.get_proj_value(curr_b_slope_row, curr_p_slope_row, hot_prefix & "_SLOPE_ID", DataRowVersion.Current)

            load_x_fk = -1
            If Not curr_b_slope_row Is Nothing Then
                Dim curr_load As Double = row_funcs.get_proj_value(curr_b_slope_row, curr_p_slope_row, hot_prefix & "_LOAD", DataRowVersion.Current)
                ' Buckets: load under 0.25 gives 1, from 0.25 to under 0.75 gives 2, 0.75 or more
                ' gives 3; e.g. 0.8 gives 3. NaN leaves -1.
                If curr_load < 0.25 Then
                    load_x_fk = 1
                ElseIf curr_load >= 0.25 And curr_load < 0.75 Then
                    load_x_fk = 2
                ElseIf curr_load >= 0.75 Then
                    load_x_fk = 3
                End If
            End If


            ' The array order must match the primary key columns of tC_PARAMS_HOT, as Rows.Find
            ' pairs them by position.
            Dim param_hot_base_row As DataRow = BASE.tC_PARAMS_HOT.Rows.Find({vehicle_x_fk, tech_x_fk, pollutant_x_fk, mode_x_fk, slope_x_fk, load_x_fk})
            'cerco altri parametri

            If param_hot_base_row Is Nothing Then
                ' Retry with mode, slope and load all -1; if that also fails, retry once more with
                ' mode set to off-peak.
                mode_x_fk = -1
                slope_x_fk = -1
                load_x_fk = -1
                param_hot_base_row = BASE.tC_PARAMS_HOT.Rows.Find({vehicle_x_fk, tech_x_fk, pollutant_x_fk, mode_x_fk, slope_x_fk, load_x_fk})

                If param_hot_base_row Is Nothing Then

                    mode_x_fk = MODE
                    param_hot_base_row = BASE.tC_PARAMS_HOT.Rows.Find({vehicle_x_fk, tech_x_fk, pollutant_x_fk, mode_x_fk, slope_x_fk, load_x_fk})

                End If
            End If

            If Not param_hot_base_row Is Nothing Then

                Dim param_hot_proj_row As DataRow = row_funcs.get_proj_row(param_hot_base_row, PROJECT.tE_PARAMS_HOT)

                tmp_min_speed = row_funcs.get_proj_value(param_hot_base_row, param_hot_proj_row, "MIN_SPEED", DataRowVersion.Original)
                tmp_max_speed = row_funcs.get_proj_value(param_hot_base_row, param_hot_proj_row, "MAX_SPEED", DataRowVersion.Original)

                tmp_val = tmp_min_speed & " - " & tmp_max_speed

            Else

                ' The fixed range 0 - 130 is shown when no key finds a parameter row.
                tmp_val = "0 - 130"

            End If
            e.Value = tmp_val
        End If
    End Sub

    Private Sub frm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not e.CloseReason.Equals(CloseReason.MdiFormClosing) Then
            ' The check is skipped when the MDI parent is closing; otherwise a False result from
            ' cancel_changes(True) keeps the form open.
            e.Cancel = Not copert_grid.cancel_changes(True)
        End If
    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click, btn_apply.Click
        ' OK and Apply share this handler; nothing else happens if submit fails, and only OK
        ' closes the form.
        If Not copert_grid.submit Then Exit Sub

        If sender Is btn_ok Then Me.Close()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' Me.Close raises FormClosing, so cancel_changes(True) runs after this call.
        copert_grid.cancel_changes(False)
        Me.Close()
    End Sub

End Class
