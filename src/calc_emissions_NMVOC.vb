''' <summary>
''' Splits vehicle NMVOC into individual species and adds direct estimates for some species. Each
''' species in BASE.tA_NMVOC is processed only if it has a parameter row for this vehicle. ALKINES
''' species take a share of the hot, cold and evaporative NMVOC totals already stored in
''' PROJECT.tH_EMISSIONS. PAH_POP and FURANS species are computed as hot emissions from their
''' factor, mileage and population. get_emissions reads the stored totals, so they must be filled
''' before calc runs, and add_emission accumulates each result into a per-vehicle row and a
''' per-species total row.
''' </summary>
Class calc_emissions_NMVOC : Inherits kernel_base_veh

    Sub New(vehicle As vehicle)
        MyBase.New(vehicle)
    End Sub

    Friend Overrides Sub calc()
        Dim K As Double
        For Each row_NM As DataRow In BASE.tA_NMVOC.Rows
            Dim PARAM_base As DataRow
            Dim NMVOC_ID = CType(row_NM.Item("NMVOC_ID"), Short)
            Dim NMV = New nmvoc(NMVOC_ID)

            ' Species without a parameter row for this vehicle are skipped and contribute nothing.
            PARAM_base = BASE.tC_PARAMS_NMVOC.Rows.Find({vehicle.id, NMVOC_ID})
            If PARAM_base Is Nothing Then Continue For

            Dim hot_cold As Double = PROJECT.row_funcs.get_proj_value(PARAM_base, PROJECT.tE_PARAMS_NMVOC, "HOT_COLD", DataRowVersion.Original)
            '3996-4197 COPERT 3.19.3
            Select Case NMV.category
                Case NMVOC_CATS.ALKINES
                    Dim EVAP_EtOH As Double = PROJECT.row_funcs.get_proj_value(PARAM_base, PROJECT.tE_PARAMS_NMVOC, "EVAP_ETHANOL", DataRowVersion.Original)
                    K = 1000

                    '=======MASS_PER_CONS
                    Dim EMISS As Object = get_emissions(EMISSIONS.HOT)
                    ' Example: a hot NMVOC total of 2.0 and hot_cold 0.05 add 0.05 × 2.0 × 1000 =
                    ' 100 for this species; a missing total adds nothing.
                    If EMISS IsNot Nothing Then add_emission(EMISSIONS.HOT, NMVOC_ID, hot_cold * EMISS * K)

                    EMISS = get_emissions(EMISSIONS.COLD)
                    If EMISS IsNot Nothing Then add_emission(EMISSIONS.COLD, NMVOC_ID, hot_cold * EMISS * K)
                    '=======COPERT_4 EVAP
                    EMISS = get_emissions(EMISSIONS.EVAP)
                    ' The evaporative share uses EVAP_ETHANOL instead of hot_cold.
                    If EMISS IsNot Nothing Then add_emission(EMISSIONS.EVAP, NMVOC_ID, EVAP_EtOH * EMISS * K)

                Case NMVOC_CATS.PAH_POP, NMVOC_CATS.FURANS

                    If NMV.category = NMVOC_CATS.PAH_POP Then
                        K = 1 * 10 ^ -9
                    ElseIf NMV.category = NMVOC_CATS.FURANS Then
                        K = 1 * 10 ^ -13
                    End If
                    Dim cf As Integer = 1
                    ' cf divides the factor: it is 5 for both 50 moped segments, 2 for
                    ' MOTORCYCLES_2_STROKE_50 and 1 otherwise. Example: hot_cold 10, cf 5, mileage
                    ' 1000, population 2 and K 1e-9 give 2 × 1000 × 2 × 1e-9 = 4e-6.
                    If vehicle.segment_id = SEGEMENTS.MOPEDS_2_STROKE_50 Or vehicle.segment_id = SEGEMENTS.MOPEDS_4_STROKE_50 Then cf = 5
                    If vehicle.segment_id = SEGEMENTS.MOTORCYCLES_2_STROKE_50 Then cf = 2
                    Dim EMISS As Object = ((hot_cold / cf) * vehicle.mileageTotal * vehicle.population * K)
                    add_emission(EMISSIONS.HOT, NMVOC_ID, EMISS)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Returns Nothing when no stored row exists or every mode column is DBNull, so callers can
    ''' skip that emission type. Otherwise it returns the sum of the non-null mode columns, leaving
    ''' out MODES.NONE.
    ''' </summary>
    Private Function get_emissions(EMISSION_ID As EMISSIONS) As Object
        Dim RES = Nothing
        Dim ROW_E = PROJECT.tH_EMISSIONS.Rows.Find({EMISSION_ID, vehicle.id, POLLUTANTS.NMVOC})
        If ROW_E IsNot Nothing Then
            For Each mode As MODES In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                If ROW_E.Item(PROJECT.row_funcs.mode_str_by_id(mode) & "_EMISSIONS") Is DBNull.Value Then Continue For
                If RES Is Nothing Then RES = 0.0
                RES += CType(ROW_E.Item(PROJECT.row_funcs.mode_str_by_id(mode) & "_EMISSIONS"), Double)
            Next
        End If

        Return RES
    End Function
    Private Sub add_emission(EMISSION_ID As EMISSIONS, NMVOC_ID As Short, val As Object)
        If val IsNot DBNull.Value Then
            If val < 0 Then val = 0
        End If
        If Double.IsNaN(val) Then val = val
        Dim row = PROJECT.tH_NMVOC.Rows.Find({EMISSION_ID, vehicle.id, NMVOC_ID})
        If row Is Nothing Then
            row = PROJECT.tH_NMVOC.NewRow
            row.Item("YEAR") = PROJECT.active_year.year_ID
            row.Item("EMISSION_ID") = EMISSION_ID
            row.Item("VEH_ID") = vehicle.id
            row.Item("NMVOC_ID") = NMVOC_ID
        End If

        ' The first call for a key stores the value and later calls add to it, so running calc
        ' twice without clearing the table doubles the result.
        If row.Item("TL_NMVOC") Is DBNull.Value Then
            row.Item("TL_NMVOC") = val
        Else
            row.Item("TL_NMVOC") += val
        End If

        If row.RowState = DataRowState.Detached Then PROJECT.tH_NMVOC.Rows.Add(row)
        ' AcceptChanges marks the row Unchanged, which makes the accumulated value its Original
        ' version.
        row.AcceptChanges()

        ' The total table is keyed by emission type and species only, so it sums this value over
        ' every vehicle.
        row = PROJECT.tH_NMVOC_TOTAL.Rows.Find({EMISSION_ID, NMVOC_ID})
        If row Is Nothing Then
            row = PROJECT.tH_NMVOC_TOTAL.NewRow
            row.Item("YEAR") = PROJECT.active_year.year_ID
            row.Item("EMISSION_ID") = EMISSION_ID

            row.Item("NMVOC_ID") = NMVOC_ID
        End If

        If row.Item("TL_NMVOC") Is DBNull.Value Then
            row.Item("TL_NMVOC") = val
        Else
            row.Item("TL_NMVOC") += val
        End If

        If row.RowState = DataRowState.Detached Then PROJECT.tH_NMVOC_TOTAL.Rows.Add(row)
        row.AcceptChanges()

    End Sub

End Class
