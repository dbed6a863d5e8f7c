''' <summary>
''' Builds mileage-degradation factors for one vehicle. For each of its tC_PARAMS_MILDEG rows, the
''' projected parameters give values that are linear in mileage at 19 and 63 km/h. These are
''' interpolated at each mode's speed and stored per pollutant in tF_CF_MIL_DEG, with one column per
''' mode.
''' </summary>
Class calc_mil_deg
    Inherits kernel_base_veh

    Sub New(vehicle As vehicle)

        MyBase.New(vehicle)
    End Sub

    Friend Overrides Sub calc()
        Dim row_mildeg As DataRow
        Dim row_mayor As DataRow
        Dim mil_deg_ac_urban, mil_deg_bc_urban, mil_deg_ac_rural, mil_deg_bc_rural As Double
        Dim mil_deg_factor As Double
        Dim speed As Double
        Dim cumulative_mileage As Double

        cumulative_mileage = vehicle.cummulative_mileage
        For Each row_mildeg In BASE.tC_PARAMS_MILDEG.Select("VEH_ID = " & vehicle.id)
            row_mayor = row_funcs.get_proj_row(row_mildeg, tE_PARAMS_MILDEG)

            Dim mil_max As Double = row_funcs.get_proj_value(row_mildeg, row_mayor, "MAX_MIL", DataRowVersion.Original)
            cumulative_mileage = vehicle.cummulative_mileage
            ' Mileage is capped per parameter row and reset on each pass, so one row's cap never
            ' carries into the next; e.g. 180000 km against MAX_MIL 120000 uses 120000.
            If cumulative_mileage > mil_max Then cumulative_mileage = mil_max

            mil_deg_ac_urban = row_funcs.get_proj_value(row_mildeg, row_mayor, "KM19_AM", DataRowVersion.Original)
            mil_deg_bc_urban = row_funcs.get_proj_value(row_mildeg, row_mayor, "KM19_BM", DataRowVersion.Original)

            mil_deg_ac_rural = row_funcs.get_proj_value(row_mildeg, row_mayor, "KM63_AM", DataRowVersion.Original)
            mil_deg_bc_rural = row_funcs.get_proj_value(row_mildeg, row_mayor, "KM63_BM", DataRowVersion.Original)

            For Each Mode_id As MODES In System.Enum.GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                speed = vehicle.speed_by_mode(Mode_id)

                If speed < 19 Then
                    speed = 19
                ElseIf speed > 63 Then
                    speed = 63
                End If

                ' Interpolates between the 19 km/h value U and the 63 km/h value R across their 44
                ' km/h span; e.g. U 1.1, R 1.3 and speed 41 give 1.1 + 22 * 0.2 / 44 = 1.2.
                mil_deg_factor = mil_deg_ac_urban * cumulative_mileage + mil_deg_bc_urban + (speed - 19) * ((mil_deg_ac_rural * cumulative_mileage + mil_deg_bc_rural) - (mil_deg_ac_urban * cumulative_mileage + mil_deg_bc_urban)) / 44
                mil_deg_factor = If(mil_deg_factor <= 0, 1, mil_deg_factor)
                add_factor(row_mildeg("POLLUTANT_ID"), Mode_id, mil_deg_factor)
            Next
        Next
    End Sub


    ''' <summary>
    ''' Rows are keyed by vehicle and pollutant, so each mode of one pollutant fills its own
    ''' &lt;mode&gt;_MIL_DEG_FACTOR column in the same row.
    ''' </summary>
    Private Sub add_factor(POLLUTANT_ID As POLLUTANTS, MODE_ID As MODES, factor As Object)

        Dim row As DataRow

        row = tF_CF_MIL_DEG.Rows.Find({vehicle.id, POLLUTANT_ID})

        If row Is Nothing Then
            row = tF_CF_MIL_DEG.NewRow
            row("YEAR") = active_year.year_ID
            row("VEH_ID") = vehicle.id
            row("POLLUTANT_ID") = POLLUTANT_ID
        End If

        row(row_funcs.mode_str_by_id(MODE_ID) & "_MIL_DEG_FACTOR") = factor

        If row.RowState = DataRowState.Detached Then tF_CF_MIL_DEG.Rows.Add(row)

        row.AcceptChanges()

    End Sub

End Class
