' Builds hot emission factors for one vehicle, for each hot pollutant and each mode except NONE,
' and writes two values per mode: a base value to tF_EF_HOT_BASE and a final value to
' tF_EF_HOT_FINAL. For each technology, calc finds the best matching tC_PARAMS_HOT row, evaluates
' its speed formula with NCalc in equation_result, applies corrections and adds the result
' weighted by the technology's share. FC runs first because the bio-fuel step for the other
' pollutants reads the final FC factor already stored for the same mode. add_factor accepts each
' change so that later reads of the Original version see it.
Imports NCalc

Friend Class calc_factors_hot
    Inherits kernel_base_veh

    Sub New(vehicle As vehicle)
        MyBase.New(vehicle)
    End Sub

    Friend Overrides Sub calc()
        Dim dr_params_hot_base, dr_params_proj, dr_params_hot_base_nc, dr_mil_deg, dr_fuel_eff, dr_author As DataRow
        Dim TECH_ID As Short
        Dim POLLUTANT_ID As POLLUTANTS_HOT
        Dim MODE_ID As MODES
        Dim tmp_factor As Double
        Dim tmp_factor_nc As Double
        Dim tmp_FC_factor As Double
        ' Key layout for tC_PARAMS_HOT: vehicle, technology, pollutant, mode, slope, load. Slot 0
        ' is fixed for the whole run, and the other slots are overwritten before each lookup.
        Dim find_key(5) As Object
        Dim find_key_nc(5) As Object

        find_key(0) = Me.vehicle.id

        ' The sort key puts FC (0) before every other pollutant (1). OrderBy is stable, so the
        ' rest keep their enum order.
        For Each POLLUTANT_ID In [Enum].GetValues(GetType(POLLUTANTS_HOT)).Cast(Of POLLUTANTS_HOT).OrderBy(Function(v) If(v = POLLUTANTS_HOT.FC, 0, 1))
            ' In fuel-balance runs only FC factors are computed.
            If is_fuel_balance AndAlso POLLUTANT_ID <> POLLUTANTS_HOT.FC Then Continue For

            find_key(2) = POLLUTANT_ID

            dr_fuel_eff = PROJECT.tF_CF_FUEL_EFFECTS.Rows.Find(New Object() {Me.vehicle.id, POLLUTANT_ID})
            dr_mil_deg = PROJECT.tF_CF_MIL_DEG.Rows.Find(New Object() {Me.vehicle.id, POLLUTANT_ID})
            ' This is the vehicle's final FC row, used only for non-FC pollutants in the RF_BIO
            ' step. Because FC runs first, by then it carries the FC factors this run has written.
            dr_author = PROJECT.tF_EF_HOT_FINAL.Rows.Find(New Object() {Me.vehicle.id, POLLUTANTS_HOT.FC})
            Dim dr_eff_impr As DataRow = BASE.tC_PARAMS_EFFICIENCY.Rows.Find(New Object() {Me.vehicle.id, POLLUTANT_ID})

            For Each MODE_ID In [Enum].GetValues(GetType(MODES)).Cast(Of MODES).Where(Function(z) Not z.Equals(MODES.NONE))
                Dim speed As Double = vehicle.speed_by_mode(MODE_ID)
                Dim tmp_factor_nc_tmp, tmp_factor_tmp As Double

                ' Both sums restart for each mode and collect the technology-weighted
                ' contributions.
                tmp_factor_nc = 0
                tmp_factor = 0

                ' A negative speed writes nothing for this mode. A zero speed passes this test,
                ' and equation_result then yields 0 for each technology.
                If speed >= 0 Then
                    ' Passenger cars and light commercial vehicles take NH3 and N2O from
                    ' calc_factor_N2O_NH3 instead of the speed formulas. The technology loop and
                    ' the RF, mileage and efficiency corrections are skipped, and base equals
                    ' final.
                    If (Me.vehicle.category_id = VEH_CATS.PC Or Me.vehicle.category_id = VEH_CATS.LCV) AndAlso (POLLUTANT_ID = POLLUTANTS_HOT.NH3 Or POLLUTANT_ID = POLLUTANTS_HOT.N2O) Then
                        tmp_factor = calc_factor_N2O_NH3(N2ONH3_MODES.HOT, POLLUTANT_ID, MODE_ID)

                        If dr_fuel_eff IsNot Nothing Then
                            dr_params_proj = PROJECT.row_funcs.get_proj_row(dr_fuel_eff, PROJECT.tG_CF_FUEL_EFFECTS)
                            tmp_factor *= PROJECT.row_funcs.get_proj_value(dr_fuel_eff, dr_params_proj, "FUEL_EFFECTS_FACTOR", DataRowVersion.Original)
                        End If

                        ' The same fuel-effects row also scales the value by its own FACTOR
                        ' column, on top of the project-resolved FUEL_EFFECTS_FACTOR.
                        If dr_fuel_eff IsNot Nothing Then tmp_factor *= dr_fuel_eff("FACTOR")

                        tmp_factor_nc = tmp_factor
                    Else
                        For Each TECH_ID In vehicle.techs
                            find_key(1) = TECH_ID
                            dr_params_hot_base = Nothing
                            dr_params_hot_base_nc = Nothing

                            ' Lookup order: first a slope-and-load row for mode NONE, then the
                            ' mode-independent row, then a row for this mode. Each is tried with
                            ' this technology and then with technology -1.
                            If vehicle.has_slope Then
                                find_key(3) = MODES.NONE
                                find_key(4) = vehicle.slope_id_by_mode(MODE_ID)

                                Dim load As Double = vehicle.load_by_mode(MODE_ID)

                                ' Load is bucketed: below 0.25 is LOAD_0, from 0.25 up to but not
                                ' including 0.75 is LOAD_50, and 0.75 or more is LOAD_100. For
                                ' example, 0.6 selects LOAD_50.
                                If load < 0.25 Then
                                    find_key(5) = LOADS.LOAD_0
                                ElseIf load >= 0.25 And load < 0.75 Then
                                    find_key(5) = LOADS.LOAD_50
                                ElseIf load >= 0.75 Then
                                    find_key(5) = LOADS.LOAD_100
                                End If

                                dr_params_hot_base = BASE.tC_PARAMS_HOT.Rows.Find(find_key)
                                If dr_params_hot_base Is Nothing Then dr_params_hot_base = get_row_with_tech(find_key, CShort(-1))
                            End If

                            ' Reached when there is no slope data or no slope row matched. Slots 3
                            ' to 5 are reset so the fallback ignores slope and load.
                            If dr_params_hot_base Is Nothing Then
                                find_key(3) = MODES.NONE
                                find_key(4) = SLOPES.NONE
                                find_key(5) = LOADS.NONE

                                dr_params_hot_base = BASE.tC_PARAMS_HOT.Rows.Find(find_key)
                                If dr_params_hot_base Is Nothing Then
                                    dr_params_hot_base = get_row_with_tech(find_key, CShort(-1))
                                End If

                                ' Last resort: a row for this specific mode, still with no slope
                                ' or load.
                                If dr_params_hot_base Is Nothing Then
                                    find_key(3) = MODE_ID
                                    dr_params_hot_base = BASE.tC_PARAMS_HOT.Rows.Find(find_key)
                                    If dr_params_hot_base Is Nothing Then
                                        dr_params_hot_base = get_row_with_tech(find_key, CShort(-1))
                                    End If
                                End If
                            End If

                            ' A technology with no matching row contributes nothing, and the
                            ' shares of the other technologies are not rescaled to make up for it.
                            If dr_params_hot_base Is Nothing Then
                                Continue For
                            End If

                            tmp_factor_tmp = equation_result(speed, dr_params_hot_base)

                            ' The CO2 correction is applied before the base value is copied, so
                            ' when the base is taken from this same result it includes the
                            ' correction too.
                            If POLLUTANT_ID = POLLUTANTS_HOT.FC AndAlso PROJECT.active_year.co2_effect AndAlso Me.vehicle.has_CO2 Then
                                tmp_factor_tmp *= calc_CO2_reduction()
                            End If

                            ' A named base-equation vehicle supplies the base value. Its row is
                            ' tried with technology -1 and then with this technology, first
                            ' mode-independent and then for this mode, always with no slope or
                            ' load.
                            If dr_params_hot_base("BASE_EQUATION_VEH_ID") IsNot DBNull.Value Then
                                find_key_nc(0) = dr_params_hot_base("BASE_EQUATION_VEH_ID")
                                find_key_nc(1) = -1
                                find_key_nc(2) = POLLUTANT_ID
                                find_key_nc(3) = MODES.NONE
                                find_key_nc(4) = SLOPES.NONE
                                find_key_nc(5) = LOADS.NONE

                                dr_params_hot_base_nc = BASE.tC_PARAMS_HOT.Rows.Find(find_key_nc)

                                If dr_params_hot_base_nc Is Nothing Then
                                    dr_params_hot_base_nc = get_row_with_tech(find_key_nc, TECH_ID)
                                End If

                                If dr_params_hot_base_nc Is Nothing Then
                                    find_key_nc(3) = MODE_ID
                                    dr_params_hot_base_nc = BASE.tC_PARAMS_HOT.Rows.Find(find_key_nc)

                                    If dr_params_hot_base_nc Is Nothing Then
                                        dr_params_hot_base_nc = get_row_with_tech(find_key_nc, TECH_ID)
                                    End If
                                End If

                                ' Without a row for that vehicle, the base value is the vehicle's own, as
                                ' when no base vehicle is named.
                                tmp_factor_nc_tmp = If(dr_params_hot_base_nc Is Nothing, tmp_factor_tmp, equation_result(speed, dr_params_hot_base_nc))
                            Else
                                tmp_factor_nc_tmp = tmp_factor_tmp
                            End If

                            ' Project counterpart of the parameter row; RF and RF_BIO below are
                            ' read through it with get_proj_value.
                            dr_params_proj = PROJECT.row_funcs.get_proj_row(dr_params_hot_base, PROJECT.tE_PARAMS_HOT)

                            ' An RF value scales the final value by (1 − RF), so RF 0.2 keeps 80
                            ' %. The base value is scaled only when HAS_RF is set, and an empty RF
                            ' leaves both values untouched.
                            If PROJECT.row_funcs.get_proj_value(dr_params_hot_base, dr_params_proj, "RF", DataRowVersion.Original) IsNot DBNull.Value Then
                                tmp_factor_tmp *= (1 - PROJECT.row_funcs.get_proj_value(dr_params_hot_base, dr_params_proj, "RF", DataRowVersion.Original))
                                If dr_params_hot_base("HAS_RF") Then tmp_factor_nc_tmp *= (1 - PROJECT.row_funcs.get_proj_value(dr_params_hot_base, dr_params_proj, "RF", DataRowVersion.Original))
                            End If

                            ' Splits the final value by fuel energy share: the fossil part stays
                            ' whole and the bio part is scaled by (1 − RF_BIO). Dividing by the FC
                            ' factor and multiplying back cancels out. For example, value 10,
                            ' fossil 0.9, bio 0.1 and RF_BIO 0.5 give 10 × (0.9 + 0.05) = 9.5. A
                            ' zero FC factor yields NaN, which add_factor stores as 0. The base
                            ' value is never split, and a zero value skips this step.
                            If tmp_factor_tmp <> 0 AndAlso POLLUTANT_ID <> POLLUTANTS_HOT.FC AndAlso PROJECT.row_funcs.get_proj_value(dr_params_hot_base, dr_params_proj, "RF_BIO", DataRowVersion.Original) IsNot DBNull.Value Then
                                tmp_FC_factor = PROJECT.row_funcs.get_proj_value(dr_author, PROJECT.tG_EF_HOT_FINAL, PROJECT.row_funcs.mode_str_by_id(MODE_ID) & "_HOT_FACTOR", DataRowVersion.Original)
                                tmp_factor_tmp = (tmp_factor_tmp / tmp_FC_factor * vehicle.fuel.fuel_fossil.energy_perc + tmp_factor_tmp * (1 - PROJECT.row_funcs.get_proj_value(dr_params_hot_base, dr_params_proj, "RF_BIO", DataRowVersion.Original)) / tmp_FC_factor * vehicle.fuel.fuel_bio.energy_perc) * tmp_FC_factor
                            End If

                            ' Fuel effects scale the final and base values alike.
                            If dr_fuel_eff IsNot Nothing Then
                                dr_params_proj = PROJECT.row_funcs.get_proj_row(dr_fuel_eff, PROJECT.tG_CF_FUEL_EFFECTS)
                                tmp_factor_tmp *= PROJECT.row_funcs.get_proj_value(dr_fuel_eff, dr_params_proj, "FUEL_EFFECTS_FACTOR", DataRowVersion.Original)
                                tmp_factor_nc_tmp *= PROJECT.row_funcs.get_proj_value(dr_fuel_eff, dr_params_proj, "FUEL_EFFECTS_FACTOR", DataRowVersion.Original)
                            End If

                            ' Mileage degradation uses the project-resolved factor for the final
                            ' value. The base value uses the row's own column, and only when
                            ' HAS_MIL_DEG is set.
                            If dr_mil_deg IsNot Nothing Then
                                dr_params_proj = PROJECT.row_funcs.get_proj_row(dr_mil_deg, PROJECT.tG_CF_MIL_DEG)
                                tmp_factor_tmp *= PROJECT.row_funcs.get_proj_value(dr_mil_deg, dr_params_proj, PROJECT.row_funcs.mode_str_by_id(MODE_ID) & "_MIL_DEG_FACTOR", DataRowVersion.Original)
                                If dr_params_hot_base("HAS_MIL_DEG") Then tmp_factor_nc_tmp *= dr_mil_deg(PROJECT.row_funcs.mode_str_by_id(MODE_ID) & "_MIL_DEG_FACTOR")
                            End If

                            ' Efficiency improvement scales the final and base values alike.
                            If dr_eff_impr IsNot Nothing Then
                                dr_params_proj = PROJECT.row_funcs.get_proj_row(dr_eff_impr, PROJECT.tE_PARAMS_EFFICIENCY)
                                tmp_factor_tmp *= PROJECT.row_funcs.get_proj_value(dr_eff_impr, dr_params_proj, "EFF_IMPROV", DataRowVersion.Original)
                                tmp_factor_nc_tmp *= PROJECT.row_funcs.get_proj_value(dr_eff_impr, dr_params_proj, "EFF_IMPROV", DataRowVersion.Original)
                            End If

                            ' Weighted sum over technologies: shares 0.7 and 0.3 with values 2 and
                            ' 4 give 1.4 + 1.2 = 2.6.
                            tmp_factor_nc += tmp_factor_nc_tmp * vehicle.perc_by_tech_id(TECH_ID)
                            tmp_factor += tmp_factor_tmp * vehicle.perc_by_tech_id(TECH_ID)
                        Next
                    End If

                    add_factor(POLLUTANT_ID, MODE_ID, tmp_factor, tmp_factor_nc)
                ElseIf speed = 0 Then
                    add_factor(POLLUTANT_ID, MODE_ID, 0, 0)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Upserts one mode column in two rows keyed by vehicle and pollutant: the base value in
    ''' tF_EF_HOT_BASE and the final value in tF_EF_HOT_FINAL. Each row is accepted at once so the
    ''' value becomes its Original version, which is what calc reads back from the FC final row.
    ''' </summary>
    Private Sub add_factor(POLLUTANT_ID As POLLUTANTS, MODE_ID As MODES, factor As Object, factor_base As Object)
        Dim dr_latest As DataRow = PROJECT.tF_EF_HOT_BASE.Rows.Find(New Object() {Me.vehicle.id, POLLUTANT_ID})

        If dr_latest Is Nothing Then
            dr_latest = PROJECT.tF_EF_HOT_BASE.NewRow
            dr_latest("YEAR") = PROJECT.active_year.year_ID
            dr_latest("VEH_ID") = Me.vehicle.id
            dr_latest("POLLUTANT_ID") = POLLUTANT_ID
        End If

        dr_latest(PROJECT.row_funcs.mode_str_by_id(MODE_ID) & "_HOT_FACTOR") = factor_base

        If dr_latest.RowState = DataRowState.Detached Then PROJECT.tF_EF_HOT_BASE.Rows.Add(dr_latest)
        dr_latest.AcceptChanges()

        ' Only the final value has NaN replaced by 0; a NaN base value is stored as it is.
        If Double.IsNaN(factor) Then factor = 0

        dr_latest = PROJECT.tF_EF_HOT_FINAL.Rows.Find(New Object() {Me.vehicle.id, POLLUTANT_ID})

        If dr_latest Is Nothing Then
            dr_latest = PROJECT.tF_EF_HOT_FINAL.NewRow
            dr_latest("YEAR") = PROJECT.active_year.year_ID
            dr_latest("VEH_ID") = Me.vehicle.id
            dr_latest("POLLUTANT_ID") = POLLUTANT_ID
        End If

        dr_latest(PROJECT.row_funcs.mode_str_by_id(MODE_ID) & "_HOT_FACTOR") = factor

        If dr_latest.RowState = DataRowState.Detached Then PROJECT.tF_EF_HOT_FINAL.Rows.Add(dr_latest)

        dr_latest.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Evaluates the formula text that tA_EQUATION holds for the parameter row, using NCalc at the
    ''' given speed. Speed is clamped to the row's MIN_SPEED to MAX_SPEED range, and the
    ''' coefficients come from the row or its project counterpart. Negative results become 0.
    ''' </summary>
    Private Function equation_result(speed As Double, data_row_param As DataRow) As Double
        Dim res As Double
        Dim formula As String
        Dim dr_g As DataRow
        Dim dr_dat As DataRow
        Dim params(4) As Object

        ' A zero speed returns 0 before any lookup or clamping.
        If speed = 0 Then Return 0
        dr_g = PROJECT.row_funcs.get_proj_row(data_row_param, PROJECT.tE_PARAMS_HOT)
        dr_dat = BASE.tA_EQUATION.Rows.Find(New Object() {data_row_param("EQUATION_ID")})

        formula = dr_dat("NAME").ToString.Trim
        ' Rewrites upper-case function names to the Log, Exp and Pow spelling of NCalc's built-in
        ' functions.
        formula = formula.Replace("LOG", "Log")
        formula = formula.Replace("EXP", "Exp")
        formula = formula.Replace("POW", "Pow")
        Dim ncalc_ex As Expression = New Expression(formula)

        ' For example, speed 5 with MIN_SPEED 10 is evaluated as 10, and speed 150 with MAX_SPEED
        ' 130 as 130.
        If speed < PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "MIN_SPEED", DataRowVersion.Original) Then speed = CDbl(PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "MIN_SPEED", DataRowVersion.Original))
        If speed > PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "MAX_SPEED", DataRowVersion.Original) Then speed = CDbl(PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "MAX_SPEED", DataRowVersion.Original))
        ncalc_ex.Parameters.Item("SPEED") = speed
        ncalc_ex.Parameters.Item("E") = Math.E

        ' Only non-empty coefficients are set, so a formula can use any subset of ALPHA to THITA.
        If PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "ALPHA", DataRowVersion.Original) IsNot DBNull.Value Then ncalc_ex.Parameters.Item("ALPHA") = PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "ALPHA", DataRowVersion.Original)
        If PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "BETA", DataRowVersion.Original) IsNot DBNull.Value Then ncalc_ex.Parameters.Item("BETA") = PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "BETA", DataRowVersion.Original)
        If PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "GAMMA", DataRowVersion.Original) IsNot DBNull.Value Then ncalc_ex.Parameters.Item("GAMMA") = PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "GAMMA", DataRowVersion.Original)
        If PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "DELTA", DataRowVersion.Original) IsNot DBNull.Value Then ncalc_ex.Parameters.Item("DELTA") = PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "DELTA", DataRowVersion.Original)
        If PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "EPSILON", DataRowVersion.Original) IsNot DBNull.Value Then ncalc_ex.Parameters.Item("EPSILON") = PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "EPSILON", DataRowVersion.Original)
        If PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "ZITA", DataRowVersion.Original) IsNot DBNull.Value Then ncalc_ex.Parameters.Item("ZITA") = PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "ZITA", DataRowVersion.Original)
        If PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "HTA", DataRowVersion.Original) IsNot DBNull.Value Then ncalc_ex.Parameters.Item("HTA") = PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "HTA", DataRowVersion.Original)
        If PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "THITA", DataRowVersion.Original) IsNot DBNull.Value Then ncalc_ex.Parameters.Item("THITA") = PROJECT.row_funcs.get_proj_value(data_row_param, dr_g, "THITA", DataRowVersion.Original)

        res = ncalc_ex.Evaluate
        If res < 0 Then res = 0

        Return res
    End Function

    ''' <summary>
    ''' Looks up tC_PARAMS_HOT with the same key but another technology ID. A copy is used so the
    ''' caller's key keeps its technology slot, and Nothing is returned when no row matches.
    ''' </summary>
    Private Function get_row_with_tech(ByRef find_key() As Object, TECH_ID As Short) As DataRow
        Dim dr_row As DataRow
        Dim find_key_tech(find_key.Length - 1) As Object

        find_key.CopyTo(find_key_tech, 0)
        find_key_tech(1) = TECH_ID

        dr_row = BASE.tC_PARAMS_HOT.Rows.Find(find_key_tech)

        Return dr_row
    End Function


    ''' <summary>
    ''' Returns the FC multiplier for CO2 regulations. It sums regulation share × corrected fossil
    ''' CO2 for each index from CO2_start to CO2_end, then divides by a fixed value for the fuel and
    ''' segment and by the fossil carbon content. With nothing summed it returns 1, leaving FC
    ''' unchanged. Only petrol and diesel with the four listed segments are handled; anything else
    ''' throws.
    ''' </summary>
    Private Function calc_CO2_reduction() As Double
        Dim dr_regulations As DataRow
        Dim dr_base_val As DataRow
        Dim res As Double = 0
        Dim share_reg, capacity, mass, CO2_nominal, time_effect As Double
        Dim tmp, base_val As Double

        For c As Short = vehicle.CO2_start To vehicle.CO2_end
            dr_regulations = PROJECT.tE_INPUT_CO2_CORRECTION.Rows.Find(New Object() {vehicle.id, c})

            ' Rows without an Original version, such as rows added and not yet accepted, are
            ' skipped.
            If dr_regulations IsNot Nothing AndAlso dr_regulations.HasVersion(DataRowVersion.Original) Then
                share_reg = dr_regulations.Item("SHARE_REG", DataRowVersion.Original)
                capacity = dr_regulations.Item("CAPACITY", DataRowVersion.Original)
                mass = dr_regulations.Item("MASS", DataRowVersion.Original)
                CO2_nominal = dr_regulations.Item("CO2_TA", DataRowVersion.Original)

                dr_base_val = BASE.tC_INPUT_CO2_CORRECTION.Rows.Find(New Object() {vehicle.id, c})

                If dr_base_val IsNot Nothing AndAlso dr_base_val("TIME_EFFECT") IsNot DBNull.Value Then
                    time_effect = CDbl(dr_base_val("TIME_EFFECT"))
                Else
                    ' A missing base row or an empty TIME_EFFECT means there is no time effect.
                    time_effect = 0
                End If

                tmp = share_reg * vehicle.fuel.fuel_fossil.co2_corrected(capacity, mass, CO2_nominal, time_effect)
                res += tmp
            End If
        Next

        ' A zero sum, including the case of no rows, means no correction.
        If res = 0 Then Return 1

        base_val = 0
        Select Case vehicle.fuel.id
            Case FUELS.PETROL
                Select Case vehicle.segment_id
                    Case SEGEMENTS.MINI
                        base_val = 47.01719
                    Case SEGEMENTS.SMALL
                        base_val = 59.48146
                    Case SEGEMENTS.MEDIUM
                        base_val = 66.2229
                    Case SEGEMENTS.LARGE_SUV_EXECUTIVE
                        base_val = 72.84315
                    Case Else
                        Throw New Exception("CO2 Correction petrol fuel error.")
                End Select
            Case FUELS.DIESEL
                Select Case vehicle.segment_id
                    Case SEGEMENTS.MINI
                        base_val = 38.76694
                    Case SEGEMENTS.SMALL
                        base_val = 38.76694
                    Case SEGEMENTS.MEDIUM
                        base_val = 54.42844
                    Case SEGEMENTS.LARGE_SUV_EXECUTIVE
                        base_val = 67.7567
                    Case Else
                        Throw New Exception("CO2 Correction diesel fuel error.")
                End Select
            Case Else
                Throw New Exception("CO2 Correction fuel error.")
        End Select

        res /= base_val

        Return res / vehicle.fuel.fuel_fossil.carbon_content
    End Function

End Class
