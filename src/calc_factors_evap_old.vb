''' <summary>
''' Computes one vehicle's evaporative emission factors, controlled and uncontrolled, for each
''' evaporation type and writes them to PROJECT.tF_EF_EVAP. calc walks every month, every
''' parking-profile row and every type in a numeric enum range. For each, it derives temperatures
''' from a daily curve, tank vapour generation g and a canister curve (charis), and sums trip purge
''' effects from BASE.tB_PARAMS_EVAP_TRIP into an array. add_factor then stores each type's totals.
''' The fields alpha, beta, CANISTER_SIZE and DEGRADATION are set inside calc and read by charis, so
''' charis gives meaningful values only after calc has set them for the current type.
''' </summary>
Friend Class calc_factors_evap_old
    Inherits kernel_base_veh

    ''' <summary>
    ''' Regression coefficients recomputed for each type inside calc and read by charis as the
    ''' exponent terms of the canister curve.
    ''' </summary>
    Private alpha As Double
    Private beta As Double
    ''' <summary>
    ''' After calc runs, this holds the reciprocal of the vehicle's canister size, or -1 when that
    ''' size is zero or negative; the -1 value switches off every canister-based calculation.
    ''' </summary>
    Private CANISTER_SIZE As Double
    ''' <summary>
    ''' Multiplier on charis results that shrinks with capped mileage; it is set once per calc call,
    ''' before any month is processed.
    ''' </summary>
    Private DEGRADATION As Double
    Sub New(vehicle As vehicle)
        MyBase.New(vehicle)
    End Sub

    Friend Overrides Sub calc()
        ' Row index is the evaporation type, column 0 the controlled and column 1 the uncontrolled
        ' factor, summed over months and parking rows.
        Dim factor_diurnal = New Double(7, 1) {}
        ' Vehicles without evap return before any row is written, so their existing rows in
        ' tF_EF_EVAP stay as they were.
        If Me.vehicle.has_evap = False Then Exit Sub
        Dim ENG_Smokers As Boolean = False
        ' Upper bound of the integer load scans over charis; cf is kept at or below 399 so it
        ' stays inside this range.
        Dim t_max As Integer = 400
        ' Percentage of tank volume left out of g, so every g term uses 60% of V_tank.
        Dim ncanister As Integer = 40
        Dim k As Double = 0.025
        Dim B As Double = 0.0205
        Dim m As Double = 0.0716

        Dim T_mil As Double = Me.vehicle.cummulative_mileage
        ' Mileage is capped, so DEGRADATION never drops below about 0.867 for small vehicles or
        ' 0.95 for the rest.
        If T_mil > 160000 Then T_mil = 160000
        Dim t_step As Double

        ' Example: 60000 km gives 1 - 0.01*5 = 0.95 for L-category, mini or small vehicles and 1 -
        ' 0.01*1.875 = 0.98125 for other vehicles.
        If Me.vehicle.category_id = VEH_CATS.L_CATEGORY OrElse Me.vehicle.segment_id = SEGEMENTS.MINI Or Me.vehicle.segment_id = SEGEMENTS.SMALL Then
            t_step = 9.66
            DEGRADATION = 1 - 0.01 * (T_mil / 12000)
        Else
            t_step = 16.68
            DEGRADATION = 1 - 0.01 * (T_mil / 32000)
        End If

        'For mopeds threat as motorcycles for evaporative emissions!!
        Dim ismoped As Boolean = Me.vehicle.category_id = VEH_CATS.L_CATEGORY
        Dim df_evap_type_diurnal As EVAPS
        Dim df_evap_type_hot_running_losses_fi As EVAPS

        If ismoped Then
            df_evap_type_diurnal = EVAPS_2W.diurnal
            df_evap_type_hot_running_losses_fi = EVAPS_2W.hot_soak_fi
        Else
            df_evap_type_diurnal = EVAPS.diurnal
            df_evap_type_hot_running_losses_fi = EVAPS.hot_running_losses_fi
        End If


        Dim Dhot As Double = 30
        Dim T_1, T_2, V_tank, M_v, T_S, T_a, T_rl, Phi_r, Phi_s, ov_r, g As Double
        ' Share of vehicles counted with Phi_r: 1 before Euro 1, 0.65 for Euro 1 to 3, 0.35 from
        ' Euro 4; the remainder, 1 - T_a, takes Phi_s.
        If Me.vehicle.euro_number < 1 Then
            T_a = 1
        ElseIf Me.vehicle.euro_number > 0 And Me.vehicle.euro_number < 4 Then
            T_a = 0.65
        Else
            T_a = 0.35
        End If

        V_tank = Me.vehicle.tank_size


        CANISTER_SIZE = Me.vehicle.canister_size
        ' Reciprocal storage means charis multiplies by 1/size and RL_trip divides by it; a size
        ' of 2 stores 0.5.
        If CANISTER_SIZE <= 0 Then
            CANISTER_SIZE = -1
        Else
            CANISTER_SIZE = 1 / CANISTER_SIZE
        End If

        Dim d_t_g = PROJECT.active_year.t_trip


        Dim x As EVAPS
        Dim x_1 As EVAPS
        Dim park_perc As Double

        ' Both daily temperatures are floored at -10, and rvp feeds every vapour and running-loss
        ' formula for that month.
        For Each MONTH_key As MONTHS In [Enum].GetValues(GetType(MONTHS))
            Dim mo As month
            mo = New month(MONTH_key)
            T_1 = mo.temp_min
            If T_1 < -10 Then
                T_1 = -10
            End If
            T_S = mo.temp_max
            If T_S < -10 Then
                T_S = -10
            End If
            M_v = mo.rvp

            For Each Rwparams_row As DataRow In BASE.tB_PARAMS_EVAP_PARK.Rows
                park_perc = Rwparams_row("PERC")


                ' Loops over every enum value numerically between the two end types, so reordering
                ' or renumbering EVAPS or EVAPS_2W changes which types are computed.
                For x = df_evap_type_diurnal To df_evap_type_hot_running_losses_fi

                    Dim factor_cont, factor_uncont, T_t1, ed As Double
                    factor_cont = 0 : factor_uncont = 0

                    'C4 = $B4   (hour_id)
                    ed = Rwparams_row("DURATION")
                    ' A 24-hour duration becomes 124, which makes the multi-day g branch count
                    ' Fix(124/24) = 5 full daily swings.
                    If ed = 24 Then
                        ed = 124
                    End If
                    'D4 = IF(ISNUMBER(E4)=FALSE,  $C4,IF($C4<E4,IF(ROUNDUP(E4/$C$2,0)<>E4/$C$2,$C4+$C$2-E4+INT(E4/$C$2)*$C$2,$C4+$C$2-E4),$C4-E4) ) (duration in hours)
                    Dim ti As Double
                    Dim t As Double
                    ' ti is a zero-based hour. The curve below gives T_S at hour 12, and at hour 0
                    ' it gives T_1 + 0.029*(T_S - T_1), because exp(-0.0247*144) is about 0.029.
                    ti = Rwparams_row("HOUR_ID") - 1
                    ' Example: HOUR_ID 20 and DURATION 5 give ti = 19 and t = 14; a duration at or
                    ' above ti leaves t at 0.
                    If ed < ti Then
                        'Περίπτωση δύο ημερών
                        t = ti - ed
                    Else
                        t = 0
                    End If


                    'Equation 163, 166
                    'E4 = IF($B4=$D$2,$D$3   (t2),IF($B4=$D$1,$D3+$C$2-$C$3,IF(($B4+$C$2/2)>$D$1,$D$1,$B4+$C$2/2) )) 
                    ' max temperature at some time existing in interval day
                    If x = EVAPS.diurnal Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (t - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (ti - 12) ^ 2)
                    ElseIf x = EVAPS.hot_running_losses_carb Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (ti - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_2 + 5
                    ElseIf x = EVAPS.hot_running_losses_fi Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (ti - 12) ^ 2)
                        T_rl = T_2 + 5
                    ElseIf x = EVAPS.hot_soak_carb Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (t - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_2 + 6
                    ElseIf x = EVAPS.hot_soak_fi Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (t - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_2 + 6
                    ElseIf x = EVAPS.warm_running_losses_carb Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (ti - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_2 + 1
                    ElseIf x = EVAPS.warm_soak_carb Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (t - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_2 + 4.5
                    ElseIf x = EVAPS_2W.diurnal Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (t - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (ti - 12) ^ 2)
                    ElseIf x = EVAPS_2W.hot_running_losses_carb Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (ti - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_2 + 2.5
                    ElseIf x = EVAPS_2W.hot_running_losses_fi Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (ti - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_2 + 1
                    ElseIf x = EVAPS_2W.hot_soak_carb Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (t - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_2 + 3.5
                    ElseIf x = EVAPS_2W.hot_soak_fi Then
                        '/* Equation 164, 167, 168 */
                        T_2 = T_1 + (T_S - T_1) * Math.Exp(-0.0247 * (t - 12) ^ 2)
                        '/* Equation 165, 169, 170 */
                        T_rl = T_2 + 1.5
                    End If
                    'Equation 171, 172 for x<>2 or 3
                    T_t1 = (T_2 + T_rl) / 2
                    'Equation 186 for x=2 or3
                    If ti <= 12 Then

                        If ed <= ti Then
                            'Equation 171, 172 for x<>2 or 3
                        Else
                            'Equation 187 for x=2 or3
                            t = 0
                        End If

                    Else
                        'Equation 171, 172 for x<>2 or 3
                        If t > 12 Then
                            ' This override runs after T_t1 is taken, so alpha, beta and the ov_r
                            ' terms use the earlier mean while g uses the new T_rl.
                            T_rl = T_2
                        Else
                            T_rl = T_S
                        End If

                    End If
                    'Equation 173
                    alpha = -3.2786 - 0.01052 * M_v + 0.0229 * T_t1
                    'Equation 174
                    beta = 0.03247 + 0.00054 * M_v + 0.00056 * T_t1
                    'Equation 175 for x<>1 and 24 for x=1
                    'Use Fuel Tank Size for E21 column 
                    'Equation 175

                    If ed < 24 Or x = EVAPS.hot_running_losses_carb Or x = EVAPS.hot_soak_carb Or x = EVAPS.warm_running_losses_carb Or x = EVAPS.warm_soak_carb Or x = EVAPS_2W.hot_running_losses_carb Or x = EVAPS_2W.hot_running_losses_fi Or x = EVAPS_2W.hot_soak_carb Or x = EVAPS_2W.hot_soak_fi Then
                        ' Vapour from a single temperature rise T_2 to T_rl. Example: V_tank 40,
                        ' M_v 60, T_2 20, T_rl 25 give
                        ' 0.7*40*0.6*0.025*exp(1.23)*(exp(1.79)-exp(1.432)), about 2.59.
                        g = 0.7 * (V_tank * (1 - ncanister / 100) * k * Math.Exp(B * M_v) * (Math.Exp(m * T_rl) - Math.Exp(m * T_2)))
                        'target is:            =0.7*($D$1*(1-F11/100)*D$13*EXP($D$14*$M$21)*(EXP(D$16*D64)-EXP(D$16*C64)))
                    ElseIf x = EVAPS.diurnal Or x = EVAPS.hot_running_losses_fi Or x = EVAPS.hot_soak_fi Or x = EVAPS_2W.diurnal Then
                        ' Adds Fix(ed/24) full T_1-to-T_S daily swings to the same partial-rise
                        ' term used above. If neither branch applies, g keeps its value from the
                        ' previous iteration.
                        g = 0.7 * (Fix(ed / 24) * (V_tank * (1 - ncanister / 100)) * k * Math.Exp(B * M_v) * (Math.Exp(m * T_S) - Math.Exp(m * T_1)) + (V_tank * (1 - ncanister / 100) * k * Math.Exp(B * M_v) * (Math.Exp(m * T_rl) - Math.Exp(m * T_2))))
                    End If
                    Dim cf As Integer
                    If CANISTER_SIZE > -1 Then
                        ' charis(x) = (x - exp(alpha + beta*C*x))*DEGRADATION peaks where its
                        ' derivative is zero, at x = ln(1/(exp(alpha)*beta*C))/(beta*C). cf is
                        ' that point plus one, rounded by CInt.
                        cf = CInt(Math.Log(1 / (Math.Exp(alpha) * beta * CANISTER_SIZE)) * (1 / (beta * CANISTER_SIZE)) + 1)
                        If cf > 399 Then cf = 399
                    Else
                        cf = 399
                    End If

                    '/* Admissible Values */
                    '/* Equation 179 */
                    Phi_r = 0.025 + IIf(ENG_Smokers, 0.0125, 0)
                    ' ENG_Smokers is fixed at False, so these stay at 0.025 and 0.008.
                    Phi_s = 0.008 + IIf(ENG_Smokers, 0.0125, 0)


                    ' Share of vehicles outside T_a, weighted by Phi_s in the diurnal sums.
                    Dim ratio_uncontroled = 1 - T_a
                    Dim ov_r_mopeds As Double
                    'vvv Same as Mopeds
                    If (T_t1 < 0) Then
                        ' Below zero the T_t1^2.5 term is dropped, because a negative base raised
                        ' to 2.5 gives NaN in .NET.
                        ov_r = 0.15 * Math.Exp(0.004 * M_v) * 0.0206 ' IF(x=2 And Ta>0, Ta*1.5,0)
                    Else
                        ov_r = 0.15 * Math.Exp(0.004 * M_v) * (6.1656 * 10 ^ -6 * T_t1 ^ 2.5 + 0.0206) ' IF(x=2 And Ta>0, Ta*1.5,0)
                    End If
                    'vvv Mopeds Only
                    If (T_t1 < 0) Then
                        ' Same running-loss curve without the 0.15 scale; only the moped diurnal
                        ' sums use it.
                        ov_r_mopeds = Math.Exp(0.004 * M_v) * 0.0206  'IF((x=4 OR x=5) And Ta>0, 1.5*Ta,0)
                    Else
                        ov_r_mopeds = Math.Exp(0.004 * M_v) * (6.1656 * 10 ^ -6 * T_t1 ^ 2.5 + 0.0206) 'IF((x=4 OR x=5) And Ta>0, 1.5*Ta,0)
                    End If

                    Dim c_f_1 As Double = 0.08476
                    Dim c_f_2 As Double = -0.05755
                    Dim c_f_3 As Double = 0.1272
                    Dim c_f_4 As Double = -0.002579


                    'Discharge

                    'Picking the figure for the purge_temp correction factor
                    'Equation 178 - When the sum of the cummulative fuel vapour load and purge volume is less than 399 - then pick the  value of CACH counting back
                    'from the last point in the 1 to 399 range (i.e. the cell that corresponds to 399 l. 

                    'We have to get the value of the furfest qualifying cell

                    '/* Admissible Values */
                    Dim ds As Double = 0
                    ' ds stays 0 when there is no canister or when the type is not in this list.
                    If Not CANISTER_SIZE = -1 Then
                        If x = EVAPS.diurnal Or x = EVAPS.warm_soak_carb Or x = EVAPS.hot_soak_carb Or x = EVAPS_2W.diurnal Or x = EVAPS_2W.hot_running_losses_carb Or x = EVAPS_2W.hot_running_losses_fi _
                        Or x = EVAPS_2W.hot_soak_carb Or x = EVAPS_2W.hot_soak_fi Then

                            Dim i As Integer = 0
                            For Each row As DataRow In BASE.tB_PARAMS_EVAP_TRIP.Rows
                                Dim ps As Double
                                ' Each trip row i sits (i+1) purge steps after the hot period,
                                ' except the last row, which is placed at 33 steps.
                                If i = BASE.tB_PARAMS_EVAP_TRIP.Rows.Count - 1 Then
                                    ps = t_step * 33
                                Else
                                    ps = t_step * (i + 1)
                                End If

                                Dim [to] As Double
                                [to] = Dhot + ps

                                'Equation 181
                                Dim RL_trip As Double
                                ' Example: a small vehicle's first row gives to = 39.66, so
                                ' (0.08476*exp(-2.282) + 0.1272*exp(-0.1023))*350 is about 43.2.
                                ' Dividing by CANISTER_SIZE multiplies that by the canister size.
                                RL_trip = (c_f_1 * Math.Exp(c_f_2 * [to]) + c_f_3 * Math.Exp(c_f_4 * [to])) * 350 / CANISTER_SIZE

                                Dim x_to As Double

                                ' charis caps its input at cf, so this is the curve's highest
                                ' value.
                                x_to = charis(cf, cf)

                                Dim cf_1 As Integer
                                Dim n As Integer
                                ' Below the peak, the scan always stops by n = cf, because charis
                                ' is concave, rises up to cf and is flat after it. cf_1 therefore
                                ' never exceeds cf.
                                If RL_trip < x_to Then
                                    For n = 0 To t_max - 1
                                        If charis(n, cf) > RL_trip Then Exit For
                                    Next
                                    cf_1 = n
                                Else
                                    cf_1 = cf

                                End If

                                Dim msild As Double
                                Dim mssoi As Double = cf_1

                                ' Load after the tank vapour g is added on top of the starting
                                ' load cf_1.
                                msild = mssoi + g
                                Dim PRLt As Double
                                ' If no n up to 399 exceeds msild, n leaves the loop as 400.
                                For n = 1 To t_max - 1
                                    If n > msild Then Exit For
                                Next
                                ' The rise in load from cf_1 to n, minus the rise the canister
                                ' curve takes over that span.
                                PRLt = n - charis(n, cf) - (cf_1 - charis(cf_1, cf))


                                'Same Emissions (open end folsefa)
                                '/* Vapour Disused */
                                '/* Equination 185 */

                                Dim trip_perc As Double = row("PERC")

                                ' Diurnal parts are spread per hour over ed and scaled to 24
                                ' hours, then weighted by the trip row's PERC. Soak and running
                                ' types add only PRLt*PERC.
                                If x = EVAPS.diurnal Then
                                    '*** TOTAL SMOKER CORRECTION (oldschool evap) and probably bug
                                    ds = ds + (PRLt / ed + T_a * Phi_r + ratio_uncontroled * Phi_s + ov_r) * trip_perc * 24
                                ElseIf x = EVAPS_2W.diurnal Then
                                    '*** TOTAL SMOKER CORRECTION (oldschool evap) and probably bug
                                    ds += (PRLt / ed + ov_r_mopeds) * trip_perc * 24
                                ElseIf x = EVAPS.warm_soak_carb Or x = EVAPS.hot_soak_carb Or x = EVAPS_2W.hot_running_losses_carb Or x = EVAPS_2W.hot_running_losses_fi _
                                    Or x = EVAPS_2W.hot_soak_carb Or x = EVAPS_2W.hot_soak_fi Then
                                    ds += PRLt * trip_perc
                                End If

                                i += 1
                            Next
                        End If
                    End If

                    Dim RL As Double
                    If x = EVAPS.diurnal Then
                        factor_cont = ds
                        'Diurnal Emissions in g
                        factor_uncont = (g / ed + T_a * Phi_r + ratio_uncontroled * Phi_s + ov_r) * 24
                    ElseIf x = EVAPS.hot_running_losses_carb Then
                        ' Running losses scale with PROJECT.active_year.t_trip and use a
                        ' temperature 15 above T_2.
                        RL = d_t_g * Math.Exp(0.004 * M_v) * (6.1656 * 10 ^ -6 * (T_2 + 15) ^ 2.5 + 0.0206)
                        factor_cont = RL
                        factor_uncont = g + RL
                    ElseIf x = EVAPS.hot_running_losses_fi Then
                        RL = d_t_g * Math.Exp(0.004 * M_v) * (6.1656 * 10 ^ -6 * (T_2 + 15) ^ 2.5 + 0.0206)
                        factor_cont = RL
                        factor_uncont = RL

                    ElseIf x = EVAPS.hot_soak_carb Then
                        ' Soak losses use T_2 + 11 and are not scaled by trip time.
                        RL = Math.Exp(0.004 * M_v) * (6.1656 * 10 ^ -6 * (T_2 + 11) ^ 2.5 + 0.0206)
                        factor_cont = ds + RL
                        factor_uncont = g + RL
                    ElseIf x = EVAPS.hot_soak_fi Then
                        RL = Math.Exp(0.004 * M_v) * (6.1656 * 10 ^ -6 * (T_2 + 11) ^ 2.5 + 0.0206)
                        factor_cont = RL
                        factor_uncont = RL

                        'Equations 181 and 196-201 (running losses)
                    ElseIf x = EVAPS.warm_running_losses_carb Then
                        RL = d_t_g * Math.Exp(0.004 * M_v) * (6.1656 * 10 ^ -6 * (T_2 + 15) ^ 2.5 + 0.0206)
                        factor_cont = RL
                        factor_uncont = g + RL
                    ElseIf x = EVAPS.warm_soak_carb Then
                        RL = Math.Exp(0.004 * M_v) * (6.1656 * 10 ^ -6 * (T_2 + 11) ^ 2.5 + 0.0206)
                        factor_cont = ds + RL
                        factor_uncont = g + RL


                    ElseIf x = EVAPS_2W.diurnal Then
                        factor_cont = ds
                        factor_uncont = (g / ed + ov_r_mopeds) * 24
                    ElseIf x = EVAPS_2W.hot_running_losses_carb Then 'CARB mopeds only
                        factor_cont = ds
                        factor_uncont = g
                    ElseIf x = EVAPS_2W.hot_running_losses_fi Then 'FI mopeds only
                        factor_cont = ds
                        factor_uncont = g
                    ElseIf x = EVAPS_2W.hot_soak_carb Then 'carb mopeds only
                        factor_cont = ds
                        factor_uncont = g
                    ElseIf x = EVAPS_2W.hot_soak_fi Then 'FI mopeds only
                        factor_cont = ds
                        factor_uncont = g
                    End If

                    ' Without a canister, every controlled factor is forced to zero, whatever
                    ' branch ran above.
                    If CANISTER_SIZE = -1 Then
                        factor_cont = 0
                    End If

                    '/* Outputs */
                    '/* Factor during trip ends */
                    If ismoped Then
                        ' Moped results are stored under the matching EVAPS row so the final write
                        ' loop only needs EVAPS indices.
                        Select Case x
                            Case EVAPS_2W.diurnal
                                x_1 = EVAPS.diurnal
                            Case EVAPS_2W.hot_running_losses_carb
                                x_1 = EVAPS.hot_running_losses_carb
                            Case EVAPS_2W.hot_running_losses_fi
                                x_1 = EVAPS.hot_running_losses_fi
                            Case EVAPS_2W.hot_soak_carb
                                x_1 = EVAPS.hot_soak_carb
                            Case EVAPS_2W.hot_soak_fi
                                x_1 = EVAPS.hot_soak_fi
                        End Select

                        ' Each month's share is divided by 12 and weighted by the parking row's
                        ' PERC before being added to the running total.
                        factor_diurnal(x_1, 0) += factor_cont * park_perc / 12
                        factor_diurnal(x_1, 1) += factor_uncont * park_perc / 12
                    Else
                        factor_diurnal(x, 0) += factor_cont * park_perc / 12
                        factor_diurnal(x, 1) += factor_uncont * park_perc / 12
                    End If


                Next

            Next

        Next

        ' Writes one row for every EVAPS value, so types never computed in the loops are stored as
        ' zero.
        For Each x In [Enum].GetValues(GetType(EVAPS))
            add_factor(x, factor_diurnal(x, 0), factor_diurnal(x, 1))
        Next
    End Sub

    ''' <summary>
    ''' Inserts or updates the vehicle's row for one evaporation type, clamping negative factors to
    ''' zero before storing them.
    ''' </summary>
    Private Sub add_factor(EVAP_ID As EVAPS, factor As Object, factor_un As Object)
        ' The lookup uses vehicle id and type only; YEAR is set just when a new row is created.
        Dim RW2 As DataRow = PROJECT.tF_EF_EVAP.Rows.Find({Me.vehicle.id, EVAP_ID})
        If RW2 Is Nothing Then
            RW2 = PROJECT.tF_EF_EVAP.NewRow
            RW2("YEAR") = PROJECT.active_year.year_ID
            RW2("VEH_ID") = Me.vehicle.id
            RW2("EVAP_ID") = EVAP_ID
        End If
        ' The parameters are Object, so this comparison is resolved at run time against the boxed
        ' Double.
        If factor < 0 Then
            RW2("CONT_FACTOR") = 0
        Else
            RW2("CONT_FACTOR") = factor
        End If
        If factor_un < 0 Then
            RW2("UNCONT_FACTOR") = 0
        Else
            RW2("UNCONT_FACTOR") = factor_un
        End If
        ' A row created above is still detached and is added here; a found row is already in the
        ' table.
        If RW2.RowState = DataRowState.Detached Then
            PROJECT.tF_EF_EVAP.Rows.Add(RW2)
        End If

        ' Marks the row unchanged, so its edits no longer appear as pending changes in the table.
        RW2.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Returns length evenly spaced values from start to finish, with step (finish - start)/(length
    ''' - 1); linspace(0, 1, 5) gives 0, 0.25, 0.5, 0.75, 1.
    ''' </summary>
    Private Function linspace(start As Double, finish As Double, length As Double) As Double()
        Dim D_Begin, d_step, R As Double
        Dim t As Integer
        Dim s() As Double

        D_Begin = finish - start
        d_step = D_Begin / (length - 1)

        ReDim s(length - 1)
        t = 0
        For R = start To finish Step d_step
            s(t) = R
            t += 1
        Next
        ' The last slot is set exactly to finish, whatever rounding has built up over the repeated
        ' additions in the loop.
        s(UBound(s)) = finish
        linspace = s

    End Function
    ''' <summary>
    ''' Returns the sum of all elements as a boxed Double. Nothing gives 0, and an empty array also
    ''' gives 0 because the loop runs from 0 to -1.
    ''' </summary>
    Private Function Sum_Array(ByRef dblArray As Double()) As Object

        Dim i As Long
        Dim iLo As Long
        Dim iHi As Long
        Dim dblSum As Double

        If dblArray Is Nothing Then
            Sum_Array = 0
        Else
            iLo = LBound(dblArray)
            iHi = UBound(dblArray)

            For i = iLo To iHi
                dblSum = dblSum + dblArray(i)
            Next i

            Sum_Array = dblSum

        End If

    End Function
    ''' <summary>
    ''' Canister curve shared by the cf, x_to, cf_1 and PRLt steps in calc. It reads the alpha,
    ''' beta, CANISTER_SIZE and DEGRADATION values calc has set for the current type.
    ''' </summary>
    Private Function charis(x As Double, max_x As Integer) As Double
        ' Capping at max_x, always cf in calc, holds the curve flat at its peak for any larger
        ' load.
        If x >= max_x Then x = max_x
        charis = (x - Math.Exp(alpha + beta * CANISTER_SIZE * x)) * DEGRADATION

    End Function
End Class
