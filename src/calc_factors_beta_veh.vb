''' <summary>
''' Computes a beta correction factor for one vehicle for every cold pollutant and month, and stores
''' it in tF_CF_BETA_VEH. calc multiplies a per-pollutant reduction from BASE by a per-month beta
''' factor from the project. For example, 0.9 × 0.6 gives 0.54. add_factor then updates the matching
''' row or adds a new one.
''' </summary>
Friend Class calc_factors_beta_veh
    Inherits kernel_base_veh

    Sub New(vehicle As vehicle)
        MyBase.New(vehicle)
    End Sub

    Friend Overrides Sub calc()
        Dim dr_params, dr_param As DataRow
        Dim beta_temperature_reduction As Double
        Dim beta_factor As Double

        For Each POLLUTANT_ID As POLLUTANTS_COLD In CType([Enum].GetValues(GetType(POLLUTANTS_COLD)), POLLUTANTS_COLD())
            For Each MONTH_ID As MONTHS In CType([Enum].GetValues(GetType(MONTHS)), MONTHS())
                dr_params = BASE.tC_PARAMS_BETA_COR.Rows.Find(New Object() {Me.vehicle.id, POLLUTANT_ID})

                ' A pollutant with no BASE parameter row for this vehicle gets no rows for any
                ' month.
                If dr_params Is Nothing Then Continue For
                beta_temperature_reduction = CDbl(PROJECT.row_funcs.get_proj_value(dr_params, PROJECT.tE_PARAMS_BETA_COR, "REDUC", DataRowVersion.Original))

                dr_param = PROJECT.tF_CF_BETA.Rows.Find(New Object() {MONTH_ID})
                beta_factor = PROJECT.row_funcs.get_proj_value(dr_param, PROJECT.tG_CF_BETA, "BETA_FACTOR", DataRowVersion.Original)

                add_factor(Me.vehicle.id, POLLUTANT_ID, MONTH_ID, beta_factor * beta_temperature_reduction)
            Next
        Next
    End Sub

    Private Sub add_factor(VEH_ID As Short, POLLUTANT_ID As POLLUTANTS_COLD, MONTH_ID As MONTHS, factor As Double)
        Dim dr_latest As DataRow = PROJECT.tF_CF_BETA_VEH.Rows.Find(New Object() {VEH_ID, POLLUTANT_ID, MONTH_ID})

        If dr_latest Is Nothing Then
            dr_latest = PROJECT.tF_CF_BETA_VEH.NewRow
            dr_latest("YEAR") = PROJECT.active_year.year_ID
            dr_latest("VEH_ID") = VEH_ID
            dr_latest("POLLUTANT_ID") = POLLUTANT_ID
            dr_latest("MONTH_ID") = MONTH_ID
        End If

        dr_latest("BETA_FACTOR_VEH") = factor

        ' A new row is still detached, so it must be added before AcceptChanges. Accepting makes
        ' the new value the row's Original version.
        If dr_latest.RowState = DataRowState.Detached Then PROJECT.tF_CF_BETA_VEH.Rows.Add(dr_latest)
        dr_latest.AcceptChanges()
    End Sub

End Class
