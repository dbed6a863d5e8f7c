''' <summary>
''' Computes one vehicle's lubricant consumption factor for the active year and writes it into
''' tF_EF_LUBE as the LC factor for every mode except NONE. When the year has lube_effect set, it
''' also writes a CO2 factor derived from it.
''' </summary>
Friend Class calc_factors_lube
    Inherits kernel_base_veh

    Sub New(vehicle As vehicle)
        MyBase.New(vehicle)
    End Sub

    Friend Overrides Sub calc()
        ' A vehicle without lube gets no rows.
        If Not Me.vehicle.has_lube Then Return

        Dim dr_param As DataRow = BASE.tC_PARAMS_LUBE.Rows.Find(New Object() {Me.vehicle.id})
        Dim dr_g As DataRow = PROJECT.row_funcs.get_proj_row(dr_param, PROJECT.tE_PARAMS_LUBE)
        Dim lube_old As Double = CDbl(PROJECT.row_funcs.get_proj_value(dr_param, dr_g, "LUBE_OLD", DataRowVersion.Original))
        Dim lube_new As Double = CDbl(PROJECT.row_funcs.get_proj_value(dr_param, dr_g, "LUBE_NEW", DataRowVersion.Original))
        Dim lube_diff As Double
        Dim lube_interpol As Double

        ' The value moves linearly from LUBE_NEW at year_in to LUBE_OLD ten years later, and stays
        ' at the new value before year_in. For example, new 2 and old 5, four years after year_in,
        ' give 2 + 0.3 × 4 = 3.2.
        If PROJECT.active_year.year_actual <= Me.vehicle.year_in Then
            lube_diff = lube_new
        ElseIf PROJECT.active_year.year_actual >= Me.vehicle.year_in + 10 Then
            lube_diff = lube_old
        Else
            lube_interpol = (lube_old - lube_new) / 10
            lube_diff = lube_new + lube_interpol * (PROJECT.active_year.year_actual - Me.vehicle.year_in)
        End If

        Dim LC_Factor As Double = lube_diff * 1000 / 10000   '### (kg/km) & corrected to (10^-4 kg/km)
        Dim CO2_Factor As Double

        For Each MODE_ID In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
            add_factor(POLLUTANTS.LC, MODE_ID, LC_Factor)
        Next

        If PROJECT.active_year.lube_effect Then
            ' Converts the LC factor to CO2 using the lube's H/C and O/C ratios. For example,
            ' ratio_hc 2 and ratio_oc 0 give 44.011 / 14.027, about 3.14 times the LC factor.
            CO2_Factor = 44.011 / (12.011 + 1.008 * Me.vehicle.lube.ratio_hc + 16 * Me.vehicle.lube.ratio_oc) * LC_Factor

            For Each MODE_ID As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                add_factor(POLLUTANTS.CO2, MODE_ID, CO2_Factor)
            Next
        End If
    End Sub

    Private Sub add_factor(POLLUTANT_ID As POLLUTANTS, MODE_ID As MODES, factor As Object)
        Dim dr_latest As DataRow = PROJECT.tF_EF_LUBE.Rows.Find(New Object() {Me.vehicle.id, POLLUTANT_ID})

        If dr_latest Is Nothing Then
            dr_latest = PROJECT.tF_EF_LUBE.NewRow
            dr_latest("YEAR") = PROJECT.active_year.year_ID
            dr_latest("VEH_ID") = Me.vehicle.id
            dr_latest("POLLUTANT_ID") = POLLUTANT_ID
        End If

        dr_latest(PROJECT.row_funcs.mode_str_by_id(MODE_ID) & "_LUBE_FACTOR") = factor

        If dr_latest.RowState = DataRowState.Detached Then PROJECT.tF_EF_LUBE.Rows.Add(dr_latest)
        ' Accepting makes the stored factor the row's Original version.
        dr_latest.AcceptChanges()
    End Sub

End Class
